Imports Newtonsoft.Json.Linq

''' <summary>
''' Reads JSON logs: one JSON object per line, or files holding a JSON array of objects. The
''' top-level properties of the first object are the fields; nested values are returned as JSON
''' text.
''' </summary>
Public Class JsonInputReader
    Inherits MultiStreamReaderInputContextBase

    Public Overrides Function GetInputTypeCode() As String
        Return "JsonLog"
    End Function

    Protected Overrides Sub InitValueExtractor()
        ' Starts a separate pass over the input and stops at the first object. Its keys become the
        ' fields, so a property found only in later objects gets no field. The full read runs
        ' again later through GetEnumerator.
        Dim first = GetObjects().FirstOrDefault()
        If first Is Nothing Then Throw New IO.InvalidDataException($"No JSON object found in {From}")
        ValueExtractor = New InputOutput.ValueExtractors.DictionaryExtractor(first)
    End Sub

    Public Overrides Function GetEnumerator() As IEnumerator
        Return GetObjects().GetEnumerator()
    End Function

    Private Iterator Function GetObjects() As IEnumerable(Of Dictionary(Of String, Object))
        For Each item In InputOutput.StreamFactory.GetStreams(From, Recurse)
            CurrentStreamName = item.Item1
            StreamRecordIndex = 0
            Dim text As String
            ' The whole stream is read into memory before any parsing.
            Using r As New IO.StreamReader(item.Item2)
                text = r.ReadToEnd()
            End Using
            Dim objects As IEnumerable(Of JObject)
            ' If the text starts with [ after leading whitespace, it is parsed as one array and
            ' its non-object elements are dropped. Otherwise each non-empty line starting with {
            ' is one object, and other lines are skipped.
            If text.TrimStart().StartsWith("[") Then
                objects = JArray.Parse(text).OfType(Of JObject)()
            Else
                objects = text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.Trim().StartsWith("{")).Select(Function(l) JObject.Parse(l))
            End If
            For Each o In objects
                StreamRecordIndex += 1
                ' Scalars keep their parsed .NET value, while arrays and objects become compact
                ' JSON text. For example, {"n":1,"t":{"x":2}} gives n = 1 and t = {"x":2}.
                Yield o.Properties().ToDictionary(Function(p) p.Name, Function(p) If(TypeOf p.Value Is JValue, CType(p.Value, JValue).Value, CObj(p.Value.ToString(Newtonsoft.Json.Formatting.None))))
            Next
        Next
    End Function
End Class
