''' <summary>
''' Declares one parameterless action, Execute, that implementing types must provide.
''' </summary>
Public Interface IDataGridVisualizer

    Sub Execute()

End Interface
