' Splits each input stream into text records and hands each record to a regular-expression value
' extractor that turns it into fields. By default a record begins at each line that matches
' LineRegExConfiguration, and the lines after it that don't match are joined to it; an advanced
' record configuration can replace that splitting. GetEntries walks the streams in order and,
' before yielding each record, sets the stream name, line number, record index and full-record
' text that go with that row. The extractor is built once, in the constructor, from the
' configuration and Culture.
Imports AlreLor.TextUtils
Imports AlreLor.InputOutput
Imports AlreLor.InputOutput.ValueExtractors
Imports YAXLib
Imports System.ComponentModel
Imports AlreLor.EnumerationExtensions

Public Class GrokRecrodInputFormat
    Inherits MultiFileReaderInputContextBase

    Public Sub New()
        ' The default pattern has GROK-typed captures for the timestamp, the integer stamp and the
        ' thread, then named groups for level, logger, ndc, Message and Data; each group becomes a
        ' field.
        LineRegExConfiguration = New GrokRegExConfiguration() With {.RegExPattern = "^%{TIMESTAMP_ISO8601:datetime_TIME}\s+%{INT:timestamp_INT}\s+\[%{INT:thread_INT}\]\s+(?<level>\w+)\s+(?<logger>\w+)\s+(?<ndc>.+?)\s-\s(?<Message>.*?)$(?<Data>.*)"}
        ExtendedFields = False
        IncludeFullRecord = False

        ' Must come after LineRegExConfiguration is assigned, because the extractor is built from
        ' that object.
        InitValueExtractor()
    End Sub

    Public Overrides Function GetEnumerator() As Collections.IEnumerator
        ' The sequence holds raw record strings only; their fields come from the value extractor.
        Return GetEntries().GetEnumerator()
    End Function

    Public Overrides Function GetInputTypeCode() As String
        Return "RegEx"
    End Function

#Region "Properties"

    ''' <summary>
    ''' Reads and writes the pattern inside LineRegExConfiguration, so both properties show the same
    ''' value; it is excluded from serialization, so the pattern is stored only once, through the
    ''' configuration object.
    ''' </summary>
    <Category("1. Regular Expression parsing configuration")>
    <DisplayName("Regular Expression Pattern")>
    <Description("Regular expression pattern used to parse each text record and extract fields. Each RegEx group becomes a field in the result set. Supports RegEx and GROK syntax. Lines that do not match the regular expression are appended to the current multi-line record. For additional RegEx settings, see the Regular Expression Configuration options.")>
    <Editor("AlreLor.WinForms.PropertyGrid.PropertyHelper_MultilineTextBox, AlreLor.WinForms", GetType(System.Drawing.Design.UITypeEditor))>
    <DefaultValue("")>
    <YAXDontSerialize()>
    Public Property RegularExpression As String
        Get
            Return LineRegExConfiguration.RegExPattern
        End Get
        Set(value As String)
            LineRegExConfiguration.RegExPattern = value
        End Set
    End Property

    <Category("1. Regular Expression parsing configuration")>
    <DisplayName("RegEx Configuration")>
    <Description("Regular expression configuration used to extract fields from each record. Supports GROK syntax. A record can span multiple lines if the RegEx does not match the input text (common in NLog, log4net/log4j, and similar logs). Use the advanced record options when records must be extracted in a different way and then parsed with this RegEx/GROK.")>
    <Editor("AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionConfigurationBuilder, AlreLor.RegExBuilder", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property LineRegExConfiguration As GrokRegExConfiguration
#End Region

#Region "Data enumerator"
    Protected Iterator Function GetEntries() As IEnumerable(Of String)
        Dim RecordsConf As RecordTextReaderOptions
        ' The advanced record configuration is used as given, and the line RegEx then only
        ' extracts fields.
        If EnableAdvancedRecordConfiguration Then
            RecordsConf = Me.TextRecordConfiguration
        Else
            ' The default splitting treats each line that matches the field RegEx as a record
            ' header, so a record runs from one matching line to the next.
            RecordsConf = New RecordTextReaderOptions()
            RecordsConf.RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.MultiLineRecord
            RecordsConf.RecordHeader.MatchingType = StringMatchingConfiguration.MatchingCondition.MatchRegularExpression
            RecordsConf.RecordHeader.RegExConfiguration = LineRegExConfiguration
        End If

        ' One error allowance is shared by all streams and is never reset between them. Each
        ' failed stream uses one, and below zero the exception is rethrown and
        ' enumeration stops. With an allowance of 0, the first failure is rethrown.
        Dim Errors = ErrorsToIgonre

        'Iterate over all streams
        For Each streamT In StreamFactory.GetStreams(From, Recurse)
            Try
                ' Position counters restart for each stream, so line numbers and record indexes
                ' are per stream, not running totals.
                StreamLineNumber = 0

                CurrentStreamName = streamT.Item1
                StreamRecordIndex = 0

                Using tr As New AdvancedTextReader(streamT.Item2, Me.TextReaderOptions)
                    Using r As New RecordTextReader(tr, RecordsConf)
                        Dim record As String = Nothing
                        Do
                            record = r.ReadLine()
                            If record Is Nothing Then Exit Do
                            ' Set before the Yield so that code reading this row sees the position
                            ' and text of this record and not the next one.
                            StreamLineNumber = r.CurrentLineNumber
                            StreamRecordIndex = r.CurrentRecordNumber
                            FullRecord = record

                            Yield record
                        Loop
                    End Using
                End Using

            Catch ex As Exception
                ' A failure partway through a stream ends that stream only; records already
                ' yielded stay delivered, and the loop goes on to the next stream while allowance
                ' remains.
                Errors -= 1
                If Errors < 0 Then Throw
            End Try
        Next
    End Function

#End Region

    Protected Overrides Sub InitValueExtractor()
        ' The culture is read here, when the object is constructed.
        Dim tVE = New AlreLor.InputOutput.ValueExtractors.RegExValueExtractor(LineRegExConfiguration, Culture)
        tVE.Init()
        Me.ValueExtractor = tVE
    End Sub
End Class
