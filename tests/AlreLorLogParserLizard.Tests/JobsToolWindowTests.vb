Imports AlreLor.LogParserLizard

''' <summary>The main ribbon's and the query window's tool windows open.</summary>
<Collection("Jobs")>
Public Class JobsToolWindowTests

    ''' <summary>
    ''' The main window is shown behind its pending licence check, then each ribbon command in the
    ''' list is clicked in turn. The type name of the first window each command opens is recorded,
    ''' so the final Assert checks both the window types and their order.
    ''' </summary>
    <Fact>
    Public Sub RibbonOpensToolWindows()
        ' The text editor command asks for a file before it opens, and this existing file is the
        ' path used to answer it.
        Dim text = Path.Combine(JobsSetup.Root(), "notes.txt")
        File.WriteAllText(text, "a note")
        Dim main = JobsSetup.MainWindowBehindLicenceCheck()
        Dim opened As New List(Of String)
        Try
            ' ClickItem matches an item's Tag, or its Caption where the Tag is empty. The order of
            ' these commands must match the expected type names at the end of the test.
            For Each cmd In {"Options", "Constants", "Code Snippets", "Notes", "WYSIWYG Report Designer", "DashboardViewer", "RegEx Builder", "TextEditor", "Local Web Server"}
                Dim before = Application.OpenForms.Cast(Of Form)().ToList()
                ' BeginInvoke lets the click open a modal window without blocking the test thread,
                ' which has to keep polling for the new window.
                main.BeginInvoke(Sub() JobsSetup.ClickItem(main, cmd))
                Dim f As Form
                Do
                    ' NewForm waits up to 30 s and answers no dialogs, so the licence check's
                    ' modal box is never closed by it.
                    f = JobsSetup.NewForm(before, cmd)
                    ' Under Mono a file dialog is a CommonDialog+DialogForm, whose short Name is
                    ' "DialogForm". Any other window is taken as the command's tool window.
                    If f.GetType().Name <> "DialogForm" Then Exit Do
                    ' The text editor first asks for the file to open.
                    before.Add(f)
                    ' The dialog has just been added to before, so the next NewForm skips it and
                    ' waits for the editor opened behind it. FileAnswer types the path and clicks
                    ' Open.
                    f.Invoke(JobsSetup.FileAnswer(text), f)
                Loop
                opened.Add(f.GetType().Name)
                ' Closed without answering other dialogs: the licence check's stays open.
                f.Invoke(Sub() If f.Modal Then f.DialogResult = DialogResult.Cancel Else f.Close())
            Next
        Finally
            ' Runs even when a wait fails, closing the main window and answering No to any offer
            ' to save.
            JobsSetup.CloseForm(main)
        End Try
        Assert.Equal({"frmOptions", "frmConstants", "frmCodeSnippets", "frmNotesWindow", "frmSnapReportEdit", "frmDashboardView", "frmRegexBuilder", "frmMultilineHighlightTextBox", "frmWebServer"}, opened)
    End Sub

    ''' <summary>
    ''' A SQLite query runs in a new query window. With its results shown, each query-ribbon command
    ''' opens its tool window, which is closed before the next command is clicked.
    ''' </summary>
    <Fact>
    Public Sub QueryRibbonOpensToolWindowsOverResults()
        Dim opened As New List(Of String)
        JobsQueryTests.RunInNewQueryWindow(DataFactory.InputTypes.SQLite, "SELECT 1 AS N, 'one' AS S", withResults:=
            Sub(w)
                For Each cmd In {"LIST_OF_COLUMNS", "Run With Parameters", "Open Pivot Grid", "TreeMap", "PrintGrid", "Dashboard Designer"}
                    Dim before = Application.OpenForms.Cast(Of Form)().ToList()
                    w.BeginInvoke(Sub() JobsSetup.ClickItem(w, cmd))
                    Dim f = JobsSetup.NewForm(before, cmd)
                    opened.Add(f.GetType().Name)
                    ' The dashboard designer asks whether to keep its changes as it closes: answered No.
                    f.BeginInvoke(Sub() If f.Modal Then f.DialogResult = DialogResult.Cancel Else f.Close())
                    ' Waiting until the window has left OpenForms keeps the next command's before
                    ' list from picking it up again. Here No answers any question raised while it
                    ' closes.
                    Assert.True(JobsSetup.WaitFor(Function() Not Application.OpenForms.Cast(Of Form)().Contains(f), 30, reply:=DialogResult.No), cmd & " did not close")
                Next
            End Sub)
        Assert.Equal({"frmListOfColumns", "frmRunQueryParameters", "frmPivotGrid", "frmTreeMapView", "frmPrintPreview", "frmDashboardEdit"}, opened)
    End Sub
End Class
