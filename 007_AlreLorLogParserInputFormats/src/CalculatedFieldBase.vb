''' <summary>
''' Defines a calculated field. GetFieldType names the .NET type of the value that Calculate
''' returns, and FieldName is the name of the new field. The constructor sets FieldName to
''' CalcField, and derived constructors replace it after the base constructor has run.
''' </summary>
Public MustInherit Class CalculatedFieldBase
    Protected Sub New()
        FieldName = "CalcField"
    End Sub
    Public MustOverride Function GetFieldType() As Type
    ''' <summary>
    ''' returns the calculated value.
    ''' </summary>
    Public MustOverride Function Calculate() As Object
    ''' <summary>
    ''' Name of the field that will be created by the calculation.
    ''' </summary>
    Public Property FieldName As String
End Class

Public Class CaculatedFieldUserAgent
    Inherits CalculatedFieldBase
    Public Property UserAgentField As String
    Public Property AdvancedInfo As Boolean = False
    ''' <summary>
    ''' The base constructor has already set CalcField, so this assignment decides the field name.
    ''' </summary>
    Sub New()
        FieldName = "UserAgentInfo"
    End Sub


    ''' <summary>
    ''' Reports String, which matches the type of the value Calculate returns.
    ''' </summary>
    Public Overrides Function GetFieldType() As Type
        Return GetType(String)
    End Function
    Public Overrides Function Calculate() As Object
        Return "string user agent"
    End Function
End Class
Public Class CaculatedFielDateTimeCombine
    Inherits CalculatedFieldBase
    Sub New()
        FieldName = "DateTime"
    End Sub


    Public Property DateField As String = "date"
    Public Property TimeField As String = "time"
    ''' <summary>
    ''' Reports Date, which matches the type of the value Calculate returns.
    ''' </summary>
    Public Overrides Function GetFieldType() As Type
        Return GetType(Date)
    End Function
    Public Overrides Function Calculate() As Object
        Return Date.Now
    End Function
End Class
