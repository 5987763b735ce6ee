Imports AlreLor.LogParserLizard
Imports AlreLor.RunningApplication

''' <summary>A command line opens a saved query from a query set, runs it, writes its output file and starts the web server.</summary>
<Collection("Jobs")>
Public Class JobsCommandLineTests

    <Fact>
    Public Sub RunsSavedQueryWritesCsvAndClosesItsWindow()
        Dim root = JobsSetup.Root()
        Dim setFile = Path.Combine(root, "cmdline.xml")
        Dim id = JobsSetup.NewQuerySet(setFile, "Numbers",
            "WITH RECURSIVE c(N) AS (SELECT 1 UNION ALL SELECT N + 1 FROM c WHERE N < #LIMIT#) SELECT N FROM c")
        Dim outDir = Path.Combine(root, "out")
        GlobalAppProperties.AppContext.CommandLine = New CommandLineArguments(
            {"-qset:" & setFile, "-qid:" & id.ToString(), "-run:true", "-const=LIMIT=3",
             "-outdir:" & outDir, "-outfname:numbers", "-SaveToCSV:true", "-CloseWindowOnFinish:true", "-RunWebServer:true"})
        LocalWebServer.WebServer.Instance.ServerPortHTTP = JobsSetup.FreePort()
        Dim csv = Path.Combine(outDir, "numbers.csv")
        Dim main = JobsSetup.ShowOnUi(Function() JobsSetup.AsAppForm(New frmMain()))
        ' The run finishes while the licence check that the shown main window starts waits unanswered.
        Assert.True(JobsSetup.WaitFor(Function() File.Exists(csv), answer:=False), "no output file")
        Assert.True(LocalWebServer.WebServer.Instance.IsActive, "web server not started")
        LocalWebServer.WebServer.Instance.StopServer()
        ' The query window closes without an offer to save: opening and running a query edits nothing.
        Assert.True(JobsSetup.WaitFor(Function() main.IsDisposed OrElse Not main.IsHandleCreated OrElse Not CBool(main.Invoke(Function() main.MdiChildren.OfType(Of frmLogReportCommand)().Any(Function(w) w.Visible))), reply:=DialogResult.No), "query window stayed open")
        Assert.DoesNotContain(JobsSetup.Dialogs, Function(d) d.Contains("Closing: Numbers"))
        Dim lines = File.ReadAllLines(csv).Where(Function(l) l.Trim() <> "").Select(Function(l) l.Trim(""""c)).ToArray()
        Assert.Equal({"N", "1", "2", "3"}, lines)
        GlobalAppProperties.AppContext.CommandLine = New CommandLineArguments(New String() {})
        ' Cancelling the activation wizard closes the unregistered program, as the code says.
        Assert.True(JobsSetup.WaitFor(Function() main.IsDisposed OrElse Not main.Visible, 30), "main window stayed open")
    End Sub
End Class
