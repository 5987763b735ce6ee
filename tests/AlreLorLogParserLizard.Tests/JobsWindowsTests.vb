Imports System.Data.SQLite
Imports AlreLor.LogParserLizard

''' <summary>
''' The main window's Query Databases (connection, query, saved .lpldsqry), saving in Options, Constants
''' and Code Snippets, and the query editor's right-click Insert menu.
''' </summary>
<Collection("Jobs")>
Public Class JobsWindowsTests

    ''' <summary>Answers the data source's dialogs: the connection string, the SQL, Yes to saving, the file name.</summary>
    Private Shared Function DataSourceAnswer(connectionString As String, sql As String, file As String) As Func(Of Form, DialogResult)
        ' File dialogs get the saved path. A dialog without any TextBox gets Yes, and one with
        ' boxes named ConnectionString or Sql gets them filled in and OK. Other text boxes are
        ' left as they are.
        Return Function(d)
                   If d.GetType().Name = "DialogForm" Then Return JobsSetup.FileAnswer(file)(d)
                   Dim boxes = JobsSetup.AllControls(d).OfType(Of TextBox)().ToList()
                   ' Any box without text fields gets Yes here, the save question and also a
                   ' message box shown along the way.
                   If boxes.Count = 0 Then Return DialogResult.Yes
                   For Each b In boxes.Where(Function(x) x.Name = "ConnectionString" OrElse x.Name = "Sql")
                       b.Text = If(b.Name = "Sql", sql, connectionString)
                   Next
                   Return DialogResult.OK
               End Function
    End Function

    ''' <summary>The main window's open windows: its dialogs and its tabbed (MDI) children.</summary>
    Private Shared Function OpenWindows(main As frmMain) As List(Of Form)
        ' The list is read on the UI thread. MDI children are added to the open forms, so a new
        ' tabbed window is found either way. Duplicates do no harm, since callers only test
        ' membership.
        Return CType(main.Invoke(Function() Application.OpenForms.Cast(Of Form)().Concat(main.MdiChildren).ToList()), List(Of Form))
    End Function

    ''' <summary>Clicks a main window command, answering its dialogs; returns the window it opened, if any.</summary>
    Private Shared Function RunMainCommand(main As frmMain, cmd As String, pick As Func(Of Form, DialogResult)) As Form
        ' The snapshot is taken before the click. RunAnswering returns only once the click handler
        ' has returned, answering dialogs through pick meanwhile. The result is the first window
        ' not in the snapshot, or Nothing.
        Dim before = OpenWindows(main)
        JobsSetup.RunAnswering(Sub() JobsSetup.ClickItem(main, cmd), pick)
        Return OpenWindows(main).FirstOrDefault(Function(o) Not before.Contains(o))
    End Function

    Private Shared Function ShownNames(view As Form) As String()
        ' Exactly one grid must be in the view. Each row's "name" cell is read in grid order.
        Return CType(view.Invoke(Function() JobsSetup.AllControls(view).OfType(Of DevExpress.XtraGrid.GridControl)().Single().Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("name").Value)).ToArray()), String())
    End Function

    ''' <summary>
    ''' The table holds apple 3, pear 5 and plum 1. The query keeps qty &gt; 2 ordered by qty,
    ''' giving apple then pear. The same rows must appear when the saved .lpldsqry file is reopened.
    ''' </summary>
    <Fact>
    Public Sub QueryDatabasesShowsRowsAndTheSavedQueryReopensWithThem()
        Dim db = Path.Combine(JobsSetup.Root(), "shop.db")
        ' Opening a SQLite connection creates the database file when it is missing.
        Using c As New SQLiteConnection($"Data Source={db}")
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = "CREATE TABLE fruit (name TEXT, qty INT); INSERT INTO fruit VALUES ('apple', 3), ('pear', 5), ('plum', 1)"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim saved = Path.Combine(JobsSetup.Root(), "fruit.lpldsqry")
        Dim main = JobsSetup.MainWindow()
        ' The answer fills the data source dialog with an XPO-style connection string
        ' (XpoProvider=SQLite) and the SQL, then Yes to saving and the saved path for the file
        ' dialog.
        Dim view = RunMainCommand(main, "QueryDatabases", DataSourceAnswer($"XpoProvider=SQLite;Data Source={db}", "SELECT name FROM fruit WHERE qty > 2 ORDER BY qty", saved))
        Assert.IsType(Of frmDataView)(view)
        Assert.Equal({"apple", "pear"}, ShownNames(view))
        JobsSetup.CloseForm(view)

        Dim reopened = RunMainCommand(main, "OpenQueryFile", JobsSetup.FileAnswer(saved))
        Assert.Equal("Connection: Query", reopened.Text)
        Assert.Equal({"apple", "pear"}, ShownNames(reopened))
        JobsSetup.CloseForm(reopened)
    End Sub

    <Fact>
    Public Sub WrongConnectionStringIsReportedWhenTheSavedQueryOpens()
        ' The query is saved against a database that exists while its dialog accepts the
        ' connection but is deleted before the query runs.
        Dim saved = Path.Combine(JobsSetup.Root(), "wrong.lpldsqry")
        Dim main = JobsSetup.MainWindow()
        Dim db = Path.Combine(JobsSetup.Root(), "gone.db")
        ' An empty database file, so the connection can open while the dialog checks it.
        SQLiteConnection.CreateFile(db)
        ' FailIfMissing=True makes a missing file an error instead of a new empty database.
        Dim wrong = $"XpoProvider=SQLite;Data Source={db};FailIfMissing=True"
        ' The connection opens in its dialog and the database is gone once the query is saved, before it runs: the run's
        ' failure is reported, and again when the saved file opens.
        Dim answer = DataSourceAnswer(wrong, "SELECT 1", saved)
        ' The file dialog comes after the connection and SQL are accepted, so the database is
        ' deleted at that point. The same answers are then given as before.
        Dim gone = Function(d As Form)
                       If d.GetType().Name = "DialogForm" Then File.Delete(db)
                       Return answer(d)
                   End Function
        ' The first run creates and saves the query, and the second reopens the saved file. Both
        ' must report the failure.
        For Each run As Action In {Sub() RunMainCommand(main, "QueryDatabases", gone), Sub() RunMainCommand(main, "OpenQueryFile", JobsSetup.FileAnswer(saved))}
            ' Cleared before each run, so the second check cannot pass on text recorded by the
            ' first.
            JobsSetup.Dialogs.Clear()
            run()
            ' The query file is saved even though its run fails.
            Assert.True(File.Exists(saved))
            Assert.Contains(JobsSetup.Dialogs, Function(d) d.Contains("unable to open database file"))
        Next
    End Sub

    ''' <summary>Shows a tool window (the main window's ribbon opens each), makes the edit, presses OK and answers Yes to saving.</summary>
    Private Shared Sub SaveIn(Of T As Form)(make As Func(Of T), edit As Action(Of T))
        ' The tool window is shown on its own, without the main window.
        Dim f = JobsSetup.ShowOnUi(make)
        f.Invoke(Sub()
                     edit(f)
                     ' The click is posted, so this Invoke returns before OK's handler can show
                     ' its modal save question. The test thread then answers that question.
                     f.BeginInvoke(Sub() CType(JobsSetup.Field(f, "btnOk"), Button).PerformClick())
                 End Sub)
        ' Yes answers the offer to save, and the wait ends once the window is disposed.
        Assert.True(JobsSetup.WaitFor(Function() f.IsDisposed, 30, reply:=DialogResult.Yes), f.Text & " did not save; " & JobsSetup.OpenFormsText())
    End Sub

    ''' <summary>
    ''' Each window is edited and saved. The results are then read back the way a later start reads
    ''' them: the setting from a new configuration service, the constants and snippet groups from
    ''' the user folder's XML files.
    ''' </summary>
    <Fact>
    Public Sub OptionsConstantsAndCodeSnippetsSaveAndTheNextStartReadsThem()
        JobsSetup.Root()
        Try
            SaveIn(Function() New frmOptions(), Sub(f) CType(JobsSetup.Field(f, "chkRunQueryOnOpen"), DevExpress.XtraEditors.CheckEdit).Checked = True)
            SaveIn(Function() New frmConstants(), Sub(f) CType(JobsSetup.Field(f, "m_dtConstants"), DataTable).Rows.Add("WEBLOGS", "/var/log/web"))
            SaveIn(Function() New frmCodeSnippets(), Sub(f)
                                                         Dim groups = CType(JobsSetup.Field(f, "m_dtTableGroops"), DataTable)
                                                         Dim r = groups.NewRow()
                                                         r("Group Name") = "Web logs"
                                                         groups.Rows.Add(r)
                                                     End Sub)
            ' Read as the next start reads them: the settings file and the user folder's files.
            Dim nextStart As New AlreLor.Services.RunningApplication.ConfigurationManagerService(New MyAppContext().ApplicationName)
            ' The stored setting comes back as the text "True".
            Assert.Equal("True", CStr(nextStart.GetConfig("RunQueryOnOpen")))
            Dim constants = LogParserConstants.LoadConstantsFromfile(Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Constants.xml"))
            ' The constants table is filtered by its Key column. Single requires exactly one
            ' WEBLOGS row.
            Assert.Equal("/var/log/web", constants.Select("Key = 'WEBLOGS'").Single()("Value"))
            Dim snippets As New DataSet
            snippets.ReadXml(Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "CodeSnippets.xml"))
            Assert.Contains("Web logs", snippets.Tables("Groups").Rows.Cast(Of DataRow)().Select(Function(g) CStr(g("Group Name"))))
        Finally
            ' The other jobs expect a user folder where these were never saved (the backup's contents).
            MyAppSettings.RunQueryOnOpen = False
            ' File.Delete does nothing when the file is missing, so this also runs cleanly if an
            ' earlier save failed.
            File.Delete(Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Constants.xml"))
            File.Delete(Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "CodeSnippets.xml"))
        End Try
    End Sub

    ''' <summary>
    ''' The Options window is opened twice through the ribbon, once with the legacy-features bit
    ''' cleared and once with it set. The tabs' captions are compared each time.
    ''' </summary>
    <Fact>
    Public Sub OptionsShowTheSqlServerTabOnlyWithLegacyFeatures()
        Dim main = JobsSetup.MainWindow()
        Dim tabs As String() = Nothing
        Dim readTabs = Function(d As Form)
                           ' Tab captions are recorded only when the dialog is the Options window.
                           ' Every dialog is cancelled, so nothing is saved.
                           If TypeOf d Is frmOptions Then tabs = CType(JobsSetup.Field(d, "XtraTabControl1"), TabControl).TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToArray()
                           Return DialogResult.Cancel
                       End Function
        Dim before = MyAppSettings.Preferences
        Try
            ' And Not clears just the legacy bit, and the Or below sets it. Every other preference
            ' bit keeps its value.
            MyAppSettings.Preferences = before And Not MyAppSettings.PreferencesEnum.EnableLegacyFeatures
            RunMainCommand(main, "Options", readTabs)
            Assert.Equal({"Defaults", "Preferences"}, tabs)
            MyAppSettings.Preferences = before Or MyAppSettings.PreferencesEnum.EnableLegacyFeatures
            RunMainCommand(main, "Options", readTabs)
            Assert.Equal({"Defaults", "Preferences", "SQL Server Query Set"}, tabs)
        Finally
            ' Restores the preferences exactly as they were before the test, for the jobs that
            ' follow.
            MyAppSettings.Preferences = before
        End Try
    End Sub

    ''' <summary>
    ''' The query editor's context menu is opened and its Insert submenu dropped down. The submenu's
    ''' item texts are recorded.
    ''' </summary>
    <Fact>
    Public Sub RightClickInTheQueryEditorShowsInsert()
        Dim shown As String() = Nothing
        JobsQueryTests.RunInNewQueryWindow(DataFactory.InputTypes.SQLite, "SELECT 1 AS N", withResults:=
            Sub(w) w.Invoke(Sub()
                                ' The text box inside the command control is taken as the editor.
                                Dim editor = JobsSetup.AllControls(CType(JobsSetup.Field(w, "txtCommand"), Control)).OfType(Of TextBox)().First()
                                Dim menu = editor.ContextMenuStrip
                                ' The menu is shown, read and closed within one Invoke, so nothing
                                ' is left open when the query window closes.
                                menu.Show(editor, Drawing.Point.Empty)
                                Dim insert = CType(menu.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Insert"), ToolStripMenuItem)
                                insert.ShowDropDown()
                                ' The window puts the constants and the snippet groups into Insert.
                                shown = insert.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray()
                                menu.Close()
                            End Sub))
        ' Checked after the query window has finished. If the callback never ran, shown is Nothing
        ' and this fails.
        Assert.Contains("Constants", shown)
    End Sub
End Class
