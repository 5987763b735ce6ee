' Reads string settings from the application's appSettings section through ConfigurationManager. A
' lookup first tries the plain key, then the same key with an "_enc" suffix, whose value is
' decrypted with Cryptography.Symmetric.QuickDecrypt, and finally falls back to the caller's
' default.
Namespace Services.RunningApplication
''' <summary>
''' Configuration provider for app settings in app.config  
''' </summary>
Public Class AppSettingsConfigurationProvider
    Implements IConfigurationProvider
    Public Property Environment As String = "" Implements IConfigurationProvider.Environment

    Public Function Exists(AppSetting As String) As Boolean Implements IConfigurationProvider.Exists
        ' An empty value counts as absent, so a key that is present but empty falls through to its
        ' "_enc" variant or to the default.
        Return Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings(AppSetting))
    End Function

    Public Function GetConfig(AppSetting As String) As Object Implements IConfigurationProvider.GetConfig
        ' Passing Nothing as the default means a setting found under neither key yields Nothing.
        Return GetConfig(AppSetting, Nothing)
    End Function

    Public Function GetConfig(AppSetting As String, DefaultValue As String) As Object Implements IConfigurationProvider.GetConfig
        If Exists(AppSetting) Then
            Return System.Configuration.ConfigurationManager.AppSettings(AppSetting)
        ElseIf Exists(AppSetting & "_enc") Then
            Return Cryptography.Symmetric.QuickDecrypt(System.Configuration.ConfigurationManager.AppSettings(AppSetting & "_enc"))
        Else
            Return DefaultValue
        End If
    End Function

    Sub SetConfig(AppSetting As String, Value As String) Implements IConfigurationProvider.SetConfig
        Throw New NotImplementedException()
    End Sub

    Sub SetConfig(AppSetting As String, Value As String, Encrypted As Boolean) Implements IConfigurationProvider.SetConfig
        Throw New NotImplementedException()
    End Sub
End Class
End Namespace
