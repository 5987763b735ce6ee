' Two input formats that turn text files into records with a regular expression read from an XML
' config file. RegexInputFormat matches each line and fills fields from named groups, while
' TextFileFullInput matches the whole text of each file and fills fields from groups by position.
' In both, OpenInput loads the config into the regex and a Field list headed by placeholder
' fields, then opens a MultiFileReader. ReadRecord parses the next line or file into the Field
' values, and GetValue returns those values, taking the filename and, for lines, the line number
' from the reader. OpenInput must run before the other methods, since _fields and _reader are only
' set there.
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class RegexInputFormat
  Implements ILogParserInputContext
  Public Function GetInputTypeCode() As String Implements ILogParserInputContext.GetInputTypeCode
    Return "Regex"
  End Function


  ''' <summary>
  ''' One Field per output column: indices 0 to 2 are the Filename, RowNumber and RecordNumber
  ''' placeholders, followed by one Field per config field in config order. Their Value members hold
  ''' the current record.
  ''' </summary>
  Private _fields As List(Of Field)
  Private _lineRegex As Regex
  Private _reader As Helpers.MultiFileReader

  ''' <summary>
  ''' Counts the non-matching lines since OpenInput; ParseLine compares it against
  ''' _numInvalidRecordsToAllow.
  ''' </summary>
  Private m_numInvalidRecords As Integer = 0
  ''' <summary>
  ''' With 0, the first non-matching line throws; with -1, the limit is turned off.
  ''' </summary>
  Private _numInvalidRecordsToAllow As Integer = 0
  Private _replaceInvalidFieldsWithNull As Boolean = False
  Property ConfigFile() As String
    Get
      Return _fileName
    End Get
    Set(ByVal value As String)
      _fileName = value
    End Set
  End Property

  Property NumberOfInvalidRecordsToAllow() As Integer
    Get
      Return _numInvalidRecordsToAllow
    End Get
    Set(ByVal value As Integer)
      _numInvalidRecordsToAllow = value
    End Set
  End Property

  Property ReplaceInvalidFieldsWithNull() As Boolean
    Get
      Return _replaceInvalidFieldsWithNull
    End Get
    Set(ByVal value As Boolean)
      _replaceInvalidFieldsWithNull = value
    End Set
  End Property

  ''' <summary>
  ''' TextLinesToSkip, CodePage and Recurse are passed to the MultiFileReader only in OpenInput, so
  ''' a change takes effect at the next OpenInput.
  ''' </summary>
  Property TextLinesToSkip As Integer = 0

  Private _CurrentRecordNumber As Integer = 0

  ''' <summary>
  ''' LoadConfig resolves a name that has no backslash against the folder of the executing assembly.
  ''' </summary>
  Private _fileName As String = "regexconfig.xml"
  <System.ComponentModel.Description("Code page of the log files. Default is UTF-8.")>
  Public Property CodePage As Integer = System.Text.Encoding.UTF8.CodePage

  <System.ComponentModel.Description("Recursion level (max subdirectory recursion level). 0 disables subdirectory recursion; -1 enables unlimited recursion.")>
  <System.ComponentModel.DefaultValue(0)>
  Public Property Recurse As Integer = 0

  <System.ComponentModel.Description("Ignore errors (set error fields to NULL). Set to TRUE when debugging RegEx configuration.")>
  Public Property IgnoreErrors As Boolean = False

  ''' <summary>
  ''' Resets the counters, rebuilds _fields and the regex from the config, then opens the files
  ''' named by from. Any failure is shown in a message box and then thrown again, so the read
  ''' methods depend on this call succeeding.
  ''' </summary>
  Public Sub OpenInput(ByVal from As String) Implements ILogParserInputContext.OpenInput
    Try
      _CurrentRecordNumber = 0
      m_numInvalidRecords = 0
      LoadConfig(_fileName)
      If (_fields Is Nothing) Then
        Throw New Exception("No config file specified.")
      End If
      _reader = New Helpers.MultiFileReader(from, Me.TextLinesToSkip, Me.CodePage, Me.Recurse, False)
    Catch ex As Exception
      MessageBox.Show(String.Format("OpenInput error: {0}", ex.Message), "Regular Expression Input Format Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Throw ex
    End Try
  End Sub

  Public Function GetFieldCount() As Integer Implements ILogParserInputContext.GetFieldCount
    Return _fields.Count
  End Function

  Public Function GetFieldName(ByVal index As Integer) As String Implements ILogParserInputContext.GetFieldName
    Return _fields(index).Name
  End Function


  Public Function GetFieldType(ByVal index As Integer) As Integer Implements ILogParserInputContext.GetFieldType

    Return _fields(index).TypeNumber

  End Function

  ''' <summary>
  ''' GetNextLine returns Nothing at the end of input, and ParseLine turns that into False. When
  ''' IgnoreErrors is set, an exception is swallowed and the function falls through and returns
  ''' False, which ends the input instead of skipping the line.
  ''' </summary>
  Public Function ReadRecord() As Boolean Implements ILogParserInputContext.ReadRecord
    Try
      Return ParseLine(_reader.GetNextLine())
    Catch ex As Exception
      If Not IgnoreErrors Then
        MessageBox.Show(String.Format("Record read error in line {0} of file {1}: {2}", _reader.CurrentLineNum, _reader.CurrentFilename, ex.Message), "Regular Expression Input Format Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Throw
      End If
    End Try
  End Function

  ''' <summary>
  ''' The filename and line number come straight from the reader, not from the placeholder Field
  ''' objects; index 2 and above come from the values ParseLine stored.
  ''' </summary>
  Public Function GetValue(ByVal index As Integer) As Object Implements ILogParserInputContext.GetValue
    Select Case index
      Case 0
        Return _reader.CurrentFilename
      Case 1
        Return _reader.CurrentLineNum
    End Select

    Return _fields(index).Value
  End Function

  Public Sub CloseInput(ByVal abort As Boolean) Implements ILogParserInputContext.CloseInput
    _reader.Close()
  End Sub

  Private Function ParseLine(ByVal currLine As String) As Boolean
    ' The record number counts every line read, including lines that do not match. The configured
    ' fields are cleared first so that no value carries over from the previous line.
    _CurrentRecordNumber += 1
    _fields(1).Value = _reader.CurrentLineNum
    _fields(2).Value = _CurrentRecordNumber
    For index As Integer = 3 To _fields.Count - 1
      _fields(index).Value = Nothing
    Next
    ' Any line that is not Nothing returns True, so a non-matching line still becomes a record
    ' with only the leading fields set, unless the invalid-line limit is exceeded.
    If (currLine IsNot Nothing) Then
      Dim lineMatch As Match = _lineRegex.Match(currLine)
      If (lineMatch.Success) Then

        Dim fieldValue As Object
        Dim valueString As String
        Dim groupIndex As Integer = 3 ' Skip filename, line number and record number
        While (groupIndex < _fields.Count)
          fieldValue = Nothing
          valueString = Nothing
          Try
            ' Groups are looked up by the config field's name, so the regex needs named groups; a
            ' name with no such group gives an unsuccessful group, and the field stays Nothing.
            ' Example: fields date and msg sit at indices 3 and 4 and read Groups("date") and
            ' Groups("msg").
            Dim g As Group = lineMatch.Groups(_fields.Item(groupIndex).Name)
            If (g.Success) Then
              valueString = g.Value
              Select Case _fields.Item(groupIndex).Type
                Case FieldType.Integer
                  fieldValue = Integer.Parse(valueString)
                Case FieldType.Real
                  fieldValue = Double.Parse(valueString)
                Case FieldType.String
                  fieldValue = valueString
                Case FieldType.Timestamp
                  ' With a Format, the text must match that format exactly and is parsed with the
                  ' current culture. Without one, TryParse does not throw, and when it fails its
                  ' DateTime.MinValue result is copied back into fieldValue.
                  If (Not String.IsNullOrEmpty(_fields(groupIndex).Format)) Then
                    fieldValue = DateTime.ParseExact(valueString, _fields(groupIndex).Format, Nothing)
                  Else
                    DateTime.TryParse(valueString, fieldValue)
                  End If
              End Select
            End If
          Catch ex As Exception
            ' With ReplaceInvalidFieldsWithNull or IgnoreErrors set, a failed conversion leaves
            ' this field Nothing and the line is still returned as a record.
            If (Not _replaceInvalidFieldsWithNull AndAlso Not IgnoreErrors) Then
              Throw New IO.InvalidDataException(String.Format("Error parsing field." & vbLf & "{0}" & vbLf & "Value: '{1}'", _fields.Item(groupIndex), valueString), ex)
            End If
          End Try
          _fields(groupIndex).Value = fieldValue

          groupIndex += 1
        End While
      Else
        ' Record in line does not match regex expression.
        If (_numInvalidRecordsToAllow <> -1) Then
          ' Example: with NumberOfInvalidRecordsToAllow set to 2, the third non-matching line
          ' raises the count to 3, which exceeds 2 and throws.
          If (System.Threading.Interlocked.Increment(m_numInvalidRecords) > _numInvalidRecordsToAllow) Then
            Throw New IO.InvalidDataException(String.Format("At least {0} lines did not match regex." & vbLf & "Regex: {1}" & vbLf & "File: {2}" & vbTab & "Line #:{3}" & vbLf & "Line: '{4}'", m_numInvalidRecords, _lineRegex, _reader.CurrentFilename, _reader.CurrentLineNum, currLine))
          End If
        End If
      End If
      Return True
    End If
    Return False
  End Function

  Private Sub LoadConfig(ByVal configPath As String)
    ' Example: regexconfig.xml has no backslash, so it becomes the assembly folder, a backslash
    ' and regexconfig.xml; any path that contains a backslash is used unchanged.
    If (configPath.IndexOf("\") < 0) Then
      Dim folder As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location).TrimEnd("\"c)
      configPath = folder + "\" + configPath
    End If
    Dim serializer As New XmlSerializer(GetType(RegexConfig))
    Dim config As RegexConfig = Nothing
    Using configStream As FileStream = New FileStream(configPath, FileMode.Open, FileAccess.Read)
      Dim configReader As XmlReader = System.Xml.XmlReader.Create(configStream)
      config = CType(serializer.Deserialize(configReader), RegexConfig)
    End Using
    ' Singleline lets the dot also match newline characters.
    _lineRegex = New Regex(config.regex, RegexOptions.Singleline Or RegexOptions.Compiled)
    _fields = New List(Of Field)(config.fields.field.Count + 2)

    ' The three placeholders reserve indices 0 to 2, so config fields start at index 3, which
    ' ParseLine and GetValue rely on.
    Dim placefieldName As New Field("Filename", FieldType.String, Nothing)
    placefieldName.Value = "This Field object is a placeholder and should not be accessed by the code [See GetValue()]."
    _fields.Add(placefieldName)
    Dim placefieldRow As New Field("RowNumber", FieldType.Integer, Nothing)
    placefieldName.Value = "This Field object is a placeholder and should not be accessed by the code [See GetValue()]."
    _fields.Add(placefieldRow)
    Dim placefieldRecord As New Field("RecordNumber", FieldType.Integer, Nothing)
    placefieldName.Value = "This Field object is a placeholder and should not be accessed by the code [See GetValue()]."
    _fields.Add(placefieldRecord)
    ' Each Field takes the config field's type and format, which ParseLine uses to convert the
    ' captured text.
    For Each configField As configFieldsField In config.fields.field
      _fields.Add(New Field(configField.name.ToString(), configField.type, configField.format))
    Next
  End Sub

End Class

''' <summary>
''' Reads each whole file as one record: the config regex is matched against the full file text, and
''' the captured groups fill the fields in order.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class TextFileFullInput
  Implements ILogParserInputContext
  Public Function GetInputTypeCode() As String Implements ILogParserInputContext.GetInputTypeCode
    Return "TextFileFull"
  End Function


  ''' <summary>
  ''' Indices 0 and 1 are the Filename and RecordNumber placeholders, followed by the config fields,
  ''' then FullRecord when IncludeFullRecord was set at load time.
  ''' </summary>
  Private _fields As List(Of Field)
  Private _lineRegex As Regex
  Private _reader As Helpers.MultiFileReader

  Property ConfigFile() As String
    Get
      Return _fileName
    End Get
    Set(ByVal value As String)
      _fileName = value
    End Set
  End Property

  Private _currTextContent As String = Nothing
  Private _CurrentRecordNumber As Integer = 0
  Private m_numInvalidRecords As Integer = 0

  ''' <summary>
  ''' This field starts at -1 and no property in this class sets it, so ParseTextFile skips the
  ''' limit check, and non-matching files become records.
  ''' </summary>
  Private _numInvalidRecordsToAllow As Integer = -1

  Private _replaceInvalidFieldsWithNull As Boolean = False
  Property ReplaceInvalidFieldsWithNull() As Boolean
    Get
      Return _replaceInvalidFieldsWithNull
    End Get
    Set(ByVal value As Boolean)
      _replaceInvalidFieldsWithNull = value
    End Set
  End Property

  Private _TextLinesToSkip As Integer = 0
  Property TextLinesToSkip As Integer
    Get
      Return _TextLinesToSkip
    End Get
    Set(ByVal value As Integer)
      _TextLinesToSkip = value
    End Set
  End Property

  ''' <summary>
  ''' LoadConfig reads this flag, so it must be set before OpenInput for the FullRecord field to
  ''' exist; ParseTextFile also reads it for each record.
  ''' </summary>
  Private _IncludeFullRecord As Boolean = False
  Property IncludeFullRecord() As Boolean
    Get
      Return _IncludeFullRecord
    End Get
    Set(ByVal value As Boolean)
      _IncludeFullRecord = value
    End Set
  End Property

  Private _fileName As String = "regexfileconfig.xml"

  <System.ComponentModel.Description("Code page of the log files. Default is UTF-8.")>
  Public Property CodePage As Integer = System.Text.Encoding.UTF8.CodePage

  <System.ComponentModel.Description("Recursion level (max subdirectory recursion level). 0 disables subdirectory recursion; -1 enables unlimited recursion.")>
  <System.ComponentModel.DefaultValue(0)>
  Public Property Recurse As Integer = 0

  <System.ComponentModel.Description("Ignore errors (set error fields to NULL). Set to TRUE when debugging RegEx configuration.")>
  Public Property IgnoreErrors As Boolean = False

  ''' <summary>
  ''' Follows the same steps as RegexInputFormat.OpenInput, using this class's LoadConfig and its
  ''' own config file name.
  ''' </summary>
  Public Sub OpenInput(ByVal from As String) Implements ILogParserInputContext.OpenInput
    Try
      _CurrentRecordNumber = 0
      m_numInvalidRecords = 0

      LoadConfig(_fileName)
      If (_fields Is Nothing) Then
        Throw New Exception("No configuration file specified.")
      End If

      _reader = New Helpers.MultiFileReader(from, TextLinesToSkip, Me.CodePage, Me.Recurse, False)
    Catch ex As Exception
      MessageBox.Show(String.Format("OpenInput error: {0}", ex.Message), "Regular Expression Input Format Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Throw ex
    End Try
  End Sub

  Public Function GetFieldCount() As Integer Implements ILogParserInputContext.GetFieldCount
    Return _fields.Count
  End Function

  Public Function GetFieldName(ByVal index As Integer) As String Implements ILogParserInputContext.GetFieldName
    Return _fields(index).Name
  End Function

  Public Function GetFieldType(ByVal index As Integer) As Integer Implements ILogParserInputContext.GetFieldType
    Return _fields(index).TypeNumber
  End Function

  Public Function ReadRecord() As Boolean Implements ILogParserInputContext.ReadRecord
    Try
      ' Nothing here means first call or a previously parsed file, so the next file is
      ' fetched. Nothing from the reader ends the input.
      If (_currTextContent Is Nothing) Then
        ' Reads the next file's full content with the configured code page.
        _currTextContent = _reader.GetNextFileContent(_CodePage)
        If (_currTextContent Is Nothing) Then
          Return False
        End If
      End If
      Return ParseTextFile()
    Catch ex As Exception
      ' As in RegexInputFormat, an exception with IgnoreErrors set falls through and returns
      ' False, which ends the input.
      If Not IgnoreErrors Then
        MessageBox.Show(String.Format("Record read error in line {0} of file {1}: {2}", _reader.CurrentLineNum, _reader.CurrentFilename, ex.Message), "Regular Expression Input Format Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Throw
      End If
    End Try
  End Function

  ''' <summary>
  ''' Only the filename comes from the reader; index 1 is the record number stored by ParseTextFile.
  ''' </summary>
  Public Function GetValue(ByVal index As Integer) As Object Implements ILogParserInputContext.GetValue
    Select Case index
      Case 0
        Return _reader.CurrentFilename
    End Select

    Return _fields(index).Value
  End Function

  Public Sub CloseInput(ByVal abort As Boolean) Implements ILogParserInputContext.CloseInput
    _reader.Close()
  End Sub

  Private Function ParseTextFile() As Boolean
    _CurrentRecordNumber += 1
    _fields(1).Value = _CurrentRecordNumber
    For index As Integer = 2 To _fields.Count - 1
      _fields(index).Value = Nothing
    Next
    If (_currTextContent IsNot Nothing) Then
      Dim textMatch As Match = _lineRegex.Match(_currTextContent)
      If (textMatch.Success) Then

        Dim fieldValue As Object
        Dim valueString As String
        ' Groups are matched by position, not by name: group 1 fills field 2, group 2 fills field
        ' 3, and so on. Example: with 3 groups and 2 config fields there are 4 fields, so the loop
        ' stops after groups 1 and 2 because fieldIndex reaches 4.
        Dim groupIndex As Integer = 1
        Dim fieldIndex As Integer = 2 ' Skip filename and record index
        While (groupIndex < textMatch.Groups.Count AndAlso fieldIndex < _fields.Count)
          ' With IncludeFullRecord, the last field is kept for the file text, so the loop stops
          ' before filling it from a group.
          If (_IncludeFullRecord AndAlso fieldIndex = _fields.Count - 1) Then
            ' If we're including the full record, we reached the last field
            fieldIndex += 1
            Exit While
          End If
          fieldValue = Nothing
          valueString = Nothing
          Try
            If (textMatch.Groups.Item(groupIndex).Success) Then
              valueString = textMatch.Groups.Item(groupIndex).Value
              Select Case _fields.Item(fieldIndex).Type
                Case FieldType.Integer
                  fieldValue = Integer.Parse(valueString)
                Case FieldType.Real
                  fieldValue = Double.Parse(valueString)
                Case FieldType.String
                  fieldValue = valueString
                Case FieldType.Timestamp
                  If (Not String.IsNullOrEmpty(_fields(fieldIndex).Format)) Then
                    fieldValue = DateTime.ParseExact(valueString, _fields(fieldIndex).Format, Nothing)
                  Else
                    DateTime.TryParse(valueString, fieldValue)
                  End If
              End Select
            End If
          Catch ex As Exception
            If (Not _replaceInvalidFieldsWithNull AndAlso Not IgnoreErrors) Then
              Throw New IO.InvalidDataException(String.Format("Error parsing field." & vbLf & "{0}" & vbLf & "Value: '{1}'", _fields.Item(fieldIndex), valueString), ex)
            End If
          End Try
          _fields(fieldIndex).Value = fieldValue

          groupIndex += 1
          fieldIndex += 1
        End While
        If (_IncludeFullRecord) Then
          _fields(_fields.Count - 1).Value = _currTextContent
        End If
        ' This content has been used, so the next call fetches the next file and the current
        ' filename stays with this record.
        _currTextContent = Nothing
      Else
        ' Record in line does not match regex expression.
        _currTextContent = Nothing
        If (_numInvalidRecordsToAllow <> -1) Then
          If (System.Threading.Interlocked.Increment(m_numInvalidRecords) > _numInvalidRecordsToAllow) Then
            Throw New IO.InvalidDataException(String.Format("At least {0} lines did not match regex." & vbLf & "Regex: {1}" & vbLf & "File: {2}" & vbTab & "Line #:{3}" & vbLf & "Line: '{4}'", m_numInvalidRecords, _lineRegex, _reader.CurrentFilename, _reader.CurrentLineNum, _currTextContent))
          End If
        End If
      End If
      Return True
    End If
    Return False
  End Function

  Private Sub LoadConfig(ByVal configPath As String)
    If (configPath.IndexOf("\") < 0) Then
      Dim folder As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location).TrimEnd("\"c)
      configPath = folder + "\" + configPath
    End If
    Dim serializer As New XmlSerializer(GetType(RegexConfig))
    Dim config As RegexConfig = Nothing
    Using configStream As FileStream = New FileStream(configPath, FileMode.Open, FileAccess.Read)
      Dim configReader As XmlReader = System.Xml.XmlReader.Create(configStream)
      config = CType(serializer.Deserialize(configReader), RegexConfig)
    End Using
    ' Multiline makes ^ and $ match at each line break inside the file text, while the dot still
    ' stops at newlines.
    _lineRegex = New Regex(config.regex, RegexOptions.Compiled Or RegexOptions.Multiline)
    _fields = New List(Of Field)(config.fields.field.Count + 2)

    ' With two placeholders, config fields start at index 2, as ParseTextFile expects.
    Dim placefieldName As New Field("Filename", FieldType.String, Nothing)
    placefieldName.Value = "This Field object is a placeholder and should not be accessed by the code [See GetValue()]."
    _fields.Add(placefieldName)
    Dim placefieldRecord As New Field("RecordNumber", FieldType.Integer, Nothing)
    placefieldName.Value = "This Field object is a placeholder and should not be accessed by the code [See GetValue()]."
    _fields.Add(placefieldRecord)

    For Each configField As configFieldsField In config.fields.field
      _fields.Add(New Field(configField.name.ToString(), configField.type, configField.format))
    Next

    ' Added last so that ParseTextFile finds it at _fields.Count - 1.
    If (_IncludeFullRecord) Then
      Dim fieldFullRecord As New Field("FullRecord", FieldType.String, Nothing)
      fieldFullRecord.Value = ""
      _fields.Add(fieldFullRecord)
    End If

  End Sub

End Class
