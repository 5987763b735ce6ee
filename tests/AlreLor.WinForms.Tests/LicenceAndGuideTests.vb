Imports AlreLor.WinForms

Public Class LicenceAndGuideTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub RegisterProductRefusesAMadeUpCode()
        Using frm As New frmRegisterProduct()
            frm.Show()
            Member(Of Control)(frm, "txtOrderId").Text = "123456"
            Member(Of Control)(frm, "txtLicenseCode").Text = "ABCD-123-456"
            Messages.Clear()
            Member(Of DevExpress.XtraEditors.SimpleButton)(frm, "btnOK").PerformClick()
            Assert.NotEqual(DialogResult.OK, frm.DialogResult)
            Assert.Equal("Please enter correct value", Member(Of ErrorProvider)(frm, "errorProvider").GetError(Member(Of Control)(frm, "txtLicenseCode")))
            Assert.Contains(Messages, Function(m) m.StartsWith("Error. Please enter valid license code"))
        End Using
    End Sub

    <Fact>
    Public Sub RegisterProductAsksForBothFieldsBeforeChecking()
        Using frm As New frmRegisterProduct()
            frm.Show()
            Member(Of DevExpress.XtraEditors.SimpleButton)(frm, "btnOK").PerformClick()
            Assert.Equal("Please enter value", Member(Of ErrorProvider)(frm, "errorProvider").GetError(Member(Of Control)(frm, "txtOrderId")))
        End Using
    End Sub

    <Fact>
    Public Sub StepByStepGuideReadsItsGuideFileOneLessonPerLine()
        Dim help = Path.Combine(Application.StartupPath, "Help")
        Directory.CreateDirectory(help)
        File.WriteAllLines(Path.Combine(help, "Demo." & GlobalProperties.AppContext.ApplicationCodeName & ".stepbystep"), {"Welcome to {0}.", "Second step."})
        Dim lessons As New List(Of Integer)
        Dim finished = False
        Using owner As New Form()
            owner.Show()
            Dim guide As New StepByStepGuide(owner, "Demo", Sub(i) lessons.Add(i), Sub() finished = True)
            Assert.Equal(2, guide.TutorailLines.Length)
            guide.StartTutorial()
            Assert.Equal("Welcome to " & GlobalProperties.AppContext.ApplicationName & ".", guide.LabelText)
            guide.PanelTutorial.CurrentLessonIndex = 1
            Assert.Equal("Second step.", guide.LabelText)
            guide.PanelTutorial.CurrentLessonIndex = 2
            Assert.Equal({0, 1}, lessons)
            Assert.True(finished)
        End Using
    End Sub

    <Fact>
    Public Sub StepByStepGuideWithoutItsFileThrows()
        Using owner As New Form()
            Assert.ThrowsAny(Of IOException)(Function() New StepByStepGuide(owner, "NoSuchGuide", Sub(i) Return))
        End Using
    End Sub
End Class
