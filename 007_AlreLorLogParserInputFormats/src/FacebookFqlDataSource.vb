''' <summary>
''' Implements the ILogParserInputContext members that a host calls to open an input, query the
''' field schema, read records and values, and close the input. Each member raises
''' NotImplementedException, so any call ends in that exception and no record is produced.
''' </summary>
Public Class FacebookFqlDataSource
    Implements ILogParserInputContext
#Region "IInputContext implementation"

    ''' <summary>
    ''' Only runs the base constructor and sets up no state.
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub

    Public Sub OpenInput(ByVal from As String) Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.OpenInput
        Throw New NotImplementedException()
    End Sub

    Public Sub CloseInput(ByVal abort As Boolean) Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.CloseInput
        Throw New NotImplementedException()
    End Sub

    Public Function GetFieldCount() As Integer Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.GetFieldCount
        Throw New NotImplementedException()
    End Function

    Public Function GetFieldName(ByVal index As Integer) As String Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.GetFieldName
        Throw New NotImplementedException()
    End Function

    Public Function GetFieldType(ByVal index As Integer) As Integer Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.GetFieldType
        Throw New NotImplementedException()
    End Function

    Public Function ReadRecord() As Boolean Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.ReadRecord
        Throw New NotImplementedException()
    End Function

    Public Function GetValue(index As Integer) As Object Implements AlreLor.LogParser.InputFormats.ILogParserInputContext.GetValue
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Like the other members, this raises NotImplementedException instead of returning a type
    ''' code.
    ''' </summary>
    Public Function GetInputTypeCode() As String Implements ILogParserInputContext.GetInputTypeCode
        Throw New NotImplementedException()
    End Function

#End Region

End Class
