Imports System.Text.RegularExpressions
Imports System.Text

Namespace TextUtils
Public Class TextHelpers
    ''' <summary>
    ''' Selects how BuildRegexFromWildCardPattern reads its pattern; PlainText falls to its Case
    ''' Else and is fully escaped.
    ''' </summary>
    Public Enum SearchMethod
        PlainText = 0
        Wildcards = 1
        SimpleWildcards = 2
        Regex = 3
    End Enum

    ''' <summary>
    ''' Each step runs on the output of the one before. The first two replace whole lines containing
    ''' "pwd=...;" or the standalone word password; "passwords" is not matched because of (?!\w).
    ''' </summary>
    Public Shared Function MaskSensitiveInformation(ByVal input As String, Optional MaskText As String = "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****") As String
        '' Mask passwords
        input = Regex.Replace(input, "^.*pwd\s*=.*?;.*$", MaskText, RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        input = Regex.Replace(input, "^.*(?<!\w)password(?!\w).*$", MaskText, RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        ' RegEx for password in URL
        input = Regex.Replace(input, "(?<g1>\w+:\/\/)\S+?@(?<g2>\S+)", "$1$2")
        input = Regex.Replace(input, "^.*((file|gopher|news|nntp|telnet|http|ftp|https|ftps|sftp|s3)://)+[^:]*:([^@]*)@.*?$", MaskText, RegexOptions.Multiline Or RegexOptions.IgnoreCase)

        Return input
    End Function

    ''' <summary>
    ''' Per-thread set of file paths on the current import recursion stack. It is created lazily on
    ''' first use because a ThreadStatic initializer would run on one thread only.
    ''' </summary>
    <ThreadStatic> Private Shared s_importChain As HashSet(Of String)

    ''' <summary>
    ''' Copies each line, and after a directive line such as "&lt;comment&gt; INCLUDE FILE: name"
    ''' appends that file's content, itself processed recursively with the same comment marker. Any
    ''' failure becomes a comment line instead of an exception.
    ''' </summary>
    Public Shared Function ProcessImportText(input As String, comment As String) As String
        Dim linput() As String = input.Split(vbCrLf)
        Dim sb As New StringBuilder

        ' The comment marker is escaped, so markers like "//" or "#" work. The keyword may carry
        ' one space or underscore before FILE, and the value is the rest of the line after : or =.
        Dim r As New Regex("^\s*" + Regex.Escape(comment) + "\s*(?<kwrd>INCLUDE[\s|_]{0,1}FILE|INSERT[\s|_]{0,1}FILE|IMPORT[\s|_]{0,1}FILE)\s*[\:|\=]\s*(?<val>.*)$", RegexOptions.Compiled Or RegexOptions.CultureInvariant Or RegexOptions.ExplicitCapture Or RegexOptions.IgnoreCase Or RegexOptions.IgnorePatternWhitespace Or RegexOptions.Singleline)
        For Each l As String In linput
            Dim mc As MatchCollection = r.Matches(l)
            ' Strips stray carriage returns and line feeds left at either end of each piece by the
            ' split.
            sb.AppendLine(l.Trim(vbCrLf, vbLf))
            If (mc.Count > 0) Then
                ' Normalises spellings: "import_file" and "Import File" both become "IMPORTFILE".
                Dim sKeyword As String = mc.Item(0).Groups.Item("kwrd").Value.ToUpper().Replace("_", "").Replace(" ", "")
                Dim sFileName = mc.Item(0).Groups.Item("val").Value
                If (Not (sKeyword = "INSERTFILE" Or sKeyword = "IMPORTFILE" Or sKeyword = "INCLUDEFILE")) Then
                    Continue For
                End If
                '' Make sure it is a full path
                Dim sFilePath As String = sFileName?.Trim()
                If (String.IsNullOrWhiteSpace(sFilePath)) Then
                    Continue For
                End If

                Try
                    Try
                        ' Relative names resolve under the "Imports" subfolder of the user
                        ' documents folder. If AppContext is Nothing, Combine throws, the empty
                        ' Catch swallows it, and the name stays relative.
                        If (Not IO.Path.IsPathRooted(sFilePath)) Then
                            Dim iDir As String = IO.Path.Combine(CommonServiceProviders.AppContext?.UserDocsFolder, "Imports")
                            sFilePath = IO.Path.Combine(iDir, sFilePath)
                        End If
                    Catch ex As Exception

                    End Try


                    If s_importChain Is Nothing Then s_importChain = New HashSet(Of String)(StringComparer.Ordinal)
                    ' Add fails when a path is already on the chain (A imports B imports A).
                    ' Comparison is ordinal, so differently cased spellings count as different
                    ' files. The exception is turned into an error line below.
                    If Not s_importChain.Add(sFilePath) Then Throw New ApplicationException("Recursive import detected")
                    Try
                        Dim TextContent As String = InputOutput.StreamFactory.ReadAllText(sFilePath)
                        TextContent = ProcessImportText(TextContent, comment)
                        sb.AppendLine(TextContent)
                    Finally
                        ' Removal in Finally means only true cycles are rejected; the same file
                        ' can still be imported again by a later sibling directive.
                        s_importChain.Remove(sFilePath)
                    End Try
                Catch ex As Exception
                    ' Reports the name as written and flattens the message onto one line by
                    ' replacing CRLF with ";".
                    sb.AppendLine(String.Format("{0} ERROR: importing external content '{1}'. Error: {2}", comment, sFileName, ex.Message.Replace(vbCrLf, ";")))
                End Try
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Wildcards maps * to lazy .*? and ? to ".", and a backslash escapes only \, * or ? ("a\*b?"
    ''' becomes "a\*b."); any other escape throws. SimpleWildcards also treats % as * and keeps
    ''' backslashes literal.
    ''' </summary>
    Shared Function BuildRegexFromWildCardPattern(pattern As String, matchCase As Boolean, matchWhole As Boolean, searchMethod As SearchMethod, singleline As Boolean) As Regex
        Dim resultRegex As Regex
        Dim regExPattern As String

        Select Case searchMethod
            Case SearchMethod.Wildcards
                'Convert the pattern to regex pattern
                Dim iCh As Char
                Using patternEnum = pattern.GetEnumerator()
                    Dim sb As New Text.StringBuilder
                    Do While patternEnum.MoveNext()
                        iCh = patternEnum.Current
                        Select Case iCh
                            Case "*"c
                                sb.Append(".*?")
                            Case "?"c
                                sb.Append(".")
                            Case Else
                                If patternEnum.Current = "\"c Then
                                    If Not patternEnum.MoveNext() Then Throw New ApplicationException("Invalid escape sequence ""\""")
                                    If Not {"\"c, "*"c, "?"c}.Contains(patternEnum.Current) Then
                                        Throw New ApplicationException(String.Format("Invalid escape sequence ""\{0}""", patternEnum.Current))
                                    End If
                                End If
                                'Otherwise escape any other character
                                sb.Append(Regex.Escape(New String(patternEnum.Current, 1)))
                        End Select
                    Loop
                    regExPattern = sb.ToString()
                End Using
            Case SearchMethod.SimpleWildcards
                Dim iCh As Char
                Using patternEnum = pattern.GetEnumerator()
                    Dim sb As New Text.StringBuilder
                    Do While patternEnum.MoveNext()
                        iCh = patternEnum.Current
                        Select Case iCh
                            Case "%"c, "*"c
                                sb.Append(".*?")
                            Case "?"c
                                sb.Append(".")
                            Case Else
                                'Otherwise escape any other character
                                sb.Append(Regex.Escape(New String(patternEnum.Current, 1)))
                        End Select
                    Loop
                    regExPattern = sb.ToString()
                End Using
            Case SearchMethod.Regex
                regExPattern = pattern
            Case Else
                regExPattern = Regex.Escape(pattern)
        End Select

        ' ^ and $ without Multiline anchor the whole input, so matchWhole demands the entire text
        ' match.
        If matchWhole Then regExPattern = "^" + regExPattern + "$"
        Dim regOptions As RegexOptions = RegexOptions.Compiled
        ' Singleline lets "." and ".*?" cross newlines, so a * wildcard can span lines.
        If singleline Then regOptions = regOptions Or RegexOptions.Singleline
        If Not matchCase Then regOptions = regOptions Or RegexOptions.IgnoreCase

        Try
            resultRegex = New Regex(regExPattern, regOptions)
        Catch
            ' Any pattern parse error, in practice from Regex mode, is reported with this generic
            ' message and the original exception is dropped.
            Throw New ApplicationException("Regular expression parsing error occurred")
        End Try
        Return resultRegex
    End Function

    ''' <summary>
    ''' Parses a name:value pairs from a string
    ''' </summary>
    ''' <param name="text"></param>
    ''' <param name="handleNameValuePair"></param>
    ''' <remarks></remarks>
    Public Shared Sub ParseConfig(ByVal text As String, ByVal handleNameValuePair As Action(Of String, String))
        Using reader As New IO.StringReader(text)
            While True
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then
                    Exit While
                End If

                line = line.Trim()
                If line <> String.Empty Then
                    Dim index As Integer = line.IndexOf(":"c)
                    If index <> -1 Then handleNameValuePair(line.Substring(0, index).Trim(), line.Substring(index + 1).Trim())
                End If
            End While
        End Using
    End Sub

    Public Shared Function AddSubTitle(ByVal title As String, ByVal subTitle As String) As String
        ' E.g. ("Main", "Sub") gives "Main (Sub)".
        Return String.Format("{0} ({1})", title, subTitle)
    End Function

    Public Shared Function RemoveSubTitle(ByVal title As String, ByVal subTitle As String) As String
        ' Greedy (.+) removes only the last " (...)" at the end: "A (b) (c)" becomes "A (b)";
        ' titles without one are returned unchanged.
        Return Regex.Replace(title, "^(.+) \(.*\)$", "$1")
    End Function

    Public Shared Function CompactWhitespaces(ByVal input As String) As String
        ' Runs including newlines collapse to one space; leading and trailing whitespace stays.
        Return Regex.Replace(input, "\s+", " ")
    End Function

    Public Shared Function Contains(ByVal input As String, value As String) As Boolean
        ' Ordinal ignore-case comparison; an empty value returns True.
        Return input.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    Public Shared Function EnsureWindowsLineBreaks(ByVal text As String) As String
        ' The lookbehind leaves existing CRLF pairs alone and converts only lone LF characters.
        Return Regex.Replace(text, "(?<!\r)\n", vbCrLf)
    End Function

    Public Shared Function Replace(input As String, token As String, replaceWith As String) As String
        ' Doubling "$" makes replaceWith literal, so "$1" is inserted as text rather than as a
        ' group reference.
        Return New Regex(Regex.Escape(token), RegexOptions.IgnoreCase).Replace(input, replaceWith.Replace("$", "$$"))
    End Function

    Public Shared Function Trim(ByVal text As String) As String
        ' Nothing becomes an empty string instead of throwing.
        Return If(Not text Is Nothing, text.Trim(), String.Empty)
    End Function

    Public Shared Function UnescapeRnt(ByVal text As String) As String
        ' Only \\, \r, \n and \t sequences are converted; other backslash pairs such as "\x" stay
        ' as written.
        Return Regex.Replace(text, "\\[\\rnt]", Function(match) Regex.Unescape((match.Value)))
    End Function


End Class
End Namespace
