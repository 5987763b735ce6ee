Imports AlreLor.Services
Imports AlreLor.Services.Logging

Namespace Services.RunningApplication
''' <summary>
''' Set of functions that facilitates the flow of exception handling through the different layers of the applicaiton
''' </summary>
''' <remarks></remarks>
Public Interface IExceptionHandlers

	''' <summary>
	''' Handle application exception
	''' </summary>
	''' <param name="exc"></param>
	''' <remarks></remarks>
	''' <example>
	''' try
	'''   Assert(3=2)
	''' Catch exc as Exception
	'''   HandleAppException(exc)
	''' End Try
	''' </example>
	Sub HandleAppException(ByVal exc As System.Exception)

	''' <summary>
	''' Handle application exception
	''' </summary>
	''' <param name="err"></param>
	''' <param name="exc"></param>
	''' <remarks></remarks>
	''' <example>
	''' catch exc as Exception
	'''   dim err as string = "Error during something was done"
	'''   HandleAppException(err, exc)
	''' end try
	''' </example>
	Sub HandleAppException(ByVal err As String, ByVal exc As System.Exception)

	''' <summary>
	''' Handle debug exception
	''' </summary>
	''' <param name="exc"></param>
	''' <remarks></remarks>
	''' <example>
	''' catch exc as Exception
	'''   HandleDebugException(exc)
	''' end try
	''' </example>
	Sub HandleDebugException(ByVal exc As System.Exception)


	''' <summary>
	''' Handle debug exception
	''' </summary>
	''' <param name="msgDebug">Message to show</param>
	''' <param name="exc">exception to handle</param>
	''' <remarks></remarks>
	''' <example>
	''' catch exc as Exception
	'''   dim msgDebug as string = "Error during something was done"
	'''   HandleDebugException(msgDebug, exc)
	''' end try
	''' </example>
	Sub HandleDebugException(ByVal msgDebug As String, ByVal exc As System.Exception)


	''' <summary>
	''' Handle warning exception
	''' </summary>
	''' <param name="exc">exception to handle</param>
	''' <remarks></remarks>
	''' <example>
	''' catch exc as Exception
	'''   HandleWarningException(exc)
	''' end try
	''' </example>
	Sub HandleWarningException(ByVal exc As System.Exception)


	''' <summary>
	''' Handle warning exception
	''' </summary>
	''' <param name="warn">Message to show</param>
	''' <param name="exc">exception to handle</param>
	''' <remarks></remarks>
	''' <example>
	''' catch exc as Exception
	'''   dim warn as string = "warn something was done"
	'''   HandleWarningException(warn, exc)
	''' end try
	''' </example>
	Sub HandleWarningException(ByVal warn As String, ByVal exc As System.Exception)


End Interface
End Namespace
