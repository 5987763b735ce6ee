' Reads classic Windows event logs through System.Diagnostics.EventLog and feeds each entry to the
' log parser as an EventRecordXP object. OpenInputImplementation splits the From text into log
' names or file paths and stores them in _fromEntities. It then sets Items to the lazy GetEntries
' iterator, which walks every computer, then every log or file, then every entry. Each yielded
' record holds a reference back to this reader and reads settings such as IncludeMessage,
' FormatMsg and IncludeStrings only when a property is read. GetEntries depends on
' OpenInputImplementation having run first, because that call fills _fromEntities.
Imports AlreLor.InputOutput.LogParser
Imports System.Text.RegularExpressions
Imports AlreLor.InputOutput.ValueExtractors
Imports System.ComponentModel

Public Class WindowsEventLogXP
    Inherits EnumerableInputContext

    <Category("1. Connection")>
    <Description("Comma-separated list of computer names to read Windows Event Logs from. Leave empty for the local computer. Remote access permissions are required.")>
    <DefaultValue("")>
    Public Property Computers As String = ""
    Public Overrides Function GetInputTypeCode() As String
        Return "EVTXP"
    End Function

    <Category("2. Reading")>
    <Description("If True, reads records in reverse order (newest events first).")>
    <DefaultValue(True)>
    Public Property ReverseDirection As Boolean = True

    <Category("2. Reading")>
    <Description("Separator used when joining multi-value fields (for example, event replacement strings). Default is '|'.")>
    <DefaultValue("|")>
    Public Property StringsSeparator As String = "|"

    <Category("4. Error handling")>
    <Description("If True, ignores non-fatal errors while reading event records. If False, errors are thrown and reading stops.")>
    <DefaultValue(False)>
    Public Property IgnoreErrors As Boolean = False

    <Category("3. Performance")>
    <Description("If True, populates the Strings field from the event record replacement strings. Warning: may reduce performance on large datasets.")>
    <DefaultValue(True)>
    Public Property IncludeStrings As Boolean = True

    <Category("3. Performance")>
    <Description("Controls whether to include the formatted Message field. Messages may be expensive to resolve and can reduce performance.")>
    <DefaultValue(IncludeMessageEnum.Always)>
    Public Property IncludeMessage As IncludeMessageEnum = IncludeMessageEnum.Always

    <Category("2. Reading")>
    <Description("If True, normalizes whitespace in the Message field (collapses multiple whitespace characters to a single space) for improved readability.")>
    <DefaultValue(False)>
    Public Property FormatMsg As Boolean = False

    ''' <summary>
    ''' Only used for rooted paths, where it is passed to UnglobFilesRecurse. Plain log names are
    ''' never expanded.
    ''' </summary>
    <Category("2. Reading")>
    <Description("Maximum number of subdirectory recursion levels when loading EVTX files from disk (for example, 'C:\Logs\*.evtx'). 0 disables recursion; -1 enables unlimited recursion.")>
    <DefaultValue(0)>
    Public Property Recurse As Integer = 0

    ''' <summary>
    ''' Filled by OpenInputImplementation from the From text and read by GetEntries on each computer
    ''' pass.
    ''' </summary>
    Private _fromEntities As String() = Nothing

    ''' <summary>
    ''' Reset on every open. It lets the "(all logs)" source skip errors at all three levels of
    ''' GetEntries without changing IgnoreErrors.
    ''' </summary>
    Private _ignoreErrorsForOpen As Boolean = False

    ''' <summary>
    ''' Splits at a comma or semicolon together with the whitespace around it. The lookahead and its
    ''' inner lookbehind test whether the separator lies inside a quote-delimited segment, and in
    ''' that case no split happens there. The regex is shared and compiled once for all instances.
    ''' </summary>
    Private Shared _fromSeparatorRegex As Regex = New Regex("\s*[;,]\s*(?!(?<=(?:^|[;,])\s*""""(?:[^""""]|""""""""|\\"""")*[;,]\s*)(?:[^""""]|""""""""|\\"""")*""""\s*(?:[;,]|$))", RegexOptions.Compiled)

    Protected Overrides Sub InitValueExtractor()
        ' Bound to EventRecordXP because that is the element type GetEntries yields.
        ValueExtractor = New ObjectPropertiesValueExtractor(GetType(EventRecordXP))
    End Sub

    Protected Overrides Sub OpenInputImplementation(ByVal fromText As String)
        Me.RecordIndex = 0
        _fromEntities = _fromSeparatorRegex.Split(fromText)
        ' The "(all logs)" open ignores errors for this open only; IgnoreErrors is left as set.
        _ignoreErrorsForOpen = False
        ' Uses the From property rather than fromText. If From is Nothing, ?. yields Nothing,
        ' String.Compare orders it before any string, and the flag stays False.
        If String.Compare(Me.[From]?.Trim(""""c, "'"c), "(all logs)", ignoreCase:=True) = 0 Then
            _ignoreErrorsForOpen = True
        End If
        ' GetEntries is an iterator, so no log is opened here. Opening and reading errors appear
        ' only when the parser calls MoveNext.
        Items = GetEntries().GetEnumerator()
    End Sub

    Protected Overrides Sub CloseInputImplementation(ByVal abort As Boolean)
        ' The EventLog objects are not released here. The iterator's Finally disposes them when a
        ' log's loop ends or when the enumerator is disposed.
        MyBase.CloseInputImplementation(abort)
    End Sub

    Protected Iterator Function GetEntries() As IEnumerable(Of EventRecordXP)

        ' For example, "srv1, srv2" gives "srv1" and " srv2", and the Trim below removes the
        ' space.
        Dim computers As String() = Me.Computers.Split(","c)

        For Each computer As String In computers
            Dim evtLogSource As String = computer?.Trim

            ' A failure for one computer is swallowed when errors are ignored, and the loop goes
            ' on to the next computer.
            Try
                Dim filePaths As New List(Of String)
                ' Data sources enumeration.
                For Each f As String In _fromEntities
                    ' Quotes are stripped first so that rooted tests work on quoted paths. A
                    ' rooted value such as a path with a wildcard is expanded into files, while
                    ' anything else, such as System, is kept as a log name.
                    Dim evtLogFile As String = f.Trim(""""c, "'"c)
                    If IO.Path.IsPathRooted(evtLogFile) Then
                        filePaths.AddRange(InputOutput.MultiFileTextReaderFactory.UnglobFilesRecurse(evtLogFile, Me.Recurse, True))
                    Else
                        filePaths.Add(evtLogFile)
                    End If
                Next

                ' enumerating the files matching a specific file filter.
                For Each evtLogFile As String In filePaths
                    Try
                        ' Trimmed again because paths returned by the glob step are not trimmed.
                        evtLogFile = evtLogFile.Trim(""""c, "'"c)

                        ' Opening current Event Log (local computer if no computer name is given).
                        Dim evt As EventLog
                        ' An empty or blank computer entry opens the log on the local machine.
                        ' Otherwise the trimmed name is passed as the machine name.
                        If String.IsNullOrWhiteSpace(evtLogSource) Then
                            evt = New EventLog(evtLogFile)
                        Else
                            evt = New EventLog(evtLogFile, evtLogSource)
                        End If
                        Try
                            evt.EnableRaisingEvents = False
                            ' Count is taken once, so entries written after this point are not
                            ' read in this pass.
                            Dim len As Integer = evt.Entries.Count
                            Dim i As Integer = 0
                            Do While i < len
                                Try
                                    Dim evtRec As New EventRecordXP(Me, evt)
                                    If Me.ReverseDirection Then
                                        ' This maps i to the mirror index. With len = 5, i = 0
                                        ' reads Item(4) and i = 4 reads Item(0).
                                        evtRec.SetEventRecord(evt.Entries.Item((len - i) - 1))
                                    Else
                                        evtRec.SetEventRecord(evt.Entries.Item(i))
                                    End If
                                    ' The iterator pauses here. Each record gets its own wrapper,
                                    ' so a record the consumer holds is not changed by later ones.
                                    Yield evtRec
                                Catch ex As Exception
                                    ' A failing entry is skipped when errors are ignored. i is
                                    ' incremented outside the Try, so the loop still advances.
                                    If Not (Me.IgnoreErrors OrElse _ignoreErrorsForOpen) Then
                                        Throw
                                    End If
                                End Try
                                i = i + 1
                            Loop
                        Finally
                            ' This runs only after the consumer asks for the record after this
                            ' log's last one. Records from this log are read while the EventLog is
                            ' still open only if the consumer reads them before advancing.
                            evt.Dispose()
                        End Try
                    Catch ex As Exception
                        ' Catches failures in opening or counting one log or file, so only that
                        ' source is skipped when errors are ignored.
                        If Not (Me.IgnoreErrors OrElse _ignoreErrorsForOpen) Then
                            Throw
                        End If
                    End Try
                Next
            Catch ex As Exception
                If Not (Me.IgnoreErrors OrElse _ignoreErrorsForOpen) Then
                    Throw
                End If
            End Try
        Next
    End Function
    ''' <summary>
    ''' Checked by EventRecordXP.Message to decide whether the text is resolved.
    ''' </summary>
    Public Enum IncludeMessageEnum
        Always = 1
        OnlyOnErrors = 2
        OnlyOnErrorsAndWarnings = 3
        Never = 4
    End Enum

    ''' <summary>
    ''' Wraps one EventLogEntry, the EventLog it came from, and the owning reader. Every property is
    ''' computed when it is read, using the reader's settings at that moment.
    ''' </summary>
    Public Class EventRecordXP

        Private m_EventInstance As EventLogEntry

        Private m_reader As WindowsEventLogXP

        Private m_EventLogInstance As EventLog


        ''' <summary>
        ''' The Lazy is created per record, so the compiled regex is built only for records whose
        ''' Message is read with FormatMsg set.
        ''' </summary>
        Private m_regexFormatMessage As Lazy(Of Regex) = New Lazy(Of Regex)(Function() New Regex("\s+", RegexOptions.Compiled))

        Public Sub New(ByRef reader As WindowsEventLogXP, ByRef eventLogInstance As EventLog)
            m_reader = reader
            m_EventLogInstance = eventLogInstance
        End Sub

        Public Sub SetEventRecord(ByVal evtRecord As EventLogEntry)
            m_EventInstance = evtRecord
        End Sub

        Public Function GetEventRecord() As EventLogEntry
            Return m_EventInstance
        End Function

        Public ReadOnly Property TimeGenerated() As Date
            Get
                Return m_EventInstance.TimeGenerated
            End Get
        End Property

        Public ReadOnly Property TimeWritten() As Date
            Get
                Return m_EventInstance.TimeWritten
            End Get
        End Property

        Public ReadOnly Property EventTypeName() As String
            Get
                Return m_EventInstance.EntryType.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Fixed value based on the description of the EntryType object as described
        ''' on msdn (1:error, 2:warning, 4:information)
        ''' </summary>
        Public ReadOnly Property EventType() As Byte
            Get
                Return CInt(m_EventInstance.EntryType)
            End Get
        End Property

        Public ReadOnly Property EventID() As Long
            Get
                Return m_EventInstance.InstanceId
            End Get
        End Property

        Public ReadOnly Property Source() As String
            Get
                Return m_EventInstance.Source
            End Get
        End Property

        Public ReadOnly Property Category() As String
            Get
                Return m_EventInstance.Category
            End Get
        End Property

        Public ReadOnly Property Message() As String
            Get
                Dim m As String = Nothing

                ' AndAlso binds tighter than OrElse, so the three tests stand apart. For example,
                ' a Warning under OnlyOnErrors matches none of them and returns Nothing, and Never
                ' always returns Nothing.
                If m_reader.IncludeMessage = WindowsEventLogXP.IncludeMessageEnum.Always OrElse
                   (EventType = EventLogEntryType.Error AndAlso m_reader.IncludeMessage = WindowsEventLogXP.IncludeMessageEnum.OnlyOnErrors) OrElse
                   (EventType = EventLogEntryType.Error Or EventType = EventLogEntryType.Warning) AndAlso m_reader.IncludeMessage = WindowsEventLogXP.IncludeMessageEnum.OnlyOnErrorsAndWarnings Then

                    Try
                        ' Resolving the message can throw, for example when the source's message
                        ' resources cannot be loaded.
                        m = m_EventInstance.Message
                    Catch ex As Exception
                        ' The error text becomes the field value, so one unreadable message does
                        ' not stop the read.
                        m = String.Format("LPL Reading Error: {0}", ex.Message)
                    End Try

                    If m IsNot Nothing AndAlso m_reader.FormatMsg Then
                        ' Collapses every run of whitespace, line breaks included, so "a\r\n  b"
                        ' becomes "a b".
                        m = m_regexFormatMessage.Value.Replace(m, " ")
                    End If
                End If

                Return m
            End Get
        End Property

        Public ReadOnly Property UserAccountName() As String
            Get
                Return m_EventInstance.UserName
            End Get
        End Property

        Public ReadOnly Property MachineName() As String
            Get
                Return m_EventInstance.MachineName
            End Get
        End Property

        Public ReadOnly Property Log() As String
            Get
                Return m_EventLogInstance.Log
            End Get
        End Property

        Public ReadOnly Property LogDisplayName() As String
            Get
                Return m_EventLogInstance.LogDisplayName
            End Get
        End Property

        Public ReadOnly Property EntryType() As Byte
            Get
                Return CInt(m_EventInstance.EntryType)
            End Get
        End Property

        Public ReadOnly Property CategoryNumber() As Short
            Get
                Return m_EventInstance.CategoryNumber
            End Get
        End Property

        Public ReadOnly Property EventIndex() As Integer
            Get
                Return m_EventInstance.Index
            End Get
        End Property

        Public ReadOnly Property Strings() As String
            Get
                ' Joins the replacement strings with the separator. For example, {"x", "y"} with
                ' "|" gives "x|y".
                Return If(m_reader.IncludeStrings, String.Join(m_reader.StringsSeparator, m_EventInstance.ReplacementStrings), Nothing)
            End Get
        End Property

        Public ReadOnly Property Data() As String
            Get
                ' Also controlled by IncludeStrings. A missing or empty data array yields Nothing
                ' rather than an empty string.
                If m_reader.IncludeStrings AndAlso m_EventInstance.Data IsNot Nothing AndAlso m_EventInstance.Data.Length > 0 Then
                    Return Utilities.StringHelpers.ByteArrayToAsciiString(m_EventInstance.Data, False, "."c)
                End If
                Return Nothing
            End Get
        End Property
    End Class
End Class
