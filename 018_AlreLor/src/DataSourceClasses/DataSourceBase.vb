Namespace DataSourceClasses
    ''' <summary>
    ''' Base of the query data sources. Output collects messages of the last command.
    ''' </summary>
    Public MustInherit Class DataSourceBase
        Public ReadOnly Output As New Text.StringBuilder

        Public MustOverride Function GetData(Command As String) As Object
    End Class
End Namespace
