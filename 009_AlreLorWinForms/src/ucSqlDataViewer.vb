''' <summary>
''' Declares the class without any members or behavior of its own.
''' </summary>
Public Class ucSqlDataViewer

End Class
