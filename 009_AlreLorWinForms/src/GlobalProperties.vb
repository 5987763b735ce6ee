Imports AlreLor.Services.UI
Imports AlreLor.WinFormsCS
Imports AlreLor.Services.RunningApplication
Imports AlreLor.Services.AutoUpdateService
Imports AlreLor.Services.DateTimeService
Imports AlreLor.Services.FoldersService
Imports AlreLor.Services.Email

''' <summary>
''' Holds global properties common to 
''' all forms in the application
''' </summary>
Public Module GlobalProperties

    ''' <summary>
    ''' Gets reference to the application context
    ''' </summary>
    ''' <value>The application context.</value>
    Public ReadOnly Property AppContext() As IAppContext
        Get
            ' Every property in this module resolves its service on each read; nothing is cached
            ' here.
            Return CommonServiceProviders.AppContext
        End Get
    End Property


    ''' <summary>
    ''' Gets reference to that main form service provider
    ''' </summary>
    ''' <value>The application forms.</value>
    Public ReadOnly Property AppForms() As Services.IApplicationFormsService
        Get
            ' This uses GetProviderOrNull, unlike GetProvider elsewhere in this module, so the
            ' result can be Nothing and callers must check it.
            Return ServiceProviders.Instance.GetProviderOrNull(Of Services.IApplicationFormsService)()
        End Get
    End Property

    ''' <summary>
    ''' Gets the message boxes
    ''' </summary>
    ''' <value>The message boxes.</value>
    Public ReadOnly Property MessageBoxes() As IMessageBoxes
        Get
            Return CommonServiceProviders.MessageBox
        End Get
    End Property

    ''' <summary>
    ''' Gets the application logger
    ''' </summary>
    ''' <value>The logger.</value>
    Public ReadOnly Property Logger() As AlreLor.Services.ILogger
        Get
            Return CommonServiceProviders.Logger
        End Get
    End Property


    ''' <summary>
    ''' Gets the Application state service provider
    ''' </summary>
    ''' <value>The state of the application.</value>
    Public ReadOnly Property AppStateService As IApplicationState
        Get
            ' Resolved through the shared ServiceProviders instance, not through
            ' CommonServiceProviders like AppContext or Logger.
            Return ServiceProviders.Instance.GetProvider(Of IApplicationState)()
        End Get
    End Property

    ''' <summary>
    ''' Gets the marketing service provider
    ''' </summary>
    ''' <value>The marketing helpers.</value>
    Public ReadOnly Property MarketingHelpers() As IMarketingHelperService
        Get
            Return ServiceProviders.Instance.GetProvider(Of IMarketingHelperService)()
        End Get
    End Property


    ''' <summary>
    ''' Gets the configuration service provider
    ''' </summary>
    ''' <value>The configuration.</value>
    Public ReadOnly Property Configuration As IConfigurationProvider
        Get
            Return CommonServiceProviders.Configuration
        End Get
    End Property

    ''' <summary>
    ''' Gets the global images provider
    ''' </summary>
    ''' <value>The global images.</value>
    Public ReadOnly Property GlobalImages As AlreLor.Services.UI.IGlobalImagesCollectionService
        Get
            Return ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.IGlobalImagesCollectionService)()
        End Get
    End Property


    ''' <summary>
    ''' Gets reference to the exception handler
    ''' </summary>
    ''' <value>The exception handler.</value>
    Public ReadOnly Property ExceptionHandler As AlreLor.Services.RunningApplication.IExceptionHandlers
        Get
            Return CommonServiceProviders.ExceptionHandler
        End Get
    End Property

    ''' <summary>
    ''' Gets the common dialogs
    ''' </summary>
    ''' <value>The common file dialogs.</value>
    Public ReadOnly Property CommonFileDialogs As AlreLor.Services.UI.ICommonDialogsService
        Get
            Return AlreLor.ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService)()
        End Get
    End Property


End Module
