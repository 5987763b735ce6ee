' Base for inputs that read many streams. When ExtendedFields is set, it appends two fields after
' those of the underlying context: the per-stream record number and the stream name. Subclasses
' supply GetEnumerator and keep CurrentStreamName and StreamRecordIndex current as they yield,
' while the field count, name, type and value methods map indexes past the base count onto those
' two members. Values are read from those members at request time, so they describe the record the
' enumerator last produced.
Imports System.ComponentModel
Imports System.IO

Public MustInherit Class MultiStreamReaderInputContextBase
    Inherits EnumerableInputContext


    Protected CurrentStreamName As String = Nothing
    Protected StreamRecordIndex As Long = 0
    <Description("Maximum recursion depth for subdirectories when reading file streams. 0 disables recursion; -1 enables unlimited recursion."), DefaultValue(0), Category("3. Stream reader configuration")>
    Public Property Recurse As Integer = 0

    Private m_AdditionalFields As Integer = 0

    Protected Overrides Sub OpenInputImplementation(from As String)
        StreamRecordIndex = 0
        CurrentStreamName = Nothing
        m_AdditionalFields = 0
        ' Example: with 10 base fields and ExtendedFields on, the count is 12, index 10 is
        ' StreamRecordIndex and index 11 is StreamName.
        If ExtendedFields Then m_AdditionalFields += 2

        Items = GetEnumerator()
    End Sub

    Protected Overrides Function GetFieldCountImplementation() As Integer
        Return m_AdditionalFields + MyBase.GetFieldCountImplementation()
    End Function

    ' Returns the name of the field at the specified index
    Protected Overrides Function GetFieldNameImplementation(index As Integer) As String
        ' Indexes below the base count pass straight through; only those at or beyond it are
        ' mapped onto the extra fields.
        Dim baseCount = MyBase.GetFieldCountImplementation()
        If index < baseCount Then Return MyBase.GetFieldNameImplementation(index)

        Dim idx As Integer = index - baseCount

        Select Case index - baseCount
            Case 0 : Return "StreamRecordIndex"
            Case 1 : Return "StreamName"
            Case Else : Throw New IndexOutOfRangeException(String.Format("Index {0} is outside the bounds of the collection with {1} elements.", index, baseCount))
        End Select
    End Function

    ' Returns the type of the field at the specified index
    Protected Overrides Function GetFieldTypeImplementation(index As Integer) As Integer

        Dim baseCount = MyBase.GetFieldCountImplementation()
        If index < baseCount Then Return MyBase.GetFieldTypeImplementation(index)

        If m_AdditionalFields = 1 Then
            Return LogParser.OutputFormatFieldType.String
        End If

        Select Case index - baseCount
            Case 0 : Return LogParser.OutputFormatFieldType.Int
            Case 1 : Return LogParser.OutputFormatFieldType.String
            Case Else : Throw New IndexOutOfRangeException(String.Format("Index {0} is outside the bounds of the collection with {1} elements.", index, baseCount))
        End Select
    End Function

    Protected Overrides Function GetValueImplementation(index As Integer) As Object
        ' Any failure, including one from the base context, is wrapped in
        ' LogparserCustomPluginException, so callers see a single exception type.
        Try
            Dim baseCount = MyBase.GetFieldCountImplementation()
            If index < baseCount Then Return MyBase.GetValueImplementation(index)

            Select Case index - baseCount
                Case 0 : Return StreamRecordIndex
                Case 1 : Return CurrentStreamName
                Case Else : Throw New IndexOutOfRangeException(String.Format("GetValue index {0} is outside the valid range.", index))
            End Select
        Catch ex As Exception
            Throw New LogParser.InputFormats.LogparserCustomPluginException(ex)
        End Try
    End Function

    Public MustOverride Function GetEnumerator() As IEnumerator

End Class
