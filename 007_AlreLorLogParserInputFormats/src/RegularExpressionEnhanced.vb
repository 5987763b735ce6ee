' Option Compare Text makes the = and <> string comparisons in this file case-insensitive. The
' class is a Log Parser input plugin that reads text files through MultiFileReader and turns them
' into records of typed fields. A line regex marks where each record starts, and trailing lines
' can optionally be folded into the same record. Values come from regex groups or matches, either
' on the first line or on the whole record text. The host must call OpenInput first, which builds
' _fields and the reader. It then loops ReadRecord and GetValue for each index, and finishes with
' CloseInput. ReadRecord and ParseLine share the read-ahead line _currLine, so the line that ends
' one record starts the next.
Option Compare Text

Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports AlreLor.InputOutput
Imports AlreLor.LogParser.InputFormats.Helpers
Imports System.ComponentModel
Imports System.Drawing.Design
Imports AlreLor.TextUtils

''' <summary>
''' The input Format logic
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class RegularExpressionEnhanced
    Implements ILogParserInputContext
    ''' <summary>
    ''' This fixed code identifies the input format to the host.
    ''' </summary>
    Public Function GetInputTypeCode() As String Implements ILogParserInputContext.GetInputTypeCode
        Return "RegExEnhanced"
    End Function

    ''' <summary>
    ''' Output columns are ordered as Filename, RowNumber, RecordNumber, then DataFields, then the
    ''' optional MessageText and FullRecord; each Value is overwritten for every record.
    ''' </summary>
    Private _fields As List(Of Field)
    ''' <summary>
    ''' _lineRegex and _regExFullRecord are rebuilt by InitRegex on each OpenInput; _regExFullRecord
    ''' stays Nothing when FullRecordRegExParser is empty, and that switches field extraction from
    ''' the line match to the full record text.
    ''' </summary>
    Private _lineRegex As Regex = Nothing
    Private _regExFullRecord As Regex = Nothing
    Private _reader As MultiFileReader
    ''' <summary>
    ''' This is the read-ahead line; after ParseLine it holds the first line of the next record, so
    ''' ReadRecord uses it instead of reading again, and Nothing means a new line must be fetched.
    ''' </summary>
    Private _currLine As String = Nothing
    Private _CurrentRecordNumber As Integer = 0
    Private m_CultureInfo As CultureInfo
    ''' <summary>
    ''' Unmatched lines and field conversion failures are counted together in m_numInvalidRecords
    ''' and checked against InvalidRecordsToAllow.
    ''' </summary>
    Private m_numInvalidRecords As Integer = 0
    Private _replaceInvalidFieldsWithNull As Boolean = False
    ''' <summary>
    ''' 0 based field collection location of MessageText field
    ''' </summary>
    Private _messageFieldLocation As Integer = -1
    ''' <summary>
    ''' 0 based field collection location of FullRecord field
    ''' </summary>
    Private _fullRecordFieldLocation As Integer = -1

    ''' <summary>
    ''' When this is True, the reader is opened in whole-file mode and ParseLine treats each string
    ''' it gets as one complete record with RowNumber 0.
    ''' </summary>
    Private ReadOnly Property EntireFileIsOneRecord As Boolean
        Get
            If String.IsNullOrWhiteSpace(LineRegularExpression) Then Return True Else Return False
        End Get
    End Property

    <Description("If True, a record may span multiple lines when subsequent lines do not match the Line Regular Expression Pattern (common in log4net/log4j and similar logs).")>
    <Category("1. Regular Expression parsing configuration")>
    Public Property MultilineRecord As Boolean = False
    ''' <summary>
    ''' Any non-empty value makes InitRegex build _regExFullRecord; the line regex then only marks
    ''' record starts.
    ''' </summary>
    <Description("Regular expression used to extract fields from the full record text (instead of only the first matching line). If empty, only the line match is parsed.")>
    <Category("1. Regular Expression parsing configuration")>
    <Editor("AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionStringBuilder, AlreLor.RegExBuilder", GetType(UITypeEditor))>
    Public Property FullRecordRegExParser As String
        Get
            Return FullRecordRegExConfiguration.RegExPattern
        End Get
        Set(value As String)
            FullRecordRegExConfiguration.RegExPattern = value
        End Set
    End Property


    ''' <summary>
    ''' How the fileds values are extracted with the regular expression
    ''' </summary>
    Public Enum FieldDetection As Integer
        ' ReSharper disable once InconsistentNaming
        GroupOrder = 1 ' as they occur in the regex grouping
        ''' <summary>
        ''' A field with no group of its name gets an empty string, which is kept for String fields
        ''' but fails to parse as a number.
        ''' </summary>
        NamedGroups = 2 ' using regex named groups 
        ''' <summary>
        ''' Because GetFieldsValues starts its index at 1, the first data field takes m(1) and the
        ''' first match is skipped.
        ''' </summary>
        MatchesOrder = 3 ' and use the groups as match.group[x] where x = field number 
    End Enum

    <Description("Selects how field values are extracted: GroupOrder = map fields by regex group index; NamedGroups = map fields by named regex groups; MatchesOrder = map fields by match order (no groups required).")>
    <Category("1. Regular Expression parsing configuration")>
    <DefaultValue(FieldDetection.NamedGroups)>
    Public Property RegexFieldsMode As FieldDetection = FieldDetection.NamedGroups

    ''' <summary>
    ''' ReadRecord skips lines starting with this text, and skips the check when it is empty; lines
    ''' inside a multiline record are not filtered.
    ''' </summary>
    <Description("Lines starting with this string are treated as comments and ignored.")>
    <Category("1. Regular Expression parsing configuration")>
    Public Property Comment As String
        Get
            Return TextReaderOptions.StartOfLineComment
        End Get
        Set(ByVal value As String)
            TextReaderOptions.StartOfLineComment = value
        End Set
    End Property

    ''' <summary>
    ''' This is stored in TextReaderOptions, which OpenInput passes to MultiFileReader.
    ''' </summary>
    <Category("3. File options")>
    <Description("Number of initial lines to skip in each file.")>
    <DefaultValue(0)>
    Public Property TextLinesToSkip As Integer
        Get
            Return TextReaderOptions.SkipFirstLines
        End Get
        Set(value As Integer)
            TextReaderOptions.SkipFirstLines = value
        End Set
    End Property

    <Description("Code page of the input files. Default is UTF-8 (65001).")>
    <Category("3. File options")>
    <DefaultValue(65001)>
    Public Property CodePage As Integer
        Get
            Return TextReaderOptions.CodePage
        End Get
        Set(value As Integer)
            TextReaderOptions.CodePage = value
        End Set
    End Property

    ''' <summary>
    ''' This value goes straight to the MultiFileReader constructor in OpenInput.
    ''' </summary>
    <Description("Maximum subdirectory recursion level when enumerating files. 0 disables recursion; -1 enables unlimited recursion.")>
    <Category("3. File options")>
    <DefaultValue(0)>
    Public Property Recurse As Integer = 0
    ''' <summary>
    ''' InitRegex adds FullRecord as the last column, and ParseLine fills it with the record's lines
    ''' joined by CRLF.
    ''' </summary>
    <Description("Adds an output field containing the full text of the record.")>
    <Category("2. Record fields")>
    Public Property IncludeFullRecord As Boolean = False
    ''' <summary>
    ''' The list order sets the field indexes from 3 up; names must be unique, and in NamedGroups
    ''' mode they must equal the regex group names.
    ''' </summary>
    <DisplayName("DataFields")>
    <Description("List of fields to extract from the record using the configured extraction mode.")>
    <Category("2. Record fields")>
    Public Property DataFields As List(Of DataFieldConfiguration)

    ''' <summary>
    ''' MessageText is placed right after the data fields, and ParseLine takes the column before it
    ''' as the message start, so with no DataFields that column is RecordNumber.
    ''' </summary>
    <Description("Adds an output MessageText field containing the last parsed field value plus any appended multi-line content.")>
    <Category("2. Record fields")>
    Public Property IncludeMessage As Boolean = False

    ''' <summary>
    ''' With this set, the invalid counter is bypassed, ReadRecord returns True after an exception,
    ''' and GetValue returns Nothing on failure.
    ''' </summary>
    <Description("If True, parsing errors are ignored and error fields are set to NULL. Useful while tuning the RegEx configuration.")>
    <Category("4. Error handling")>
    Public Property IgnoreErrors As Boolean = False

    ''' <summary>
    ''' For example, a value of 2 tolerates two failures; the third makes the counter 3, which is
    ''' greater than 2, so parsing throws.
    ''' </summary>
    <Description("Number of invalid records allowed before failing. Set to -1 to allow unlimited invalid records.")>
    <DefaultValue(0)>
    <Category("4. Error handling")>
    Public Property InvalidRecordsToAllow As Integer = 0

    <Category("5. Advanced configuration")>
    <Description("Advanced text reader configuration. Usually not required, but can be useful for complex files.")>
    <TypeConverter("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")>
    <DisplayName("Text Reader")>
    Public Property TextReaderOptions As New AdvancedTextReaderOptions()

    ''' <summary>
    ''' The default pattern captures the whole line into TextLine, which matches the single field
    ''' the constructor adds.
    ''' </summary>
    <DisplayName("Line RegEx Advanced Configuration")>
    <Description("Advanced configuration for the line RegEx. Used to detect the start of a record and extract fields from the matching line. If the pattern is empty, the entire file is treated as a single record and FullRecordRegExParser is used to extract fields.")>
    <Category("5. Advanced configuration")>
    Public Property LineRegExConfiguration As New GrokRegExConfiguration With {.RegExPattern = "^(?<TextLine>.*)$"}
    <DisplayName("Full Record RegEx Advanced Configuration")>
    <Description("Advanced configuration for the full-record RegEx. Used when FullRecordRegExParser is provided to extract fields from the entire record text.")>
    <Category("5. Advanced configuration")>
    Public Property FullRecordRegExConfiguration As New GrokRegExConfiguration With {.RegExPattern = ""}

    ''' <summary>
    ''' OpenInput uses CultureInfo.CurrentCulture when this is blank, and also when the name is not
    ''' a valid culture.
    ''' </summary>
    <Description("Culture used to convert numbers and date/time values (for example, en-US). If empty, the current UI culture is used.")>
    <DefaultValue("")>
    <Category("5. Advanced configuration")>
    Public Property Culture As String = ""

    <DisplayName("Line Regular Expression Pattern")>
    <Description("Regular expression used to detect the start of a record and extract fields from the matching line. If empty, the entire file content is treated as a single record and fields are extracted using FullRecordRegExParser (useful for parsing large text blobs, for example Bad.Email.log files).")>
    <Category("1. Regular Expression parsing configuration")>
    <Editor("AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionStringBuilder, AlreLor.RegExBuilder", GetType(UITypeEditor))>
    Public Property LineRegularExpression As String
        Get
            Return LineRegExConfiguration.RegExPattern
        End Get
        Set(value As String)
            LineRegExConfiguration.RegExPattern = value
        End Set
    End Property


    ''' <summary>
    ''' The defaults map every line to one String field, TextLine, through a named group.
    ''' </summary>
    Public Sub New()
        LineRegularExpression = "^(?<TextLine>.*)$"
        DataFields = New List(Of DataFieldConfiguration)()
        DataFields.Add(New DataFieldConfiguration() With {.type = configFieldsFieldType.String, .name = "TextLine"})
    End Sub

    ''' <summary>
    ''' Every call rebuilds the regexes and fields from the current properties and resets the
    ''' counters and the read-ahead line; any failure is wrapped in LogparserCustomPluginException.
    ''' </summary>
    Public Sub OpenInput(from As String) Implements ILogParserInputContext.OpenInput
        Try
            InitRegex()
            m_numInvalidRecords = 0
            _CurrentRecordNumber = 0
            _currLine = Nothing
            m_CultureInfo = CultureInfo.CurrentCulture
            If Not String.IsNullOrWhiteSpace(Culture) Then
                Try
                    m_CultureInfo = CultureInfo.GetCultureInfo(Culture)
                Catch ex As Exception
                    'just do nothing... invalid culture name. 
                End Try
            End If

            If _fields Is Nothing Then
                Throw New Exception("Data fields list is empty.")
            End If


            ' The whole-file flag is passed to the reader, and ParseLine then treats each string
            ' it returns as one record.
            Me._reader = New MultiFileReader(from, Recurse, TextReaderOptions, EntireFileIsOneRecord)

        Catch ex As Exception
            Throw New LogparserCustomPluginException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' _fields exists only after OpenInput, so field metadata can be read only after a successful
    ''' open.
    ''' </summary>
    Public Function GetFieldCount() As Integer Implements ILogParserInputContext.GetFieldCount
        Return _fields.Count
    End Function

    Public Function GetFieldName(index As Integer) As String Implements ILogParserInputContext.GetFieldName
        Return _fields(index).Name

    End Function

    Public Function GetFieldType(index As Integer) As Integer Implements ILogParserInputContext.GetFieldType
        Return _fields(index).TypeNumber
    End Function

    ''' <summary>
    ''' Comment lines are consumed here until a usable line is in _currLine, and False is returned
    ''' at end of input.
    ''' </summary>
    Public Function ReadRecord() As Boolean Implements ILogParserInputContext.ReadRecord
        Try
            Dim isComment As Boolean = False
            Do
                isComment = False
                'get a line... 
                If _currLine Is Nothing Then _currLine = _reader.GetNextLine()
                If _currLine Is Nothing Then
                    Return False
                End If

                ' StartsWith(String) uses a culture-sensitive, case-sensitive comparison, so it is
                ' not affected by Option Compare Text.
                If Comment <> "" AndAlso _currLine.StartsWith(Comment) Then
                    _currLine = Nothing 'read  the next line ... 
                    isComment = True
                End If
            Loop Until isComment = False

            Return ParseLine()
        Catch ex As Exception
            If Not IgnoreErrors Then
                Throw New LogparserCustomPluginException(String.Format("Error reading record {0}: {1}. Line: {2}", _CurrentRecordNumber, ex.Message, _currLine), ex)
            End If
            ' When errors are ignored, the host still gets a record, holding whatever values
            ' ParseLine set before failing.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' If reading a value fails, the fallback depends on the field type: the minimum DateTime, NaN,
    ''' Integer.MinValue, or the error text.
    ''' </summary>
    Public Function GetValue(index As Integer) As Object Implements ILogParserInputContext.GetValue
        Try
            ' Field 0 holds the file name that ParseLine took before reading ahead.
            Return Me._fields(index).Value
        Catch ex As Exception
            If IgnoreErrors Then
                Return Nothing
            End If

            CommonServiceProviders.Logger.Debug($"Error getting value for field index {index}: {ex.Message}", Nothing)

            Select Case GetFieldType(index)
                Case LogParser.INPUT_FORMAT_CONTEXT_FIELD_TYPES.TIMESTAMP
                    Return DateTime.MinValue
                Case LogParser.INPUT_FORMAT_CONTEXT_FIELD_TYPES.REAL
                    Return Double.NaN
                Case LogParser.INPUT_FORMAT_CONTEXT_FIELD_TYPES.INTEGER
                    Return Integer.MinValue
                Case Else
                    Return ex.Message
            End Select

        End Try
    End Function

    ''' <summary>
    ''' The abort flag is not used, and a failed close is wrapped with the current record number and
    ''' line.
    ''' </summary>
    Public Sub CloseInput(abort As Boolean) Implements ILogParserInputContext.CloseInput
        Try
            _reader.Close()
        Catch ex As Exception
            Throw New LogparserCustomPluginException(String.Format("Error closing input at record {0}: {1}. Line: {2}", _CurrentRecordNumber, ex.Message, _currLine), ex)
        End Try

    End Sub

    ''' <summary>
    ''' In line mode, unmatched lines are skipped and counted, and the first matching line starts a
    ''' record. Fields come from that line or, when a full-record regex exists, from the assembled
    ''' text. One line is then read ahead; in multiline mode, lines are appended until the next
    ''' match or end of input.
    ''' </summary>
    Private Function ParseLine() As Boolean
        'reset the value of all the fields ... 
        For i As Integer = 0 To _fields.Count - 1 Step 1
            _fields(i).Value = Nothing
        Next

        Dim fullRecordStringBuilder As StringBuilder = Nothing
        If EntireFileIsOneRecord Then
            _CurrentRecordNumber += 1
            _fields(0).Value = _reader.CurrentFilename
            _fields(1).Value = 0
            _fields(2).Value = _CurrentRecordNumber
            ' The builder is needed only for the FullRecord column, because the full-record regex
            ' here runs directly on _currLine.
            If IncludeFullRecord = True Or _regExFullRecord IsNot Nothing Then fullRecordStringBuilder = New StringBuilder(_currLine)

            If _regExFullRecord IsNot Nothing Then GetFieldsValues(_regExFullRecord.Matches(_currLine))
            ' Clearing this makes the next ReadRecord fetch the next unit from the reader.
            _currLine = Nothing
        Else
            Dim matches As MatchCollection
            Do
                ' Skipping unmatched lines can reach end of input, which ends reading even though
                ' ReadRecord started with a line.
                If _currLine Is Nothing Then Return False 'eof

                matches = _lineRegex.Matches(_currLine)
                If matches.Count = 0 Then
                    ' With InvalidRecordsToAllow set to 0, the first unmatched line raises the
                    ' counter to 1, which is greater than 0, so it throws; a value of -1
                    ' short-circuits, so the counter does not change.
                    If Not IgnoreErrors AndAlso InvalidRecordsToAllow <> -1 AndAlso Interlocked.Increment(m_numInvalidRecords) > InvalidRecordsToAllow Then
                        Throw New InvalidDataException($"At least {m_numInvalidRecords} lines did not match the regular expression.{vbLf}Regex:  {_lineRegex}{vbLf}File: {_reader.CurrentFilename}{vbTab}Line #:{_reader.CurrentLineNum}{vbLf}Line: '{_currLine}'")
                    End If
                    _currLine = _reader.GetNextLine()
                End If
            Loop While matches.Count <= 0


            ' When a full-record regex exists, the line match only detects the record start, and
            ' fields are extracted after the record text is assembled.
            If _regExFullRecord Is Nothing Then
                GetFieldsValues(matches)
            End If

            _CurrentRecordNumber += 1
            ' CurrentLineNum is read before the reader advances, so RowNumber is the line
            ' number of the record's first line, and Filename is its file.
            _fields(0).Value = _reader.CurrentFilename
            _fields(1).Value = _reader.CurrentLineNum
            _fields(2).Value = _CurrentRecordNumber

            Dim msgStringBuilder As StringBuilder = Nothing
            ' The builder is seeded with the first line, and continuation lines are appended after
            ' CRLF.
            If IncludeFullRecord = True Or _regExFullRecord IsNot Nothing Then fullRecordStringBuilder = New StringBuilder(_currLine)

            If Not MultilineRecord Then
                _currLine = _reader.GetNextLine()
                If _regExFullRecord IsNot Nothing Then GetFieldsValues(_regExFullRecord.Matches(fullRecordStringBuilder.ToString()))
            Else
                'multiline record 
                _currLine = _reader.GetNextLine()
                If IncludeMessage Then msgStringBuilder = New StringBuilder()
                ' Lines that do not match the line regex belong to the current record; without
                ' MultilineRecord, the next ParseLine would skip and count them as invalid
                ' instead.
                While _currLine IsNot Nothing AndAlso _lineRegex.IsMatch(_currLine) = False
                    'add currentLine to fullRecordStringBuilder
                    'Append currLine if we are including the full record and/or msg
                    If IncludeFullRecord = True Or _regExFullRecord IsNot Nothing Then
                        fullRecordStringBuilder.Append(vbCrLf)
                        fullRecordStringBuilder.Append(_currLine)
                    End If
                    If IncludeMessage Then
                        msgStringBuilder.Append(vbCrLf)
                        msgStringBuilder.Append(_currLine)
                    End If
                    _currLine = _reader.GetNextLine()
                End While

                ' GetFieldsValues overwrites the data fields but skips the MessageText and
                ' FullRecord positions, so those are set afterwards.
                If _regExFullRecord IsNot Nothing Then GetFieldsValues(_regExFullRecord.Matches(fullRecordStringBuilder.ToString()))

                ' For example, if the last data field is "Started" and the continuation lines are
                ' "a" and "b", MessageText becomes "Started", CRLF, "a", CRLF, "b".
                If IncludeMessage Then _fields(_messageFieldLocation).Value = If(_fields(_messageFieldLocation - 1).Value Is Nothing, "", _fields(_messageFieldLocation - 1).Value) & msgStringBuilder.ToString()
            End If
        End If
        ' For single-line and whole-file records, MessageText is just the last data field's value,
        ' or "".
        If IncludeMessage AndAlso _fields(_messageFieldLocation).Value Is Nothing Then _fields(_messageFieldLocation).Value = If(_fields(_messageFieldLocation - 1).Value Is Nothing, "", _fields(_messageFieldLocation - 1).Value)
        ' The builder is not Nothing here, because both branches create it whenever
        ' IncludeFullRecord is True.
        If IncludeFullRecord Then _fields(_fullRecordFieldLocation).Value = fullRecordStringBuilder.ToString()
        Return True
    End Function

    ''' <summary>
    ''' Group modes read only the first match, m(0), while MatchesOrder walks the successive
    ''' matches. The index i starts at 1, skipping group 0 or the first match, and j starts at 3,
    ''' after the fixed fields. The loop stops when either runs out.
    ''' </summary>
    Private Sub GetFieldsValues(ByVal m As MatchCollection)
        If m.Count = 0 Then
            Exit Sub
        End If
        Dim v As Object
        Dim s As String
        'skip 1st (the current string string) - 2nd (line number value), as it is already set in ParseLine()
        Dim i As Integer = 1 'used as group name (if namedGroups) or groupNumber  (if indexed groups )
        Dim j As Integer = 3 'field Index
        Dim numGroupsInRegex As Integer = 0
        Select Case RegexFieldsMode
            ' Groups.Count includes group 0, so a pattern with two groups gives 3, and i takes 1
            ' and 2 to fill fields 3 and 4; in NamedGroups mode the same count also limits how
            ' many fields are filled.
            Case FieldDetection.NamedGroups : numGroupsInRegex = m(0).Groups.Count  ' we count also the whole regex match, as the groups 
            Case FieldDetection.GroupOrder : numGroupsInRegex = m(0).Groups.Count  ' we count also the whole regex match, as the groups 
            Case FieldDetection.MatchesOrder : numGroupsInRegex = m.Count         ' we start at 1, as the one in pos 0  is the whole string 
            Case Else
                Throw New NotImplementedException()
        End Select
        While i < numGroupsInRegex AndAlso j < _fields.Count 'i = group start at zero 
            ' These columns are skipped without advancing i; because they come last, reaching them
            ' effectively ends the loop.
            If j = _fullRecordFieldLocation OrElse j = _messageFieldLocation Then
                j += 1
                Continue While
            End If
            v = Nothing
            s = Nothing
            Try
                Select Case RegexFieldsMode
                    Case FieldDetection.NamedGroups : s = m(0).Groups(_fields(j).Name).Value
                    Case FieldDetection.GroupOrder : s = m(0).Groups(i).Value 'i is a int representing the index of the group in regex ...  
                    Case FieldDetection.MatchesOrder : s = m(i).Value
                    Case Else
                        Throw New NotImplementedException()
                End Select
                Select Case _fields(j).Type
                    Case FieldType.Integer
                        ' Integer.Parse with only a format provider accepts an optional sign and
                        ' surrounding whitespace, but not thousands separators.
                        v = Integer.Parse(s, m_CultureInfo)
                    Case FieldType.Real
                        v = Double.Parse(s, m_CultureInfo)
                    Case FieldType.String
                        v = s
                    Case FieldType.Timestamp
                        If String.IsNullOrEmpty(_fields(j).Format) = False Then
                            v = DateTime.ParseExact(s, _fields(j).Format, m_CultureInfo)
                        Else
                            ' A failed TryParse is not counted as invalid; the DateTime.MinValue
                            ' it outputs is copied back into v and stored.
                            DateTime.TryParse(s, m_CultureInfo, DateTimeStyles.None, v)
                        End If
                End Select
            Catch ex As Exception
                ' When a failure is tolerated, v stays Nothing, so the field becomes Nothing. In
                ' line mode _fields(1) is still Nothing at this point, so the message uses the
                ' reader's line number instead.
                If Not IgnoreErrors AndAlso InvalidRecordsToAllow <> -1 AndAlso Interlocked.Increment(m_numInvalidRecords) > InvalidRecordsToAllow Then
                    Throw New InvalidDataException($"Error: Invalid field value.{vbTab}Filename: {_reader.CurrentFilename}{vbTab}RowNumber: {If(_fields(1).Value, _reader.CurrentLineNum)}{vbTab}Name: {_fields(j).Name}{vbTab}Type: {_fields(j).TypeName}{vbTab}Value: '{s}'")
                End If
            End Try

            _fields(j).Value = v
            i += 1
            j += 1
        End While
    End Sub

    ''' <summary>
    ''' _fields is rebuilt on each call, so later changes to DataFields or the Include options take
    ''' effect at the next OpenInput.
    ''' </summary>
    Private Sub InitRegex()
        _lineRegex = LineRegExConfiguration.MakeRegex(True)
        If FullRecordRegExParser <> "" Then
            _regExFullRecord = FullRecordRegExConfiguration.MakeRegex(True)
        Else
            _regExFullRecord = Nothing
        End If

        ' Names are grouped, and any name that occurs more than once is reported before any field
        ' is created.
        Dim groups = From x In DataFields Group x By x.name Into Group Where Group.Count() > 1
        'check that we do not have duplicate names: 
        Dim duplicates As IEnumerable(Of String) = groups.Select(Function(e) e.name)
        If duplicates.Count() > 0 Then
            Throw New DuplicateNameException($"There are {duplicates.Count()} duplicate field names: {String.Join(", ", duplicates)}. Please change the field names in the Input Format properties.")
        End If

        _fields = New List(Of Field)(DataFields.Count + 2)

        ' ParseLine writes indexes 0, 1 and 2 directly, so these three fields must stay first and
        ' in this order.
        Dim fName As New Field("Filename", FieldType.String, Nothing)
        _fields.Add(fName)

        Dim fRowNumber As New Field("RowNumber", FieldType.Integer, Nothing)
        _fields.Add(fRowNumber)

        Dim fRecordNumber As New Field("RecordNumber", FieldType.Integer, Nothing)
        _fields.Add(fRecordNumber)

        For Each dfc As DataFieldConfiguration In DataFields
            _fields.Add(New Field(dfc.name.ToString(), dfc.type, dfc.format))
        Next

        _messageFieldLocation = -1
        _fullRecordFieldLocation = -1
        ' MessageText follows the data fields directly, which ParseLine relies on when it reads
        ' _messageFieldLocation - 1 as the last data field.
        If IncludeMessage Then
            Dim fMessage As New Field("MessageText", FieldType.String, Nothing)
            fMessage.Value = ""
            _fields.Add(fMessage)
            _messageFieldLocation = _fields.Count - 1
        End If

        ' FullRecord is always added last, after MessageText when both are enabled.
        If IncludeFullRecord Then
            Dim fullRecordFieldConfiguration As New Field("FullRecord", FieldType.String, Nothing)
            fullRecordFieldConfiguration.Value = ""
            _fields.Add(fullRecordFieldConfiguration)
            _fullRecordFieldLocation = _fields.Count - 1
        End If
    End Sub
End Class
