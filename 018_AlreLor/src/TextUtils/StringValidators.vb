Namespace TextUtils
Public Class StringValidators
    ''' <summary>
    ''' A Nothing path makes IsMatch throw; that is rethrown under a debugger and otherwise yields
    ''' False.
    ''' </summary>
    Public Shared Function IsValidPath(ByVal path As String, Optional bAllowWildCards As Boolean = False) As Boolean
        Try
            Dim bRes As Boolean = False
            If (bAllowWildCards) Then
                ' Wildcard mode also accepts * and ?, e.g. "C:\a\*.txt" is valid only here.
                bRes = (CommonRegularExpressions.FilePathWithWildCardsMatchRegEx.IsMatch(path))
            Else
                bRes = (CommonRegularExpressions.FilePathMatchRegEx.IsMatch(path))
            End If
            Return bRes
        Catch ex As Exception
            If (System.Diagnostics.Debugger.IsAttached) Then
                Throw
            End If
        End Try

        Return False
    End Function

    Public Shared Function IsImageFullPath(path As String) As Boolean
        If (IsValidPath(path)) Then
            Dim imageExts As String() = {".png", ".jpg", ".gif", ".jpeg", ".bmp", ".tiff"}
            ' The extension is lower-cased first, so "C:\a\B.PNG" is true; relative paths never
            ' get this far because IsValidPath needs a drive or "\\".
            Return imageExts.Contains(System.IO.Path.GetExtension(path).ToLower())
        End If
        Return False
    End Function

    Public Shared Function IsValidUrl(urlString As String) As Boolean
        Dim uri As Uri = Nothing
        Return ((Uri.TryCreate(urlString, UriKind.Absolute, uri)) AndAlso
           (uri.Scheme = Uri.UriSchemeHttp OrElse
            uri.Scheme = Uri.UriSchemeHttps OrElse
            uri.Scheme = Uri.UriSchemeFtp OrElse
                uri.Scheme = Uri.UriSchemeMailto))
    End Function


    Public Shared Function IsValidXML(s As String) As Boolean
        Try
            If (String.IsNullOrWhiteSpace(s)) Then
                Return False
            End If

            Dim xmldoc As New Xml.XmlDocument()
            ' With no resolver, loading fetches no external DTDs or entities; any parse error
            ' lands in the empty Catch and yields False.
            xmldoc.XmlResolver = Nothing
            xmldoc.LoadXml(s)
            Return True

        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Shared Function IsValidJSON(s As String) As Boolean
        Try
            If (String.IsNullOrWhiteSpace(s)) Then
                Return False
            End If

            s = s.Trim()
            ' Only objects and arrays count, so valid JSON scalars such as "42" return False
            ' before parsing.
            If (Not ((s.StartsWith("{") AndAlso s.EndsWith("}")) OrElse
                (s.StartsWith("[") AndAlso s.EndsWith("]")))) Then Return False

            ' The parsed token is discarded; only whether Parse throws matters.
            Dim token = Newtonsoft.Json.Linq.JToken.Parse(s)
            Return True

        Catch ex As Exception
        End Try
        Return False
    End Function

End Class
End Namespace
