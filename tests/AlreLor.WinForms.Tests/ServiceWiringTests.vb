Imports AlreLor.Services.RunningApplication
Imports AlreLor.Services.UI
Imports AlreLor.WinForms

Public Class ServiceWiringTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub RegisterCommonWinFormsServicesSetsTheServicesTheProgramReads()
        Assert.StartsWith("AlreLorWinFormsTests", GlobalProperties.AppContext.ApplicationName)
        Assert.IsType(Of Services.WinCommonDialogsService)(GlobalProperties.CommonFileDialogs)
        Assert.IsType(Of Services.DxGlobalImageCollectionService)(GlobalProperties.GlobalImages)
        Assert.NotNull(GlobalProperties.AppStateService)
        Assert.NotNull(GlobalProperties.Configuration)
        Assert.NotNull(GlobalProperties.ExceptionHandler)
        Assert.NotNull(ServiceProviders.Instance.GetProvider(Of ILicenseHelpersService)())
        Assert.NotNull(ServiceProviders.Instance.GetProvider(Of IUserAndPasswordProvider)())
    End Sub

    <Fact>
    Public Sub FormClosedWithoutAMainFormIsMadeAgainWhenAskedFor()
        Dim forms As New Services.ApplicationDxFormsServiceBase(Nothing)
        Dim first = forms.GetMdiChild(GetType(frmProperties), True)
        first.Show()
        first.Close()
        Using second = forms.GetMdiChild(GetType(frmProperties), True)
            Assert.False(second.IsDisposed)
            second.Show()
        End Using
    End Sub
End Class
