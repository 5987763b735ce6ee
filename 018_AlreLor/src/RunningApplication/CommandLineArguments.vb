Imports System.Text
Imports System.Text.RegularExpressions

Namespace RunningApplication
    ''' <summary>
    ''' Arguments of the form -name:value, -name=value, --name=value or /name:value. A quoted value may hold spaces,
    ''' with "" standing for one quote; a name with no value reads "true". Names are matched ignoring
    ''' case, and the first occurrence wins.
    ''' </summary>
    Public Class CommandLineArguments
        Private Shared ReadOnly ArgPattern As New Regex("(?:^|\s)(?:--|[-/])(?<key>[^\s:=""]+)(?:[:=](?:""(?<qval>(?:[^""]|"""")*)""|(?<val>\S*)))?", RegexOptions.Compiled)

        Public ReadOnly Property Arguments As New List(Of KeyValuePair(Of String, String))

        Public Sub New(commandLine As String)
            If String.IsNullOrEmpty(commandLine) Then Return
            For Each m As Match In ArgPattern.Matches(commandLine)
                Dim value As String
                If m.Groups("qval").Success Then
                    value = m.Groups("qval").Value.Replace("""""", """")
                ElseIf m.Groups("val").Success Then
                    value = m.Groups("val").Value
                Else
                    value = "true"
                End If
                Arguments.Add(New KeyValuePair(Of String, String)(m.Groups("key").Value, value))
            Next
        End Sub

        Public Sub New(args As String())
            If args Is Nothing Then Return
            For Each arg In args
                If arg.StartsWith("-") OrElse arg.StartsWith("/") Then
                    Dim start = If(arg.StartsWith("--"), 2, 1)
                    Dim sep = arg.IndexOfAny({":"c, "="c})
                    If sep > start Then
                        Arguments.Add(New KeyValuePair(Of String, String)(arg.Substring(start, sep - start), arg.Substring(sep + 1)))
                    Else
                        Arguments.Add(New KeyValuePair(Of String, String)(arg.Substring(start), "true"))
                    End If
                Else
                    Arguments.Add(New KeyValuePair(Of String, String)("", arg))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Value of the first argument with this name, or Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(name As String) As String
            Get
                For Each kvp In Arguments
                    If String.Equals(kvp.Key, name, StringComparison.OrdinalIgnoreCase) Then Return kvp.Value
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Quotes a value that holds spaces or quotes, so that the parser reads it back whole. A quote inside is written
        ''' as \", which a shell and the Windows argument rules both read as a quote; backslashes before it or at the
        ''' value's end are doubled.
        ''' </summary>
        Public Shared Function EncodeParameterArgument(value As String) As String
            If String.IsNullOrEmpty(value) Then Return """"""
            If value.IndexOfAny({" "c, ControlChars.Tab, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return value
            Return """" & Regex.Replace(Regex.Replace(value, "(\\*)""", "$1$1\"""), "\\+\z", "$0$0") & """"
        End Function
    End Class

    ''' <summary>
    ''' Installation state kept in the application configuration.
    ''' </summary>
    Public NotInheritable Class InstallationCounters
        Private Sub New()
        End Sub

        Public Shared Property Uninstalled As Boolean
            Get
                Return String.Equals(CStr(CommonServiceProviders.Configuration?.GetConfig("Uninstalled", "False")), "True", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(value As Boolean)
                CommonServiceProviders.Configuration?.SetConfig("Uninstalled", value.ToString())
            End Set
        End Property
    End Class
End Namespace
