Imports System.Runtime.CompilerServices
Imports System.Security
Imports System.Text

Namespace Extensions
    Public Module StringExtensions

        ''' <summary> Return a copy of the specified string truncated to the specified max length,
        ''' or the input string itself if it is null or empty or its length is less than or
        ''' equal to the specified max. length. </summary>
        <Extension()>
        Public Function Truncate(value As String, maxLength As Integer) As String
            ' maxLength must not be negative when value is non-empty, or Substring throws.
            ' Example: ("abcdef", 3) gives "abc".
            If String.IsNullOrEmpty(value) Then Return value
            Return If(value.Length <= maxLength, value, value.Substring(0, maxLength))
        End Function

        ''' <summary> Return a copy of the input string whose length is the specified total width, by
        ''' padding on the left using the specified padding character, possibly after truncating the
        ''' input string to such total width. </summary>
        <Extension()>
        Public Function PadTLeft(text As String, totalWidth As Integer, paddingChar As Char) As String
            ' Examples: ("12345", 3, "0"c) gives "123", and ("7", 3, "0"c) gives "007". text must
            ' not be Nothing.
            Dim s As String = If(text.Length > totalWidth, text.Substring(0, totalWidth), text)
            Return s.PadLeft(totalWidth, paddingChar)
        End Function

        ''' <summary> Return a copy of the input string whose length is the specified total width, by
        ''' padding on the right using the specified padding character, possibly after truncating the
        ''' input string to such total width. </summary>
        <Extension()>
        Public Function PadTRight(text As String, totalWidth As Integer, paddingChar As Char) As String
            Dim s As String = If(text.Length > totalWidth, text.Substring(0, totalWidth), text)
            Return s.PadRight(totalWidth, paddingChar)
        End Function

        ''' <summary> Return a copy of the input string whose lines do not exceed the specified max.
        ''' length (unless a single word is longer than the max. length, in which case that line may
        ''' be longer than the max. length). </summary>
        <Extension()>
        Public Function WordWrap(text As String, maxLineLength As Integer) As String
            Return Utilities.StringHelpers.WordWrap(text, maxLineLength)
        End Function

        ''' <summary>
        ''' Returns a copy of the input string converted from CamelCase to a string with spaces
        ''' between words: for example "GetCapitalizedFieldName" becomes "Get Capitalized Field Name".
        ''' </summary>
        <Extension()>
        Public Function GetCapitalizedFieldName(text As String) As String
            Return Utilities.StringHelpers.GetCapitalizedFieldName(text)
        End Function

        ''' <summary>
        ''' Replace all occurrences, if any, of the specified set of characters with the specified replacement string.
        ''' </summary>
        <Extension()>
        Public Function ReplaceAll(str As String, charsToReplace As Char(), replaceWith As String) As String
            Dim result As String = str
            ' Characters are replaced in array order, so text added by an earlier replacement can
            ' be replaced again. Example: chars {"a"c, "b"c} with "bb" turn "a" into "bbbb".
            For Each charToReplace In charsToReplace
                result = result.Replace(charToReplace, replaceWith)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Remove all characters that are not in the ranges {0-9, A-Z, a-z} and are not an underscore. Spaces are removed, too.
        ''' </summary>
        <Extension()>
        Public Function RemoveSpecialCharactersAndSpaces(str As String) As String
            ' Only ASCII letters, digits and "_" are kept, so accented letters are dropped.
            ' Example: "Größe_1 a" gives "Gre_1a". The output is never longer than str.
            Dim sb As New StringBuilder(str.Length + 20)
            For Each c As Char In str
                If Not ((c < "0"c OrElse c > "9"c) AndAlso (c < "A"c OrElse c > "Z"c) AndAlso (c < "a"c OrElse c > "z"c)) OrElse c = "_"c Then
                    sb.Append(c)
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Check if the string is one of those listed.</summary>
        <Extension()>
        Public Function IsIn(source As String, values As String(), Optional CaseSensitive As Boolean = True) As Boolean
            Dim item As String
            For Each item In values
                ' Comparison uses the current culture. A Nothing source matches a Nothing item.
                If String.Equals(source, item, IIf(CaseSensitive, StringComparison.CurrentCulture, StringComparison.CurrentCultureIgnoreCase)) Then
                    Return True
                End If
            Next item
            Return False
        End Function

        ''' <summary> Transform a CamelCase name into a fields names with spaces. For examples
        ''' "FirstName" becomes "First Name" and "FileID" becomes "File ID". </summary>
        <Extension()>
        Public Function ToCapitalizedFieldName(name As String) As String
            Dim sb As New StringBuilder()
            For i As Integer = 0 To name.Length - 1
                ' A space goes in only where a lower-case letter is followed by an upper-case
                ' letter or digit. Examples: "FileID" gives "File ID", "Item2" gives "Item 2", and
                ' "ABCDef" stays unchanged.
                If i > 0 AndAlso
                  (Char.IsUpper(name(i)) Or Char.IsNumber(name(i))) AndAlso
                  Char.IsLower(name(i - 1)) Then

                    sb.Append(" ")
                    sb.Append(name(i))
                Else
                    sb.Append(name(i))
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Unescape CSharp Literal like &apos;<c>"C:\\temp\\MyProgram.exe.config"</c>&apos;.
        ''' </summary>
        ''' <param name="text">String to unescape</param>
        ''' <returns>Unescaped String</returns>
        <Extension()>
        Public Function UnescapeCS(text As String) As String
            Return Utilities.StringFromCSharp.StringFromCSharpLiteral(text)
        End Function

        ''' <summary>
        ''' Truncate the string for display purposes (for example to show on a form). If the string has whitespaces it tries to preserve whole words. Newlines are converted to spaces.
        ''' </summary>
        <Extension()>
        Public Function TruncateForDisplay(text As String, maxlength As Integer, Optional addEllipsis As Boolean = True) As String
            Return Utilities.StringHelpers.TruncateForDisplay(text, maxlength, addEllipsis)
        End Function

        ''' <summary>
        ''' Same result as TruncateForDisplay.
        ''' </summary>
        <Extension()>
        Public Function LimitForDisplay(text As String, maxlength As Integer, Optional addEllipsis As Boolean = True) As String
            Return Utilities.StringHelpers.TruncateForDisplay(text, maxlength, addEllipsis)
        End Function

        ''' <summary>
        ''' Convert a SecureString to a String. WARNING "Secure" is lost.
        ''' </summary>
        ''' <param name="secureStr">SecureString to convert to String</param>
        ''' <returns>Converted String</returns>
        <Extension()>
        Public Function ToPlainString(secureStr As SecureString) As String
            ' The secret becomes an ordinary managed string and stays in memory until collected.
            Dim nc As New System.Net.NetworkCredential(String.Empty, secureStr)
            Return nc.Password
        End Function

        ''' <summary>
        ''' Convert a String to a SecureString. WARNING "Secure" is lost.
        ''' </summary>
        ''' <param name="plainStr">Plain String to convert to SecureString</param>
        ''' <returns>Converted SecureString</returns>
        <Extension()>
        Public Function ToSecureString(plainStr As String) As SecureString
            ' The caller owns the returned SecureString and should dispose it. plainStr must not
            ' be Nothing.
            Dim secureStr = New SecureString()
            secureStr.Clear()
            For Each c As Char In plainStr.ToCharArray()
                secureStr.AppendChar(c)
            Next
            Return secureStr
        End Function

    End Module
End Namespace
