Imports AlreLor.WinForms

Public Class FormsTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub FormsTheProgramOpensConstructAndShow()
        Dim pivotData As New DataTable()
        pivotData.Columns.Add("x")
        pivotData.Rows.Add("1")
        Dim makers As New List(Of Func(Of Form)) From {Function() New frmActivationWizard(), Function() New frmRegisterProduct(), Function() New frmFlagsForm(GetType(AnchorStyles)),
                                           Function()
                                               Dim p As New frmPivotGrid()
                                               p.LoadData(pivotData)
                                               Return p
                                           End Function, Function() New frmProperties() With {.SelectedObject = New Drawing.Size(3, 4)},
                                           Function() New frmGridFiltersHistory(), Function() New InputBoxDialog("Please enter the password.", "Password required"),
                                           Function()
                                               Dim w As New frmFileSharingWizard()
                                               w.Files.Add(New frmFileSharingWizard.FileExportDelegate With {.FilePath = TempFile(".txt")})
                                               Return w
                                           End Function}
        For Each make In makers
            Using frm = make()
                frm.Show()
                Application.DoEvents()
                Assert.True(frm.Visible, frm.GetType().Name)
            End Using
        Next
        ' The question form is modal: answered Yes once it shows.
        Using answer As New Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub() Application.OpenForms.OfType(Of frmQuestionHtmlForm)().ToList().ForEach(Sub(q) q.DialogResult = DialogResult.Yes)
            answer.Start()
            Assert.Equal(DialogResult.Yes, frmQuestionHtmlForm.ShowQuestionDialog(Nothing, "Install it from <href=x>here</href>?", "Question"))
        End Using
    End Sub

    <Fact>
    Public Sub FlagsFormGivesBackTheFlagsItIsSetTo()
        Using frm As New frmFlagsForm(GetType(AnchorStyles))
            frm.Show()
            frm.Value = AnchorStyles.Top Or AnchorStyles.Left
            Assert.Equal(CLng(AnchorStyles.Top Or AnchorStyles.Left), frm.Value)
        End Using
    End Sub

    <Fact>
    Public Sub FlagsSetBeforeTheirEnumStayCheckedOnceShown()
        Dim flags As New ucFlags() With {.Value = AnchorStyles.Top Or AnchorStyles.Left, .FlagsEnum = GetType(AnchorStyles)}
        Assert.Equal(CLng(AnchorStyles.Top Or AnchorStyles.Left), flags.Value)
        OnShownForm(flags, Sub() Assert.Equal(CLng(AnchorStyles.Top Or AnchorStyles.Left), flags.Value))
    End Sub

    <Fact>
    Public Sub ControlsTheProgramEmbedsShow()
        For Each c As Control In {New ucPreviewView(), New ucPropertyGrid() With {.SelectedObject = New Drawing.Size(1, 2)}}
            OnShownForm(c, Sub() Assert.True(c.Visible))
        Next
    End Sub
End Class
