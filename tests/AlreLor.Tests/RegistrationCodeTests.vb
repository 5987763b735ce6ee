Imports AlreLor.Services.RunningApplication

''' <summary>A well-formed registration code reaches the licence checks (which refuse it here); another is refused by its form.</summary>
Public Class RegistrationCodeTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub WellFormedCodeReachesTheChecksAndOtherSeparatorsAreRefused()
        Dim license As New LicenseHelpersService()
        Assert.False(license.RegisterApplication("1001", "ABC-123-456", "user", ""))
        Assert.StartsWith("Invalid registration code", Assert.ThrowsAny(Of Exception)(Function() license.RegisterApplication("1001", "ABC_123_456", "user", "")).Message)
        Assert.False(license.IsRegisteredProduct)
    End Sub
End Class
