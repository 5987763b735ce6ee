Namespace Services.RunningApplication
    ''' <summary>
    ''' Named values that persist between runs of the application.
    ''' </summary>
    Public Interface IApplicationState
        Sub SaveApplicationState()
        Sub SetValue(key As String, value As Object)
        Function GetValue(Of T As New)(key As String) As T
        Function GetValue(Of T)(key As String, defaultValue As T) As T
        Function GetValue(key As String, defaultValue As Object) As Object
        Function GetValue(key As String) As Object
        Sub RemoveValue(key As String)
    End Interface
End Namespace
