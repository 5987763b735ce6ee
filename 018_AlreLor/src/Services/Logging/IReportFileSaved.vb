' Contract with one callback that receives a saved file's name.
Namespace Services.Logging
Public Interface IReportFileSaved
	Sub ReportFileSaved(fname As String)
End Interface
End Namespace
