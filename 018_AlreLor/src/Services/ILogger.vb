Namespace Services 'In interface projects, the pattern is to have all services, structures, enums etc in the same Namespace
''' <summary>
''' Application logger
''' </summary>
Public Interface ILogger

	''' <summary>
	''' Write a message of the given type
	''' </summary>
	Sub Write(type As MessageType, Message As String, Optional Exception As System.Exception = Nothing)

	''' <summary>
	''' Write a message
	''' </summary>
	Sub Write(Message As String, Optional Exception As System.Exception = Nothing)

	''' <summary>
	''' Each level has a message form and an exception-only form. The exception-only overload has no
	''' Optional parameter, so the two never clash.
	''' </summary>
	Sub ReportProgress(Message As String, Optional Exception As System.Exception = Nothing)
	Sub ReportProgress(Exception As System.Exception)

	Sub Debug(Message As String, Optional Exception As System.Exception = Nothing)
	Sub Debug(Exception As System.Exception)

	Sub Info(Message As String, Optional Exception As System.Exception = Nothing)
	Sub Info(Exception As System.Exception)

	Sub Warning(Message As String, Optional Exception As System.Exception = Nothing)
	Sub Warning(Exception As System.Exception)

	''' <summary>
	''' Error is bracketed because it is a Visual Basic keyword.
	''' </summary>
	Sub [Error](Message As String, Optional Exception As System.Exception = Nothing)
	Sub [Error](Exception As System.Exception)

	Sub Fatal(Message As String, Optional Exception As System.Exception = Nothing)
	Sub Fatal(Exception As System.Exception)

	''' <summary>
	''' Values run from 1 to 6 in rising severity. Zero is not a member, so an unset MessageType
	''' field matches none of them.
	''' </summary>
	Enum MessageType
		ReportProgress = 1
		Debug = 2
		Info = 3
		Warning = 4
		[Error] = 5
		Fatal = 6
	End Enum
End Interface
End Namespace
