Imports System.Text.RegularExpressions

Namespace TextUtils
Public Class CommonRegularExpressions
    ''' <summary>
    ''' Lazy builds each regex once, on first use, and shares it across threads; the Compiled cost
    ''' is paid only then.
    ''' </summary>
    Shared m_FilePathMatchRegEx As New Lazy(Of Regex)(Function()
                                                          ' Needs a drive letter followed by \ or / (e.g.
                                                          ' "c:/x"), or a leading "\\", then no : * ? " < > or
                                                          ' newline. Multiline makes ^ and $ line anchors, so
                                                          ' IsMatch is true if any single line qualifies.
                                                          Return New Regex("^([a-z]:(\\|/)|\\\\)[^:*?""<>\n]*$", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant Or RegexOptions.Multiline Or RegexOptions.Compiled)
                                                      End Function)
    Public Shared ReadOnly Property FilePathMatchRegEx As Regex
        Get
            Return m_FilePathMatchRegEx.Value
        End Get
    End Property

    Shared m_FilePathWildCardsMatchRegEx As New Lazy(Of Regex)(Function()
                                                                   ' Same as the file path pattern but * and ? are
                                                                   ' allowed, so "C:\logs\*.log" matches.
                                                                   Return New Regex("^([a-z]:(\\|/)|\\\\)[^:""<>\n]*$", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant Or RegexOptions.Multiline Or RegexOptions.Compiled)
                                                               End Function)
    Public Shared ReadOnly Property FilePathWithWildCardsMatchRegEx As Regex
        Get
            Return m_FilePathWildCardsMatchRegEx.Value
        End Get
    End Property


    Shared m_FilePathExtractRegEx As New Lazy(Of Regex)(Function()
                                                            ' IgnorePatternWhitespace drops the layout spaces
                                                            ' and # comments. Callers read the groups drive,
                                                            ' folder, file and extesntion by those exact names.
                                                            ' For "see C:\data\in\report.csv now": drive "C:",
                                                            ' folder greedily "\data\in\" up to the last
                                                            ' backslash, file "report", and extension ".csv",
                                                            ' which stops at the space.
                                                            Return New Regex("(?<drive>(?:[a-z]:)|\\) # local drive letter 
      (?<folder>\\[^:*?""'<>\r\n]+\\) #some folder path
      (?:(?<file>[^:*?""'<>\r\n]*) #filename
      (?<extesntion>\.[^:*?""'<>\n\s.]*){1} #extension (usually don't have spaces)
      ){0,1}", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace Or RegexOptions.Singleline)
                                                        End Function)

    Public Shared ReadOnly Property FilePathExtractRegEx As Regex
        Get
            Return m_FilePathExtractRegEx.Value
        End Get
    End Property


    Shared m_NumberExtractRegEx As New Lazy(Of Regex)(Function()
                                                          ' Alternatives are tried in order: a decimal with an
                                                          ' optional exponent, then an exponent-only form such
                                                          ' as "6E10", then plain digits, so "3.5" is one
                                                          ' match rather than "3" and "5".
                                                          Return New Regex("\b(([0-9]*\.[0-9]+([Ee][\+\-]?[0-9]+)?)|([0-9]+[Ee][\+\-]?[0-9]+)|(\d+))\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)
                                                      End Function)

    Public Shared ReadOnly Property NumberExtractRegEx As Regex
        Get
            Return m_NumberExtractRegEx.Value
        End Get
    End Property

    Shared m_IntegersExtractRegEx As New Lazy(Of Regex)(Function()
                                                            ' Since "." is a word boundary, "12.5" yields two
                                                            ' matches, "12" and "5".
                                                            Return New Regex("\b\d+\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)
                                                        End Function)

    Public Shared ReadOnly Property IntegersExtractRegEx As Regex
        Get
            Return m_IntegersExtractRegEx.Value
        End Get
    End Property

    Shared m_DateExtractRegEx As New Lazy(Of Regex)(Function()
                                                        ' Four-digit years starting with 20, then month
                                                        ' 01-12 and day 01-31 (ranges only, no calendar
                                                        ' check), joined by - or / in any mix. An optional
                                                        ' time HH:mm:ss may follow after T or whitespace,
                                                        ' with an optional comma and up to three digits.
                                                        Return New Regex("\b20\d{2}(-|\/)((0[1-9])|(1[0-2]))(-|\/)((0[1-9])|([1-2][0-9])|(3[0-1]))((T|\s)(([0-1][0-9])|(2[0-3])):([0-5][0-9]):([0-5][0-9])(,\d{0,3}){0,1}){0,1}\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)
                                                    End Function)

    Public Shared ReadOnly Property DateExtractRegEx As Regex
        Get
            Return m_DateExtractRegEx.Value
        End Get
    End Property

    Shared m_GuidExtractRegEx As New Lazy(Of Regex)(Function()
                                                        ' An 8-hex block, three 4-character blocks, then a
                                                        ' 12-hex block, optionally wrapped in braces or
                                                        ' parentheses. The closing bracket must match the
                                                        ' opening one. When wrapped, a hyphen after the
                                                        ' first block is required; if that hyphen is
                                                        ' present, each middle block must also be followed
                                                        ' by one.
                                                        Return New Regex("(?i)\b(?<brace>(?<curly>\{)|(?<round>\())?[\dA-F]{8}(?(brace)(?<sep>-)|(?<sep>-)?)(?:[\dA-Z]{4}(?(sep)-)){3}[\dA-F]{12}(?(curly)\})(?(round)\))\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)
                                                    End Function)

    Public Shared ReadOnly Property GuidExtractRegEx As Regex
        Get
            Return m_GuidExtractRegEx.Value
        End Get
    End Property

    Shared m_PunctuationBetweenNumbersRegEx As New Lazy(Of Regex)(Function()
                                                                     ' Lookarounds keep the digits out of the match, so
                                                                     ' in "1,000.5" only "," and "." match, ready for
                                                                     ' Replace to strip or swap them.
                                                                     Return New Regex("(?<=\d+)\p{P}(?=\d+)", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)
                                                                 End Function)

    Public Shared ReadOnly Property PunctuationBetweenNumbersRegEx As Regex
        Get
            Return m_PunctuationBetweenNumbersRegEx.Value
        End Get
    End Property

    Shared m_HexNumberExtractRegEx As New Lazy(Of Regex)(Function()
                                                             ' IgnoreCase lets both "0xff" and "0XFF" match.
                                                             Return New Regex("\b0x[0-9a-f]+\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)
                                                         End Function)

    Public Shared ReadOnly Property HexNumberExtractRegEx As Regex
        Get
            Return m_HexNumberExtractRegEx.Value
        End Get
    End Property

    ''' <summary>
    ''' The pattern is exposed as a string so other patterns can embed it. The host is a dotted name
    ''' ending in 2-15 letters or four dot-separated 1-3 digit groups, followed by an optional path.
    ''' </summary>
    Public Shared ReadOnly Property WebUrlPattern As String = "((file|gopher|news|nntp|telnet|http|ftp|https|ftps|sftp|s3)://)+(([a-zA-Z0-9\._-]+\.[a-zA-Z]{2,15})|([0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}))(/[a-zA-Z0-9\&%_\./-~-]*)?"
    ''' <summary>
    ''' Unlike the properties above, these are public Lazy fields, so callers must read .Value.
    ''' </summary>
    Public Shared WebUrlRegEx As New Lazy(Of Regex)(Function()
                                                        Return New Regex(WebUrlPattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.CultureInvariant Or RegexOptions.Singleline)
                                                    End Function)

    Public Shared WebUrlRegExExactMatch As New Lazy(Of Regex)(Function()
                                                                  ' Anchored variant for validating a whole string;
                                                                  ' WebUrlRegEx instead finds URLs inside longer text.
                                                                  Return New Regex("^" + WebUrlPattern + "$", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.CultureInvariant Or RegexOptions.Singleline)
                                                              End Function)

End Class
End Namespace
