' Runs one query against a chosen input format and produces a DataSet, console-style text and
' counts of processed units. When an output format is chosen, the query instead goes to the Log
' Parser COM batch export. RunQuery picks the path. With OutputTypes.None it builds an input
' properties object from the shared factory and unwraps LogParserFormatPropertiesBase wrappers. It
' then either lets an OtherDataSourceBase compute its own result, or executes the query through
' MSUtil.LogQueryClass and copies the recordset row by row in GetParsedTable. Property objects are
' filled first from a per-format defaults file and then from a serialized properties string, which
' ParseLplPropertiesString builds from command-line style arguments. Each run disposes the
' previous Data, and callers read the Output builder, counters and column count after RunQuery
' returns.
Imports AlreLor.LogParserLizard.LogParserFormatsProperties
Imports System.Data.SqlClient
Imports System.Text
Imports AlreLor.LogParser.InputFormats
Imports AlreLor.Cryptography
Imports System.IO
Imports AlreLor.Utilities
Imports AlreLor.Extensions
Imports AlreLor.RunningApplication
Imports System.Data.Odbc
Imports System.Reflection
Imports AlreLor.Google
Imports System.Data.OleDb
Imports AlreLor
Imports Microsoft.Win32

''' <summary>
''' Owns the results of the latest query: Data and Output are replaced or refilled by each run, and
''' m_RecordSet stays open until GetParsedTable finishes, so Dispose releases the DataSet and closes
''' any recordset still held.
''' </summary>
Public Class DataFactory : Implements IDisposable
    ''' <summary>
    ''' Identifier handed to the SQL Server, OLE DB and SQLite data source constructors through
    ''' GetInputFormatPropertiesObject; both constructors set it once and nothing else in the class
    ''' changes it.
    ''' </summary>
    Private m_UniqueID As String = ""

    ''' <summary>
    '''     Input types that are executed using Log Parser (MSUtil.ILogQuery object).
    ''' </summary>    
    Public Enum InputTypes
        '''<summary>Various Log Parser's built in input formats</summary>

        <EnumDescription("IIS W3C Log Files (Legacy IIS 6)")>
        IISW3C = 0

        ''' <summary>
        ''' Member values are explicit and have gaps. IsMsLogParserFormat compares against TSQL with
        ''' &lt;, so every member below 21 counts as a Log Parser format. Enum.TryParse in
        ''' ParseLplPropertiesString also accepts these numbers, so renumbering a member changes
        ''' both results.
        ''' </summary>
        <EnumDescription("Windows Event Log")>
        EVT = 1

        <EnumDescription("Active Directory Services Data Source")>
        ADSI = 2

        <EnumDescription("Comma-Separated Values (CSV) File")>
        CSVI = 3

        <EnumDescription("Tab- or Space-Separated Text File")>
        TSVI = 4

        <EnumDescription("W3C Log File Format")>
        W3CI = 5

        <EnumDescription("IIS Legacy Log File Format")>
        IISI = 6

        <EnumDescription("IIS Centralized Binary Log File")>
        BINI = 7

        <EnumDescription("Event Tracing for Windows (ETW)")>
        ETWI = 8

        <EnumDescription("File System Data Source")>
        FS = 9

        <EnumDescription("HTTP Error Log")>
        HTTPERRI = 10

        <EnumDescription("IIS ODBC Data Source")>
        IISODBCI = 11

        <EnumDescription("NCSA Log File Format")>
        NCSAI = 12

        <EnumDescription("Network Monitor Trace")>
        NETMON = 13

        <EnumDescription("Windows Registry Data Source")>
        REGI = 14

        <EnumDescription("Single-Line Text Reader")>
        TEXTLINEI = 15

        <EnumDescription("Word-Based Text Reader")>
        TEXTWORDI = 16

        <EnumDescription("URLScan IIS Filter Log")>
        URLSCANI = 17

        <EnumDescription("XML File Data Source")>
        XMLI = 18

        <EnumDescription("Regular Expression Parser")>
        REGEX = 19

        <EnumDescription("Multi-Line Log4Net Regular Expression Parser")>
        LOG4NET = 20

        ''' <summary>
        ''' TSQL is the cut-off value used by IsMsLogParserFormat; a new member given a number below
        ''' 21 would be classed as a Log Parser format without any other change.
        ''' </summary>
        <EnumDescription("Microsoft SQL Server Query (T-SQL)")>
        TSQL = 21

        <EnumDescription("OLE DB Query (MySQL, Oracle, Access, PostgreSQL, etc.)")>
        OLEDB = 22

        <EnumDescription("Facebook Query Language (Deprecated)")>
        FQL = 23

        <EnumDescription("Text File Regular Expression Parser")>
        TEXTFILEREGEX = 24

        <EnumDescription("Legacy COM Input Plugin")>
        COMPLUGIN = 25

        ''' <summary>
        ''' Value 26 has no member, so a stored or parsed 26 finds no case in
        ''' GetInputFormatPropertiesObject and raises its NotImplementedException.
        ''' </summary>
        <EnumDescription("Google BigQuery Data Source")>
        BigQuery = 27

        <EnumDescription("Date Dimension Data Source")>
        UltimateDatesTable = 28

        <EnumDescription("HTML Table Data Reader")>
        HtmlTableReader = 29

        <EnumDescription("Excel File Data Reader")>
        ExcelFileReader = 30

        <EnumDescription("Visual Basic .NET Data Source")>
        VbDotNetDataSource = 31

        <EnumDescription("C# .NET Data Source")>
        CsDotNetDataSource = 32

        <EnumDescription("Advanced Regular Expression Text Parser")>
        RegularExpressionEnhanced = 33

        <EnumDescription("PowerShell Script Data Source")>
        PowerShellScript = 34

        <EnumDescription("Custom .NET Plugin")>
        CustomDotNetPlugin = 35

        <EnumDescription("COM Input Plugin")>
        COMPLUGIN2 = 36

        <EnumDescription("MySQL Database Query")>
        MySQL = 37

        <EnumDescription("Log4j / Log4Net XML Log Format")>
        log4jXML = 38

        <EnumDescription("JSON Log File")>
        JSonLog = 39

        ''' <summary>
        ''' Value 40 has no member either and ends in the same exception as 26 when passed to the
        ''' input factory.
        ''' </summary>
        <EnumDescription("Multiline Text Parser (GROK / RegEx)")>
        GrokParser = 41

        <EnumDescription("Numeric Dimension Data Source")>
        UltimateNumbersTable = 42

        <EnumDescription("SQLite Database Query")>
        SQLite = 43

        <EnumDescription("SQL Server Compact (Embedded) Query")>
        MicrosoftSqlServerCompact = 44

        <EnumDescription("Delimiter-Separated Text File")>
        DelimiterSeparatedValues = 45

        <EnumDescription("Extended W3C Log Format (IIS, FTP, Apache, Exchange, etc.)")>
        W3CLogEx = 46

        <EnumDescription("Enhanced Windows Event Log Reader")>
        WindowsEventLogEx = 47

        <EnumDescription("Media File Metadata Reader")>
        MediaFiles = 48

        <EnumDescription("Multiline Text Record Reader")>
        TextLineEx = 49

        <EnumDescription("EVTX File Reader (EvtxECmd Parser)")>
        EvtxECmd = 50
    End Enum

    ''' <summary>
    ''' Decides in two steps. First comes a numeric range test: every member valued below TSQL = 21
    ''' returns True, e.g. CSVI = 3. Then come the built-in list and six named members. TSQL itself,
    ''' OLEDB (22), FQL, the .NET, PowerShell and the database members fall to the final Else and
    ''' return False.
    ''' </summary>
    Public Shared Function IsMsLogParserFormat(ByVal it As InputTypes) As Boolean
        'First input formats are from Log Parser build in plugins (because switch statement is faster that way...)
        If it < InputTypes.TSQL Then
            'This is LogParser format
            Return True
        ElseIf IsLogParserLizardBuiltInInputFormat(it) Then
            Return True
        ElseIf it = InputTypes.UltimateDatesTable Then
            Return True
        ElseIf it = InputTypes.UltimateNumbersTable Then
            Return True
        ElseIf it = InputTypes.HtmlTableReader Then
            Return True
        ElseIf it = InputTypes.ExcelFileReader Then
            Return True
        ElseIf it = InputTypes.CustomDotNetPlugin Then
            Return True
        ElseIf it = InputTypes.COMPLUGIN2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fixed list of twelve members treated as built-in plugins. GetSampleComment adds its notes on
    ''' compressed and remote input only for these. Every other member returns False, including the
    ''' numeric Log Parser members.
    ''' </summary>
    Public Shared Function IsLogParserLizardBuiltInInputFormat(it As InputTypes) As Boolean
        If it = InputTypes.REGEX Then
            Return True
        ElseIf it = InputTypes.TEXTFILEREGEX Then
            Return True
        ElseIf it = InputTypes.RegularExpressionEnhanced Then
            Return True
        ElseIf it = InputTypes.log4jXML Then
            Return True
        ElseIf it = InputTypes.GrokParser Then
            Return True
        ElseIf it = InputTypes.JSonLog Then
            Return True
        ElseIf it = InputTypes.DelimiterSeparatedValues Then
            Return True
        ElseIf it = InputTypes.W3CLogEx Then
            Return True
        ElseIf it = InputTypes.WindowsEventLogEx Then
            Return True
        ElseIf it = InputTypes.MediaFiles Then
            Return True
        ElseIf it = InputTypes.EvtxECmd Then
            Return True
        ElseIf it = InputTypes.TextLineEx Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Seven members are classed as legacy; REGEX, LOG4NET and TEXTFILEREGEX are both legacy here
    ''' and below TSQL in IsMsLogParserFormat, so the two tests overlap.
    ''' </summary>
    Public Shared Function IsLegacyInputFormat(it As InputTypes) As Boolean
        Select Case it
            Case InputTypes.FQL, InputTypes.REGEX, InputTypes.LOG4NET, InputTypes.TEXTFILEREGEX, InputTypes.COMPLUGIN, InputTypes.BigQuery, InputTypes.ExcelFileReader
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Starts with IISW3C as the input format and OutputTypes.None, so a bare RunQuery call reads
    ''' into Data unless the properties or ParseLplPropertiesString change the formats.
    ''' </summary>
    Public Sub New(ByVal uiqueId As String)
        m_UniqueID = uiqueId
        InputFomratType = InputTypes.IISW3C
    End Sub

    ''' <summary>
    ''' Same as the other constructor but with the input format chosen up front;
    ''' InputFormatProperties stays Nothing, which RunQuery(query) treats like an empty string.
    ''' </summary>
    Public Sub New(ByVal logType As InputTypes, ByVal uiqueId As String)
        m_UniqueID = uiqueId
        InputFomratType = logType
    End Sub

    ''' <summary>
    ''' None keeps results in memory: RunQuery goes to RunQueryInternal and fills Data. Every other
    ''' member sends the query through Export. GetOutputFormatPropertiesObject has no case for None
    ''' and throws for it, which is why Export is reached only with a non-None type.
    ''' </summary>
    Public Enum OutputTypes
        '''<summary>None (display results in LPL data grid)</summary>
        <EnumDescription("None (display results in LPL data grid)")>
        None = 0

        '''<summary>CSV (Comma-separated values)</summary>
        <EnumDescription("CSV (Comma-separated values)")>
        CSVO = 1

        '''<summary>IIS Log File Format</summary>
        <EnumDescription("IIS Log File Format")>
        IISO = 2

        '''<summary>SQL Server Output Format</summary>
        <EnumDescription("SQL Server Output Format")>
        SQLO = 3

        '''<summary>SYSLOG Output Format</summary>
        <EnumDescription("SYSLOG Output Format")>
        SYSLOGO = 4

        '''<summary>TPL Output Format</summary>
        <EnumDescription("TPL Output Format")>
        TPLO = 5

        '''<summary>TSV (Tab-separated values)</summary>
        <EnumDescription("TSV (Tab-separated values)")>
        TSVO = 6

        '''<summary>W3C Output Format</summary>
        <EnumDescription("W3C Output Format")>
        W3CO = 7

        '''<summary>XML Output Format</summary>
        <EnumDescription("XML Output Format")>
        XMLO = 8

        <EnumDescription("Chart")>
        CHARTO = 9

        <EnumDescription("NAT (Tabulated Column Format)")>
        NAT = 10
    End Enum

    ''' <summary>
    ''' Selects the properties class built by the factory and also names the table in GetParsedTable
    ''' through InputFomratType.ToString(), e.g. "IISW3C".
    ''' </summary>
    Public Property InputFomratType As InputTypes

    Public Property OutputFomratType As OutputTypes = OutputTypes.None

    ''' <summary>
    ''' Serialized properties text in the form LplHelpers.DumpObject writes and LplHelpers.SetObject
    ''' reads. It is applied over the defaults each time a run builds a fresh properties object, and
    ''' ParseLplPropertiesString rewrites it.
    ''' </summary>
    Public Property InputFormatProperties As String

    ''' <summary>
    ''' Same serialized form for the output side; only Export applies it, and only when
    ''' OutputFomratType is not None.
    ''' </summary>
    Public Property OutputFormatProperties As String

    ''' <summary>
    ''' Set through the _InputUnitsProcessed backing field. It holds the recordset's count after a
    ''' COM query, the row count for other data sources, or the COM batch count after Export.
    ''' </summary>
    Public ReadOnly Property InputUnitsProcessed As Long = 0

    ''' <summary>
    ''' Holds the rows copied by GetParsedTable (fewer than the source when cancelled), the summed
    ''' rows for a DataSet result, or the batch count reported after Export.
    ''' </summary>
    Public ReadOnly Property OutputUnitsProcessed As Long = 0

    ''' <summary>
    ''' Number of result columns, summed across all tables when a data source returns a DataSet;
    ''' Export leaves it unchanged.
    ''' </summary>
    Public ReadOnly Property OutputColumns As Integer = 0

    ''' <summary>
    ''' Collects Log Parser error messages and text produced by other data sources; RunQueryInternal
    ''' clears it at the start of each in-memory run, while Export does not.
    ''' </summary>
    Public ReadOnly Property Output As StringBuilder
        Get
            Return m_sbOutput
        End Get
    End Property

    ''' <summary>
    ''' Holds the latest in-memory result; the instance is disposed and replaced on the next run, so
    ''' callers must not keep a reference across runs.
    ''' </summary>
    Public ReadOnly Property Data As DataSet
        Get
            Return m_Data
        End Get
    End Property

    ''' <summary>
    ''' Optional worker. When it is set, the query paths call ReportProgress, which throws
    ''' InvalidOperationException unless WorkerReportsProgress is enabled. GetParsedTable also polls
    ''' CancellationPending to stop reading early.
    ''' </summary>
    Private m_BackgroundWorker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    '''     SOme plugins use multiple tasks (current input file information) and can report progress and/or be canceled.
    ''' </summary>
    Public Property BackgroundWorker() As System.ComponentModel.BackgroundWorker
        Get
            Return m_BackgroundWorker
        End Get
        Set(value As System.ComponentModel.BackgroundWorker)
            m_BackgroundWorker = value
        End Set
    End Property

    ' Get a single recordset
    Private m_RecordSet As MSUtil.ILogRecordset = Nothing
    ''' <summary>
    ''' Created on the first in-memory Log Parser query and reused by later runs; m_RecordSet is
    ''' replaced on each run and closed by GetParsedTable.
    ''' </summary>
    Private m_LogQuery As MSUtil.LogQueryClass = Nothing
    '
    ' Create the Log Parser data object
    Private m_Data As DataSet = Nothing
    ' Output string
    Private m_sbOutput As New StringBuilder()

#Region "Handling of Internal Log Parser Plugins"
    '
    ' Get the output from the enumerator
    '
    ' Gets a parsed table from Log Parser for use by the app
    '
    Private Sub GetParsedTable()

        ' The table is named after the input format, e.g. "CSVI", and keeps that name when it
        ' moves into the QueryResults DataSet.
        Dim strTableName As String = InputFomratType.ToString()
        ' Add column names for table
        Dim dt As New DataTable(strTableName)
        Dim drow As DataRow
        Dim i As Integer

        ' Maps each Log Parser column type to a .NET column type: INTEGER to Long, REAL to
        ' Decimal, TIMESTAMP to DateTime, and everything else to String. Values stored later are
        ' converted by the DataTable to these types.
        For i = 0 To m_RecordSet.getColumnCount() - 1
            Dim ColName As String = (m_RecordSet.getColumnName(i)).Trim
            ' A repeated name gets its zero-based index appended, because DataTable rejects
            ' duplicate column names; e.g. a second "Text" column at index 3 becomes "Text_3".
            If dt.Columns.IndexOf(ColName) >= 0 Then ColName = ColName & "_" & CStr(i) 'in external plugins field names can be the same (and should not be used)
            Dim CurrentFieldType = CInt(m_RecordSet.getColumnType(i))
            If CurrentFieldType = m_RecordSet.INTEGER_TYPE Then
                dt.Columns.Add(ColName, GetType(Long))
            ElseIf CurrentFieldType = m_RecordSet.REAL_TYPE Then
                dt.Columns.Add(ColName, GetType(Decimal))
            ElseIf CurrentFieldType = m_RecordSet.TIMESTAMP_TYPE Then
                dt.Columns.Add(ColName, GetType(DateTime))
            Else
                dt.Columns.Add(ColName, GetType(String))
            End If
        Next

        ' Set before any row is read, so the column count is available even when the recordset is
        ' empty or reading fails later.
        _OutputColumns = dt.Columns.Count

        'prepare date fields
        Dim colcount As Integer = m_RecordSet.getColumnCount()
        ' Cached once so the per-field type test inside the record loop compares plain integers.
        Dim TimeStampColType As Integer = CInt(m_RecordSet.TIMESTAMP_TYPE)

        ' BeginLoadData suspends notifications, index maintenance and constraints while rows are
        ' added; EndLoadData further down turns them back on.
        dt.BeginLoadData()
        Dim intTotalRecordCount As Long = 0
        ' Counts the recordset error messages already copied to Output, so each message is
        ' appended once even though errorMessages keeps growing across records.
        Dim intErrorsReported As Integer = 0
        ' for IEnumerator, must loop until AtEnd is true, but do not call moveNext if at end
        While Not m_RecordSet.atEnd()
            drow = dt.NewRow()
            Dim record As MSUtil.ILogRecord = m_RecordSet.getRecord()
            For i = 0 To colcount - 1
                Try
                    ' Timestamp columns are handled apart from the rest: the typed value from
                    ' getValue loses its milliseconds, so they are rebuilt from the getValueEx
                    ' text, and null timestamps become DBNull.
                    If CInt(m_RecordSet.getColumnType(i)) = TimeStampColType Then 'get the correct timestamp
                        If Not record.isNull(i) Then
                            Dim ActualDate As Date = CDate(record.getValue(i)) 'this value also includes ticks, but always resets the milliseconds part
                            'Try to extract milliseconds for this record (Known issue as there is a bug with the DataReader, this is MS's fix from the MSDN forum: http://forums.asp.net/post/1468039.aspx
                            Dim strDataValue As String = record.getValueEx(i).ToString()
                            Dim IntMSec As Integer = 0 'Milliseconds
                            If Not strDataValue.EndsWith("0000000") Then
                                ' The last seven characters are read as sub-second digits and
                                ' divided by 10000 into milliseconds, rounded by CInt. Example: a
                                ' text ending "1234567" gives 123.4567, which rounds to 123 ms.
                                ' Mod 1001 keeps the result between 0 and 1000. The value 1000
                                ' appears only when rounding carries over, e.g. "9999999" gives
                                ' 999.9999, which rounds to 1000.
                                IntMSec = CInt(Int32.Parse(strDataValue.Substring(strDataValue.Length - 7)) / 10000) Mod 1001
                                ' A rounded 1000 cannot be a millisecond field, so a whole second
                                ' is added instead of building a new DateTime, which would throw
                                ' for 1000.
                                If IntMSec = 1000 Then ' If milliseconds is equal to 1000 must add 1 to Seconds value.
                                    ActualDate = ActualDate.AddSeconds(1)
                                Else
                                    ' Rebuilding from components drops any ticks below the
                                    ' millisecond while keeping the date and time parts.
                                    ActualDate = New DateTime(ActualDate.Year, ActualDate.Month, ActualDate.Day, ActualDate.Hour, ActualDate.Minute, ActualDate.Second, IntMSec) ''Replace the milliseconds value
                                End If
                            End If
                            'Fix LogParser whacky datetime conversion for some formats
                            If ActualDate.Year = 2000 AndAlso ActualDate.Month = 1 AndAlso ActualDate.Day = 1 Then ActualDate = New DateTime(1900, 1, 1, ActualDate.Hour, ActualDate.Minute, ActualDate.Second, ActualDate.Millisecond)
                            drow(i) = ActualDate
                        Else
                            drow(i) = DBNull.Value
                        End If
                    Else
                        ' Non-timestamp values go in as returned by getValueEx and rely on the
                        ' DataTable converting them to the column type chosen above; a value that
                        ' cannot convert throws into the Catch.
                        drow(i) = record.getValueEx(i)
                    End If
                Catch ex As Exception
                    m_RecordSet.close()
                    ' The current row is not added yet, so Rows.Count + 1 is the 1-based number of
                    ' the failing record and i + 1 the 1-based field. The recordset is closed
                    ' first because the exception leaves the method before the normal close.
                    Throw New DataException(String.Format("Unknown data exception occurred while reading Input Source (check for duplicate field names, wrong data types, etc...). OutputRecordNo: {0}, FieldNo: {1}, Message: {2}", dt.Rows.Count + 1, i + 1, ex.Message))
                End Try
            Next

            ' Add row to DataTable
            dt.Rows.Add(drow)
            ' End of processing for the current record.
            ' increment the total number of records

            intTotalRecordCount += 1 ' increment count
            ' Progress is reported with percentage 0 and the running record count as user state.
            ' The interval widens as the count grows. Record 150 reports nothing (150 Mod 20 =
            ' 10), while 3000 reports (over 2000, every 1000) and so does 60000 (over 50000, every
            ' 3000). Exactly 200 still falls in the last branch and reports.
            If m_BackgroundWorker IsNot Nothing Then
                If intTotalRecordCount > 100000 Then
                    'notify every 5K records
                    If intTotalRecordCount Mod 5000 = 0 Then m_BackgroundWorker.ReportProgress(0, intTotalRecordCount)
                ElseIf intTotalRecordCount > 50000 Then
                    'notify every 3K records
                    If intTotalRecordCount Mod 3000 = 0 Then m_BackgroundWorker.ReportProgress(0, intTotalRecordCount)
                ElseIf intTotalRecordCount > 20000 Then
                    'notify every 2K records
                    If intTotalRecordCount Mod 2000 = 0 Then m_BackgroundWorker.ReportProgress(0, intTotalRecordCount)
                ElseIf intTotalRecordCount > 2000 Then
                    'notify every 1K records
                    If intTotalRecordCount Mod 1000 = 0 Then m_BackgroundWorker.ReportProgress(0, intTotalRecordCount)
                ElseIf intTotalRecordCount > 200 Then
                    'notify every 200 records
                    If intTotalRecordCount Mod 200 = 0 Then m_BackgroundWorker.ReportProgress(0, intTotalRecordCount)
                Else
                    'notify every 20 records
                    If intTotalRecordCount Mod 20 = 0 Then m_BackgroundWorker.ReportProgress(0, intTotalRecordCount)
                End If
                ' Leaving the loop here skips moveNext; the rows read so far are still accepted,
                ' counted and returned as a partial result.
                If m_BackgroundWorker.CancellationPending Then Exit While
            End If
            ' Copies only new messages. Example: if two errors exist after record 5, both are
            ' appended and the counter becomes 2; when a third appears later, only that one is
            ' appended.
            If m_RecordSet.lastError <> 0 Then
                Dim intErrorIndex As Integer = 0
                For Each strError As Object In m_RecordSet.errorMessages
                    If intErrorIndex >= intErrorsReported Then m_sbOutput.AppendLine(strError.ToString())
                    intErrorIndex += 1
                Next
                intErrorsReported = intErrorIndex
            End If
            ' move on to the next record
            m_RecordSet.moveNext()
        End While

        ' AcceptChanges marks every loaded row Unchanged, so consumers of the DataSet see no
        ' pending edits.
        dt.AcceptChanges()
        dt.EndLoadData()
        ' Input units come from Log Parser and output units from this loop's count, so the two can
        ' differ, for instance after a cancelled read.
        _InputUnitsProcessed = m_RecordSet.inputUnitsProcessed
        _OutputUnitsProcessed = intTotalRecordCount
        ' Closed before the DataSet is built; Dispose later calls close on m_RecordSet again.
        m_RecordSet.close()

        ' The previous m_Data was disposed by RunQueryInternal before execution, so a fresh
        ' DataSet named QueryResults receives the table.
        m_Data = New DataSet("QueryResults")
        DataSetHelpers.MoveTablesToDataSet(m_Data, dt, dt.TableName)

    End Sub

    ''' <summary>
    ''' Executes a query in LogParser
    ''' </summary>
    ''' <param name="query"></param>
    ''' <returns>Returns if query was successfully completed</returns>
    Private Function Export(query As String, queryProperties As String, outputFormatProperties As String) As Boolean
        ' A user state of -1 tells the progress handler that a run is starting, before any record
        ' count is reported.
        If m_BackgroundWorker IsNot Nothing Then m_BackgroundWorker.ReportProgress(0, -1)
        ' Just checking for existing dataset
        If m_Data IsNot Nothing Then
            m_Data.Dispose()
            m_Data = Nothing
        End If

        ' Fresh default objects, including any saved defaults file, are built first and the
        ' serialized strings are layered on top. If applying a string fails, the object is rebuilt
        ' from defaults, so a bad string only produces a warning.
        Dim inputProps = GetInputFormatPropertiesObject(InputFomratType, m_UniqueID)
        Dim outputProps = GetOutputFormatPropertiesObject(OutputFomratType)

        'Setup of Input and Output properties
        Try
            If queryProperties.Trim() <> "" Then LplHelpers.SetObject(inputProps, queryProperties)
        Catch ex As Exception
            CommonServiceProviders.ExceptionHandler.HandleWarningException(If(ex.InnerException, ex))
            inputProps = GetInputFormatPropertiesObject(InputFomratType, m_UniqueID)
        End Try

        Try
            If outputFormatProperties.Trim() <> "" Then LplHelpers.SetObject(outputProps, outputFormatProperties)
        Catch ex As Exception
            CommonServiceProviders.ExceptionHandler.HandleWarningException(If(ex.InnerException, ex))
            outputProps = GetOutputFormatPropertiesObject(OutputFomratType)
        End Try


        ' A new COM query object is created for each export rather than reusing m_LogQuery.
        Dim query2 As New MSUtil.LogQueryClass()

        ' ExecuteBatch receives the underlying COM properties objects, so wrapper classes are
        ' unwrapped on both the input and output side.
        If TypeOf inputProps Is LogParserFormatPropertiesBase Then
            inputProps = DirectCast(inputProps, LogParserFormatPropertiesBase).LogParserObject
        End If
        If TypeOf outputProps Is LogParserFormatPropertiesBase Then
            outputProps = DirectCast(outputProps, LogParserFormatPropertiesBase).LogParserObject
        End If

        ' A False return from ExecuteBatch is taken as success: the counts are copied and True is
        ' returned. A True return shows every error message in a dialog and returns False.
        If Not query2.ExecuteBatch(query, inputProps, outputProps) Then
            _InputUnitsProcessed = query2.inputUnitsProcessed
            _OutputUnitsProcessed = query2.outputUnitsProcessed
            If query2.lastError <> 0 Then
                Dim sbError As New StringBuilder
                sbError.Append("Export Errors:")
                sbError.Append(vbCrLf)
                sbError.Append(vbCrLf)
                For Each strError As String In query2.errorMessages
                    sbError.Append(strError)
                    sbError.Append(vbCrLf)
                Next
            End If
            Return True
        Else
            _InputUnitsProcessed = query2.inputUnitsProcessed
            _OutputUnitsProcessed = query2.outputUnitsProcessed
            Dim sbError As New StringBuilder
            sbError.Append("Error occurred during exporting!")
            sbError.Append(vbCrLf)
            sbError.Append(vbCrLf)
            For Each strError As String In query2.errorMessages
                sbError.Append(strError)
                sbError.Append(vbCrLf)
            Next
            ' Errors are shown in a dialog rather than added to Output, and RunQuery ignores
            ' Export's return value, so the dialog is where an export failure surfaces.
            CommonServiceProviders.MessageBox.ShowError(sbError.ToString(), "")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns False when the COM class cannot be created or when its reported version is not
    ''' exactly 2.2. The version mismatch is thrown and caught by the same handler, so no exception
    ''' leaves the method.
    ''' </summary>
    Public Shared Function CheckForLogParserInstallation() As Boolean
        Try
            ' Actually, not any MSUtil objects but the COM class
            Dim query As MSUtil.LogQueryClass = Nothing
            Dim q As Object = New MSUtil.LogQueryClass()

            If q Is Nothing Then
                Return False
            Else
                query = DirectCast(q, MSUtil.LogQueryClass)

                ' Joins the major and minor numbers with a dot, e.g. major 2 and minor 2 give
                ' "2.2".
                Dim fileVersion As String = (query.versionMaj & "." & query.versionMin).ToString

                'LogParser 2.2
                If fileVersion <> "2.2" Then
                    Throw New Exception("Incorrect Log Parser version: Found version " + fileVersion)
                End If
                Return True
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes one of three routes. Any output format goes to Export with both stored strings. With
    ''' no output format and an empty InputFormatProperties, default input properties are used.
    ''' Otherwise the two-argument overload applies the stored string. VB string comparison treats
    ''' Nothing as equal to "", so an unset string takes the default route.
    ''' </summary>
    Public Sub RunQuery(query As String)
        If OutputFomratType <> OutputTypes.None Then
            ' Change the query to dump to a file
            Export(query, Me.InputFormatProperties, Me.OutputFormatProperties)
        Else
            If InputFormatProperties = "" Then
                Dim inputProps As Object = GetInputFormatPropertiesObject(InputFomratType, m_UniqueID)
                RunQueryInternal(query, inputProps)
            Else
                RunQuery(query, InputFormatProperties)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds default input properties, overlays queryProperties and runs the in-memory path;
    ''' output properties play no part, so this overload never exports even when OutputFomratType is
    ''' set.
    ''' </summary>
    Public Sub RunQuery(query As String, queryProperties As String)
        Dim inputProps As Object = GetInputFormatPropertiesObject(InputFomratType, m_UniqueID)

        'If queryProps are not empty then set props based on queryProps
        Try
            ' A TargetInvocationException carries the real error as its inner exception, so that
            ' one is passed on; other failures are reported as they are. Either way the object is
            ' rebuilt, so the query still runs with defaults.
            If queryProperties.Trim() <> "" Then LplHelpers.SetObject(inputProps, queryProperties)
        Catch ex As System.Reflection.TargetInvocationException
            CommonServiceProviders.ExceptionHandler.HandleWarningException(ex.InnerException)
            inputProps = GetInputFormatPropertiesObject(InputFomratType, m_UniqueID)
        Catch ex As Exception
            CommonServiceProviders.ExceptionHandler.HandleWarningException(ex)
            inputProps = GetInputFormatPropertiesObject(InputFomratType, m_UniqueID)
        End Try


        RunQueryInternal(query, inputProps)
    End Sub

    ''' <summary>
    ''' Shared in-memory path: resets state and resolves the properties object. It then either
    ''' delegates to a data source that computes its own result, or executes through Log Parser and
    ''' copies the recordset into Data.
    ''' </summary>
    Private Sub RunQueryInternal(query As String, inputProps As Object)
        If m_BackgroundWorker IsNot Nothing Then m_BackgroundWorker.ReportProgress(0, -1)
        ' Counters and Output are reset here so values from an earlier run never mix with this
        ' one; the column count is set later by whichever path runs.
        _InputUnitsProcessed = 0
        _OutputUnitsProcessed = 0
        m_sbOutput.Length = 0

        ' Just checking for existing dataset
        If m_Data IsNot Nothing Then
            m_Data.Dispose()
            m_Data = Nothing
        End If

        ' A Nothing argument is replaced by default properties for InputFomratType; any other
        ' object is used as given after unwrapping.
        Dim props As Object = Nothing
        If inputProps Is Nothing Then
            props = GetInputFormatPropertiesObject(InputFomratType, m_UniqueID)
        Else
            If TypeOf inputProps Is LogParserFormatPropertiesBase Then
                props = DirectCast(inputProps, LogParserFormatPropertiesBase).LogParserObject
            Else
                props = inputProps
            End If
        End If
        ' This second unwrap covers the fallback branch above, where the factory may have returned
        ' a wrapper that was not yet unwrapped.
        If TypeOf props Is LogParserFormatPropertiesBase Then props = DirectCast(props, LogParserFormatPropertiesBase).LogParserObject

        'query results from other data sources -------------------
        If TypeOf props Is OtherDataSourceBase Then
            ' Data sources derived from OtherDataSourceBase never touch the COM objects, so
            ' m_LogQuery and m_RecordSet keep whatever they held before.
            GetOtherDataSourceData(query, DirectCast(props, OtherDataSourceBase))
            Exit Sub
        End If

        ' Query the data
        ' Use this object to query
        If m_LogQuery Is Nothing Then m_LogQuery = New MSUtil.LogQueryClass()
        ' The recordset returned here is walked by GetParsedTable with atEnd, getRecord and
        ' moveNext, then closed by it.
        m_RecordSet = m_LogQuery.Execute(query, props)

        GetParsedTable()

    End Sub

    ''' <summary>
    '''     Returns a new property class object based on LogFileType property
    ''' </summary>
    ''' <returns>object (actually LogParser COM class)</returns>
    Public Shared Function GetInputFormatPropertiesObject(LogType As InputTypes, Optional UniqueId As String = "") As Object

        ' Maps each input format to a new properties object and sets a few per-format defaults,
        ' e.g. minDateMod for IISW3C and connection strings from application settings for TSQL and
        ' OLEDB. It then loads the saved defaults file for that format if one is recorded. W3CI
        ' returns before the defaults-file step, and BigQuery returns Nothing.
        Dim SelectedObj As Object = Nothing

        Select Case LogType
            Case InputTypes.IISW3C
                Dim newobj As New IISW3CInputProperties()
                newobj.minDateMod = "1990-01-01"
                SelectedObj = newobj
            Case InputTypes.EVT
                Dim newobj As New EventLogInputProperties()
                newobj.direction = "BW"
                SelectedObj = newobj
            Case InputTypes.EvtxECmd
                Dim newobj As New EvtxECmdEventLogParser()
                ' The maps folder from settings is applied only when it is not blank; otherwise
                ' the parser keeps its own setting.
                If Not String.IsNullOrWhiteSpace(MyAppSettings.OtherOptions.DefaultEvtxeCmdMapsFolder) Then newobj.MapsDirectory = MyAppSettings.OtherOptions.DefaultEvtxeCmdMapsFolder
                SelectedObj = newobj
            Case InputTypes.ADSI
                Dim newobj As New ADSInputProperties()
                SelectedObj = newobj
            Case InputTypes.RegularExpressionEnhanced
                Dim newobj As New RegularExpressionEnhanced()
                SelectedObj = newobj
            Case InputTypes.CSVI
                Dim newobj As New CSVInputProperties()
                SelectedObj = newobj
            Case InputTypes.TSVI
                Dim newobj As New TSVInputProperties()
                newobj.fixedSep = True
                SelectedObj = newobj
            Case InputTypes.W3CI
                Dim newobj As New W3CInputProperties()
                Return newobj
            Case InputTypes.BINI
                Dim newobj As New IISBINInputProperties()
                SelectedObj = newobj
            Case InputTypes.ETWI
                Dim newobj As New ETWInputProperties()
                SelectedObj = newobj
            Case InputTypes.FS
                Dim newobj As New FileSystemInputProperties()
                SelectedObj = newobj
            Case InputTypes.HTTPERRI
                Dim newobj As New HttpErrorInputProperties()
                SelectedObj = newobj
            Case InputTypes.IISI
                Dim newobj As New IISIISInputProperties()
                SelectedObj = newobj
            Case InputTypes.IISODBCI
                Dim newobj As New IISODBCInputProperties()
                SelectedObj = newobj
            Case InputTypes.NCSAI
                Dim newobj As New IISNCSAInputProperties()
                SelectedObj = newobj
            Case InputTypes.NETMON
                Dim newobj As New NetMonInputProperties()
                SelectedObj = newobj
            Case InputTypes.REGI
                Dim newobj As New RegistryInputProperties()
                SelectedObj = newobj
            Case InputTypes.TEXTLINEI
                Dim newobj As New TextLineInputProperties()
                SelectedObj = newobj
            Case InputTypes.TEXTWORDI
                Dim newobj As New TextWordInputProperties()
                SelectedObj = newobj
            Case InputTypes.URLSCANI
                Dim newobj As New URLScanLogInputProperties()
                SelectedObj = newobj
            Case InputTypes.XMLI
                Dim newobj As New XMLInputProperties()
                SelectedObj = newobj
            Case InputTypes.REGEX
                Dim newobj As New RegexProperties()
                SelectedObj = newobj
            Case InputTypes.LOG4NET
                Dim newobj As New Log4NetProperties()
                SelectedObj = newobj
            Case InputTypes.TEXTFILEREGEX
                Dim newobj As New TextFileInputProperties()
                SelectedObj = newobj
            Case InputTypes.TSQL
                Dim newobj As New SqlServerDataSource(UniqueId)
                newobj.DbConnectionString = MyAppSettings.OtherOptions.SqlServerConnectionString
                SelectedObj = newobj
            Case InputTypes.OLEDB
                Dim newobj As New OleDBDataSource(UniqueId)
                newobj.OleDbConnectionString = MyAppSettings.OtherOptions.OLEDBConnectionString
                SelectedObj = newobj
            Case InputTypes.FQL
                Dim newobj As New FacebookFqlDataSource()
                SelectedObj = newobj
            Case InputTypes.BigQuery
                Return Nothing
            Case InputTypes.VbDotNetDataSource
                Dim newobj As New VbDotNetDataSource()
                SelectedObj = newobj
            Case InputTypes.CsDotNetDataSource
                Dim newobj As New CsDotNetDataSource()
                SelectedObj = newobj
            Case InputTypes.PowerShellScript
                Dim newobj As New PowerShellDataSource()
                SelectedObj = newobj
            Case InputTypes.COMPLUGIN
                Dim comobj As Object
                Dim comclassid As New Guid
                ' The setting is tried as a GUID first and used as a class id; any other text is
                ' passed to CreateObject, which treats it as a ProgID.
                If Guid.TryParse(MyAppSettings.ComInputPluginClassID, comclassid) Then
                    comobj = Activator.CreateInstance(Type.GetTypeFromCLSID(comclassid))
                Else
                    comobj = CreateObject(MyAppSettings.ComInputPluginClassID)
                End If
                SelectedObj = comobj
            Case InputTypes.COMPLUGIN2
                Dim newobj As New COMInputProperties()
                SelectedObj = newobj
            Case InputTypes.UltimateDatesTable
                Dim newobj As New UltimateDatesTable
                SelectedObj = newobj
            Case InputTypes.UltimateNumbersTable
                Dim newobj As New UltimateNumbersTable
                SelectedObj = newobj
            Case InputTypes.HtmlTableReader
                Dim newobj As New HtmlTableReader
                SelectedObj = newobj
            Case InputTypes.ExcelFileReader
                Dim newobj As New ExcelFileInput
                SelectedObj = newobj
            Case InputTypes.log4jXML
                Dim newobj As New Log4jXmlReader
                SelectedObj = newobj
            Case InputTypes.TextLineEx
                Dim newobj As New TextLineInputFormat
                SelectedObj = newobj
            Case InputTypes.GrokParser
                Dim newobj As New GrokRecrodInputFormat
                SelectedObj = newobj
            Case InputTypes.JSonLog
                Dim newobj As New JsonInputReader
                SelectedObj = newobj
            Case InputTypes.CustomDotNetPlugin
                Dim newobj As New CustomDotNetPlugin
                newobj.SourceCodeFile = "SampleDotNetPlugin_ReadTextFiles.vb"
                SelectedObj = newobj
            Case InputTypes.MySQL
                Dim newobj As New MySqlDataSource
                newobj.DbConnectionString = MyAppSettings.OtherOptions.OLEDBConnectionString
                SelectedObj = newobj
            Case InputTypes.SQLite
                Dim newobj As New SQLiteDataSource(UniqueId)
                SelectedObj = newobj
            Case InputTypes.MicrosoftSqlServerCompact
                Dim newobj As New MicrosoftSqlServerCompactDataSource
                SelectedObj = newobj
            Case InputTypes.DelimiterSeparatedValues
                Dim newobj As New DelimiterInputFormat
                SelectedObj = newobj
            Case InputTypes.W3CLogEx
                Dim newobj As New W3CLogFormatEnhanced
                SelectedObj = newobj
            Case InputTypes.WindowsEventLogEx
                Dim newobj As New WindowsEventLogEx
                SelectedObj = newobj
            Case InputTypes.MediaFiles
                Dim newobj As New MediaFilesMetaDataInputFormat
                SelectedObj = newobj
        End Select

        ' The message calls the format deprecated, but any value with no case lands here too, such
        ' as a cast number with no member.
        If SelectedObj Is Nothing Then Throw New NotImplementedException(String.Format("Deprecated input format {0}", LogType))

        'load default properties
        Dim filePath As String = GlobalAppProperties.AppStateService.GetValue(Of String)("InputFormatTypesDefaultSettings" & EnumDescriptionAttribute.GetEnumDescription(LogType), Nothing)
        ' The application state key is the prefix plus the enum description, e.g.
        ' "InputFormatTypesDefaultSettingsWindows Event Log" for EVT, and its value is a file
        ' path.
        If Not String.IsNullOrEmpty(filePath) Then
            Try
                Dim fileContent As String = ""
                Try
                    fileContent = File.ReadAllText(filePath)
                Catch ex As Exception
                    CommonServiceProviders.ExceptionHandler.HandleDebugException(ex)
                    ' An unreadable file clears the stored path, so later calls stop trying it;
                    ' fileContent stays empty and nothing is applied this time.
                    GlobalAppProperties.AppStateService.SetValue("InputFormatTypesDefaultSettings" & EnumDescriptionAttribute.GetEnumDescription(LogType), "")
                End Try
                If Not String.IsNullOrWhiteSpace(fileContent) Then
                    ' Files ending in .lpliocfg (any case, via ToLower) hold plain serialized
                    ' properties, while other extensions are decrypted with Symmetric.QuickDecrypt
                    ' first. A failure while applying is logged at debug level and the object
                    ' keeps the values it already had.
                    If filePath.ToLower.EndsWith(".lpliocfg") Then
                        LplHelpers.SetObject(SelectedObj, fileContent)
                    Else
                        LplHelpers.SetObject(SelectedObj, Symmetric.QuickDecrypt(fileContent))
                    End If
                End If
            Catch ex As Exception
                CommonServiceProviders.ExceptionHandler.HandleDebugException(ex)
            End Try
        End If


        Return SelectedObj
    End Function

    ''' <summary>
    ''' Reverses the factory. A wrapper reports its own FormatType; otherwise the first matching
    ''' TypeOf test decides, so a class deriving from another listed class must be tested before its
    ''' base. Anything unmatched throws, including FacebookFqlDataSource and objects created for
    ''' COMPLUGIN.
    ''' </summary>
    Public Shared Function GetInputFormatType(obj As Object) As InputTypes
        If TypeOf obj Is LogParserFormatPropertiesBase Then
            Return CType(DirectCast(obj, LogParserFormatPropertiesBase).FormatType, InputTypes)
        ElseIf TypeOf obj Is IISW3CInputProperties Then
            Return InputTypes.IISW3C
        ElseIf TypeOf obj Is EventLogInputProperties Then
            Return InputTypes.EVT
        ElseIf TypeOf obj Is EvtxECmdEventLogParser Then
            Return InputTypes.EvtxECmd
        ElseIf TypeOf obj Is ADSInputProperties Then
            Return InputTypes.ADSI
        ElseIf TypeOf obj Is CSVInputProperties Then
            Return InputTypes.CSVI
        ElseIf TypeOf obj Is TSVInputProperties Then
            Return InputTypes.TSVI
        ElseIf TypeOf obj Is W3CInputProperties Then
            Return InputTypes.W3CI
        ElseIf TypeOf obj Is IISW3CInputProperties Then
            Return InputTypes.IISW3C
        ElseIf TypeOf obj Is EventLogInputProperties Then
            Return InputTypes.EVT
        ElseIf TypeOf obj Is IISBINInputProperties Then
            Return InputTypes.BINI
        ElseIf TypeOf obj Is ETWInputProperties Then
            Return InputTypes.ETWI
        ElseIf TypeOf obj Is FileSystemInputProperties Then
            Return InputTypes.FS
        ElseIf TypeOf obj Is HttpErrorInputProperties Then
            Return InputTypes.HTTPERRI
        ElseIf TypeOf obj Is IISIISInputProperties Then
            Return InputTypes.IISI
        ElseIf TypeOf obj Is IISODBCInputProperties Then
            Return InputTypes.IISODBCI
        ElseIf TypeOf obj Is IISNCSAInputProperties Then
            Return InputTypes.NCSAI
        ElseIf TypeOf obj Is NetMonInputProperties Then
            Return InputTypes.NETMON
        ElseIf TypeOf obj Is RegistryInputProperties Then
            Return InputTypes.REGI
        ElseIf TypeOf obj Is TextLineInputProperties Then
            Return InputTypes.TEXTLINEI
        ElseIf TypeOf obj Is TextWordInputProperties Then
            Return InputTypes.TEXTWORDI
        ElseIf TypeOf obj Is URLScanLogInputProperties Then
            Return InputTypes.URLSCANI
        ElseIf TypeOf obj Is XMLInputProperties Then
            Return InputTypes.XMLI
        ElseIf TypeOf obj Is RegexProperties Then
            Return InputTypes.REGEX
        ElseIf TypeOf obj Is Log4NetProperties Then
            Return InputTypes.LOG4NET
        ElseIf TypeOf obj Is TextFileInputProperties Then
            Return InputTypes.TEXTFILEREGEX
        ElseIf TypeOf obj Is SqlServerDataSource Then
            Return InputTypes.TSQL
        ElseIf TypeOf obj Is OleDBDataSource Then
            Return InputTypes.OLEDB
        ElseIf TypeOf obj Is BigQueryDataSource Then
            Return InputTypes.BigQuery
        ElseIf TypeOf obj Is VbDotNetDataSource Then
            Return InputTypes.VbDotNetDataSource
        ElseIf TypeOf obj Is CsDotNetDataSource Then
            Return InputTypes.CsDotNetDataSource
        ElseIf TypeOf obj Is PowerShellDataSource Then
            Return InputTypes.PowerShellScript
        ElseIf TypeOf obj Is COMInputProperties Then
            Return InputTypes.COMPLUGIN2
        ElseIf TypeOf obj Is UltimateDatesTable Then
            Return InputTypes.UltimateDatesTable
        ElseIf TypeOf obj Is UltimateNumbersTable Then
            Return InputTypes.UltimateNumbersTable
        ElseIf TypeOf obj Is HtmlTableReader Then
            Return InputTypes.HtmlTableReader
        ElseIf TypeOf obj Is ExcelFileInput Then
            Return InputTypes.ExcelFileReader
        ElseIf TypeOf obj Is RegularExpressionEnhanced Then
            Return InputTypes.RegularExpressionEnhanced
        ElseIf TypeOf obj Is Log4jXmlReader Then
            Return InputTypes.log4jXML
        ElseIf TypeOf obj Is TextLineInputFormat Then
            Return InputTypes.TextLineEx
        ElseIf TypeOf obj Is GrokRecrodInputFormat Then
            Return InputTypes.GrokParser
        ElseIf TypeOf obj Is JsonInputReader Then
            Return InputTypes.JSonLog
        ElseIf TypeOf obj Is CustomDotNetPlugin Then
            Return InputTypes.CustomDotNetPlugin
        ElseIf TypeOf obj Is DelimiterInputFormat Then
            Return InputTypes.DelimiterSeparatedValues
        ElseIf TypeOf obj Is W3CLogFormatEnhanced Then
            Return InputTypes.W3CLogEx
        ElseIf TypeOf obj Is WindowsEventLogEx Then
            Return InputTypes.WindowsEventLogEx
        ElseIf TypeOf obj Is MediaFilesMetaDataInputFormat Then
            Return InputTypes.MediaFiles

        ElseIf TypeOf obj Is MySqlDataSource Then
            Return InputTypes.MySQL
        ElseIf TypeOf obj Is SQLiteDataSource Then
            Return InputTypes.SQLite
        ElseIf TypeOf obj Is MicrosoftSqlServerCompactDataSource Then
            Return InputTypes.MicrosoftSqlServerCompact
        Else
            Throw New Exception(String.Format("Cant convert Object Of type {0} To InputType Enum", obj.GetType.FullName))
        End If
    End Function

    ''' <summary>
    '''     This function returns a new class object to be passed based on LogFileType property
    ''' </summary>
    Public Shared Function GetOutputFormatPropertiesObject(LogOutputFormat As OutputTypes) As Object
        ' Follows the same pattern as the input factory: one new object per output type, then the
        ' saved defaults file if its path is recorded; OutputTypes.None has no case and throws.
        Dim SelectedObj As Object = Nothing

        Select Case LogOutputFormat
            Case OutputTypes.CSVO
                Dim newobj As New CSVOutputProperties()
                SelectedObj = newobj
            Case OutputTypes.CHARTO
                Dim newobj As New ChartOutputProperties()
                SelectedObj = newobj
            Case OutputTypes.IISO
                Dim newobj As New IISOutputProperties()
                SelectedObj = newobj
            Case OutputTypes.SQLO
                Dim newobj As New SQLOutputProperties()
                SelectedObj = newobj
            Case OutputTypes.SYSLOGO
                Dim newobj As New SYSLOGOutputProperties()
                SelectedObj = newobj
            Case OutputTypes.TPLO
                Dim newobj As New TemplateOutputProperties()
                SelectedObj = newobj
            Case OutputTypes.TSVO
                Dim newobj As New TSVOutputProperties()
                SelectedObj = newobj
            Case OutputTypes.W3CO
                Dim newobj As New W3COutputProperties()
                SelectedObj = newobj
            Case OutputTypes.XMLO
                Dim newobj As New XMLOutputProperties()
                SelectedObj = newobj
            Case OutputTypes.NAT
                Dim newobj As New NativeOutputProperties()
                SelectedObj = newobj
        End Select

        If SelectedObj Is Nothing Then Throw New NotImplementedException(String.Format("Deprecated output format {0}", LogOutputFormat))

        'load default properties
        Dim filePath As String = GlobalAppProperties.AppStateService.GetValue(Of String)("OutputFormatTypesDefaultSettings" & EnumDescriptionAttribute.GetEnumDescription(LogOutputFormat), Nothing)
        ' The key is built like the input one, e.g. "OutputFormatTypesDefaultSettingsXML Output
        ' Format". Unlike the input factory, a read failure is only logged and the stored path is
        ' kept.
        If Not String.IsNullOrEmpty(filePath) Then
            Try
                Dim fileContent As String = File.ReadAllText(filePath)
                If filePath.ToLower.EndsWith(".lpliocfg") Then
                    LplHelpers.SetObject(SelectedObj, fileContent)
                Else
                    LplHelpers.SetObject(SelectedObj, Symmetric.QuickDecrypt(fileContent))
                End If
            Catch ex As Exception
                CommonServiceProviders.ExceptionHandler.HandleDebugException(ex)
            End Try
        End If

        Return SelectedObj
    End Function

    ''' <summary>
    ''' Turns a command-line style string into InputFomratType, OutputFomratType and the two
    ''' serialized property strings. Each side is layered in order: saved defaults file, then the
    ''' stored string or ConfigFile, then the remaining arguments. The result is dumped back into
    ''' the stored string.
    ''' </summary>
    Public Sub ParseLplPropertiesString(lplPropsString As String, DefaultInputFormat As InputTypes)
        ' An empty string, or Nothing since VB compares it equal to "", leaves every property
        ' untouched, including both formats.
        If lplPropsString = "" Then Exit Sub
        'Parse args
        Dim args As CommandLineArguments = New CommandLineArguments(lplPropsString)
        Dim dummy As New DataFactory(m_UniqueID)

        ' Reset to the caller's default before -i is read, so an absent -i means
        ' DefaultInputFormat rather than whatever format was set before.
        InputFomratType = DefaultInputFormat 'clear properties if format changes

        ' Unless mergeproperties is "true" in any letter case, both stored strings are cleared and
        ' this call starts from defaults. A missing argument gives Nothing, which VB treats as
        ' unequal to "true", so clearing happens by default.
        If args("mergeproperties")?.ToLower <> "true" Then
            Me.InputFormatProperties = ""
            Me.OutputFormatProperties = ""
        End If

        'parse input format
        If args("i") IsNot Nothing Then
            ' Matches enum names case-insensitively, then retries with an "I" suffix: "-i:evt"
            ' matches EVT directly, while "-i:csv" fails and then "csvI" matches CSVI.
            ' Enum.TryParse also accepts plain numbers, e.g. "3" gives CSVI.
            Dim strType As String = args("i")
            Dim intType As InputTypes
            If Not [Enum].TryParse(strType, True, intType) Then
                strType = strType & "I"
                If Not [Enum].TryParse(strType, True, intType) Then
                    Throw New Exception("Unknown input format For argument -i:" & args("i"))
                End If
            End If
            InputFomratType = intType
            ' Switching to a format other than the default drops the stored string, since its
            ' property names belong to a different properties class.
            If intType <> DefaultInputFormat Then InputFormatProperties = ""
        End If

        'Check for input file name
        Dim props As Object = GetInputFormatPropertiesObject(InputFomratType, Me.m_UniqueID)

        ' A config file replaces the stored string as the base layer; .lpliocfg files are plain
        ' text, other extensions are decrypted first, and a missing file throws out of this
        ' method.
        If args("ConfigFile") IsNot Nothing Then
            Dim strConfigFile As String = args("ConfigFile")
            Dim sFileContent = File.ReadAllText(strConfigFile)
            If strConfigFile.ToLower.EndsWith(".lpliocfg") Then
                LplHelpers.SetObject(props, sFileContent)
            Else
                LplHelpers.SetObject(props, Symmetric.QuickDecrypt(sFileContent))
            End If
        ElseIf Not String.IsNullOrWhiteSpace(InputFormatProperties) Then
            LplHelpers.SetObject(props, InputFormatProperties)
        End If
        ' Command-line arguments are applied last, so they override the defaults file, the config
        ' file and the stored values.
        LplHelpers.SetObjectFromCmdLineString(props, args)
        ' The merged object is serialized back so later RunQuery calls see the combined result.
        InputFormatProperties = LplHelpers.DumpObject(props)

        ' The output format is always reset, so an output format exists only when "-o" is given on
        ' this call.
        Dim previousOutputType As OutputTypes = Me.OutputFomratType
        Me.OutputFomratType = OutputTypes.None
        ' Without -o the stored output string is cleared even when mergeproperties is true.
        If args("o") Is Nothing Then Me.OutputFormatProperties = ""

        'parse output format
        If args("o") IsNot Nothing Then
            Dim strout As String = args("o")
            Dim intout As OutputTypes = OutputTypes.None
            ' Parses with the same two steps as -i but with an "O" suffix: "-o:nat" matches NAT
            ' directly, while "-o:csv" becomes "csvO" and matches CSVO.
            If Not [Enum].TryParse(strout, True, intout) Then
                strout = strout & "O"
                If Not [Enum].TryParse(strout, True, intout) Then
                    Throw New Exception("Unknown output format for argument -o:" & args("o"))
                End If
            End If

            OutputFomratType = intout
            ' The previous type was saved before the reset above, so the stored output string
            ' survives only when -o names the same type as before.
            If intout <> previousOutputType Then OutputFormatProperties = ""
            Dim outputProps As Object = GetOutputFormatPropertiesObject(intout)
            If Not String.IsNullOrWhiteSpace(OutputFormatProperties) Then LplHelpers.SetObject(outputProps, OutputFormatProperties)
            LplHelpers.SetObjectFromCmdLineString(outputProps, args)
            OutputFormatProperties = LplHelpers.DumpObject(outputProps)
        End If
    End Sub

    ''' <summary>
    '''     Will work with any kind of known input type, specifically dumps an object (text or array) to the output
    ''' </summary>
    ''' <param name="strCommand"></param>
    ''' <param name="props"></param>
    Private Sub GetOtherDataSourceData(strCommand As String, props As OtherDataSourceBase)
        _InputUnitsProcessed = 0
        _OutputUnitsProcessed = 0
        _OutputColumns = 0
        If m_Data IsNot Nothing Then m_Data.Dispose() 'clear previous results
        m_Data = Nothing

        ' GetData may return a DataSet, DataTable, IDataReader, String, another IEnumerable or any
        ' other object, and each is normalised into a DataSet below.
        Dim res = props.GetData(strCommand)

        'Convert object in to a dataset
        If TypeOf res Is DataSet Then
            m_Data = DirectCast(res, DataSet)
            ' For a DataSet the counts are summed across tables, e.g. tables of 10 rows by 3
            ' columns and 5 rows by 2 columns give 15 units and 5 columns.
            For Each dt As DataTable In m_Data.Tables
                _InputUnitsProcessed += dt.Rows.Count
                _OutputUnitsProcessed += dt.Rows.Count
                _OutputColumns += dt.Columns.Count
            Next
            If props.Output.Length > 0 Then Output.Append(props.Output.ToString())
        Else
            ' Every non-DataSet result is wrapped in a new DataSet named QueryResults, the same
            ' name the Log Parser path uses.
            Dim ds As New DataSet("QueryResults")

            If TypeOf res Is DataTable Then
                Dim dt As DataTable = DirectCast(res, DataTable)
                _InputUnitsProcessed = dt.Rows.Count
                _OutputUnitsProcessed = dt.Rows.Count
                _OutputColumns = dt.Columns.Count
                DataSetHelpers.MoveTablesToDataSet(ds, dt)
            ElseIf TypeOf res Is IDataReader Then
                ' DataTable.Load reads the reader to its end and builds the columns from the
                ' reader's schema.
                Dim dt As New DataTable
                dt.Load(DirectCast(res, IDataReader))
                _InputUnitsProcessed = dt.Rows.Count
                _OutputUnitsProcessed = dt.Rows.Count
                _OutputColumns = dt.Columns.Count
                DataSetHelpers.MoveTablesToDataSet(ds, dt)
            ElseIf TypeOf res Is String Then
                ' This String test must stay ahead of the IEnumerable branch, because String
                ' implements IEnumerable of Char and a text result would otherwise become a table
                ' of characters.
                Dim dt As New DataTable
                dt.Columns.Add("Return")
                dt.Rows.Add({res.ToString})
                ' Text results also go to Output, so they appear as console text as well as in the
                ' one-cell table.
                Output.Append(res.ToString)
                _InputUnitsProcessed = 1
                _OutputUnitsProcessed = 1
                _OutputColumns = 1
                DataSetHelpers.MoveTablesToDataSet(ds, dt)
            ElseIf TypeOf res Is IEnumerable Then
                ' ToDataTable is an extension from the imported helpers that turns the sequence's
                ' items into table rows.
                Dim dt As DataTable = DirectCast(res, IEnumerable).ToDataTable()
                _InputUnitsProcessed = dt.Rows.Count
                _OutputUnitsProcessed = dt.Rows.Count
                _OutputColumns = dt.Columns.Count
                DataSetHelpers.MoveTablesToDataSet(ds, dt)
            Else
                ' Any other object becomes a single "Return" cell holding its ToString text;
                ' unlike the String branch, it is not copied to Output.
                Dim dt As New DataTable
                dt.Columns.Add("Return")
                dt.Rows.Add({res.ToString})
                _InputUnitsProcessed = 1
                _OutputUnitsProcessed = 1
                _OutputColumns = 1
                DataSetHelpers.MoveTablesToDataSet(ds, dt)
            End If

            m_Data = ds
            ' Text the data source wrote to its own Output is appended after the result, in both
            ' the DataSet and the non-DataSet branches.
            If props.Output.Length > 0 Then Output.Append(props.Output.ToString())
        End If
    End Sub


    ''' <summary>
    ''' Reads the default value under InprocServer32 for the class id, which holds the registered
    ''' DLL path, and keeps the folder part. Example: "C:\Tools\Parser\engine.dll" becomes
    ''' "C:\Tools\Parser" and finally "C:\Tools\Parser\".
    ''' </summary>
    Public Shared Function GetLogParserInstallDir() As String
        Dim strPath As String = ""
        Try
            ' When the key is absent, GetValue returns Nothing and ToString throws; the exception
            ' is logged and the fallback below applies.
            strPath = Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\CLSID\{8CFEBA94-3FC2-45CA-B9A5-9EDACF704F66}\InprocServer32", "", "").ToString
            strPath = strPath.Substring(0, strPath.LastIndexOf("\"))
        Catch ex As Exception
            CommonServiceProviders.ExceptionHandler.HandleDebugException(ex)
        End Try
        ' The fallback depends on the operating system's bitness: the 32-bit Program Files folder
        ' on 64-bit Windows, the plain one otherwise.
        If strPath = "" Then
            If Environment.Is64BitOperatingSystem Then
                strPath = "C:\Program Files (x86)\Log Parser 2.2\"
            Else
                strPath = "C:\Program Files\Log Parser 2.2\"
            End If
        End If
        ' The result always ends in a backslash, so callers can append a file name directly.
        If Not strPath.EndsWith("\") Then strPath = strPath & "\"
        Return strPath
    End Function

    ''' <summary>
    ''' The comment marker follows the query language: an apostrophe for VB source, // for C#, # for
    ''' PowerShell, and "-- " for SQL-like queries, including MySQL and every other member.
    ''' </summary>
    Public Shared Function GetSampleComment(CurrentLogType As InputTypes) As String
        Dim queryCommentPrefix As String
        Select Case CurrentLogType
            Case InputTypes.VbDotNetDataSource
                queryCommentPrefix = "'"
            Case InputTypes.CsDotNetDataSource
                queryCommentPrefix = "//"
            Case InputTypes.PowerShellScript
                queryCommentPrefix = "#"
            Case InputTypes.MySQL
                queryCommentPrefix = "-- "
            Case Else
                queryCommentPrefix = "-- "
        End Select

        Dim res As String = $"{queryCommentPrefix} This is a sample ""{EnumDescriptionAttribute.GetEnumDescription(CurrentLogType)}"" query. You can change query type and its properties from the toolbar."

        ' These three extra lines always use "-- ", since only built-in plugin formats get them
        ' and those formats take SQL-like queries.
        If IsLogParserLizardBuiltInInputFormat(CurrentLogType) Then
            res &= vbCrLf & "-- All built in LPL plugins can read .gz (gzip) or single file .zip compressed logs. To compress files and save storage space, you can use popular tools like gzip or 7zip."
            res &= vbCrLf & "-- After compression files can also be encrypted (check LPL Tools folder and find a helper .BAT script for compression and/or encryption of log files that you can modify)."
            res &= vbCrLf & "-- These plugins can also read files from: Windows file system, http(s), ftp(s) and standard output (stdout) of console applications."
        End If

        Return res
    End Function

    Public Shared Function GetSampleQuery(CurrentLogType As InputTypes) As String
        ' Returned for every format without its own text. This includes LOG4NET, REGEX and
        ' TEXTFILEREGEX, whose cases are empty, and members with no case, such as COMPLUGIN or
        ' DelimiterSeparatedValues.
        Dim retValue As String = "SELECT TOP 100 * FROM 'c:\LogFiles\*.log'" 'default query
        Select Case CurrentLogType
            Case InputTypes.ADSI
                retValue = "SELECT PropertyValue FROM LDAP://mydomain.mycompany.com WHERE PropertyName = 'comment'"
            Case InputTypes.BINI
                retValue = "SELECT TOP 20 UriStem, COUNT(*) AS Hits FROM <www.margiestravel.com> GROUP BY UriStem ORDER BY Hits DESC"
            Case InputTypes.CSVI
                retValue = "SELECT QUANTIZE([(PDH-CSV 4.0) (Pacific Daylight Time)(420)], 60) AS Minute, AVG([\\GAB1\Processor(_Total)\% Processor Time]) AS AVGProcessor FROM PerfMon_000001.csv GROUP BY Minute"
            Case InputTypes.ETWI
                retValue = "SELECT * FROM ExampleTrace.etl"
            Case InputTypes.EVT, InputTypes.WindowsEventLogEx
                retValue = "SELECT TOP 100 * FROM System"
            Case InputTypes.EvtxECmd
                retValue = "SELECT TOP 100 * FROM c:\logs\System.evtx"
            Case InputTypes.FS
                retValue = "SELECT TOP 100 Path, Name, Size FROM C:\ProgramData\*.* ORDER BY Size DESC"
            Case InputTypes.HTTPERRI
                retValue = "SELECT sc-status, PROPCOUNT(*) AS Percentage FROM HTTPERR GROUP BY sc-status ORDER BY Percentage DESC"
            Case InputTypes.MediaFiles
                retValue = "SELECT TOP 100 * FROM C:\MyVideos\*.*"
            Case InputTypes.IISI
                retValue = "SELECT TOP 20 Target, COUNT(*) AS Hits FROM LogFiles\*.log GROUP BY Target ORDER BY Hits DESC"
            Case InputTypes.IISODBCI
                retValue = "SELECT TOP 20 Target, COUNT(*) AS Hits FROM <www.mysite.com> GROUP BY Target ORDER BY Hits DESC"
            Case InputTypes.IISW3C, InputTypes.W3CLogEx
                retValue = "SELECT TOP 20 cs-uri-stem, COUNT(*) AS Hits FROM 'C:\inetpub\logs\LogFiles\W3SVC1\*.log' GROUP BY cs-uri-stem ORDER BY Hits DESC"
            Case InputTypes.LOG4NET
            'Nothing...
            Case InputTypes.NCSAI
                retValue = "SELECT EXTRACT_TOKEN(Request, 0, ' ') AS Verb, EXTRACT_TOKEN(Request, 1, ' ') AS URI, EXTRACT_TOKEN(Request, 2, ' ') AS Version FROM ncsa9.log"
            Case InputTypes.NETMON
                retValue = "SELECT QUANTIZE(DateTime, 1) AS Second, SUM(FrameBytes) FROM MyCapture.cap GROUP BY Second"
            Case InputTypes.REGEX
            'Nothing
            Case InputTypes.REGI
                retValue = "SELECT TOP 100 * FROM \HKLM"
            Case InputTypes.TEXTFILEREGEX
            'Nothing
            Case InputTypes.TEXTLINEI, InputTypes.TextLineEx
                retValue = "SELECT COUNT(DISTINCT Text) FROM 'c:\TextFiles\*.txt', \\MyServer\FileShare\*.tsv, http://www.mysite.com/example.tsv WHERE Text LIKE '%href%'"
            Case InputTypes.TEXTWORDI
                retValue = "SELECT Text, COUNT(*) FROM MyFile.txt GROUP BY Text ORDER BY COUNT(*) DESC"
            Case InputTypes.TSVI
                retValue = "SELECT TOP 100 * FROM c:\Test\*.txt"
            Case InputTypes.URLSCANI
                retValue = "SELECT DISTINCT REVERSEDNS(ClientIP) FROM URLSCAN"
            Case InputTypes.W3CI
                retValue = "SELECT DISTINCT src-ip FROM pfirewall.log WHERE action='DROP'"
            Case InputTypes.XMLI
                retValue = "SELECT title FROM http://blogs.msdn.com/MainFeed.aspx#/rss/channel/item"
            Case InputTypes.OLEDB
                retValue = "SELECT TOP 100 * FROM Company"
            Case InputTypes.TSQL
                retValue = "SELECT * FROM INFORMATION_SCHEMA.TABLES ORDER BY TABLE_TYPE, TABLE_NAME"
            Case InputTypes.MicrosoftSqlServerCompact
                retValue = "SELECT TABLE_NAME, TABLE_TYPE FROM INFORMATION_SCHEMA.TABLES ORDER BY TABLE_TYPE, TABLE_NAME"
            Case InputTypes.MySQL
                retValue = "SELECT * FROM sakila.film_list"
            Case InputTypes.SQLite
                ' The literal spans two source lines, so the sample contains a real line break
                ' between the statements.
                retValue = "DROP TABLE IF EXISTS [WinEvents]; CREATE VIRTUAL TABLE [WinEvents] USING ParsingModule('System,Application', '-i:EVT');
SELECT * FROM WinEvents LIMIT 1000;"
            Case InputTypes.FQL
                retValue = "DEPRECATED INPUT FORMAT. THIS QUERY TYPE CANT BE USED ANYMORE."
            Case InputTypes.BigQuery
                retValue = "DEPRECATED INPUT FORMAT. THIS QUERY TYPE CANT BE USED ANYMORE."
            Case InputTypes.UltimateDatesTable
                ' The range is computed from today's date on each call, running from one year
                ' before to one year after, formatted yyyy-MM-dd and separated by a comma.
                retValue = $"-- You can use dates in From (comma separated range) or write DEFAULT to use default dates range specified in Input Format Properties{vbCrLf}SELECT * FROM {Date.Today.AddYears(-1):yyyy-MM-dd},{Date.Today.AddYears(1):yyyy-MM-dd}"
            Case InputTypes.UltimateNumbersTable
                retValue = $"-- You can use numbers in From (comma separated range and step) or write DEFAULT to use default dates range specified in Input Format Properties{vbCrLf}SELECT * FROM 1, 1000, 3"
            Case InputTypes.HtmlTableReader
                retValue = $"SELECT Number, [First Name], [Last Name], [Points] FROM 'http://www.w3schools.com/html/html_tables.asp' WHERE Number IS NOT NULL"
            Case InputTypes.ExcelFileReader
                retValue = $"SELECT * FROM 'c:\Documents\ExcelFile.xls'"
            Case InputTypes.VbDotNetDataSource
                retValue = $"'The code must return an object when run in SimpleMode (VB code is written as a single function that returns an object). 
'ToDataTable() is a built in helper extension method to convert IEnumerable objects to DataTable (helpful when using LINQ)
'For more complex code a full namespace and class can be created (set SimpleMode property to False).
Dim dt as DataTable = (From p In System.Diagnostics.Process.GetProcesses() _
       Order By p.PrivateMemorySize64 Descending _
        Select p).Skip(0).Take(10).ToDataTable()
Return dt 'this sample returns object of type DataTable (DataSet and IEnumerable objects are also supported. Other types will be converted using ToString)"
            Case InputTypes.CsDotNetDataSource
                ' Doubled braces in the interpolated string produce single braces in the C# text,
                ' and doubled quotes produce one quote character.
                retValue = $"using System.Diagnostics;
namespace LplDotNetDataSource
{{
	class EvalRuntimeClass
	{{
		public object EvaluateIt()
		{{
			//This is a sample ""C Sharp .Net Data Source"" query. You can change query type and its properties from the toolbar.
			//The code must return an object when run in SimpleMode (C Sharp code is written as a single function that returns an object). 
			//For more complex code a full namespace and class can be created (set SimpleMode property to False).
			return Process.GetProcesses();
			//this sample returns object of type IEnumerable (DataTable, DataSet and IEnumerable objects are also supported. Other types will be converted using ToString() method)
		}}
	}}
}}"
            Case InputTypes.PowerShellScript
                retValue = $"dir c:\"
            Case InputTypes.RegularExpressionEnhanced, InputTypes.GrokParser
                ' #LPL_USER_FILES_FOLDER# is left in the text as written; the code that reads the
                ' query is responsible for replacing it.
                retValue = "SELECT TOP 100 * FROM '#LPL_USER_FILES_FOLDER#\AppData\Logs\Log Parser Lizard.log' -- CONSTANT IS USED TO LOCATE LOG FILE"
            Case InputTypes.log4jXML
                retValue = "SELECT TOP 100 * FROM '#LPL_USER_FILES_FOLDER#\Samples\SampleLogs\log4netXML.log' -- CONSTANT IS USED TO LOCATE LOG FILE"
            Case InputTypes.JSonLog
                retValue = "SELECT TOP 100 * FROM '#LPL_USER_FILES_FOLDER#\Samples\SampleLogs\JSonLogFile.log' -- CONSTANT IS USED TO LOCATE LOG FILE"
            Case Else

        End Select
        Return retValue
    End Function
#End Region 'internal parsing of log parser plugins ==================================================================================================================

#Region "IDisposable Support"
    ' To detect redundant calls
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue makes repeated Dispose calls harmless. Data is disposed only when
        ' disposing is True, while clearing the field and closing the recordset happen either way.
        If Not Me.disposedValue Then
            If disposing Then
                Data?.Dispose()
            End If

            m_Data = Nothing
            ' The null-conditional call skips the close when no Log Parser query has run on this
            ' instance.
            m_RecordSet?.close()
            Me.disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
