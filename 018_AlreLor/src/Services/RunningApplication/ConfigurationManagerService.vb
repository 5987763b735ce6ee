Imports System.Configuration
Imports System.IO
Imports AlreLor.Configuration
Imports AlreLor.Cryptography

Namespace Services.RunningApplication
''' <summary>
''' Stores app settings in a per-user XML config file that is created on first use, and reads or
''' writes each setting either as plain text or, under a key ending in _enc, as TripleDES ciphertext
''' in hex.
''' </summary>
Public Class ConfigurationManagerService : Implements IConfigurationProvider
    Sub New()

    End Sub
    ''' <summary>
    ''' Only the file name without extension; the folder defaults to AlreLor under the user's
    ''' LocalApplicationData, and .config is appended.
    ''' </summary>
    Sub New(ConfigurationFileName As String)
        m_ConfigurationFileName = ConfigurationFileName
    End Sub
    Sub New(ConfigurationFileName As String, ConfigurationFilePath As String)
        m_ConfigurationFileName = ConfigurationFileName
        m_ConfigurationFilePath = ConfigurationFilePath
    End Sub
    Private m_ConfigurationFileName As String = "MyAppConfig"
    Private m_ConfigurationFilePath As String = ""
    Private m_Environment As String = ""
    ''' <summary>
    ''' Only takes effect before the ConfigurationMenager property is first read; its value is
    ''' appended to the file path, so Environment "test" turns MyAppConfig.config into
    ''' MyAppConfig.config.test.
    ''' </summary>
    Public Property Environment As String Implements IConfigurationProvider.Environment
        Get
            Return m_Environment
        End Get
        Set(value As String)
            m_Environment = value
        End Set
    End Property

    Public Function Exists(AppSetting As String) As Boolean Implements IConfigurationProvider.Exists
        If ConfigurationMenager.AppSettings.Get(AppSetting) Is Nothing Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A plain key wins over its encrypted twin: for AppSetting "Port", "Port" is read as is, else
    ''' "Port_enc" is decrypted, else DefaultValue is returned.
    ''' </summary>
    Public Function GetConfig(AppSetting As String, DefaultValue As String) As Object Implements IConfigurationProvider.GetConfig
        If (Exists(AppSetting)) Then
            Return GetAppConfig(AppSetting, False)
        ElseIf (Exists(AppSetting & "_enc")) Then
            Return GetAppConfig(AppSetting & "_enc", True)
        End If
        Return DefaultValue
    End Function

    Public Function GetConfig(AppSetting As String) As Object Implements IConfigurationProvider.GetConfig
        ' The CType selects the two-argument overload with a Nothing default, so a missing setting
        ' yields Nothing.
        Return GetConfig(AppSetting, CType(Nothing, String))
    End Function

    Public Sub SetConfig(AppSetting As String, Value As String) Implements IConfigurationProvider.SetConfig
        SetAppConfig(AppSetting, Value, False)
    End Sub

    Public Sub SetConfig(AppSetting As String, Value As String, Encrypted As Boolean) Implements IConfigurationProvider.SetConfig
        ' The _enc suffix lets GetConfig find and decrypt the value later; an existing plain entry
        ' under AppSetting is left in place and still takes precedence on read.
        SetAppConfig(AppSetting & If(Encrypted, "_enc", ""), Value, Encrypted)
    End Sub

    Private m_ConfigurationMenagerP As ConfigurationMenager = Nothing

    ''' <summary>
    ''' Loads the file lazily under _mutex, so concurrent first reads build one instance. The path
    ''' is resolved once (default folder, then environment suffix) and the result is stored back
    ''' into m_ConfigurationFilePath.
    ''' </summary>
    Public ReadOnly Property ConfigurationMenager As ConfigurationMenager
        Get
            Try
                _mutex.WaitOne()
                If (m_ConfigurationMenagerP Is Nothing) Then
                    If (m_ConfigurationFilePath = "") Then
                        Dim folder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) &
                            Path.DirectorySeparatorChar & "AlreLor"
                        m_ConfigurationFilePath = Path.Combine(folder, m_ConfigurationFileName + ".config")
                    End If
                    If (m_Environment <> "") Then
                        m_ConfigurationFilePath &= "." & m_Environment
                    End If
                    Try
                        m_ConfigurationMenagerP = New AlreLor.Configuration.ConfigurationMenager(m_ConfigurationFilePath)
                        ' A missing file is created with an empty appSettings section, after
                        ' creating its folder, so LoadAppSettings has something to parse.
                        If (File.Exists(m_ConfigurationFilePath) = False) Then
                            If Not Directory.Exists(Path.GetDirectoryName(m_ConfigurationFilePath)) Then
                                Helpers.CreateFolderRecursive(Path.GetDirectoryName(m_ConfigurationFilePath))
                            End If
                            File.WriteAllText(m_ConfigurationFilePath, "<?xml version=""1.0""?><configuration><appSettings></appSettings></configuration>")
                        End If
                        m_ConfigurationMenagerP.LoadAppSettings()
                    Catch ex As Exception
                        CommonServiceProviders.Logger.Error(ex)
                        Try
                            File.WriteAllText(m_ConfigurationFilePath, "<?xml version=""1.0""?><configuration><appSettings></appSettings></configuration>")
                            m_ConfigurationMenagerP.LoadAppSettings()
                        Catch ex2 As Exception
                            CommonServiceProviders.Logger.Error(ex2)
                            MsgBox("Error loading app configuration file. Only default settings will be used. You can report this error message to the developer." & vbCrLf & ex2.ToString)
                        End Try
                    End Try
                End If
                Return m_ConfigurationMenagerP
            Finally
                _mutex.ReleaseMutex()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The encrypted branch returns an empty string for a missing or empty value, while the plain
    ''' branch returns Nothing for a missing key.
    ''' </summary>
    Function GetAppConfig(key As String, encripted As Boolean) As String
        If encripted Then
            Dim enc = ConfigurationMenager.AppSettings.Get(key)
            If enc Is Nothing OrElse enc = "" Then Return ""
            Dim data As New Cryptography.Data
            data.Hex = enc
            ' The key text set on the next line is shared with SetAppConfig; the two must match or
            ' stored values cannot be decrypted.
            Dim s As New Cryptography.Symmetric(Cryptography.Symmetric.Provider.TripleDES, True)
            s.Key.Text = "ENCRYPTION_KEY_PLACEHOLDER"
            Return s.Decrypt(data).Text
        Else
            Return ConfigurationMenager.AppSettings.Get(key)
        End If
    End Function

    ''' <summary>
    ''' Saves the whole settings file after every single change.
    ''' </summary>
    Sub SetAppConfig(key As String, value As String, encript As Boolean)
        If encript Then
            Dim data As New AlreLor.Cryptography.Data
            Dim s As New AlreLor.Cryptography.Symmetric(Cryptography.Symmetric.Provider.TripleDES, True)
            s.Key.Text = "ENCRYPTION_KEY_PLACEHOLDER"
            data.Text = value
            ConfigurationMenager.AppSettings.Set(key, s.Encrypt(data).Hex)
        Else
            ConfigurationMenager.AppSettings.Set(key, value)
        End If
        ConfigurationMenager.SaveAppSettings()
    End Sub

    ''' <summary>
    ''' Guards lazy creation in the ConfigurationMenager getter; a Mutex is owned by a thread, so
    ''' the ReleaseMutex in Finally must run on the thread that called WaitOne.
    ''' </summary>
    Public _mutex As New System.Threading.Mutex
End Class
End Namespace
