Imports System.ComponentModel
Imports System.Diagnostics.Eventing.Reader

''' <summary>
''' Reads Windows event logs through the event log query API. The input is a log name (for
''' example, Application) or the path of an .evtx file.
''' </summary>
Public Class WindowsEventLogEx
    Inherits EnumerableInputContext

    <Category("2. Reading"), Description("If True, reads records in reverse order (newest events first)."), DefaultValue(True)>
    Public Property ReverseDirection As Boolean = True

    <Category("2. Reading"), Description("XPath query that filters the events. Default is all events."), DefaultValue("*")>
    Public Property Query As String = "*"

    Public Overrides Function GetInputTypeCode() As String
        Return "EVT"
    End Function

    Protected Overrides Sub InitValueExtractor()
        ValueExtractor = New InputOutput.ValueExtractors.ObjectPropertiesValueExtractor(GetType(EventRecordEx))
    End Sub

    Protected Overrides Sub OpenInputImplementation(from As String)
        ' Quotes and spaces around the input are dropped, so a quoted path works.
        Dim source = from.Trim(""""c, "'"c, " "c)
        ' Only a rooted path is read as a file. Anything else, including a relative .evtx path, is
        ' taken as a log name. Query is applied as the XPath filter.
        Dim q As New EventLogQuery(source, If(IO.Path.IsPathRooted(source), PathType.FilePath, PathType.LogName), Query) With {.ReverseDirection = ReverseDirection}
        ' Nothing is opened here; the reader is created when the rows are first enumerated.
        Items = GetEntries(q)
    End Sub

    Private Iterator Function GetEntries(q As EventLogQuery) As IEnumerable(Of EventRecordEx)
        Using reader As New EventLogReader(q)
            Dim e = reader.ReadEvent()
            While e IsNot Nothing
                ' EventRecordEx copies every value it needs in its constructor, so the record can
                ' be disposed once the consumer moves to the next row.
                Yield New EventRecordEx(e)
                e.Dispose()
                e = reader.ReadEvent()
            End While
        End Using
    End Function

    Public Class EventRecordEx
        Public Sub New(e As EventRecord)
            ' Absent values become 0 or Date.MinValue rather than Nothing.
            RecordId = e.RecordId.GetValueOrDefault()
            TimeCreated = e.TimeCreated.GetValueOrDefault()
            EventId = e.Id
            Level = e.Level.GetValueOrDefault()
            Provider = e.ProviderName
            LogName = e.LogName
            MachineName = e.MachineName
            ' The user's SID as text, or Nothing when the event has none.
            UserId = e.UserId?.Value
            Try
                ' A message that cannot be formatted is left Nothing instead of stopping the read.
                Message = e.FormatDescription()
            Catch ex As EventLogException
                Message = Nothing
            End Try
        End Sub

        Public ReadOnly Property RecordId As Long
        Public ReadOnly Property TimeCreated As Date
        Public ReadOnly Property EventId As Integer
        Public ReadOnly Property Level As Integer
        Public ReadOnly Property Provider As String
        Public ReadOnly Property LogName As String
        Public ReadOnly Property MachineName As String
        Public ReadOnly Property UserId As String
        Public ReadOnly Property Message As String
    End Class
End Class
