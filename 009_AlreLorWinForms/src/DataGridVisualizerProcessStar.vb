''' <summary>
''' Grid visualizer that carries a command string and an argument string, both initially empty.
''' </summary>
Public Class DataGridVisualizerProcessStar
    Inherits DataGridVisualizerBase

    Public Property CommandToExecute As String = ""
    Public Property CommandArguments As String = ""

End Class
