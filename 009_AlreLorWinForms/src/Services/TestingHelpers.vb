' Fills the shared service registries with fixed test implementations so that code which reads
' CommonServiceProviders, GlobalProperties or ServiceProviders.Instance can run without the full
' application start-up. SetTestServices must run before any such code. Within it, the application
' context is set first because the configuration and state providers read the application name
' from it. TestAppContext supplies constant values such as version 1.2.3. When a debugger is
' attached, the configuration environment is set to "dev" and a trace logger is added.
Imports System.Diagnostics
Imports DevExpress.Utils.MVVM
Imports AlreLor.RunningApplication
Imports AlreLor.Services.Logging
Imports AlreLor.Services.RunningApplication
Imports AlreLor.Services.UI
Namespace Services
Public Class TestingHelpers

    ''' <summary>
    ''' Each call creates new providers and replaces the ones already registered.
    ''' </summary>
    Public Shared Sub SetTestServices()
        CommonServiceProviders.AppContext = New TestAppContext

        ' The configuration service is keyed by the test name "TEST Application Name" from
        ' TestAppContext.
        Dim configProvider As New AlreLor.Services.RunningApplication.ConfigurationManagerService(CommonServiceProviders.AppContext.ApplicationName)
        If System.Diagnostics.Debugger.IsAttached Then
            ' Without a debugger, the environment stays at whatever ConfigurationManagerService
            ' sets by default.
            configProvider.Environment = "dev"
        End If

        CommonServiceProviders.Configuration = configProvider
        Dim consoleLogger = New ConsoleLogger
        ' The MultiLogger sends each entry to every logger it holds: always the console, and the
        ' trace output as well when debugging.
        Dim multiLogger As New AlreLor.Services.Logging.MultiLogger
        multiLogger.AddLogger(consoleLogger)
        If System.Diagnostics.Debugger.IsAttached Then multiLogger.AddLogger(New AlreLor.Services.Logging.TraceLogger)
        ' The logger that gets registered is this thread-safe wrapper around the MultiLogger, not
        ' the MultiLogger itself.
        Dim logger As New ThreadSafeLogger(multiLogger)

        CommonServiceProviders.Logger = logger


        CommonServiceProviders.MessageBox = New XtraMessageBoxService
        CommonServiceProviders.ExceptionHandler = New ExceptionHandlersWithMsgBoxes()

        ' The name here is read through GlobalProperties.AppContext, not through the
        ' CommonServiceProviders.AppContext set above.
        ServiceProviders.Instance.SetProvider(Of AlreLor.Services.RunningApplication.IApplicationState)(New SimpleApplicationPersistentState(GlobalProperties.AppContext.ApplicationName))

        ServiceProviders.Instance.SetProvider(Of AlreLor.Services.UI.IGlobalImagesCollectionService)(New DxGlobalImageCollectionService())

        ' These calls register DevExpress dialog services with MVVMContext, so views that ask for
        ' message boxes or file dialogs get the skinnable versions.
        MVVMContext.RegisterXtraMessageBoxService()
        MVVMContext.RegisterCompactSkinnableFolderBrowserDialogService()
        MVVMContext.RegisterSkinnableOpenFileDialogService()
        MVVMContext.RegisterSkinnableSaveFileDialogService()
        MVVMContext.RegisterXtraDialogService()
    End Sub

    ''' <summary>
    ''' Returns fixed values and keeps no state.
    ''' </summary>
    Public Class TestAppContext
        Implements IAppContext

        Public ReadOnly Property ApplicationCodeName As String Implements IAppContext.ApplicationCodeName
            Get
                Return "TESTAPPCODE"
            End Get
        End Property

        Public ReadOnly Property ApplicationName As String Implements IAppContext.ApplicationName
            Get
                Return "TEST Application Name"
            End Get
        End Property

        ''' <summary>
        ''' With the fixed values this gives "TEST Application Name 1.2.3".
        ''' </summary>
        Public ReadOnly Property ApplicationNameAndVersion As String Implements IAppContext.ApplicationNameAndVersion
            Get
                Return ApplicationName & " " & ApplicationVersion
            End Get
        End Property

        Public ReadOnly Property ApplicationVersion As String Implements IAppContext.ApplicationVersion
            Get
                ' Major 1, minor 2 and patch 3 give "1.2.3".
                Return ApplicationVersionMajor & "." & ApplicationVersionMinor & "." & ApplicationVersionPatch
            End Get
        End Property

        Public ReadOnly Property ApplicationVersionMajor As Integer Implements IAppContext.ApplicationVersionMajor
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property ApplicationVersionMinor As Integer Implements IAppContext.ApplicationVersionMinor
            Get
                Return 2
            End Get
        End Property

        Public ReadOnly Property ApplicationVersionPatch As Integer Implements IAppContext.ApplicationVersionPatch
            Get
                Return 3
            End Get
        End Property

        Public ReadOnly Property ApplicationVersionShort As String Implements IAppContext.ApplicationVersionShort
            Get
                ' This gives "1.2".
                Return ApplicationVersionMajor & "." & ApplicationVersionMinor
            End Get
        End Property

        Public Property CommandLine As CommandLineArguments Implements IAppContext.CommandLine
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As CommandLineArguments)
                Throw New NotImplementedException()
            End Set
        End Property

        Public Property DebugMode As Boolean Implements IAppContext.DebugMode
            Get
                ' Always True, so code that checks DebugMode takes its debug path under this
                ' context.
                Return True
            End Get
            Set(value As Boolean)
                Throw New NotImplementedException()
            End Set
        End Property

        Public Property UserDocsFolder As String Implements IAppContext.UserDocsFolder
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As String)
                Throw New NotImplementedException()
            End Set
        End Property

        Public Property Extensions As IAppContextEx Implements IAppContext.Extensions
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As IAppContextEx)
                Throw New NotImplementedException()
            End Set
        End Property
    End Class
End Class
End Namespace
