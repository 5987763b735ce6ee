Imports System.Reflection
Imports AlreLor.WinForms

''' <summary>Issue 35, gap 3: the activation wizard's usage page takes one use at a time.</summary>
<Collection("Jobs")>
Public Class JobsActivationWizardTests

    <Fact>
    Public Sub TickingCommercialUseAfterPersonalUseLeavesOnlyCommercial()
        JobsSetup.Root()
        Dim w = JobsSetup.ShowOnUi(Function() New frmActivationWizard())
        Try
            Dim uses = {"chkUsePerosnal", "chkUseGovOrEdu", "chkUseComercial"}.Select(Function(n) CType(JobsSetup.Field(w, n), DevExpress.XtraEditors.CheckEdit)).ToArray()
            Dim ticked As Boolean() = Nothing
            JobsSetup.OnUi(w, Sub()
                                  JobsSetup.AllControls(w).OfType(Of Button)().First(Function(b) b.Text = "Next >").PerformClick()
                                  ' A click on each box, as a user's.
                                  For Each c In {uses(0), uses(2)}
                                      GetType(CheckBox).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c.Controls.OfType(Of CheckBox)().Single(), {EventArgs.Empty})
                                  Next
                                  ticked = uses.Select(Function(c) c.Visible AndAlso c.Checked).ToArray()
                              End Sub)
            Assert.Equal({False, False, True}, ticked)
        Finally
            JobsSetup.CloseForm(w)
        End Try
    End Sub
End Class
