' Registers the application's shared services at startup. The three convenience overloads only
' build a GenericAppContextBase from their arguments and delegate to the IAppContext overload.
' That overload fills CommonServiceProviders and ServiceProviders.Instance with configuration,
' logging, message box, exception handling, image, dialog and other providers, then registers
' DevExpress MVVM dialog services.
Imports AlreLor.Services
Imports AlreLor.Services.UI
Imports AlreLor.Services.RunningApplication
Imports AlreLor.Services.Logging
Imports AlreLor.WinForms.Services

Public Class ServiceHelpers
    Public Shared Sub RegisterCommonWinFormsServices()
        ServiceHelpers.RegisterCommonWinFormsServices(New GenericAppContextBase())
    End Sub

    Public Shared Sub RegisterCommonWinFormsServices(ApplicationName As String)
        ServiceHelpers.RegisterCommonWinFormsServices(New GenericAppContextBase(ApplicationName))

    End Sub

    Public Shared Sub RegisterCommonWinFormsServices(ApplicationName As String, VersionMajor As Integer, VersionMinor As Integer, VersionPatch As Integer)
        ServiceHelpers.RegisterCommonWinFormsServices(New GenericAppContextBase(ApplicationName, VersionMajor, VersionMinor, VersionPatch))

    End Sub

    Public Shared Sub RegisterCommonWinFormsServices(appcontext As IAppContext)


        ' AppContext is set first, because the persistent-state provider below reads
        ' CommonServiceProviders.AppContext.ApplicationName.
        CommonServiceProviders.AppContext = appcontext


        Dim cfg = New ConfigurationManagerService(appcontext.ApplicationName)
        ' Under a debugger the configuration environment becomes dev; otherwise it is left
        ' unchanged.
        If Debugger.IsAttached Then
            cfg.Environment = "dev"
        End If

        CommonServiceProviders.Configuration = cfg

        Dim log As ILogger
        Dim logfactory = New Log4NetLogger()
        '### Important, see App.config
        Dim multi = New MultiLogger()
        '### Important, see App.config
        multi.AddLogger(logfactory)
        ' Log4Net is always attached, while trace and console output are added only under a
        ' debugger. The ThreadSafeLogger wraps the whole MultiLogger, so every sink is reached
        ' through that one wrapper.
        If Debugger.IsAttached Then
            multi.AddLogger(New AlreLor.Services.Logging.TraceLogger())
            multi.AddLogger(New AlreLor.Services.Logging.ConsoleLogger())
        End If
        Dim tlog = New ThreadSafeLogger(multi)
        log = tlog
        '### Using Log4Net
        CommonServiceProviders.Logger = log
        ServiceProviders.Instance.SetProvider(Of IApplicationState)(New SimpleApplicationPersistentState(CommonServiceProviders.AppContext.ApplicationName))

        CommonServiceProviders.MessageBox = New XtraMessageBoxService()

        CommonServiceProviders.ExceptionHandler = New ExceptionHandlersWithMsgBoxes()
        ServiceProviders.Instance.SetProvider(Of IMarketingHelperService)(New MarketingHelpersServiceBase())
        ServiceProviders.Instance.SetProvider(Of ILicenseHelpersService)(New LicenseHelpersService(ILicenseHelpersService.LicenseTypeEnum.Dev))

        ' Images default to SVG, with UseAlreLorImages switched on.
        Dim images = New DxGlobalImageCollectionService() With {
                    .DefaultImageType = DevExpress.Utils.Design.ImageType.Svg,
                    .UseAlreLorImages = True
                    }

        ServiceProviders.Instance.SetProvider(Of IGlobalImagesCollectionService)(images)

        ServiceProviders.Instance.SetProvider(Of ICommonDialogsService)(New WinCommonDialogsService())
        ServiceProviders.Instance.SetProvider(Of IAlertNotfications)(New XtraAlertNotificationsService(Nothing))
        ServiceProviders.Instance.SetProvider(Of IReportFileSaved)(New ReportFileSavedMsgBoxService())
        ServiceProviders.Instance.SetProvider(Of IUserAndPasswordProvider)(New UserAndPasswordProvider())


        ' These register DevExpress's own message box, folder, file and dialog services with
        ' MVVMContext, so view models can request them.
        DevExpress.Utils.MVVM.MVVMContext.RegisterXtraMessageBoxService()
        DevExpress.Utils.MVVM.MVVMContext.RegisterFolderBrowserDialogService()
        DevExpress.Utils.MVVM.MVVMContext.RegisterOpenFileDialogService()
        DevExpress.Utils.MVVM.MVVMContext.RegisterSaveFileDialogService()
        DevExpress.Utils.MVVM.MVVMContext.RegisterXtraDialogService()

        ' Exports default to data-aware mode across the application.
        DevExpress.Export.ExportSettings.DefaultExportType = DevExpress.Export.ExportType.DataAware

    End Sub

End Class
