Namespace Services.UI 'In interface projects, the pattern is to have all services, structures, enums etc in the same Namespace

''' <summary>
''' Message box buttons, with the same values as MessageBoxButtons.
''' </summary>
Public Enum MessageBoxButtonsEx
	''' <summary>
	''' The message box contains an OK button.
	''' </summary>
	OK
	''' <summary>
	''' The message box contains OK and Cancel buttons.
	''' </summary>
	OKCancel
	''' <summary>
	''' The message box contains Abort, Retry, and Ignore buttons.
	''' </summary>
	AbortRetryIgnore
	''' <summary>
	''' The message box contains Yes, No, and Cancel buttons.
	''' </summary>
	YesNoCancel
	''' <summary>
	''' The message box contains Yes and No buttons.
	''' </summary>
	YesNo
	''' <summary>
	''' The message box contains Retry and Cancel buttons.
	''' </summary>
	RetryCancel
End Enum
End Namespace
