Imports AlreLor.LogParserLizard
Imports AlreLor.LogParserLizard.DataLayer

''' <summary>
''' The command-line jobs as a user runs them, LogParserLizard.exe with its switches in a process of its own on
''' the tests' display, for a fresh user (the starting files copied, the trial from its first run), over a saved query
''' file on a small CSV. The activation wizard that the trial shows stays unanswered while the run goes on.
''' </summary>
<Collection("Jobs")>
Public Class JobsCommandLineRunTests
    Implements IDisposable

    Private ReadOnly m_Home As String = Path.Combine(Path.GetTempPath(), "lplr_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_Out As String = Path.Combine(m_Home, "out")
    Private ReadOnly m_Query As String = Path.Combine(m_Home, "fruit.lplquery")
    Private m_Program As Process

    Public Sub New()
        JobsSetup.FreshUser(m_Home)
        Dim csv = Path.Combine(m_Home, "prices.csv")
        File.WriteAllLines(csv, {"Fruit,Price", "apple,3", "pear,5", "plum,2"})
        ' Saved as the query window saves a .lplquery file. The window's SQLite database lives on between its runs.
        Dim q As New LplQuries(Nothing)
        q.AddNew()
        q.fld_QueryName = "Fruit prices"
        q.fld_QueryType = DataFactory.InputTypes.SQLite
        q.fld_Query = $"CREATE VIRTUAL TABLE IF NOT EXISTS p USING ParsingModule('{csv}', '-i:CSV');" & vbLf & "SELECT Fruit, Price FROM p ORDER BY Price"
        File.WriteAllText(m_Query, q.ToXml(XmlWriteMode.IgnoreSchema))
    End Sub

    Private Sub Run(switches As String)
        Start($"-file:{m_Query} -run:true -outdir:{m_Out} -outfname:fruit {switches}")
    End Sub

    Private Sub Start(arguments As String)
        Dim start As New ProcessStartInfo("mono", "LogParserLizard.exe " & arguments) With {.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False}
        start.EnvironmentVariables("HOME") = m_Home
        start.EnvironmentVariables("XDG_DATA_HOME") = Path.Combine(m_Home, ".local", "share")
        m_Program = Process.Start(start)
    End Sub

    ''' <summary>The file's lines once it is there and whole, else none.</summary>
    Private Shared Function Lines(file As String) As String()
        Try
            Return IO.File.ReadAllLines(file).Where(Function(l) l <> "").ToArray()
        Catch ex As IOException
            Return {}
        End Try
    End Function

    Private Shared ReadOnly Rows As String() = {"Fruit,Price", "plum,2", "apple,3", "pear,5"}

    <Fact>
    Public Sub FileRunWritesCsvAndRunsCommandOnEachFile()
        Dim copies = Directory.CreateDirectory(Path.Combine(m_Home, "copies")).FullName
        Run($"-SaveToCSV:true -SaveToTSV:true ""-runcmd:cp {{0}} {copies}""")
        Assert.True(JobsSetup.WaitFor(Function() Lines(Path.Combine(copies, "fruit.csv")).SequenceEqual(Rows) AndAlso Lines(Path.Combine(copies, "fruit.tsv")).Length = 4, answer:=False), "no copies")
        Assert.Equal(Rows, Lines(Path.Combine(m_Out, "fruit.csv")))
    End Sub

    <Fact>
    Public Sub AutoRunWritesOneFilePerRunAndStops()
        Run("-SaveToCSV:true -AppendDateTimeToFileName:true -AutoRun:true -AutoRunIntervalInSec:2 -AutoRunStopAfter:3")
        Dim files = Function() If(Directory.Exists(m_Out), Directory.GetFiles(m_Out, "* fruit.csv"), {})
        Assert.True(JobsSetup.WaitFor(Function() files().Length >= 3, answer:=False), "runs: " & files().Length)
        Threading.Thread.Sleep(5000)
        Assert.Equal(3, files().Length)
        Assert.All(files(), Sub(f) Assert.Equal(Rows, Lines(f)))
    End Sub

    <Fact>
    Public Sub CloseApplicationOnFinishEndsProgramWithoutOfferToSave()
        Run("-SaveToCSV:true -CloseApplicationOnFinish:true")
        Assert.True(JobsSetup.WaitFor(Function() Lines(Path.Combine(m_Out, "fruit.csv")).Length = 4, answer:=False), "no output file")
        ' Nothing was edited, so the query window closes without asking, and the program ends while the wizard waits.
        Assert.True(m_Program.WaitForExit(30000), "the program did not end")
        Assert.Equal(0, m_Program.ExitCode)
    End Sub

    <Fact>
    Public Sub SaveToXmlWritesTableThatOpensAgain()
        Run("-SaveToXML:true")
        Dim xml = Path.Combine(m_Out, "fruit.dt.xml")
        Assert.True(JobsSetup.WaitFor(Function() Lines(xml).LastOrDefault() = "</QueryResults>", answer:=False), "no .dt.xml file")
        m_Program.Kill()
        ' -file:<it> opens it through OpenFile, as for any file the command line names.
        Dim main = JobsSetup.MainWindow()
        Dim shown As DataTable = Nothing
        JobsSetup.OnUi(main, Sub()
                                 Dim view = CType(main.OpenFile(xml, Nothing), frmDataView)
                                 shown = CType(view.Results.Data, DataTable).Copy()
                                 view.Close()
                             End Sub)
        Assert.Equal({"plum,2", "apple,3", "pear,5"}, shown.Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString() & "," & r(1).ToString()))
    End Sub

    ''' <summary>The command line that Run with Parameters copies for a saved query of the sample set, with the
    ''' output folder it offers by default (ending in a backslash) and a command that quotes the query's name (it holds spaces), runs
    ''' it, saves into that folder and runs the command.</summary>
    <Fact>
    Public Sub RunWithParametersCommandLineRunsSavedQuery()
        JobsSetup.Root()
        Dim done = Path.Combine(m_Home, "Numbers and squares.done")
        Dim w = JobsSetup.ShowOnUi(Function() New frmRunQueryParameters With {
            .SelectedIDs = New List(Of Guid) From {New Guid("7b1d4f54-3a7c-4e2b-8b64-1e3d9f1f2b02")},
            .Parameters = New RunQueryParameters With {.Flags = RunQueryParameters.RunQueryParametersFlags.SaveToCSV, .OutputFolder = MyAppSettings.OtherOptions.DefaultOutputFolder, .OutputFileName = "squares", .RunThisCommandAfterEachFileIsCreated = $"touch ""{m_Home}/{{2}}.done"""}})
        Dim line As String = Nothing
        ' The Other tab opens beside the Output tab.
        JobsSetup.OnUi(w, Sub() CType(JobsSetup.Field(w, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(JobsSetup.Field(w, "XtraTabPage2"), DevExpress.XtraTab.XtraTabPage))
        Assert.True(w.Visible AndAlso CType(JobsSetup.Field(w, "chkAutoRun"), Control).IsHandleCreated)
        JobsSetup.RunAnswering(Sub() CType(JobsSetup.Field(w, "btnCopyCommandLine"), IButtonControl).PerformClick(),
                               Function(d)
                                   line = Clipboard.GetText()
                                   Return DialogResult.OK
                               End Function)
        JobsSetup.CloseForm(w)
        Assert.EndsWith(" --SaveToCSV --run", line)
        ' The line names the program that shows it (here the test host); the program's start is LogParserLizard.exe.
        Start(line.Substring(line.IndexOf(""" ", 1) + 2))
        Dim squares = {"Number,Square"}.Concat(Enumerable.Range(1, 10).Select(Function(x) $"{x},{x * x}"))
        Dim csv = Path.Combine(MyAppSettings.OtherOptions.DefaultOutputFolder, "squares.csv")
        Try
            Assert.True(JobsSetup.WaitFor(Function() Lines(csv).SequenceEqual(squares) AndAlso File.Exists(done), answer:=False), "no output file, or the command did not run")
            ' The program's arguments as Main receives them.
            Assert.Contains("-outdir=" & MyAppSettings.OtherOptions.DefaultOutputFolder, File.ReadAllText($"/proc/{m_Program.Id}/cmdline").Split(ChrW(0)))
        Finally
            File.Delete(csv)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Program IsNot Nothing AndAlso Not m_Program.HasExited Then m_Program.Kill()
        m_Program?.WaitForExit()
        Directory.Delete(m_Home, True)
    End Sub
End Class
