Namespace Services.RunningApplication
''' <summary>
''' Provider that reads and writes configuration settings, with support for an environment
''' </summary>
Public Interface IConfigurationProvider
    ''' <summary>
    ''' Environment used to load configuration
    ''' </summary>
    ''' <returns></returns>
    Property Environment As String
	''' <summary>
	''' Returns True if the AppSetting contains key (exists)
	''' </summary>
	Function Exists(AppSetting As String) As Boolean

	''' <summary>
	''' Get configuration parameter by key (AppSetting)
	''' </summary>
	Function GetConfig(AppSetting As String) As Object

	''' <summary>
	''' Get configuration parameter by key (AppSetting), if parameter does not exists get default value
	''' </summary>
	Function GetConfig(AppSetting As String, DefaultValue As String) As Object

	''' <summary>
	''' Set AppSetting/Parameter to the value
	''' </summary>
	''' <param name="AppSetting">Key/Setting</param>
	''' <param name="Value">Parameter value</param>
	Sub SetConfig(AppSetting As String, Value As String)

	''' <summary>
	''' Set AppSetting/Parameter to the value
	''' </summary>
	''' <param name="AppSetting">Key/Setting</param>
	''' <param name="Value">Parameter value</param>
	''' <param name="Encrypted">True if this parameter is encrypted</param>
	Sub SetConfig(AppSetting As String, Value As String, Encrypted As Boolean)

End Interface
End Namespace
