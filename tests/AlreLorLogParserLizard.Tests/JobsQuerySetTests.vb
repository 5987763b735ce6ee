Imports AlreLor.LogParserLizard
Imports AlreLor.LogParserLizard.DataLayer

''' <summary>Query sets (open, groups, clone, save as), .lplquery files and saved .dt.xml/.ds.xml data, through the main window.</summary>
<Collection("Jobs")>
Public Class JobsQuerySetTests

    ''' <summary>
    ''' Clicks the named item on target and answers each dialog that the click opens with pick, so
    ''' tests can drive file and confirmation dialogs without a user.
    ''' </summary>
    Private Shared Sub Command(target As Form, name As String, Optional pick As Func(Of Form, DialogResult) = Nothing)
        JobsSetup.RunAnswering(Sub() JobsSetup.ClickItem(target, name), pick)
    End Sub

    <Fact>
    Public Sub OpenSetRenameMoveCloneDeleteGroupAndSaveAs()
        Dim setFile = Path.Combine(JobsSetup.Root(), "set.xml")
        ' NewQuerySet returns the new query's id, which is used to find the query again in each
        ' set loaded from disk.
        Dim qid = JobsSetup.NewQuerySet(setFile, "Numbers", "SELECT 1 AS N")
        Dim main = JobsSetup.MainWindow()
        Try
            ' The file dialog is answered with setFile; the main window then holds that set as its
            ' QueriesSet.
            Command(main, "OpenQuerySet", JobsSetup.FileAnswer(setFile))
            Dim qs = main.QueriesSet
            Assert.Equal(setFile, qs.FileName)
            ' This is the group the new query was created in; it is renamed below and later keeps
            ' its name after the move and the group deletion.
            Dim jobs = qs.GetQueryRef(qid).fld_QueryGroupGUID
            JobsSetup.RunAnswering(Sub() QueriesUIHelpers.RenameGroup(jobs), Function(d)
                                                                               ' The rename dialog has a single TextBox, which
                                                                               ' takes the new name.
                                                                               d.Controls.OfType(Of TextBox)().Single().Text = "Renamed"
                                                                               Return DialogResult.OK
                                                                           End Function)
            Dim other = qs.AddGroup("Other")
            JobsSetup.RunAnswering(Sub() QueriesUIHelpers.MoveSelectedQueries({qid}), Function(d)
                                                                                        ' The target group is set directly on the selection
                                                                                        ' dialog instead of being picked in its list.
                                                                                        CType(d, frmSelectGroup).SelectedGroupId = other
                                                                                        Return DialogResult.OK
                                                                                    End Function)
            ' A new QueriesSet read from the file shows that the rename and the move were written
            ' to disk without an explicit save.
            Dim saved As New QueriesSet(setFile)
            saved.LoadSet()
            Assert.Equal("Renamed", saved.GetGroupName(jobs))
            Assert.Equal(other, saved.GetQueryRef(qid).fld_QueryGroupGUID)

            ' The navigator's "Open as New Query (Create Clone)" opens a copy under a new id.
            Dim item = QueriesUIHelpers.CreateContextMenuForQuery(qid).Items.Single(Function(i) i.Caption = "Open as New Query (Create Clone)")
            ' DXMenuItem keeps its click handler in a non-public "Click" field; reading it by
            ' reflection and invoking it on the UI thread runs the handler as a menu click would,
            ' without the menu being shown.
            main.Invoke(Sub() CType(GetType(DevExpress.Utils.Menu.DXMenuItem).GetField("Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(item), EventHandler).Invoke(item, EventArgs.Empty))
            ' Single requires the clone to be the only open query window at this point.
            Dim clone = CType(main.Invoke(Function() main.MdiChildren.OfType(Of frmLogReportCommand)().Single()), frmLogReportCommand)
            Assert.StartsWith("Numbers - Copy ", clone.Query.fld_QueryName)
            Assert.NotEqual(qid, clone.Query.fld_QueryGUID)
            JobsSetup.CloseForm(clone)

            ' Deleting a group, after its confirmation, deletes its queries too.
            JobsSetup.RunAnswering(Sub() QueriesUIHelpers.DeleteGroup(other), Function(d) If(TypeOf d Is frmSelectGroup, DialogResult.OK, DialogResult.Yes))
            Dim copy = Path.Combine(JobsSetup.Root(), "set copy.xml")
            ' Save As writes the set as it is in memory, so the copy reflects the group deletion.
            Command(main, "SaveQuerySetAs", JobsSetup.FileAnswer(copy))
            saved = New QueriesSet(copy)
            saved.LoadSet()
            ' The query had been moved into "Other", so deleting that group removed it as well.
            Assert.Null(saved.GetQueryRef(qid))
            Dim names = saved.Groups.DataTable.Rows.Cast(Of DataRow)().Select(Function(r) r("QueryGroupName").ToString())
            Assert.Contains("Renamed", names)
            Assert.DoesNotContain("Other", names)
        Finally
            JobsSetup.CloseForm(main)
        End Try
    End Sub

    <Fact>
    Public Sub SetWithEveryQueryDeletedKeepsItsGroups()
        Dim setFile = Path.Combine(JobsSetup.Root(), "emptied.xml")
        JobsSetup.NewQuerySet(setFile, "Only", "SELECT 1 AS N")
        ' As the navigator's "Delete Selected Queries" does with every query selected.
        Dim qs As New QueriesSet(setFile)
        qs.LoadSet()
        ' ToList collects the ids first, so the loop does not enumerate the rows that
        ' MarkAsDeleted changes.
        For Each id In qs.Queries.DataTable.Rows.Cast(Of DataRow)().Select(Function(r) CType(r("QueryGUID"), Guid)).ToList()
            qs.GetQueryRef(id).MarkAsDeleted()
        Next
        qs.SaveAllChanges()
        Dim saved As New QueriesSet(setFile)
        saved.LoadSet()
        Assert.Contains("Jobs", saved.Groups.DataTable.Rows.Cast(Of DataRow)().Select(Function(r) r("QueryGroupName").ToString()))
        ' No queries remain in the saved file, yet the "Jobs" group asserted above survived the
        ' deletion of all of them.
        Assert.Equal(0, saved.Queries.RowCount)
    End Sub

    <Fact>
    Public Sub DataTableAndDataSetFilesOpenInDataView()
        Dim ds As New DataSet("Saved")
        ds.Tables.Add("Hits").Columns.Add("Page")
        ' The DataSet file is written with the single row "/a"; "/b" is added afterwards, so the
        ' table file ends with "/b" and the two files can be told apart by their last row.
        ds.Tables(0).Rows.Add("/a")
        Dim dsFile = Path.Combine(JobsSetup.Root(), "hits.ds.xml")
        ds.WriteXml(dsFile, XmlWriteMode.WriteSchema)
        Dim dtFile = Path.Combine(JobsSetup.Root(), "pages.dt.xml")
        ds.Tables(0).Rows.Add("/b")
        ds.Tables(0).WriteXml(dtFile, XmlWriteMode.WriteSchema)
        Dim main = JobsSetup.MainWindow()
        Try
            ' Each tuple holds the file, the expected window caption, the column to read and that
            ' column's value in the last row.
            For Each c In {(dtFile, "pages", "Page", "/b"), (dsFile, "hits", "Page", "/a")}
                Dim view = CType(main.Invoke(Function() main.OpenFile(c.Item1, Nothing)), frmDataView)
                Assert.Equal(c.Item2, view.Text)
                Dim t = CType(main.Invoke(Function() CType(JobsSetup.Field(view, "grdReport"), AlreLor.WinForms.ucDatasetGridView).DataSource), Object)
                ' The grid may be bound to a DataSet or to a DataTable depending on which file was
                ' opened, so both are handled.
                Dim table = If(TypeOf t Is DataSet, CType(t, DataSet).Tables(0), CType(t, DataTable))
                Assert.Equal(c.Item4, table.Rows(table.Rows.Count - 1)(c.Item3).ToString())
                JobsSetup.CloseForm(view)
            Next
        Finally
            JobsSetup.CloseForm(main)
        End Try
    End Sub

    <Fact>
    Public Sub QuerySavedToLplqueryFileOpensAgain()
        Dim setFile = Path.Combine(JobsSetup.Root(), "file.xml")
        Dim qid = JobsSetup.NewQuerySet(setFile, "Squares", "SELECT 3 * 3 AS Sq")
        Dim main = JobsSetup.MainWindow()
        Dim file = Path.Combine(JobsSetup.Root(), "squares.lplquery")
        Try
            Dim qs As New QueriesSet(setFile)
            qs.LoadSet()
            ' The query window is given a clone of the query, so saving it to a file does not
            ' alter the loaded set.
            Dim w = JobsSetup.ShowOnUi(Function() New frmLogReportCommand With {.Query = qs.GetQueryClone(qid)})
            Command(w, "Save to File", JobsSetup.FileAnswer(file))
            JobsSetup.CloseForm(w)
            Dim opened = CType(main.Invoke(Function() main.OpenFile(file, Nothing)), frmLogReportCommand)
            ' The reopened query takes its name from the file name "squares", not from the name it
            ' was saved under.
            Assert.Equal("squares", opened.Query.fld_QueryName)
            Assert.Equal("SELECT 3 * 3 AS Sq", opened.Query.fld_Query)
            JobsSetup.CloseForm(opened)
        Finally
            JobsSetup.CloseForm(main)
        End Try
    End Sub
End Class
