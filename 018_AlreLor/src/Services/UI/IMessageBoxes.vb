Namespace Services.UI 'In interface projects, the pattern is to have all services, structures, enums etc in the same Namespace

''' <summary>
''' IMessageBoxes simplify message boxes with default parameters and fewer options.
''' This interface also allows use as a contract for mocked unit-tests, checking if a message box is 
''' called by ShowError and even reading the error message all by mocking this service.
''' </summary>
Public Interface IMessageBoxes

    ''' <summary>
    ''' Shows an error message box
    ''' </summary>
    ''' <param name="ErrorMessage">Error Message</param>
    ''' <param name="Header">Optional header</param>
    Sub ShowError(ByVal ErrorMessage As String, Optional ByVal Header As String = "")

    ''' <summary>
    ''' Shows an info message box
    ''' </summary>
    ''' <param name="Message">Info Message</param>
    ''' <param name="Header">Optional header</param>
    Sub ShowInfo(ByVal Message As String, Optional ByVal Header As String = "")

    ''' <summary>
    ''' Shows a warning message box
    ''' </summary>
    ''' <param name="Message">Warning Message</param>
    ''' <param name="Header">Optional header</param>
    Sub ShowWarning(ByVal Message As String, Optional ByVal Header As String = "")

    ''' <summary>
    ''' Shows a Yes no message box and return the answer
    ''' </summary>
    ''' <param name="Message">Message</param>
    ''' <param name="Header">Optional header</param>
    ''' <returns>
    ''' True if "Yes" is returned or false otherwise
    ''' </returns>
    Function ShowConfirm(ByVal Message As String, Optional ByVal Header As String = "") As Boolean

	''' <summary>
	''' Shows a message box with Yes, No and Cancel buttons and return answer
	''' </summary>
	''' <param name="Message">Message</param>
	''' <param name="Header">Optional header</param>
	''' <returns>
	''' DialogResultEx value
	''' </returns>
	Function ShowConfirmYesNoCancel(ByVal Message As String, Optional ByVal Header As String = "") As DialogResultEx

	''' <summary>
	''' Flag that suppress message boxes, can be set to True for unattended tests etc
	''' </summary>
    Property SuppressMessageBoxes() As Boolean

	''' <summary>
	''' Log messages before showing a message box
	''' </summary>
    Property LogMessages() As Boolean

	''' <summary>
	''' Function that is called right before the message box is displayed
	''' Boolean return value indicates if the message will be displayed - "false" skips showing the box. "true" displays it.   
	''' </summary>
	''' <remarks>Used for unit tests and other listeners</remarks>
	Property BeforeMessageBoxShow() As Func(Of Boolean)

End Interface
End Namespace
