''' <summary>
''' Output target contract: open with destination text, input and configured field descriptions and
''' a save flag; write records as user/input value arrays; close with an abort flag. It also
''' declares construct and destruct calls plus metadata queries.
''' </summary>
Public Interface ILogParserOutputContext
    Sub OpenOutput(ByVal toinfo As String, ByVal inputfield As DataFieldConfiguration(), ByVal configFields() As DataFieldConfiguration, ByVal saveToFile As Boolean)
    Sub WriteRecord(ByVal uservalues As Object(), ByVal inputvalues As Object())
    Sub CloseOutput(ByVal abort As Boolean)
    Sub Destruct()
    Sub Construct()
    Function GetFieldCount() As Integer
    Function GetFieldName(index As Integer) As String
    ReadOnly Property SaveRecordCount() As Long
    Function GetFieldType(index As Integer) As Integer
    ReadOnly Property SqlDialect() As String
    Function GetOutputFileNames() As String()
    Function GetOutputTypeCode() As String
End Interface
