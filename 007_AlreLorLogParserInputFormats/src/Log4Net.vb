' Reads text log files line by line through MultiFileReader and turns each line that matches a
' regex from an XML config into a record whose fields the host reads by index. OpenInput loads the
' config and opens the reader. The host then calls ReadRecord and GetValue for each record and
' CloseInput at the end. GetFieldCount, GetFieldName and GetFieldType read the field list that
' LoadConfig builds, so they need OpenInput first. ParseLine reads ahead past continuation lines
' and keeps the next matching line in _currLine for the following ReadRecord.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports AlreLor.LogParser.InputFormats.Helpers
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Log Parser V2.2 input plugin to read common log files.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class Log4Net
    Implements ILogParserInputContext
#Region "IInputContext implementation"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' A bare file name with no backslash is resolved by LoadConfig against the folder of the
    ''' executing assembly.
    ''' </summary>
    Public Property ConfigFile As String
        Set(ByVal Value As String)
            _fileName = Value
        End Set
        Get
            Return _fileName
        End Get
    End Property

    ''' <summary>
    ''' When true, a group value that fails to parse is stored as Nothing instead of raising
    ''' InvalidDataException in ParseLine.
    ''' </summary>
    Public Property ReplaceInvalidFieldsWithNull As Boolean
        Set(ByVal Value As Boolean)
            _replaceInvalidFieldsWithNull = Value
        End Set
        Get
            Return _replaceInvalidFieldsWithNull
        End Get
    End Property

	''' <summary>
	''' Passed to the MultiFileReader constructor in OpenInput, so it takes effect only when the
	''' input is opened.
	''' </summary>
	Public Property TextLinesToSkip As Integer
		Get
			Return _TextLinesToSkip
		End Get
		Set(value As Integer)
			_TextLinesToSkip = value
		End Set
	End Property

    ''' <summary>
    ''' Read by LoadConfig, so it must be set before OpenInput. When true, Full Message and
    ''' Exception fields are appended after the pattern fields and ParseLine fills them from
    ''' continuation lines.
    ''' </summary>
    Public Property IncludeFullMessageAndExceptionForLog4net As Boolean
        Get
            Return _IncludeFullMessageAndExceptionForlog4net
        End Get
        Set(value As Boolean)
            _IncludeFullMessageAndExceptionForlog4net = value
        End Set
    End Property

    ''' <summary>
    ''' Also read by LoadConfig, so it must be set before OpenInput. It adds a FullRecord field
    ''' holding the matching line plus all its continuation lines.
    ''' </summary>
    Public Property IncludeFullRecord As Boolean
        Get
            Return _IncludeFullRecord
        End Get
        Set(value As Boolean)
            _IncludeFullRecord = value
        End Set
    End Property

    <System.ComponentModel.Description("Code page of the log files. Default is UTF-8.")>
    Public Property CodePage As Integer
        Get
            Return _CodePage
        End Get
        Set(value As Integer)
            _CodePage = value
        End Set
    End Property

    <System.ComponentModel.Description("Recursion level (max subdirectory recursion level). 0 disables subdirectory recursion; -1 enables unlimited recursion."), System.ComponentModel.DefaultValue(0)>
    Public Property Recurse As Integer = 0

    <System.ComponentModel.Description("Ignore errors (set error fields to NULL). Set to TRUE when debugging RegEx configuration.")>
    Public Property IgnoreErrors As Boolean = False

    ''' <summary>
    ''' Resets the counters and drops any read-ahead line so that a reopened instance starts fresh.
    ''' It then rebuilds the field list and opens the reader on the from argument. Any failure is
    ''' shown in a message box and rethrown.
    ''' </summary>
    Public Sub OpenInput(ByVal from As String) _
            Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.OpenInput
        Try
            _CurrentRecordNumber = 0
            m_numInvalidRecords = 0
            _currLine = Nothing

            LoadConfig(_fileName)

            If (_fields Is Nothing) Then
                Dim ex As New Exception("No configuration file specified.")
                Throw ex
            End If

            _reader = New MultiFileReader(from, TextLinesToSkip, CodePage, Recurse, False)
        Catch ex As Exception
            MessageBox.Show($"OpenInput error: {ex.Message}", "Regular Expression Input Format Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw ex
        End Try

        End Sub

    Public Function GetFieldCount() As Integer _
            Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.GetFieldCount
        Return _fields.Count
    End Function

    Public Function GetFieldName(ByVal index As Integer) As String _
            Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.GetFieldName
        Return _fields.Item(index).Name
    End Function

    Public Function GetFieldType(ByVal index As Integer) As Integer _
           Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.GetFieldType
        Return _fields.Item(index).TypeNumber
    End Function

    ''' <summary>
    ''' A line left in _currLine is the read-ahead from the previous ParseLine, so a new line is
    ''' fetched only when none is pending. Nothing from the reader means end of input and yields
    ''' False.
    ''' </summary>
    Public Function ReadRecord() As Boolean _
           Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.ReadRecord
        Try
            If _currLine Is Nothing Then _currLine = _reader.GetNextLine()

            If _currLine Is Nothing Then Return False
            Return ParseLine()
        Catch ex As Exception
            ' With IgnoreErrors true, the exception is swallowed and the function falls through to
            ' its default result False, which ends reading.
            If Not IgnoreErrors Then
                MessageBox.Show($"Record read error in line {_reader.CurrentLineNum} of file {_reader.CurrentFilename}: {ex.Message}", "Regular Expression Input Format Error", MessageBoxButtons.OK,
                      MessageBoxIcon.Error)
                Throw
            End If

        End Try
    End Function

    Public Function GetValue(index As Integer) As Object Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.GetValue
        ' Field 0 holds the file name taken from the reader when ParseLine started the record.
        Return _fields.Item(index).Value
    End Function

    ''' <summary>
    ''' The abort flag is not consulted; the reader is closed either way.
    ''' </summary>
    Public Sub CloseInput(ByVal abort As Boolean) _
            Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.CloseInput
        _reader.Close()
    End Sub

#End Region

#Region "private stuff"

    ''' <summary>
    ''' Holds the schema and the current record's values. Indexes 0 to 2 are file name, row and
    ''' record number, followed by one field per config field and then the optional full-message,
    ''' exception and full-record fields.
    ''' </summary>
    Private _fields As List(Of Field)
    Private _lineRegex As Regex
    Private _reader As MultiFileReader
    ''' <summary>
    ''' The first line of the next record, or Nothing when ReadRecord must fetch a new line.
    ''' </summary>
    Private _currLine As String = Nothing
    Private _CurrentRecordNumber As Integer = 0
    Private m_numInvalidRecords As Integer = 0
    ''' <summary>
    ''' A value of -1 allows any number of non-matching lines; any other value is how many ParseLine
    ''' tolerates before throwing.
    ''' </summary>
    Private _numInvalidRecordsToAllow As Integer = -1
    Private _replaceInvalidFieldsWithNull As Boolean = False
    Private _TextLinesToSkip As Integer = 0
	Private _IncludeFullMessageAndExceptionForlog4net As Boolean = False
	Private _IncludeFullRecord As Boolean = False
    Private _fileName As String = "log4netconfig.xml"
    ''' <summary>
    ''' These indexes stay 0 while their option is off, which never matches in ParseLine because
    ''' pattern fields start at index 3.
    ''' </summary>
    Private _fullMessageFieldIndex As Integer = 0
    Private _exceptionFieldIndex As Integer = 0
    Private _fullRecordFieldIndex As Integer = 0
    Private _CodePage As Integer = System.Text.Encoding.UTF8.CodePage

    ''' <summary>
    ''' Fills the field list from the line in _currLine and returns True, or returns False when no
    ''' line is pending. Fields from index 3 on are reset to Nothing first, so no value carries over
    ''' from the previous record.
    ''' </summary>
    Private Function ParseLine() As Boolean
        _CurrentRecordNumber += 1
        _fields.Item(0).Value = _reader.CurrentFilename
        _fields.Item(1).Value = _reader.CurrentLineNum
        _fields.Item(2).Value = _CurrentRecordNumber
        For i As Integer = 3 To _fields.Count - 1
            _fields.Item(i).Value = Nothing
        Next
        If _currLine IsNot Nothing Then
            Dim match As Match = _lineRegex.Match(_currLine)
            If match.Success Then
                Dim groupNum As Integer = 1
                Dim fieldNum As Integer = 3
                Dim myvalue As Object = Nothing
                Dim str As String = Nothing

                ' Maps group 1 to field 3, group 2 to field 4 and so on, stepping over the
                ' optional fields without consuming a group. Example: three config fields at
                ' indexes 3 to 5 and a three-group regex stop the loop with groupNum 4 and
                ' fieldNum 6.
                Do While (groupNum < match.Groups.Count AndAlso fieldNum < _fields.Count)

                    If (
                                      fieldNum = _exceptionFieldIndex OrElse
                                      fieldNum = _fullMessageFieldIndex OrElse
                                      fieldNum = _fullRecordFieldIndex
                                      ) Then
                        ' Skip exception field.  We will fill this later
                        fieldNum = fieldNum + 1
                    Else
                        myvalue = Nothing
                        str = Nothing
                        Try
                            ' A group that did not take part in the match leaves the field as
                            ' Nothing.
                            If match.Groups.Item(groupNum).Success Then
                                str = match.Groups.Item(groupNum).Value
                                Select Case _fields.Item(fieldNum).Type
                                    Case FieldType.Integer
                                        myvalue = Integer.Parse(str)
                                    Case FieldType.Real
                                        myvalue = Double.Parse(str)
                                    Case FieldType.String
                                        myvalue = str

                                    Case FieldType.Timestamp
                                        If Not String.IsNullOrEmpty(_fields.Item(fieldNum).Format) Then
                                            ' Passing Nothing as the provider makes ParseExact use
                                            ' the current culture.
                                            myvalue = Date.ParseExact(str, _fields.Item(fieldNum).Format, Nothing)
                                        Else
                                            ' TryParse does not throw. When it fails, the ByRef
                                            ' copy-back leaves myvalue holding the default Date
                                            ' value.
                                            Date.TryParse(str, myvalue)
                                        End If

                                End Select

                            End If
                        Catch e As Exception
                            ' Either flag lets the field fall back to Nothing, because myvalue was
                            ' reset before the Try.
                            If Not _replaceInvalidFieldsWithNull AndAlso Not IgnoreErrors Then
                                Throw New InvalidDataException(String.Format("Error parsing field." & vbLf & "{0}" & vbLf & "Value: '{1}'", _fields.Item(fieldNum), str), e)
                            End If
                        End Try

                        _fields.Item(fieldNum).Value = myvalue

                        groupNum = groupNum + 1
                        fieldNum = fieldNum + 1
                    End If

                Loop

                Dim strFullMessage As New StringBuilder
                Dim strException As New StringBuilder
                Dim strFullRecord As New StringBuilder

                ' Seeds the full message with the value of the field before fieldNum. In the
                ' example above, fieldNum 6 makes this field 5, the last group's text.
                strFullMessage.Append(_fields.Item(fieldNum - 1).Value)
                strFullRecord.Append(_currLine)
                ' Read-ahead starts here. Every following line that fails the regex belongs to
                ' this record and is consumed, even when both options are off and the lines are
                ' discarded.
                _currLine = _reader.GetNextLine()

                Dim ExceptionFound As Boolean = False

                Do While _currLine IsNot Nothing
                    ' A matching line starts the next record and stays in _currLine for the next
                    ' ReadRecord.
                    If _lineRegex.IsMatch(_currLine) Then Exit Do

                    If _IncludeFullMessageAndExceptionForlog4net Then
                        ' This is a case-sensitive substring test. From the first hit on, that
                        ' line and every later continuation line go into the exception text.
                        If _currLine.IndexOf("Exception") >= 0 Then ExceptionFound = True
                        If ExceptionFound Then
                            strException.Append(_currLine)
                            strException.Append(vbNewLine)
                        End If
                        strFullMessage.Append(vbNewLine)
                        strFullMessage.Append(_currLine)
                    End If

                    If _IncludeFullRecord Then
                        strFullRecord.Append(vbNewLine)
                        strFullRecord.Append(_currLine)
                    End If

                    _currLine = _reader.GetNextLine()
                Loop

                If _IncludeFullMessageAndExceptionForlog4net Then
                    _fields.Item(_fullMessageFieldIndex).Value = strFullMessage.ToString

                    If ExceptionFound Then
                        ' Trim removes the newline appended after the last exception line.
                        _fields.Item(_exceptionFieldIndex).Value = strException.ToString.Trim
                    Else
                        _fields.Item(_exceptionFieldIndex).Value = Nothing
                    End If
                End If

                If _IncludeFullRecord Then
                    _fields.Item(_fullRecordFieldIndex).Value = strFullRecord.ToString
                End If

            Else
                ' A non-matching line still yields a record, with only fields 0 to 2 set. It is
                ' counted against the limit when one is configured.
                _currLine = Nothing ' forces another line read
                If _numInvalidRecordsToAllow <> -1 AndAlso
                     Interlocked.Increment(m_numInvalidRecords) > _numInvalidRecordsToAllow Then
                    Throw New InvalidDataException($"At least {m_numInvalidRecords} lines did not match regex.{vbLf}Regex: {_lineRegex}{vbLf}File: {_reader.CurrentFilename}{vbTab}Line #:{_reader.CurrentLineNum}{vbLf}Line: '{_currLine}'")
                End If
            End If
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Deserializes a RegexConfig from the XML file and rebuilds the regex and the field list. The
    ''' optional fields are added only if their flags are already set at this point.
    ''' </summary>
    Private Sub LoadConfig(configFile As String)
        ' Example: log4netconfig.xml becomes that name inside the executing assembly's folder,
        ' while any value containing a backslash is used as given.
        If configFile.IndexOf("\") < 0 Then
            Dim home As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location).TrimEnd("\"c)
            configFile = home + "\" & configFile
        End If

        Dim ser As XmlSerializer = New XmlSerializer(GetType(RegexConfig))
        Dim reader As FileStream = New FileStream(configFile, FileMode.Open, FileAccess.Read)
        Dim config As RegexConfig = Nothing
        Try
            Dim xmlReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(reader)

            config = ser.Deserialize(xmlReader)
        Finally
            ' The stream is closed even if deserialization throws.
            reader.Close()
        End Try

        ' With Singleline, a dot in the configured pattern also matches newline characters.
        _lineRegex = New Regex(config.regex, RegexOptions.Compiled Or RegexOptions.Singleline)

        ' now create fields

        _fields = New List(Of Field)(config.fields.field.Count + 2)
        Dim fld As Field

        ' These three fields must keep this order. ParseLine writes indexes 0 to 2, and pattern
        ' fields start at 3.
        fld = New Field("Filename", FieldType.String, Nothing)
        _fields.Add(fld)
        Dim rowNumberField As Field = New Field("RowNumber", FieldType.Integer, Nothing)
        _fields.Add(rowNumberField)
        Dim recordNumberField As Field = New Field("RecordNumber", FieldType.Integer, Nothing)
        _fields.Add(recordNumberField)

        For Each xmlField As configFieldsField In config.fields.field
            _fields.Add(New Field(xmlField.name.ToString, xmlField.type, xmlField.format))
        Next

        If _IncludeFullMessageAndExceptionForlog4net Then
            Dim _fullMessageField As New Field("Full Message", FieldType.String, Nothing)
            ' This empty value does not last, because ParseLine clears every field from index 3 on
            ' before filling a record.
            _fullMessageField.Value = ""
            _fields.Add(_fullMessageField)
            _fullMessageFieldIndex = _fields.Count - 1

            Dim _exceptionField As New Field("Exception", FieldType.String, Nothing)
            _exceptionField.Value = ""
            _fields.Add(_exceptionField)
            _exceptionFieldIndex = _fields.Count - 1
        End If

        If _IncludeFullRecord Then
            Dim _fullrecordField As New Field("FullRecord", FieldType.String, Nothing)
            _fullrecordField.Value = ""
            _fields.Add(_fullrecordField)
            _fullRecordFieldIndex = _fields.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' The type code reported to the host for this input format.
    ''' </summary>
    Public Function GetInputTypeCode() As String Implements ILogParserInputContext.GetInputTypeCode
        Return "log4netdeprecated"
    End Function

#End Region

End Class
