''' <summary>
''' Holds a shared composite format string for plugin error messages, filled at {0}.
''' </summary>
Public Class Settings
    Public Const ExceptionMessage As String = "Log Parser Plugin Error: {0}"




End Class
