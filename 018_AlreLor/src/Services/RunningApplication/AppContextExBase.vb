Namespace Services.RunningApplication
    ''' <summary>
    ''' Extensions of the application context: first-run dates, licence and marketing services
    ''' registered in ServiceProviders, and the trial and EULA state.
    ''' </summary>
    Public Class AppContextExBase
        Implements IAppContextEx

        ''' <summary>
        ''' Reads the registered context on each call, not one held by this object, so a
        ''' GenericAppContextBase's Extensions reports the registered context.
        ''' </summary>
        Public Overridable ReadOnly Property AppContext As IAppContext Implements IAppContextEx.AppContext
            Get
                Return CommonServiceProviders.AppContext
            End Get
        End Property

        ''' <summary>
        ''' Registers a DatesFirstRunDefault on first use, which records the first run.
        ''' </summary>
        Public Overridable ReadOnly Property DateFirstRun As IDatesFirstRun Implements IAppContextEx.DateFirstRun
            Get
                ' The first read registers a default, and every later read, here or through
                ' ServiceProviders, gets that same object.
                Dim dfr = ServiceProviders.Instance.GetProviderOrNull(Of IDatesFirstRun)()
                If dfr Is Nothing Then
                    dfr = New DatesFirstRunDefault()
                    ServiceProviders.Instance.SetProvider(Of IDatesFirstRun)(dfr)
                End If
                Return dfr
            End Get
        End Property

        Public Overridable ReadOnly Property License As ILicenseHelpersService Implements IAppContextEx.License
            Get
                ' May be Nothing; IsTrialExpired then treats the product as unregistered.
                Return ServiceProviders.Instance.GetProviderOrNull(Of ILicenseHelpersService)()
            End Get
        End Property

        Public Overridable ReadOnly Property Marketing As IMarketingHelperService Implements IAppContextEx.Marketing
            Get
                Return ServiceProviders.Instance.GetProviderOrNull(Of IMarketingHelperService)()
            End Get
        End Property

        ''' <summary>
        ''' Length of the trial in days, counted by IsTrialExpired.
        ''' </summary>
        Public Overridable Property TrialPeriod As Integer = 30 Implements IAppContextEx.TrialPeriod

        ''' <summary>
        ''' An unregistered product is expired once TrialPeriod days have passed since the first run
        ''' of the current major version.
        ''' </summary>
        Public Overridable ReadOnly Property IsTrialExpired As Boolean Implements IAppContextEx.IsTrialExpired
            Get
                ' A registered product never expires; without a licence service the date check
                ' decides.
                If License IsNot Nothing AndAlso License.IsRegisteredProduct Then Return False
                ' Date.Now is local time. With a first run at time T and TrialPeriod 30, the trial
                ' expires only once Now is later than T plus 30 days, so that exact moment still
                ' counts as inside the trial.
                Return Date.Now > DateFirstRun.DateFirstRunLastMajorVersion.AddDays(TrialPeriod)
            End Get
        End Property

        Public Overridable ReadOnly Property IsEulaAccepted As Boolean Implements IAppContextEx.IsEulaAccepted
            Get
                Dim accepted As Boolean
                ' The key carries name and version, for example "EulaIsAccepted_App 1.2.3", so
                ' each new version needs a fresh acceptance. A missing configuration, a missing
                ' key or text that is not a Boolean all give False.
                Return Boolean.TryParse(CStr(CommonServiceProviders.Configuration?.GetConfig($"EulaIsAccepted_{AppContext.ApplicationNameAndVersion}")), accepted) AndAlso accepted
            End Get
        End Property

        ''' <summary>
        ''' The edition is not used; every edition shares the single trial.
        ''' </summary>
        Public Overridable Function IsTrialTypeExpired(edition As ILicenseHelpersService.LicenseTypeEnum) As Boolean Implements IAppContextEx.IsTrialTypeExpired
            Return IsTrialExpired
        End Function
    End Class

    ''' <summary>
    ''' Application context built from a name and version, by default those of the entry assembly.
    ''' </summary>
    Public Class GenericAppContextBase
        Implements IAppContext

        Private ReadOnly m_Name As String
        Private ReadOnly m_Major, m_Minor, m_Patch As Integer

        Public Sub New()
            ' GetEntryAssembly can be Nothing, for instance when the code is hosted by unmanaged
            ' code, so the assembly holding this class is used instead.
            Me.New(If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly()).GetName().Name)
        End Sub

        Public Sub New(ApplicationName As String)
            ' The patch comes from Version.Build; EntryVersion is read once for each part.
            Me.New(ApplicationName, EntryVersion.Major, EntryVersion.Minor, EntryVersion.Build)
        End Sub

        Public Sub New(ApplicationName As String, VersionMajor As Integer, VersionMinor As Integer, VersionPatch As Integer)
            m_Name = ApplicationName
            m_Major = VersionMajor
            m_Minor = VersionMinor
            ' Version.Build is -1 when the version has only two parts, so 2.1 gives patch 0 and
            ' ApplicationVersion "2.1.0".
            m_Patch = Math.Max(VersionPatch, 0)
        End Sub

        Private Shared Function EntryVersion() As Version
            Return If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly()).GetName().Version
        End Function

        Public ReadOnly Property ApplicationVersionMajor As Integer Implements IAppContext.ApplicationVersionMajor
            Get
                Return m_Major
            End Get
        End Property

        Public ReadOnly Property ApplicationVersionMinor As Integer Implements IAppContext.ApplicationVersionMinor
            Get
                Return m_Minor
            End Get
        End Property

        Public ReadOnly Property ApplicationVersionPatch As Integer Implements IAppContext.ApplicationVersionPatch
            Get
                Return m_Patch
            End Get
        End Property

        Public ReadOnly Property ApplicationNameAndVersion As String Implements IAppContext.ApplicationNameAndVersion
            Get
                ' The key part of the EULA setting, so changing the name or any version part
                ' resets acceptance.
                Return ApplicationName & " " & ApplicationVersion
            End Get
        End Property

        Public Property DebugMode As Boolean Implements IAppContext.DebugMode

        Public ReadOnly Property ApplicationVersion As String Implements IAppContext.ApplicationVersion
            Get
                Return $"{m_Major}.{m_Minor}.{m_Patch}"
            End Get
        End Property

        Public ReadOnly Property ApplicationVersionShort As String Implements IAppContext.ApplicationVersionShort
            Get
                Return $"{m_Major}.{m_Minor}"
            End Get
        End Property

        Public ReadOnly Property ApplicationName As String Implements IAppContext.ApplicationName
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property ApplicationCodeName As String Implements IAppContext.ApplicationCodeName
            Get
                ' Always the same as ApplicationName.
                Return m_Name
            End Get
        End Property

        ''' <summary>
        ''' Defaults to an AlreLor folder under the user's Documents and can be replaced.
        ''' </summary>
        Public Property UserDocsFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "AlreLor") Implements IAppContext.UserDocsFolder

        ''' <summary>
        ''' Skip(1) drops the executable path that GetCommandLineArgs puts first; the array parser
        ''' gives arguments without - or / an empty name.
        ''' </summary>
        Public Property CommandLine As AlreLor.RunningApplication.CommandLineArguments = New AlreLor.RunningApplication.CommandLineArguments(Environment.GetCommandLineArgs().Skip(1).ToArray()) Implements IAppContext.CommandLine

        ''' <summary>
        ''' Each context gets its own AppContextExBase, which reads services from ServiceProviders
        ''' and not from this object.
        ''' </summary>
        Public Property Extensions As IAppContextEx = New AppContextExBase() Implements IAppContext.Extensions
    End Class
End Namespace
