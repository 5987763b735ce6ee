''' <summary>Base of the data grid visualizers: runs on the grid's data.</summary>
Public MustInherit Class DataGridVisualizerBase
    Implements IDataGridVisualizer

    Public Overridable Sub Execute() Implements IDataGridVisualizer.Execute
    End Sub
End Class
