' Two tests drive the activation wizard on its UI thread through the JobsSetup helpers. The first
' moves to the usage page, clicks the personal and then the commercial box as a mouse would, and
' checks that only the commercial box is left visible and ticked. The second moves three pages on
' and finds the link by its blue pixels in a screenshot of the info label. It then sends a left
' click at that point and checks the clipboard text and the information message.
Imports System.Reflection
Imports System.Drawing
Imports AlreLor.WinForms

''' <summary>The activation wizard's usage page takes one use at a time. Its links answer a click.</summary>
<Collection("Jobs")>
Public Class JobsActivationWizardTests

    <Fact>
    Public Sub TickingCommercialUseAfterPersonalUseLeavesOnlyCommercial()
        JobsSetup.Root()
        Dim w = JobsSetup.ShowOnUi(Function() New frmActivationWizard())
        Try
            ' Index 0 is personal and index 2 is commercial; the field names are used exactly as
            ' the form spells them.
            Dim uses = {"chkUsePerosnal", "chkUseGovOrEdu", "chkUseComercial"}.Select(Function(n) CType(JobsSetup.Field(w, n), DevExpress.XtraEditors.CheckEdit)).ToArray()
            Dim ticked As Boolean() = Nothing
            JobsSetup.OnUi(w, Sub()
                                  JobsSetup.AllControls(w).OfType(Of Button)().First(Function(b) b.Text = "Next >").PerformClick()
                                  ' A click on each box, as a user's.
                                  For Each c In {uses(0), uses(2)}
                                      ' Invoking the inner CheckBox's protected OnClick runs the
                                      ' click handling, which setting Checked directly would not
                                      ' raise.
                                      GetType(CheckBox).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c.Controls.OfType(Of CheckBox)().Single(), {EventArgs.Empty})
                                  Next
                                  ' A box counts as ticked only while it is also visible.
                                  ticked = uses.Select(Function(c) c.Visible AndAlso c.Checked).ToArray()
                              End Sub)
            Assert.Equal({False, False, True}, ticked)
        Finally
            ' The wizard closes even when an assert fails, so the next test in the collection
            ' starts without it.
            JobsSetup.CloseForm(w)
        End Try
    End Sub

    <Fact>
    Public Sub ClickingTheTrialKeyLinkCopiesTheRequestAddress()
        JobsSetup.Root()
        Dim w = JobsSetup.ShowOnUi(Function() New frmActivationWizard())
        Try
            Dim info = CType(JobsSetup.Field(w, "lblActivationInfo"), Control)
            JobsSetup.OnUi(w, Sub()
                                  For i = 1 To 3
                                      ' Three Next clicks reach the page that holds the activation
                                      ' info label.
                                      JobsSetup.AllControls(w).OfType(Of Button)().First(Function(b) b.Text = "Next >").PerformClick()
                                  Next
                              End Sub)
            ' Where the user sees the link: its blue text on the screen.
            Dim at As Point = Nothing
            Assert.True(JobsSetup.WaitFor(Function()
                                              ' The screen rectangle is read through Invoke
                                              ' because the control belongs to the UI thread.
                                              Dim r = CType(w.Invoke(Function() info.RectangleToScreen(info.ClientRectangle)), Rectangle)
                                              Using shot As New Bitmap(r.Width, r.Height)
                                                  Using g = Graphics.FromImage(shot)
                                                      g.CopyFromScreen(r.Location, Point.Empty, r.Size)
                                                  End Using
                                                  For Each p In From y In Enumerable.Range(0, r.Height) From x In Enumerable.Range(0, r.Width) Select New Point(x, y)
                                                      Dim c = shot.GetPixel(p.X, p.Y)
                                                      ' The first qualifying pixel in row order wins,
                                                      ' measured from the label's top-left. For example,
                                                      ' (0,0,255) qualifies, but (120,120,255) does not.
                                                      If c.B > 150 AndAlso c.R < 100 AndAlso c.G < 100 Then at = p : Return True
                                                  Next
                                              End Using
                                              Return False
                                          End Function, 20, answer:=False), "no link shown")
            ' Clearing the list leaves only the messages this click raises.
            JobsSetup.Dialogs.Clear()
            Dim copied As String = Nothing
            ' A left click there, as the mouse's messages reach the label.
            JobsSetup.RunAnswering(Sub()
                                       ' These are button-down then button-up. The wParam is 1
                                       ' (left button held) on down and 0 on up. The lParam packs
                                       ' y high and x low: at=(5,3) gives 196613.
                                       For Each m In {&H201, &H202}
                                           GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(info, {Message.Create(info.Handle, m, New IntPtr(If(m = &H201, 1, 0)), New IntPtr(at.Y << 16 Or at.X))})
                                       Next
                                       copied = Clipboard.GetText()
                                   End Sub)
            Assert.Equal("https://www.vendor.example/redirect.aspx?arg=lpl-ak", copied)
            Assert.Contains(JobsSetup.Dialogs, Function(d) d.StartsWith("Information: The URL 'https://www.vendor.example/redirect.aspx?arg=lpl-ak' has been copied to the"))
        Finally
            JobsSetup.CloseForm(w)
        End Try
    End Sub
End Class
