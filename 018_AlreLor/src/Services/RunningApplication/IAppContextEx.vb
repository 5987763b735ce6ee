Imports AlreLor.RunningApplication

Namespace Services.RunningApplication
''' <summary>
''' Additional services used by an application context
''' </summary>
''' <remarks></remarks>
Public Interface IAppContextEx
	''' <summary>
	''' Bundles the base context with the first-run dates, licensing and marketing services that
	''' trial and EULA checks draw on.
	''' </summary>
	ReadOnly Property AppContext As IAppContext
	''' <summary>
	''' Need DateFirstRun to determine if this is first run or not as well as to enforce trial period
	''' </summary>
	''' <remarks></remarks>
	ReadOnly Property DateFirstRun As IDatesFirstRun
	''' <summary>
	''' License service for application level licensing logic
	''' </summary>
	''' <remarks></remarks>
	ReadOnly Property License As ILicenseHelpersService

	''' <summary>
	''' Marketing service for application level marketing logic
	''' </summary>
	''' <remarks></remarks>
	ReadOnly Property Marketing As IMarketingHelperService

	''' <summary>
	''' Trial period
	''' </summary>
	''' <remarks></remarks>
	Property TrialPeriod As Integer

	''' <summary>
	''' If license is Trial check the expiration accounting for TrialPeriod days offset
	''' </summary>
	''' <remarks></remarks>
	ReadOnly Property IsTrialExpired As Boolean
	''' <summary>
	''' If EULA is accepted by user
	''' </summary>
	''' <remarks></remarks>
	ReadOnly Property IsEulaAccepted As Boolean

	''' <summary>
	''' Takes the edition explicitly, so a trial can be checked for an edition other than the
	''' current license.
	''' </summary>
	Function IsTrialTypeExpired(edition As ILicenseHelpersService.LicenseTypeEnum) As Boolean

End Interface
End Namespace
