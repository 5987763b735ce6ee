Imports AlreLor.LogParserLizard
Imports AlreLor.LogParserLizard.DataLayer

''' <summary>The Constants and Code Snippets grids take new rows, which the query editor's Insert menu lists. A refused new row.</summary>
<Collection("Jobs")>
Public Class JobsConstantsTests

    ''' <summary>A key pressed in the grid (in the cell's editor while one is open).</summary>
    Private Shared Sub Press(g As DataGridView, key As Keys)
        Dim target As Control = If(g.EditingControl, g)
        target.PreProcessMessage(Message.Create(target.Handle, &H100, New IntPtr(key), IntPtr.Zero))
    End Sub

    ''' <summary>
    ''' Fills the grid's last row (the new-item row, or a refused row held there) as a user does: a click on its first cell, then
    ''' each value typed (Nothing: the cell passed over), Tab between them and Enter. Returns the messages that the grid showed, each answered OK.
    ''' </summary>
    Private Shared Function TypeNewRow(f As Form, g As DataGridView, ParamArray values As String()) As List(Of String)
        JobsSetup.OnUi(f, Sub() g.CurrentCell = g.Rows(g.RowCount - 1).Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible AndAlso Not c.ReadOnly))
        Dim typed = False
        f.BeginInvoke(Sub()
                          For i = 0 To values.Length - 1
                              If values(i) IsNot Nothing Then g.BeginEdit(True) : g.EditingControl.Text = values(i)
                              Press(g, If(i < values.Length - 1, Keys.Tab, Keys.Enter))
                          Next
                          typed = True
                      End Sub)
        Dim shown As New List(Of String)
        Assert.True(JobsSetup.WaitFor(Function() typed, 30, pick:=Function(d)
                                                                     If d Is f Then Return DialogResult.None
                                                                     Dim text = CStr(JobsSetup.Field(d, "msgbox_text"))
                                                                     If Not shown.Contains(text) Then shown.Add(text)
                                                                     Return DialogResult.OK
                                                                 End Function), "row not typed; " & JobsSetup.OpenFormsText())
        Return shown
    End Function

    ''' <summary>OK, then Yes to saving the changes (the dialog itself, when modal, left to close).</summary>
    Private Shared Sub SaveWithOk(f As Form)
        f.BeginInvoke(Sub() CType(JobsSetup.Field(f, "btnOk"), DevExpress.XtraEditors.SimpleButton).PerformClick())
        Assert.True(JobsSetup.WaitFor(Function() f.IsDisposed OrElse Not f.Visible, 30, pick:=Function(d) If(d Is f, DialogResult.None, DialogResult.Yes)), "not saved; " & JobsSetup.OpenFormsText())
    End Sub

    ''' <summary>The query editor's Insert menu as a new query window has it: each sub-menu's caption and its items' captions.</summary>
    Private Shared Function InsertMenu() As Dictionary(Of String, String())
        Dim setFile = Path.Combine(JobsSetup.Root(), "insert.xml")
        Dim qs As New QueriesSet(setFile)
        Dim qid = JobsSetup.NewQuerySet(setFile, "Insert", "SELECT 1")
        qs.LoadSet()
        Dim w = JobsSetup.ShowOnUi(Function() JobsSetup.AsAppForm(New frmLogReportCommand With {.Query = qs.GetQueryClone(qid)}))
        Try
            Dim insert = CType(CType(JobsSetup.Field(w, "txtCommand"), AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor).GetMenuItem("Insert"), DevExpress.XtraBars.BarSubItem)
            Return insert.ItemLinks.Select(Function(l) TryCast(l.Item, DevExpress.XtraBars.BarSubItem)).Where(Function(s) s IsNot Nothing).ToDictionary(Function(s) s.Caption, Function(s) s.ItemLinks.Select(Function(l) l.Caption).ToArray())
        Finally
            JobsSetup.CloseForm(w)
        End Try
    End Function

    ''' <summary>The other jobs expect a user folder where constants and snippets were never saved (the backup's contents).</summary>
    Private Shared Sub ForgetSavedFiles()
        File.Delete(Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Constants.xml"))
        File.Delete(Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "CodeSnippets.xml"))
    End Sub

    <Fact>
    Public Sub NewConstantIsKeptAndListedInTheQueryEditor()
        Dim folder = Path.Combine(JobsSetup.Root(), "logs")
        Try
            Dim f = JobsSetup.ShowOnUi(Function() New frmConstants)
            TypeNewRow(f, CType(JobsSetup.Field(f, "grd"), DataGridView), "LOGDIR", folder)
            SaveWithOk(f)
            ' Reopened, the dialog shows the saved row.
            f = JobsSetup.ShowOnUi(Function() New frmConstants)
            Dim rows As String() = Nothing
            JobsSetup.OnUi(f, Sub() rows = CType(JobsSetup.Field(f, "grd"), DataGridView).Rows.Cast(Of DataGridViewRow)().Select(Function(r) Convert.ToString(r.Cells("Key").Value) & "=" & Convert.ToString(r.Cells("Value").Value)).ToArray())
            JobsSetup.CloseForm(f)
            Assert.Contains("LOGDIR=" & folder, rows)
            ' Read from its file as the program's next start does, with the built-in keys added.
            LogParserConstants.Current.LoadConstants()
            Dim menu = InsertMenu()
            Assert.Contains("#LOGDIR#", menu("Constants"))
            Assert.Contains("#MYDOCUMENTS#", menu("Constants"))
        Finally
            ForgetSavedFiles()
        End Try
    End Sub

    <Fact>
    Public Sub RefusedNewConstantIsShownAndKeptToCorrectOrDrop()
        Dim main = JobsSetup.MainWindow()
        Try
            ' A user whose saved constants the program's start has read: the names are the table's key.
            File.WriteAllText(Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Constants.xml"), "<NewDataSet><Table1><Key>LOGS</Key><Value>C:\logs</Value></Table1></NewDataSet>")
            LogParserConstants.Current.LoadConstants()
            Dim before = Application.OpenForms.Cast(Of Form)().ToList()
            Dim returned = False
            main.BeginInvoke(Sub()
                                 JobsSetup.ClickItem(main, "Constants")
                                 returned = True
                             End Sub)
            Dim f = JobsSetup.NewForm(before, "Home > Manage Constants")
            Assert.True(JobsSetup.WaitFor(Function() f.Visible, 30, answer:=False))
            Dim g = CType(JobsSetup.Field(f, "grd"), DataGridView)
            Dim rows = Function() CType(f.Invoke(Function() g.Rows.Cast(Of DataGridViewRow)().Select(Function(r) Convert.ToString(r.Cells("Key").Value) & "=" & Convert.ToString(r.Cells("Value").Value)).ToArray()), String())
            ' No name: the message, and the row stays in the dialog, still modal, to be given one.
            Assert.Equal({"Column 'Key' does not allow nulls."}, TypeNewRow(f, g, Nothing, "C:\archive").Select(Function(m) m.Split(ChrW(10))(0)))
            Assert.True(f.Visible AndAlso f.Modal AndAlso Not returned)
            Assert.Equal("=C:\archive", rows().Last())
            Assert.Empty(TypeNewRow(f, g, "ARCHIVE"))
            Assert.Contains("ARCHIVE=C:\archive", rows())
            ' A name already there: the message, and Esc drops the row.
            Dim shown = TypeNewRow(f, g, "LOGS", "C:\other")
            Assert.Contains(shown, Function(m) m.Contains("is constrained to be unique") AndAlso m.Contains("LOGS"))
            Assert.Equal("LOGS=C:\other", rows().Last())
            JobsSetup.OnUi(f, Sub() Press(g, Keys.Escape))
            Assert.DoesNotContain("LOGS=C:\other", rows())
            Assert.True(f.Visible AndAlso f.Modal AndAlso Not returned)
            ' The dialog's own flow goes on: OK saves the corrected row and the command returns.
            SaveWithOk(f)
            Assert.True(JobsSetup.WaitFor(Function() returned, 30, answer:=False))
            LogParserConstants.Current.LoadConstants()
            Assert.Equal({"C:\archive", "C:\logs"}, {"ARCHIVE", "LOGS"}.Select(Function(k) CStr(LogParserConstants.Current.Constants.Rows.Find(k)("Value"))))
        Finally
            ForgetSavedFiles()
            JobsSetup.CloseForm(main)
        End Try
    End Sub

    <Fact>
    Public Sub NewSnippetInANewGroupIsListedInTheQueryEditor()
        JobsSetup.Root()
        Try
            Dim f = JobsSetup.ShowOnUi(Function() New frmCodeSnippets)
            Dim groups = CType(JobsSetup.Field(f, "grd"), DataGridView)
            TypeNewRow(f, groups, "Time filters")
            ' A click on the new group (above the new-item row that Enter went on to) shows its snippets below it.
            Dim snippets As DataGridView = Nothing
            JobsSetup.OnUi(f, Sub()
                                  groups.CurrentCell = groups(groups.CurrentCell.ColumnIndex, groups.CurrentCell.RowIndex - 1)
                                  snippets = CType(JobsSetup.Field(f, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView).GetDetailView(groups.CurrentCell.RowIndex, 0).GridControl
                              End Sub)
            TypeNewRow(f, snippets, "Last hour", "WHERE TimeGenerated > SUB(SYSTEM_TIMESTAMP(), 3600)")
            SaveWithOk(f)
            Assert.Equal({"Last hour"}, InsertMenu()("Time filters"))
        Finally
            ForgetSavedFiles()
        End Try
    End Sub
End Class
