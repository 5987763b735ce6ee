' Reads delimited text records from one or more input streams and yields each record as a raw
' string, while InitValueExtractor builds the extractor that later splits those strings into named
' fields. Header names come from HeaderFields or from the first record of the first non-empty
' stream; with CombinedHeader set, each stream gets its own extractor, keyed by stream name and
' wrapped in a CombinedValueExtractor. For each record, GetEntries first switches that combined
' extractor to the current stream and updates the per-stream position state, then yields the
' record. The switch only happens if InitValueExtractor has already installed a
' CombinedValueExtractor.
Imports System.ComponentModel
Imports System.IO
Imports AlreLor.InputOutput
Imports AlreLor.InputOutput.Extensions
Imports AlreLor.InputOutput.ValueExtractors

Public Class DelimiterInputFormat
    Inherits MultiFileReaderInputContextBase

    Public Sub New()
        ExtendedFields = False
        IncludeFullRecord = False
    End Sub

    Public Overrides Function GetInputTypeCode() As String
        Return "Delimiter"
    End Function

    ''' <summary>
    ''' Enumeration is lazy, so each new enumerator runs GetEntries again and reopens every stream
    ''' from the factory.
    ''' </summary>
    Public Overrides Function GetEnumerator() As IEnumerator
        Return GetEntries().GetEnumerator
    End Function

#Region "Properties"
    <Category("1. Parsing options")>
    <Description("Delimiter options. Record lines are parsed using these settings.")>
    <TypeConverter("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")>
    Public Property DelimiterOptions As DelimitedFieldsValueExtractor.Options = New DelimitedFieldsValueExtractor.Options

    <Category("1. Parsing options")>
    <Description("Leave empty to auto-detect headers from the input file. Otherwise, provide field names separated by the configured delimiter or by comma.")>
    <DefaultValue("")>
    Public Property HeaderFields As String = ""

    <Category("1. Parsing options")>
    <Description("If true, build a combined header by merging headers from all input files. Missing header values are empty (null). If false, all input files must have the same structure.")>
    <DefaultValue(False)>
    Public Property CombinedHeader As Boolean = False

    <Category("1. Parsing options")>
    <Description(
        "Rename fields and/or define field types by appending __DATETIME, __INTEGER, or __REAL to a field name. " &
        "Useful when combining headers from multiple files. Pattern ""(Fld1, Fld2) as NewName,..."". " &
        "Example: (TimeGenerated [UTC],TimeGenerated) as Time__DATETIME, (Category) as Cat, (Total, TotalValues) as Total__INTEGER"
    )>
    <DefaultValue("")>
    Public Property HeaderReplacements As String = ""
#End Region

#Region "Private members"
    Protected Iterator Function GetEntries() As IEnumerable(Of String)
        Dim recordOptions As RecordTextReaderOptions
        ' Without advanced configuration, each physical line is one record and
        ' TextRecordConfiguration is ignored.
        If EnableAdvancedRecordConfiguration = True Then
            recordOptions = TextRecordConfiguration()
        Else
            recordOptions = New RecordTextReaderOptions
            recordOptions.RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.SingleLineRecord
        End If
        ' A failing stream is skipped only while the counter stays at zero or above after
        ' decrementing. With ErrorsToIgonre = 3, the first three failures are skipped and the
        ' fourth is rethrown. Records already yielded from a failing stream are not withdrawn.
        Dim errodCounter As Integer = ErrorsToIgonre

        ' Item1 is the stream name and Item2 its stream; the name is also the key the combined
        ' extractor uses to pick a header.
        For Each item As Tuple(Of String, Stream) In InputOutput.StreamFactory.GetStreams(From, Recurse)
            Try
                ' Switching per stream makes records from each file split against that file's own
                ' header.
                If TypeOf Me.ValueExtractor Is CombinedValueExtractor Then
                    CType(Me.ValueExtractor, CombinedValueExtractor).SetActiveValueExtractor(item.Item1)
                End If
                ' Counters are reset before reading so that positions never carry over from the
                ' previous stream.
                StreamLineNumber = 0
                CurrentStreamName = item.Item1
                StreamRecordIndex = 0

                Using reader As New InputOutput.AdvancedTextReader(item.Item2, Me.TextReaderOptions)
                    Using recordReader As New InputOutput.RecordTextReader(reader, recordOptions)
                        Dim record As String = Nothing
                        While (True)
                            record = recordReader.ReadLine()
                            If record Is Nothing Then
                                Exit While
                            End If
                            ' Record 1 is skipped in every stream, so each file is expected to
                            ' begin with its own header row.
                            If DelimiterOptions.HasHeaderRow = True AndAlso recordReader.CurrentRecordNumber = 1 Then
                                Continue While
                            End If
                            StreamLineNumber = recordReader.CurrentLineNumber
                            ' Example: with a header row, the third record read gets
                            ' StreamRecordIndex 2, so data records are numbered from 1.
                            StreamRecordIndex = recordReader.CurrentRecordNumber - If(DelimiterOptions.HasHeaderRow, 1, 0)
                            FullRecord = record
                            ' The state is assigned just before the yield, so while the consumer
                            ' handles a record, these properties describe that record.
                            Yield record
                        End While
                    End Using
                End Using
            Catch ex As Exception
                errodCounter -= 1
                If errodCounter >= 0 Then
                    Continue For
                End If
                Throw
            End Try
        Next
    End Function

    Protected Overrides Sub InitValueExtractor()
        If CombinedHeader = True Then
            InitValueExtractorForAllHeaders()
        Else
            Dim recordOptions = Me.TextRecordConfiguration()
            Dim headerLine As String = Nothing
            If String.IsNullOrWhiteSpace(HeaderFields) = False Then
                headerLine = HeaderFields
            Else
                ' The first record found becomes the header, and Exit For leaves every loop, with
                ' Using disposing the reader. Streams with no records are passed over.
                For Each item In StreamFactory.GetStreams(From, Recurse)
                    Using reader As New InputOutput.AdvancedTextReader(item.Item2, Me.TextReaderOptions)
                        Using recordReader As New InputOutput.RecordTextReader(reader, recordOptions)
                            Dim record As String = Nothing
                            While (True)
                                record = recordReader.ReadLine()
                                If record Is Nothing Then
                                    Exit While
                                End If
                                headerLine = record
                                Exit For
                            End While
                        End Using
                    End Using
                Next
            End If
            ' If the header has no configured delimiter, commas are treated as separators. For
            ' example, "A,B,C" with a tab delimiter becomes "A<tab>B<tab>C". A single name without
            ' commas is left unchanged.
            If headerLine IsNot Nothing AndAlso DelimiterOptions.LineHasDelimiter(headerLine) = False Then
                headerLine = headerLine.Replace(",", DelimiterOptions.GetDelimiterChar())
            End If
            ' When there is no header text, because HeaderFields is blank and every stream is
            ' empty, ValueExtractor keeps its previous value.
            If String.IsNullOrEmpty(headerLine) = False Then
                Dim extr As New DelimitedFieldsValueExtractor(Me.DelimiterOptions, headerLine, Me.Culture, HeaderReplacements)
                ' These names match the position values this format tracks, and they are added to
                ' the extractor's reserved list.
                extr.ReservedFieldNames.AddRange(New String() {"RecordIndex", "FullRecord", "StreamRecordIndex", "StreamLineNumber", "StreamName"})
                extr.Init()
                Me.ValueExtractor = extr
            End If
        End If
    End Sub

    Protected Sub InitValueExtractorForAllHeaders()
        Dim recordOptions = Me.TextRecordConfiguration()
        Dim headerLine As String = Nothing
        ' Keyed by stream name; Dictionary.Add throws if two streams report the same name.
        Dim dct As New Dictionary(Of String, InputOutput.ValueExtractors.IValuesExtractor)
        For Each item In StreamFactory.GetStreams(From, Recurse)
            Using reader As New InputOutput.AdvancedTextReader(item.Item2, Me.TextReaderOptions)
                Using recordReader As New InputOutput.RecordTextReader(reader, recordOptions)
                    Dim record As String = Nothing
                    While (True)
                        record = recordReader.ReadLine()
                        If record Is Nothing Then
                            Exit While
                        End If
                        headerLine = record
                        ' Blank leading records are skipped, and the first non-blank record
                        ' becomes that stream's header. A stream with no non-blank record gets no
                        ' entry in the dictionary.
                        If String.IsNullOrWhiteSpace(headerLine) = False Then
                            Dim extr As New DelimitedFieldsValueExtractor(Me.DelimiterOptions, headerLine, Me.Culture, HeaderReplacements)
                            extr.ReservedFieldNames.AddRange(New String() {"RecordIndex", "FullRecord", "StreamRecordIndex", "StreamLineNumber", "StreamName"})
                            extr.Init()
                            dct.Add(item.Item1, extr)
                            Exit While
                        End If
                    End While
                End Using
            End Using
        Next

        Dim cmb As New CombinedValueExtractor()
        ' The collected extractors are copied into a concurrent dictionary, which is the form
        ' CombinedValueExtractor holds.
        cmb.ValueExtractors = New Concurrent.ConcurrentDictionary(Of String, InputOutput.ValueExtractors.IValuesExtractor)(dct)
        cmb.Init()
        Me.ValueExtractor = cmb
    End Sub

#End Region

End Class
