Imports AlreLor.LogParserLizard

''' <summary>The dashboard viewer's Save Image asks for the file name and saves the image there.</summary>
<Collection("Jobs")>
Public Class JobsDashboardViewerTests

    <Fact>
    Public Sub SaveImageAsksForTheFileName()
        Dim jpg = Path.Combine(JobsSetup.Root(), "dashboard.jpg")
        Dim f = JobsSetup.ShowOnUi(Function() JobsSetup.AsAppForm(New frmDashboardView()))
        Try
            Dim item = CType(JobsSetup.Field(f, "BarButtonItem4"), DevExpress.XtraBars.BarItem)
            JobsSetup.RunAnswering(Sub() item.PerformClick(), JobsSetup.FileAnswer(jpg))
        Finally
            JobsSetup.CloseForm(f)
        End Try
        Assert.True(File.Exists(jpg), "no image; dialogs: " & String.Join(" | ", JobsSetup.Dialogs))
    End Sub
End Class
