Imports AlreLor.Cryptography
Imports AlreLor.Services.RunningApplication

Public Class RunningApplicationTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub EncryptedSettingIsSavedAndReadBack()
        CommonServiceProviders.Configuration.SetConfig("Secret", "s3cr3t value", True)
        Dim reread As New ConfigurationManagerService("Test", ConfigFile)
        Assert.Equal("s3cr3t value", reread.GetConfig("Secret"))
        Assert.DoesNotContain("s3cr3t", File.ReadAllText(ConfigFile))
    End Sub

    <Fact>
    Public Sub MissingSettingGivesDefault()
        Assert.Equal("dflt", CommonServiceProviders.Configuration.GetConfig("NoSuchKey", "dflt"))
    End Sub

    <Fact>
    Public Sub QuickDecryptRefusesForeignText()
        Assert.Equal("", Symmetric.QuickDecrypt(Convert.ToBase64String(Guid.NewGuid().ToByteArray())))
    End Sub

    <Fact>
    Public Sub PersistentStateRoundTrips()
        Dim name = "AlreLorTests" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "AlreLor"))
        Call New SimpleApplicationPersistentState(name).SetValue("count", 42)
        Dim reread As New SimpleApplicationPersistentState(name)
        Assert.Equal(42, reread.GetValue(Of Integer)("count", 0))
    End Sub

    <Fact>
    Public Sub FreshConfigurationIsUnregisteredAndCountsTrialFromFirstRun()
        Dim license As New LicenseHelpersService(ILicenseHelpersService.LicenseTypeEnum.Dev)
        Dim firstRun = New DatesFirstRunDefault().DateFirstRunLastMajorVersion
        Assert.False(license.IsRegisteredProduct)
        Assert.Equal(ILicenseHelpersService.LicenseTypeEnum.NotLicensed, license.LicenseType)
        Assert.True(Math.Abs((Date.Now - firstRun).TotalMinutes) < 1)
        Assert.Equal(firstRun, New DatesFirstRunDefault().DateFirstRunLastMajorVersion)
    End Sub

    <Fact>
    Public Sub StoredCodeHashWithoutCodeListStaysUnregistered()
        CommonServiceProviders.Configuration.SetConfig("RRLKH", "bm90LWEtY29kZQ==", True)
        Try
            Assert.False(New LicenseHelpersService().IsRegisteredProduct)
            ' A stored value that does not decrypt reads as empty, not as an error inside the check.
            For Each tampered In {"zz", "00"}
                CommonServiceProviders.Configuration.SetConfig("RRLKH_enc", tampered)
                Assert.False(New LicenseHelpersService().IsRegisteredProduct)
            Next
        Finally
            CommonServiceProviders.Configuration.SetConfig("RRLKH", "", True)
        End Try
    End Sub

    <Fact>
    Public Sub RegistrationWithoutCodeListIsRefused()
        Dim license As New LicenseHelpersService()
        Dim registered As Boolean
        Try
            registered = license.RegisterApplication("1001", "LPL80-123-456", "user", "")
        Catch ex As Exception
        End Try
        Assert.False(registered)
        Assert.False(license.IsRegisteredProduct)
    End Sub
End Class
