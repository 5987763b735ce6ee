Namespace PivotGridOlapBrowser
Partial Public Class OlapBrowserConfig
#Region "ConnectionParameters"

#End Region
End Class
End Namespace
