Imports System.IO
Imports System.Xml.Serialization
Imports AlreLor.Services.RunningApplication

''' <summary>
''' The program's own settings. Simple values are kept by the configuration service
''' (CommonServiceProviders.Configuration); the other options are kept as one encrypted XML value.
''' </summary>
Public Module MyAppSettings

    ''' <summary>
    ''' Flags combine bitwise in the Preferences value. For example, 2 Or 8 = 10 means
    ''' OpenOutputWindowOnStart together with UseSkinnedWindowsFileDialogs.
    ''' </summary>
    <Flags>
    Public Enum PreferencesEnum As Long
        None = 0
        DontShowSplashScreenOnStart = 1
        OpenOutputWindowOnStart = 2
        ShowQueryDescriptionAtTheBottom = 4
        UseSkinnedWindowsFileDialogs = 8
        ScaleIcons = 16
        HideLogParserInputFormats = 32
        HideLegacyInputFormats = 64
        EnableLegacyFeatures = 128
    End Enum

    ''' <summary>
    ''' Looked up on every use. While no configuration service is registered, reads fall back to
    ''' defaults and the ?. calls drop writes.
    ''' </summary>
    Private ReadOnly Property Config As IConfigurationProvider
        Get
            Return CommonServiceProviders.Configuration
        End Get
    End Property

    ''' <summary>
    ''' Values are stored as text. A missing or empty value, or text that can't be converted to T
    ''' (such as "abc" for an Integer), returns defaultValue.
    ''' </summary>
    Private Function GetValue(Of T)(key As String, defaultValue As T) As T
        Dim s = CStr(Config?.GetConfig(key))
        If String.IsNullOrEmpty(s) Then Return defaultValue
        Try
            Return CType(Convert.ChangeType(s, GetType(T), Globalization.CultureInfo.InvariantCulture), T)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Private Sub SetValue(key As String, value As Object)
        ' Invariant-culture text lets GetValue parse the value back on any user culture. For
        ' example, True is stored as "True" and 1.5 as "1.5".
        Config?.SetConfig(key, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
    End Sub

#Region "Other options"
    ''' <summary>
    ''' Cached once loaded, or once defaults were created while the configuration service existed.
    ''' </summary>
    Private m_OtherOptions As ApplicationOptions = Nothing

    Public ReadOnly Property OtherOptions As ApplicationOptions
        Get
            If m_OtherOptions Is Nothing Then
                ' The whole options object is stored as one XML string under "OtherOptions". XML
                ' that fails to deserialize is logged, and defaults are used instead.
                Dim xml = CStr(Config?.GetConfig("OtherOptions"))
                If Not String.IsNullOrEmpty(xml) Then
                    Try
                        m_OtherOptions = CType(New XmlSerializer(GetType(ApplicationOptions)).Deserialize(New StringReader(xml)), ApplicationOptions)
                    Catch ex As Exception
                        CommonServiceProviders.Logger?.Error(ex)
                    End Try
                End If
                ' Before the configuration service is registered only the defaults are known, so
                ' they are not cached then.
                If m_OtherOptions Is Nothing Then
                    ' Without a configuration service a new, uncached object is returned each
                    ' time. Changes made to it are not kept, and SaveApplicationOptions has
                    ' nothing to write.
                    If Config Is Nothing Then Return New ApplicationOptions
                    m_OtherOptions = New ApplicationOptions
                End If
            End If
            Return m_OtherOptions
        End Get
    End Property

    Public Sub SaveApplicationOptions()
        ' Options are saved only after OtherOptions has been read and cached; the whole object is
        ' serialized again each time.
        If m_OtherOptions Is Nothing Then Return
        Dim sw As New StringWriter
        Call New XmlSerializer(GetType(ApplicationOptions)).Serialize(sw, m_OtherOptions)
        Config?.SetConfig("OtherOptions", sw.ToString(), True)
    End Sub

    Public Sub SaveApplicationState()
        ' Passed to the registered IApplicationState provider; nothing happens when none is
        ' registered.
        ServiceProviders.Instance.GetProviderOrNull(Of IApplicationState)()?.SaveApplicationState()
    End Sub
#End Region

#Region "Preferences"
    Public Property Preferences As Long
        Get
            ' 0 means no PreferencesEnum flag is set.
            Return GetValue("Preferences", 0L)
        End Get
        Set(value As Long)
            SetValue("Preferences", value)
        End Set
    End Property

    Public Function CheckPreferencesFlags(flag As PreferencesEnum) As Boolean
        ' True only when every bit of flag is set, and always False for None. With Preferences =
        ' 10, checking 8 gives 10 And 8 = 8, which is True. Checking 12 gives 10 And 12 = 8 ≠ 12,
        ' which is False.
        Return (Preferences And flag) = flag AndAlso flag <> PreferencesEnum.None
    End Function
#End Region

#Region "Trial"
    ''' <summary>
    ''' An unregistered copy is expired once the trial period has passed since the first run of the
    ''' current major version (the same count as Main's start check).
    ''' </summary>
    Public ReadOnly Property IsTrialExpired As Boolean
        Get
            ' The same check as IsTrialExpiredProSilent, without any message.
            Return IsTrialExpiredProSilent()
        End Get
    End Property

    Public Function IsTrialExpiredProSilent() As Boolean
        Dim ext = GlobalAppProperties.AppContext.Extensions
        ' With no license helper the ?. yields Nothing, which If treats as False, so the date
        ' check decides.
        If GlobalAppProperties.LicenseHelpers?.IsRegisteredProduct Then Return False
        ' The comparison is strict and includes the time of day. With a first run at noon on day D
        ' and a TrialPeriod of 30, the copy is expired from just after noon on D + 30.
        Return Date.Now > ext.DateFirstRun.DateFirstRunLastMajorVersion.AddDays(ext.TrialPeriod)
    End Function

    ''' <summary>
    ''' Like IsTrialExpiredProSilent, and tells the user when the trial has ended.
    ''' </summary>
    Public Function IsTrialExpiredPro() As Boolean
        ' The warning is shown only when the trial has expired. The return value always matches
        ' the silent check.
        If Not IsTrialExpiredProSilent() Then Return False
        GlobalAppProperties.MessageBoxes.ShowWarning($"The evaluation period of {GlobalAppProperties.AppContext.ApplicationName} has ended. Please register your copy to use this feature.", "")
        Return True
    End Function

    Public Property IsActivated As Boolean
        Get
            Return GetValue("IsActivated", False)
        End Get
        Set(value As Boolean)
            SetValue("IsActivated", value)
        End Set
    End Property
#End Region

#Region "Startup password"
    Public ReadOnly Property IsProgramgPasswordProtected As Boolean
        Get
            ' Protection means any non-empty stored text. SetStartupPassword stores "" for an
            ' empty password, which turns the protection off.
            Return Not String.IsNullOrEmpty(CStr(Config?.GetConfig("StartupPassword")))
        End Get
    End Property

    ''' <summary>
    ''' A Base64 SHA-256 of the password's UTF-8 bytes, always 44 characters. Only this hash is
    ''' stored and compared.
    ''' </summary>
    Private Function HashPassword(pwd As String) As String
        Using sha = Security.Cryptography.SHA256.Create()
            Return Convert.ToBase64String(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(pwd)))
        End Using
    End Function

    ''' <summary>
    ''' An empty password removes the protection.
    ''' </summary>
    Public Sub SetStartupPassword(pwd As String)
        Config?.SetConfig("StartupPassword", If(String.IsNullOrEmpty(pwd), "", HashPassword(pwd)), True)
    End Sub

    Public Function CheckStartupPassword(pwd As String) As Boolean
        ' When unprotected, every input passes. A null pwd is hashed as an empty string.
        Return Not IsProgramgPasswordProtected OrElse HashPassword(If(pwd, "")) = CStr(Config?.GetConfig("StartupPassword"))
    End Function
#End Region

#Region "Query sets and layouts"
    Public Property DefaultQuerySet As String
        Get
            ' The default is rebuilt on each read from OtherOptions.DefaultUserFilesFolder, so
            ' reading this also loads OtherOptions.
            Return GetValue("DefaultQuerySet", Path.Combine(OtherOptions.DefaultUserFilesFolder, "LogParserLizardQueries.xml"))
        End Get
        Set(value As String)
            SetValue("DefaultQuerySet", value)
        End Set
    End Property

    Public Property SqlDbConnectionString As String
        Get
            ' Read and written directly, with "" as the default, rather than through GetValue and
            ' SetValue.
            Return CStr(Config?.GetConfig("SqlDbConnectionString", ""))
        End Get
        Set(value As String)
            Config?.SetConfig("SqlDbConnectionString", value, True)
        End Set
    End Property

    ''' <summary>
    ''' Names of the query-window layouts embedded as "Query.Form.Layout.{name}.xml".
    ''' </summary>
    Public ReadOnly Property AvailibleQueryWindowLayouts As List(Of String)
        Get
            ' Manifest names are full paths, so the prefix and the 4-character ".xml" are cut off
            ' and the result is sorted. For example,
            ' "AlreLor.LogParserLizard.Query.Form.Layout.Compact.xml" becomes "Compact".
            Const prefix = "AlreLor.LogParserLizard.Query.Form.Layout."
            Return GetType(MyAppSettings).Assembly.GetManifestResourceNames().Where(Function(n) n.StartsWith(prefix) AndAlso n.EndsWith(".xml")).
                Select(Function(n) n.Substring(prefix.Length, n.Length - prefix.Length - 4)).OrderBy(Function(n) n).ToList()
        End Get
    End Property

    Public Property QueryWindowLayout As String
        Get
            Return GetValue("QueryWindowLayout", "Default")
        End Get
        Set(value As String)
            SetValue("QueryWindowLayout", value)
        End Set
    End Property
#End Region

#Region "Flags and values"
    Public Property ApplicationStyle As String
        Get
            Return GetValue("ApplicationStyle", "")
        End Get
        Set(value As String)
            SetValue("ApplicationStyle", value)
        End Set
    End Property

    Public Property ApplicationStylePalette As String
        Get
            Return GetValue("ApplicationStylePalette", "")
        End Get
        Set(value As String)
            SetValue("ApplicationStylePalette", value)
        End Set
    End Property

    ''' <summary>
    ''' The default 0 lies outside DayOfYear's range of 1 to 366, so it matches no real day.
    ''' </summary>
    Public Property AutoUpdateCheckedDayOfYear As Integer
        Get
            Return GetValue("AutoUpdateCheckedDayOfYear", 0)
        End Get
        Set(value As Integer)
            SetValue("AutoUpdateCheckedDayOfYear", value)
        End Set
    End Property

    Public Property ChangeTextSizeInPercents As Integer
        Get
            ' Kept separately from ucLplTextEditor's shared property of the same name. The value
            ' here is only read and stored.
            Return GetValue("ChangeTextSizeInPercents", 100)
        End Get
        Set(value As Integer)
            SetValue("ChangeTextSizeInPercents", value)
        End Set
    End Property

    ''' <summary>
    ''' These properties and those below return their default when nothing is stored or the text
    ''' can't be converted; the Boolean ones default to False unless another default is shown.
    ''' </summary>
    Public Property ComInputPluginClassID As String
        Get
            Return GetValue("ComInputPluginClassID", "")
        End Get
        Set(value As String)
            SetValue("ComInputPluginClassID", value)
        End Set
    End Property

    Public Property DebugMode As Boolean
        Get
            Return GetValue("DebugMode", False)
        End Get
        Set(value As Boolean)
            SetValue("DebugMode", value)
        End Set
    End Property

    Public Property DisableQueryEditor As Boolean
        Get
            Return GetValue("DisableQueryEditor", False)
        End Get
        Set(value As Boolean)
            SetValue("DisableQueryEditor", value)
        End Set
    End Property

    Public Property EnableCodeCompletionInTextEditor As Boolean
        Get
            Return GetValue("EnableCodeCompletionInTextEditor", True)
        End Get
        Set(value As Boolean)
            SetValue("EnableCodeCompletionInTextEditor", value)
        End Set
    End Property

    Public Property ExecuteInlineVBScriptSeparately As Boolean
        Get
            Return GetValue("ExecuteInlineVBScriptSeparately", False)
        End Get
        Set(value As Boolean)
            SetValue("ExecuteInlineVBScriptSeparately", value)
        End Set
    End Property

    Public Property FastStart As Boolean
        Get
            Return GetValue("FastStart", False)
        End Get
        Set(value As Boolean)
            SetValue("FastStart", value)
        End Set
    End Property

    Public Property HideQueryEditor As Boolean
        Get
            Return GetValue("HideQueryEditor", False)
        End Get
        Set(value As Boolean)
            SetValue("HideQueryEditor", value)
        End Set
    End Property

    Public Property HolidaySkins As Boolean
        Get
            Return GetValue("HolidaySkins", False)
        End Get
        Set(value As Boolean)
            SetValue("HolidaySkins", value)
        End Set
    End Property

    Public Property IsNotPowerUser As Boolean
        Get
            ' Defaults to True, so a user counts as not a power user until the value is stored.
            Return GetValue("IsNotPowerUser", True)
        End Get
        Set(value As Boolean)
            SetValue("IsNotPowerUser", value)
        End Set
    End Property

    ''' <summary>
    ''' DateTime.MaxValue means that automatic backups are off.
    ''' </summary>
    Public Property LastTimeFileBackupWasMade As DateTime
        Get
            ' When nothing is stored, the default is today at midnight.
            Return GetValue("LastTimeFileBackupWasMade", DateTime.Today)
        End Get
        Set(value As DateTime)
            SetValue("LastTimeFileBackupWasMade", value)
        End Set
    End Property

    Public Property RunQueryOnOpen As Boolean
        Get
            Return GetValue("RunQueryOnOpen", False)
        End Get
        Set(value As Boolean)
            SetValue("RunQueryOnOpen", value)
        End Set
    End Property

    Public Property RunSelectedText As Boolean
        Get
            Return GetValue("RunSelectedText", False)
        End Get
        Set(value As Boolean)
            SetValue("RunSelectedText", value)
        End Set
    End Property

    Public Property TabletMode As Boolean
        Get
            Return GetValue("TabletMode", False)
        End Get
        Set(value As Boolean)
            SetValue("TabletMode", value)
        End Set
    End Property

    Public Property UseSqlRepositoryByDefault As Boolean
        Get
            Return GetValue("UseSqlRepositoryByDefault", False)
        End Get
        Set(value As Boolean)
            SetValue("UseSqlRepositoryByDefault", value)
        End Set
    End Property

    Public Property UseVbNetScript As Boolean
        Get
            Return GetValue("UseVbNetScript", False)
        End Get
        Set(value As Boolean)
            SetValue("UseVbNetScript", value)
        End Set
    End Property

    ''' <summary>
    ''' The address the local web server probes to pick its bind address (this machine by default).
    ''' </summary>
    Public Property WebServerProbeAddress As String
        Get
            ' When nothing is stored, the default is the loopback address.
            Return GetValue("WebServerProbeAddress", "127.0.0.1")
        End Get
        Set(value As String)
            SetValue("WebServerProbeAddress", value)
        End Set
    End Property

    Public Property WriteOutputWindowToLogFile As Boolean
        Get
            Return GetValue("WriteOutputWindowToLogFile", False)
        End Get
        Set(value As Boolean)
            SetValue("WriteOutputWindowToLogFile", value)
        End Set
    End Property
#End Region

End Module
