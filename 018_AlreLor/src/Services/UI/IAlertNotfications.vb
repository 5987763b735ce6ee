Imports System.Drawing

Namespace Services.UI 'In interface projects, the pattern is to have all services, structures, enums etc in the same Namespace
''' <summary>
''' Represents a system service that provides non modal alert with notification functionality to applications and other OS Components. 
''' </summary>
Public Interface IAlertNotfications

	''' <summary>
	''' Displays a modeless Information/Alert Notice with Sound (of information - Default Windows sounds).
	''' </summary>
	''' <param name="caption">Notification caption</param>
	''' <param name="info">Information to display.</param>
	''' <param name="image">Notification image. Can be calculated from service if AlreLor.Services.UI.IGlobalImagesCollectionService service is added to the project</param>
	''' <param name="delayInSeconds">Notification delay in seconds</param>
	''' <param name="action">Action to execute on the notification click</param>
	Sub ShowAlertInformation(ByVal caption As String, ByVal info As String, ByVal image As Image, ByVal delayInSeconds As Integer, action As System.Action)

	''' <summary>
	''' Displays a modeless Information/Alert Notice with Sound (of information - Default Windows sounds).
	''' </summary>
	''' <param name="info">Information to display.</param>
	''' <param name="image">Notification image. Can be calculated from service if AlreLor.Services.UI.IGlobalImagesCollectionService service is added to the project</param>
	''' <param name="action">Action to execute on the notification click</param>
    Sub ShowAlertInformation(ByVal info As String, ByVal image As Image, action As System.Action)

	''' <summary>
	''' Displays a modeless Information/Alert Notice with Sound (of information - Default Windows sounds).
	''' </summary>
	''' <param name="info">Information to display.</param>
	''' <param name="action">Action to execute after Notice removed from the screen</param>
	Sub ShowAlertInformation(ByVal info As String, action As System.Action)

	''' <summary>
	''' Displays a modeless Information Notice with Sound (Default Windows sounds).
	''' </summary>
	''' <param name="info">Information to display.</param>
	''' <param name="action">Action to execute after Notice removed from the screen</param>
	Sub ShowAlertInformationInfo(ByVal info As String, action As System.Action)

	''' <summary>
	''' Displays a modeless Information Notice with Sound (Default Windows sounds).
	''' </summary>
	''' <param name="info">Information to display.</param>
	''' <param name="delayInSeconds">Delay notification in seconds</param>
	''' <param name="action">Action to execute after Notice removed from the screen</param>
	Sub ShowAlertInformationInfo(ByVal info As String, delayInSeconds As Integer, action As System.Action)


	''' <summary>
	''' Displays a modeless Quick Help Notice with Sound (Default Windows sounds).
	''' </summary>
	''' <param name="info">Quick Help to display.</param>
	''' <param name="action">Action to execute after Notice removed from the screen</param>
	Sub ShowAlertInformationHelp(ByVal info As String, action As System.Action)

	''' <summary>
	''' Displays a modeless Quick Help Notice with Sound (Default Windows sounds).
	''' </summary>
	''' <param name="info">Quick Help to display.</param>
	''' <param name="delayInSeconds">Delay notification in seconds</param>
	''' <param name="action">Action to execute after Notice removed from the screen</param>
	Sub ShowAlertInformationHelp(ByVal info As String, delayInSeconds As Integer, action As System.Action)


	''' <summary>
	''' Displays a modeless Information/Alert Notice with Sound (of information - Default Windows sounds).
	''' </summary>
	''' <param name="info">Information to display.</param>
	''' <param name="image">Notification image. Can be calculated from service if AlreLor.Services.UI.IGlobalImagesCollectionService service is added to the project</param>
	''' <param name="delayInSeconds">Delay notification in seconds</param>
	''' <param name="action">Action to execute after Notice removed from the screen</param>
	Sub ShowAlertInformation(ByVal info As String, image As Image, delayInSeconds As Integer, action As System.Action)
End Interface
End Namespace
