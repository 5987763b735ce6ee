' Integer-backed states with zero as Default, so an uninitialized DataState reads as Default.
Namespace PivotGridOlapBrowser
Public Enum DataState As Integer
    [Default] = 0
    SingleColumn = 1
    SingleRow = 2
End Enum
End Namespace
