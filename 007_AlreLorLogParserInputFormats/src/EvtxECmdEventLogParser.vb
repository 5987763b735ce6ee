' Reads Windows event log streams through the evtx library and exposes each event as an
' EvtxECmdRecord whose properties supply the row values. Opening an input does three things: it
' resolves the maps directory, loads the maps unless the shared flag says they are already loaded,
' and installs a lazy iterator over GetEntries. Because that iterator runs nothing until it is
' first advanced, the maps are in place before any record is parsed. GetEntries walks every stream
' matched by From and Recurse, updates the inherited CurrentStreamName and StreamRecordIndex for
' each record, and disposes each stream when done. Option Compare Text makes the string comparison
' in the MapsDirectory setter case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.IO

Public Class EvtxECmdEventLogParser
    Inherits MultiStreamReaderInputContextBase

    ''' <summary>
    ''' Relative by default; OpenInputImplementation resolves a relative value against the user
    ''' documents folder.
    ''' </summary>
    Private m_MapsDirectory As String = "EvtxECmd\Maps"

    Public Overrides Function GetInputTypeCode() As String
        Return "EVTXECMD"
    End Function

    <Description("EvtxECmd Maps directory. Stored under the Documents folder by default. Must be updated manually (e.g., via Git). The application does not auto-update maps from the EvtxECmd repository (https://github.com/EricZimmerman/evtx).")>
    <DefaultValue("EvtxECmd\Maps")>
    <Category("1. EvtxECmd configuration")>
    <Editor("AlreLor.WinForms.PropertyGrid.PropertyHelper_SelectFolder, AlreLor.WinForms", GetType(UITypeEditor))>
    Public Property MapsDirectory As String
        Get
            Return m_MapsDirectory
        End Get
        Set(value As String)
            ' Only a real change raises the shared reload flag, and under Option Compare Text a
            ' change of letter case alone, such as EvtxECmd\maps versus EvtxECmd\Maps, does not
            ' count as one.
            If m_MapsDirectory <> value Then
                m_MapsDirectory = value
                LoadMaps = True
            End If
        End Set
    End Property


    Protected Overrides Sub InitValueExtractor()
        ' The extractor is built from the EvtxECmdRecord type, which is the type GetEntries
        ' yields, so the two have to stay in step.
        ValueExtractor = New InputOutput.ValueExtractors.ObjectPropertiesValueExtractor(GetType(EvtxECmdRecord))
    End Sub

    ''' <summary>
    ''' Shared by every instance, so a load done through one parser is not repeated by the others
    ''' until some instance's MapsDirectory setter raises the flag again.
    ''' </summary>
    Public Shared Property LoadMaps As Boolean = True

    Protected Overrides Sub OpenInputImplementation(from As String)
        RecordIndex = 0
        ' Nothing in GetEntries runs during this method, because it is an iterator, so the maps
        ' loaded below are already in place when the first record is parsed.
        Items = GetEntries().GetEnumerator()


        Dim mapsDir As String
        ' Example: the default EvtxECmd\Maps becomes EvtxECmd\Maps under UserDocsFolder, while a
        ' rooted path such as D:\Maps is used unchanged; GetFullPath then normalises either form.
        If Path.IsPathRooted(MapsDirectory) Then
            mapsDir = MapsDirectory
        Else
            mapsDir = Path.Combine(CommonServiceProviders.AppContext.UserDocsFolder, MapsDirectory)
        End If

        If LoadMaps Then
            evtx.EventLog.LoadMaps(Path.GetFullPath(mapsDir))
            ' The flag is cleared only after LoadMaps returns; if LoadMaps throws, the flag stays
            ' set and the next open tries the load again.
            LoadMaps = False
        End If

    End Sub

    Protected Overrides Sub CloseInputImplementation(abort As Boolean)
        MyBase.CloseInputImplementation(abort)
    End Sub


    ''' <summary>
    ''' Read-only wrapper over one evtx.EventRecord; each property forwards to the wrapped record
    ''' when it is read, except the two conversions below.
    ''' </summary>
    Public Class EvtxECmdRecord
        Private e As evtx.EventRecord

        Public Sub New(evxevnt As evtx.EventRecord)
            e = evxevnt
        End Sub

        Public ReadOnly Property RecordNumber As Long
            Get
                Return e.RecordNumber
            End Get
        End Property

        Public ReadOnly Property EventRecordId As Long
            Get
                Dim result As Long
                ' The id arrives as text; a non-numeric or empty value yields 0 instead of an
                ' error, so 4625 parses to 4625 while abc gives 0.
                If Long.TryParse(e.EventRecordId, result) Then Return result
                Return 0
            End Get
        End Property

        Public ReadOnly Property TimeCreated As Date
            Get
                ' Converted to a DateTime with UTC kind, so every row uses one time base whatever
                ' offset the source value carried.
                Return e.TimeCreated.UtcDateTime
            End Get
        End Property

        Public ReadOnly Property EventId As Integer
            Get
                Return e.EventId
            End Get
        End Property

        Public ReadOnly Property Level As String
            Get
                Return e.Level
            End Get
        End Property

        Public ReadOnly Property Provider As String
            Get
                Return e.Provider
            End Get
        End Property

        Public ReadOnly Property Channel As String
            Get
                Return e.Channel
            End Get
        End Property

        Public ReadOnly Property ProcessId As Integer
            Get
                Return e.ProcessId
            End Get
        End Property

        Public ReadOnly Property ThreadId As Integer
            Get
                Return e.ThreadId
            End Get
        End Property

        Public ReadOnly Property Computer As String
            Get
                Return e.Computer
            End Get
        End Property

        Public ReadOnly Property UserId As String
            Get
                Return e.UserId
            End Get
        End Property

        Public ReadOnly Property MapDescription As String
            Get
                Return e.MapDescription
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return e.UserName
            End Get
        End Property

        Public ReadOnly Property RemoteHost As String
            Get
                Return e.RemoteHost
            End Get
        End Property

        Public ReadOnly Property PayloadData1 As String
            Get
                Return e.PayloadData1
            End Get
        End Property

        Public ReadOnly Property PayloadData2 As String
            Get
                Return e.PayloadData2
            End Get
        End Property

        Public ReadOnly Property PayloadData3 As String
            Get
                Return e.PayloadData3
            End Get
        End Property

        Public ReadOnly Property PayloadData4 As String
            Get
                Return e.PayloadData4
            End Get
        End Property

        Public ReadOnly Property PayloadData5 As String
            Get
                Return e.PayloadData5
            End Get
        End Property

        Public ReadOnly Property PayloadData6 As String
            Get
                Return e.PayloadData6
            End Get
        End Property

        Public ReadOnly Property ExecutableInfo As String
            Get
                Return e.ExecutableInfo
            End Get
        End Property

        Public ReadOnly Property HiddenRecord As Boolean
            Get
                Return e.HiddenRecord
            End Get
        End Property

        Public ReadOnly Property SourceFile As String
            Get
                Return e.SourceFile
            End Get
        End Property

        Public ReadOnly Property Keywords As String
            Get
                Return e.Keywords
            End Get
        End Property

        Public ReadOnly Property Payload As String
            Get
                Return e.Payload
            End Get
        End Property


    End Class

    Private Iterator Function GetEntries() As IEnumerable(Of EvtxECmdRecord)
        ' This is a copy, so each enumeration gets its own budget. With ErrorsToIgonre = 3, the
        ' first three failing streams are skipped and the fourth failure is rethrown. With 0 or
        ' less, the first failure is rethrown.
        Dim ErrosToIgnore As Integer = ErrorsToIgonre
        ' Each pair carries the stream name in Item1 and the open stream in Item2. The Finally
        ' below disposes the stream in every case: after all its records are read, after a parse
        ' error, or when the consumer stops early and disposes the enumerator.
        For Each p In InputOutput.StreamFactory.GetStreams([From], Recurse)
            Dim s As IO.Stream = p.Item2
            Try
                CurrentStreamName = p.Item1
                ' Reset per stream and incremented before each yield, so it is 1-based: the third
                ' event of a file is reported as StreamRecordIndex 3 while that record is current.
                StreamRecordIndex = 0L
                Dim evxlog As New evtx.EventLog(p.Item2)
                For Each evxevnt As evtx.EventRecord In evxlog.GetEventRecords
                    StreamRecordIndex += 1

                    Yield New EvtxECmdRecord(evxevnt)
                Next
            Catch ex As Exception
                ' A failure part way through a stream keeps the records already yielded from it
                ' but drops the rest of that stream, then moves on to the next stream if the
                ' budget allows.
                ErrosToIgnore -= 1
                If ErrosToIgnore < 0 Then
                    Throw
                End If
            Finally
                If s IsNot Nothing Then s.Dispose()
            End Try
        Next

    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        ' Each call starts a fresh enumeration, so the error budget and the per-stream counters
        ' start over.
        Return GetEntries().GetEnumerator()
    End Function

End Class
