' Two text input formats read records from each stream that StreamFactory returns for From and
' Recurse: one yields every word token found in each record, the other yields one element per
' whole record. Both put their own single field at index 0 and pass every higher index, shifted
' down by one, to the base class fields. Before each yield the iterators set the base-class state
' (stream name, line number, record index, FullRecord), so field getters read the state of the
' element just produced. A per-enumeration error allowance lets a set number of failing streams be
' skipped.
Imports AlreLor.InputOutput
Imports System.Text.RegularExpressions
Imports Humanizer

Public Class TextWordInputFormat
    Inherits MultiFileReaderInputContextBase

    ''' <summary>
    ''' Number of fields this format adds in front of the base fields; every index at or past this
    ''' count is shifted down by it before reaching the base class.
    ''' </summary>
    Const c_FieldsCount As Integer = 1

    Sub New()
        ' Turned on here, while the line format turns it off and exposes the record as its own
        ' Text field instead.
        MyBase.IncludeFullRecord = True
    End Sub

    Public Overrides Function GetInputTypeCode() As String
        Return "TextWord"
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return GetEntries.GetEnumerator
    End Function

    Protected Overrides Function GetFieldCountImplementation() As Integer
        ' If the base reports 5 fields, this returns 6, with Word at index 0 and base field 0 at
        ' index 1.
        Return c_FieldsCount + MyBase.GetFieldCountImplementation()
    End Function

    Protected Overrides Function GetFieldTypeImplementation(index As Integer) As Integer
        Select Case index
            Case 0
                Return LogQuery.FieldTypeEnum.STRING
            Case Else
                ' Index 3 here is base index 2.
                Return MyBase.GetFieldTypeImplementation(index - c_FieldsCount)
        End Select
    End Function

    Protected Overrides Function GetFieldNameImplementation(index As Integer) As String
        Select Case index
            Case 0
                Return "Word"
            Case Else
                Return MyBase.GetFieldNameImplementation(index - c_FieldsCount)
        End Select
    End Function

    Protected Overrides Function GetValueImplementation(index As Integer) As Object
        Select Case index
            Case 0
                ' The null-conditional returns Nothing instead of throwing when there is no
                ' current object.
                Return CurrentObject?.ToString()
            Case Else
                Return MyBase.GetValueImplementation(index - c_FieldsCount)
        End Select
    End Function

    ''' <summary>
    ''' Record options come from the advanced configuration when it is enabled; otherwise each
    ''' single line is one record.
    ''' </summary>
    Protected Iterator Function GetEntries() As IEnumerable(Of String)
        Dim options As RecordTextReaderOptions
        If MyBase.EnableAdvancedRecordConfiguration Then
            options = MyBase.TextRecordConfiguration
        Else
            options = New RecordTextReaderOptions()
            options.RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.SingleLineRecord
        End If

        ' A local copy, so every enumeration starts with the full allowance and the property
        ' itself is never decremented.
        Dim ErrorsToIgnore As Integer = Me.ErrorsToIgonre

        ' Matches runs of ASCII letters, digits and underscore: "foo-bar 42" gives "foo", "bar"
        ' and "42". Punctuation, spaces and non-ASCII letters only separate tokens and are never
        ' yielded.
        Dim r = New Regex("[A-Za-z0-9_]{1,}", RegexOptions.Compiled)
        For Each entry As Tuple(Of String, IO.Stream) In StreamFactory.GetStreams(MyBase.From, MyBase.Recurse)
            ' Disposes each stream once it has been read or has failed, before the next one is
            ' opened.
            Using entry.Item2
                Try
                    ' Positions restart for every stream, so line and record numbers are relative
                    ' to the current stream.
                    MyBase.StreamLineNumber = 0
                    MyBase.CurrentStreamName = entry.Item1
                    MyBase.StreamRecordIndex = 0

                    Using br As New AdvancedTextReader(entry.Item2, MyBase.TextReaderOptions)
                        Using rtr = New RecordTextReader(br, options)
                            Dim linein As String = Nothing
                            Do
                                linein = rtr.ReadLine()
                                If linein Is Nothing Then Exit Do
                                Dim results = r.Matches(linein)
                                ' Positions are updated once per record, so all words from one
                                ' record report the same line and record numbers; a record with no
                                ' matches yields nothing.
                                MyBase.StreamLineNumber = rtr.CurrentLineNumber
                                MyBase.StreamRecordIndex = rtr.CurrentRecordNumber

                                For Each match As Match In results
                                    ' Set before each yield, so the consumer sees the source
                                    ' record alongside every word taken from it.
                                    FullRecord = linein
                                    Yield match.Value
                                Next
                            Loop
                        End Using
                    End Using

                Catch ex As Exception
                    ' Each failing stream uses up one allowance; the stream that brings the count
                    ' below zero rethrows. With ErrorsToIgonre = 3, three files may fail and the
                    ' fourth ends the query. A value of 0 rethrows on the first failure. Words
                    ' already yielded from a failed file stay delivered.
                    ErrorsToIgnore -= 1
                    If ErrorsToIgnore < 0 Then Throw
                End Try
            End Using
        Next
    End Function

    Protected Overrides Sub InitValueExtractor()
        ' No value extractor is used; values come through the GetValueImplementation override.
        MyBase.ValueExtractor = Nothing
    End Sub


End Class

Public Class TextLineInputFormat
    Inherits MultiFileReaderInputContextBase

    Const c_FieldsCount As Integer = 1

    Sub New()
        ' Extended fields and the full-record option are off; the record is exposed directly as
        ' the Text field.
        MyBase.ExtendedFields = False
        MyBase.IncludeFullRecord = False
    End Sub

    Public Overrides Function GetInputTypeCode() As String
        Return "TextLine"
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return GetEntries.GetEnumerator
    End Function

    Protected Overrides Function GetFieldCountImplementation() As Integer
        Return c_FieldsCount + MyBase.GetFieldCountImplementation()
    End Function

    Protected Overrides Function GetFieldTypeImplementation(index As Integer) As Integer
        Select Case index
            Case 0
                Return LogQuery.FieldTypeEnum.STRING
            Case Else
                Return MyBase.GetFieldTypeImplementation(index - c_FieldsCount)
        End Select
    End Function

    Protected Overrides Function GetFieldNameImplementation(index As Integer) As String
        Select Case index
            Case 0
                Return "Text"
            Case Else
                Return MyBase.GetFieldNameImplementation(index - c_FieldsCount)
        End Select
    End Function

    Protected Overrides Function GetValueImplementation(index As Integer) As Object
        Select Case index
            Case 0
                ' Reads the FullRecord set by GetEntries before its yield, not the enumerated
                ' element.
                Return Me.FullRecord
            Case Else
                Return MyBase.GetValueImplementation(index - c_FieldsCount)
        End Select
    End Function

    Protected Iterator Function GetEntries() As IEnumerable(Of String)
        Dim options As RecordTextReaderOptions
        If MyBase.EnableAdvancedRecordConfiguration Then
            options = MyBase.TextRecordConfiguration
        Else
            options = New RecordTextReaderOptions()
            options.RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.SingleLineRecord
        End If
        Dim ErrorsToIgnore As Integer = Me.ErrorsToIgonre

        For Each entry As Tuple(Of String, IO.Stream) In StreamFactory.GetStreams(MyBase.From, MyBase.Recurse)
            Using entry.Item2
                Try
                    MyBase.StreamLineNumber = 0
                    MyBase.CurrentStreamName = entry.Item1
                    MyBase.StreamRecordIndex = 0
                    Using br As New AdvancedTextReader(entry.Item2, MyBase.TextReaderOptions)
                        Using rd As New RecordTextReader(br, options)
                            Dim newRecord As String = Nothing
                            Do
                                newRecord = rd.ReadLine()
                                If newRecord Is Nothing Then Exit Do
                                MyBase.StreamLineNumber = rd.CurrentLineNumber
                                MyBase.StreamRecordIndex = rd.CurrentRecordNumber
                                MyBase.FullRecord = newRecord
                                ' The yielded element is an empty string; the record itself
                                ' travels through FullRecord, which index 0 reads.
                                Yield ""
                            Loop
                        End Using
                    End Using
                Catch ex As Exception
                    ' Same error allowance as the word format: the stream that brings the
                    ' count below zero rethrows.
                    ErrorsToIgnore -= 1
                    If ErrorsToIgnore < 0 Then Throw
                End Try
            End Using
        Next
    End Function

    Protected Overrides Sub InitValueExtractor()
        MyBase.ValueExtractor = Nothing
    End Sub

    ''' <summary>
    ''' A producer task reads all streams into a bounded queue while this iterator consumes it, so
    ''' reading runs ahead of the query. Unlike GetEntries it sets only FullRecord, leaving stream
    ''' name, line number and record index unchanged.
    ''' </summary>
    Protected Iterator Function GetEntriesMultithreardBlockingCollection() As IEnumerable(Of String)
        Dim options As RecordTextReaderOptions
        If MyBase.EnableAdvancedRecordConfiguration Then
            options = MyBase.TextRecordConfiguration
        Else
            options = New RecordTextReaderOptions()
            options.RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.SingleLineRecord
        End If
        Dim ErrorsToIgnore As Integer = Me.ErrorsToIgonre

        ' Bounded at 100000: Add blocks when the queue is full, so the producer stays at most that
        ' many records ahead of the consumer.
        Dim col As New System.Collections.Concurrent.BlockingCollection(Of String)(100000)
        ' Lets the Finally block wake a producer blocked in Add when the consumer stops early.
        Dim cts As New System.Threading.CancellationTokenSource()

        Dim producer = Task.Run(
             Sub()
                 For Each entry As Tuple(Of String, IO.Stream) In StreamFactory.GetStreams(Me.From, Me.Recurse)

                     Using entry.Item2
                         Try
                             Using br As New AdvancedTextReader(entry.Item2, Me.TextReaderOptions)
                                 Using rd As New RecordTextReader(br, options)
                                     Dim newRecord As String = Nothing
                                     Do
                                         newRecord = rd.ReadLine()
                                         If newRecord Is Nothing Then Exit Do
                                         col.Add(newRecord, cts.Token)
                                     Loop
                                 End Using
                             End Using
                         Catch ex As OperationCanceledException When cts.IsCancellationRequested
                             Return
                         Catch ex As Exception
                             ' The lambda captures this local, and only the producer thread
                             ' changes it.
                             ErrorsToIgnore -= 1
                             If ErrorsToIgnore < 0 Then
                                 ' Completing before the rethrow ends the consumer's loop instead
                                 ' of leaving it waiting; the exception then surfaces through
                                 ' GetResult below.
                                 col.CompleteAdding()
                                 Throw
                             End If
                         End Try
                     End Using
                 Next
                 ' Ends the consuming enumeration once every stream has been read.
                 col.CompleteAdding()
             End Sub)

        Try
            For Each obj In col.GetConsumingEnumerable
                FullRecord = obj
                Yield obj
            Next
            ' Rethrows a producer failure on the consumer thread; GetAwaiter().GetResult gives the
            ' original exception rather than an AggregateException.
            producer.GetAwaiter().GetResult()
        Finally
            ' Runs on normal completion, on an exception, and when the enumerator is disposed
            ' early, so a producer blocked on a full queue is always released.
            cts.Cancel()
        End Try
    End Function

End Class
