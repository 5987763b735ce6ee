Imports AlreLor.Services
Imports AlreLor.Services.RunningApplication
Imports AlreLor.Services.UI

''' <summary>
''' Shared access to the common services. Each property reads and writes the provider registered
''' in ServiceProviders.Instance for its interface.
''' </summary>
Public NotInheritable Class CommonServiceProviders
    ''' <summary>
    ''' Only shared members, so no instances are made.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' GetProviderOrNull gives Nothing while no provider is registered, which is why callers such
    ''' as InstallationCounters use ?. on these properties. Nothing is cached here, so a new
    ''' registration is seen by the next read.
    ''' </summary>
    Public Shared Property AppContext As IAppContext
        Get
            Return ServiceProviders.Instance.GetProviderOrNull(Of IAppContext)()
        End Get
        Set(value As IAppContext)
            ' Replaces whatever provider was registered for IAppContext.
            ServiceProviders.Instance.SetProvider(Of IAppContext)(value)
        End Set
    End Property

    ''' <summary>
    ''' Read by InstallationCounters and AppContextExBase, which both allow for Nothing.
    ''' </summary>
    Public Shared Property Configuration As IConfigurationProvider
        Get
            Return ServiceProviders.Instance.GetProviderOrNull(Of IConfigurationProvider)()
        End Get
        Set(value As IConfigurationProvider)
            ServiceProviders.Instance.SetProvider(Of IConfigurationProvider)(value)
        End Set
    End Property

    Public Shared Property Logger As ILogger
        Get
            Return ServiceProviders.Instance.GetProviderOrNull(Of ILogger)()
        End Get
        Set(value As ILogger)
            ServiceProviders.Instance.SetProvider(Of ILogger)(value)
        End Set
    End Property

    Public Shared Property MessageBox As IMessageBoxes
        Get
            Return ServiceProviders.Instance.GetProviderOrNull(Of IMessageBoxes)()
        End Get
        Set(value As IMessageBoxes)
            ServiceProviders.Instance.SetProvider(Of IMessageBoxes)(value)
        End Set
    End Property

    Public Shared Property ExceptionHandler As IExceptionHandlers
        Get
            Return ServiceProviders.Instance.GetProviderOrNull(Of IExceptionHandlers)()
        End Get
        Set(value As IExceptionHandlers)
            ServiceProviders.Instance.SetProvider(Of IExceptionHandlers)(value)
        End Set
    End Property

    ''' <summary>
    ''' Falls back to a DefaultRandomNumberGenerator when none is registered.
    ''' </summary>
    Public Shared Property RandomNumberGeneretor As IRandomNumberGenerator
        Get
            ' Unlike the other properties, this one never hands back Nothing from a missing
            ' registration.
            Dim rng = ServiceProviders.Instance.GetProviderOrNull(Of IRandomNumberGenerator)()
            If rng Is Nothing Then
                rng = New DefaultRandomNumberGenerator()
                ' Registers the new default, so later reads return this same instance instead of
                ' creating another.
                ServiceProviders.Instance.SetProvider(Of IRandomNumberGenerator)(rng)
            End If
            Return rng
        End Get
        Set(value As IRandomNumberGenerator)
            ServiceProviders.Instance.SetProvider(Of IRandomNumberGenerator)(value)
        End Set
    End Property
End Class

''' <summary>
''' log4net logger for places that log before or without the common services.
''' </summary>
Public NotInheritable Class LogHelper
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Created once, when the class is first used, and independent of ServiceProviders, so it works
    ''' before any logger is registered.
    ''' </summary>
    Public Shared ReadOnly Property Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LogHelper))
End Class
