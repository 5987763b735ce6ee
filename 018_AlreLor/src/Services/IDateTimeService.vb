' Contract returning a date and a time, both typed Date.
Namespace Services
Public Interface IDateTimeService
	Function GetDate() As Date
	Function GetTime() As Date
End Interface

End Namespace
