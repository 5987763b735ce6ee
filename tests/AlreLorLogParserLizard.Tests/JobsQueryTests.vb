Imports AlreLor.LogParserLizard
Imports AlreLor.LogParserLizard.DataLayer

''' <summary>A new query window runs a query (over a log file, the COM engine's formats, inline VB/C# script) and shows the rows; its run parameters save the results, which the trial gate refuses once the trial is over.</summary>
<Collection("Jobs")>
Public Class JobsQueryTests

    ''' <summary>
    ''' Builds a new query in the default query set, shows it in a query window, runs it with rp and
    ''' waits until it is done, then returns a copy of the DataSet bound to the grid; withResults
    ''' runs while the window is still open, and the window is closed even when an assertion fails.
    ''' </summary>
    Friend Shared Function RunInNewQueryWindow(queryType As DataFactory.InputTypes, text As String, Optional rp As RunQueryParameters = Nothing, Optional withResults As Action(Of frmLogReportCommand) = Nothing) As DataSet
        ' Root is called for its setup before MyAppSettings.DefaultQuerySet is read.
        JobsSetup.Root()
        Dim qs As New QueriesSet(MyAppSettings.DefaultQuerySet)
        qs.LoadSet()
        Dim q As New LplQuries(qs)
        q.IsNewQuery = True
        q.AddNew()
        q.fld_QueryType = queryType
        q.fld_QueryName = "New Query 1"
        q.fld_Query = text
        ' As the program's quick query does.
        q.SetFlag(LplQuries.QueryFlags.DisplayGrid)
        q.SetFlag(LplQuries.QueryFlags.DisplayChart)
        q.SetFlag(LplQuries.QueryFlags.DisplayDashboard)
        Dim f = JobsSetup.ShowOnUi(Function() JobsSetup.AsAppForm(New frmLogReportCommand With {.Query = q}))
        Try
            JobsSetup.OnUi(f, Sub() f.RunQuery(rp))
            ' A run counts as finished only when results exist, the background worker is idle, the
            ' grid is bound and no modal form is open, so any error message raised after the
            ' batches has already been answered.
            Assert.True(JobsSetup.WaitFor(Function() CBool(f.Invoke(Function() f.Results IsNot Nothing AndAlso Not CType(JobsSetup.Field(f, "BackgroundWorker1"), ComponentModel.BackgroundWorker).IsBusy AndAlso CType(JobsSetup.Field(f, "grdReport"), AlreLor.WinForms.ucDatasetGridView).DataSource IsNot Nothing AndAlso Not Application.OpenForms.Cast(Of Form)().Any(Function(o) o.Modal)))), "query did not finish; " & JobsSetup.OpenFormsText())
            Dim shown As Object = Nothing
            ' The copy is taken on the UI thread so that the returned data is still usable after
            ' the form is closed in Finally.
            JobsSetup.OnUi(f, Sub() shown = CType(CType(JobsSetup.Field(f, "grdReport"), AlreLor.WinForms.ucDatasetGridView).DataSource, DataSet).Copy())
            withResults?.Invoke(f)
            Return CType(shown, DataSet)
        Finally
            JobsSetup.CloseForm(f)
        End Try
    End Function

    <Fact>
    Public Sub SqliteQueryOverCsvLogShowsRowsInGrid()
        Dim log = Path.Combine(JobsSetup.Root(), "hits.csv")
        ' The log totals "/index.html" to 5 + 3 = 8 and "/about.html" to 2, which gives two
        ' grouped rows with "/index.html" first.
        File.WriteAllLines(log, {"Page,Hits", "/index.html,5", "/about.html,2", "/index.html,3"})
        Dim ds = RunInNewQueryWindow(DataFactory.InputTypes.SQLite,
            $"CREATE VIRTUAL TABLE hits USING ParsingModule('{log}', '-i:CSV');" & vbCrLf &
            "SELECT Page, SUM(Hits) AS Total FROM hits GROUP BY Page ORDER BY Total DESC")
        ' The last table holds the SELECT's rows; any table before it comes from the CREATE
        ' statement.
        Dim t = ds.Tables(ds.Tables.Count - 1)
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal("/index.html", t.Rows(0)("Page").ToString())
        Assert.Equal(8L, CLng(t.Rows(0)("Total")))
    End Sub

    <Theory>
    <InlineData("UNION")>
    <InlineData("UNIONALL")>
    Public Sub UnionBatchCombinesEachTableItReturns(splitter As String)
        ' The second batch returns two tables; both are combined with the first batch's table.
        Dim ds = RunInNewQueryWindow(DataFactory.InputTypes.SQLite, "SELECT 1 AS N" & vbCrLf & splitter & vbCrLf & "SELECT 2 AS N; SELECT 3 AS N")
        ' Single shows that the UNION batches merge into one table, with rows 1, 2 and 3 in batch
        ' order.
        Assert.Equal({1L, 2L, 3L}, ds.Tables.Cast(Of DataTable)().Single().Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("N"))))
    End Sub

    <Fact>
    Public Sub ComEngineFormatReachesStandInAndSaysSo()
        ' CSVI goes through the COM log-query engine; where that engine is missing, the run yields
        ' an error table instead of rows.
        Dim ds = RunInNewQueryWindow(DataFactory.InputTypes.CSVI, "SELECT * FROM x.csv")
        Dim t = ds.Tables(0)
        Assert.StartsWith("COMMAND EXECUTION ERROR", t.TableName)
        Assert.Contains("log-query engine is not installed", t.Rows(0)("Message").ToString())
        ' The error is also reported to the user once the batches have run.
        Assert.Contains(JobsSetup.Dialogs, Function(d) d.Contains("There were errors while executing the script"))
    End Sub

    <Theory>
    <InlineData(DataFactory.InputTypes.VbDotNetDataSource, "Dim t As New DataTable(""T"") : t.Columns.Add(""N"", GetType(Integer)) : t.Rows.Add(7) : t.Rows.Add(8) : Return t")>
    <InlineData(DataFactory.InputTypes.CsDotNetDataSource, "namespace LplDotNetDataSource { public class EvalRuntimeClass { public object EvaluateIt() { var t = new System.Data.DataTable(""T""); t.Columns.Add(""N"", typeof(int)); t.Rows.Add(7); t.Rows.Add(8); return t; } } }")>
    Public Sub InlineScriptSourceReturnsRows(queryType As DataFactory.InputTypes, script As String)
        ' The last table is taken, as it holds the table that the script returns.
        Dim t = RunInNewQueryWindow(queryType, script).Tables.Cast(Of DataTable)().Last()
        Assert.Equal({7, 8}, t.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("N"))))
    End Sub

    <Fact>
    Public Sub InlineScriptInOneLineQueryRuns()
        ' UseVbNetScript is a shared setting and is reset in Finally, so other tests run their SQL
        ' without script expansion; the <% %> block is replaced by 6 * 7 = 42 before SQLite sees
        ' the query.
        MyAppSettings.UseVbNetScript = True
        Try
            Dim t = RunInNewQueryWindow(DataFactory.InputTypes.SQLite, "SELECT <% Output.Append(6 * 7) %> AS N").Tables.Cast(Of DataTable)().Last()
            Assert.Equal(42L, CLng(t.Rows(0)("N")))
        Finally
            MyAppSettings.UseVbNetScript = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs a two-row SQLite query whose run parameters write to a folder named after the test, and
    ''' returns the output path without an extension; by default the flags save a CSV and the grid
    ''' as xlsx.
    ''' </summary>
    Friend Shared Function ExportRun(name As String, Optional flags As RunQueryParameters.RunQueryParametersFlags = RunQueryParameters.RunQueryParametersFlags.SaveToCSV Or RunQueryParameters.RunQueryParametersFlags.SaveGridToXlsx) As String
        Dim outDir = Path.Combine(JobsSetup.Root(), name)
        Dim rp As New RunQueryParameters With {.OutputFolder = outDir, .OutputFileName = "sq", .Flags = flags}
        RunInNewQueryWindow(DataFactory.InputTypes.SQLite, "SELECT 1 AS N, 'one' AS S UNION ALL SELECT 2, 'two'", rp)
        Return Path.Combine(outDir, "sq")
    End Function

    <Fact>
    Public Sub RunParametersSaveResultsAsCsvAndXlsx()
        Dim out = ExportRun("export")
        ' Blank lines and double quotes are dropped, so the check holds whether or not the CSV
        ' writer quotes its fields.
        Assert.Equal({"N,S", "1,one", "2,two"}, File.ReadAllLines(out & ".csv").Where(Function(l) l.Trim() <> "").Select(Function(l) l.Replace("""", "")))
        Using x = IO.Compression.ZipFile.OpenRead(out & ".xlsx")
            ' An xlsx file is a zip package, so the presence of its workbook part shows that a
            ' spreadsheet was written.
            Assert.Contains(x.Entries, Function(e) e.FullName = "xl/workbook.xml")
        End Using
    End Sub

    <Fact>
    Public Sub RunParametersExportReportAsHtmlXlsxAndChartImage()
        ' The report exports add the " Report.xlsx" and " Chart.jpg" suffixes to the base name, as
        ' the paths read below show.
        Dim out = ExportRun("report", RunQueryParameters.RunQueryParametersFlags.SaveToHTML Or RunQueryParameters.RunQueryParametersFlags.SaveToXlsx Or RunQueryParameters.RunQueryParametersFlags.SaveChartImage)
        ' The report: the document name, then the grid as a table.
        Dim html = File.ReadAllText(out & ".html")
        Assert.Contains("<p>New Query 1</p>", html)
        Assert.Contains("<tr><th>N</th><th>S</th></tr>" & vbLf & "<tr><td>1</td><td>one</td></tr>" & vbLf & "<tr><td>2</td><td>two</td></tr>", html)
        Using x = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(out & " Report.xlsx", False)
            Dim cells = x.WorkbookPart.WorksheetParts.Single().Worksheet.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Cell)().Select(Function(c) c.InnerText)
            ' The cells in document order are the query name, the "Table" caption, the column
            ' headers and then the row values.
            Assert.Equal({"New Query 1", "Table", "N", "S", "1", "one", "2", "two"}, cells)
        End Using
        Using img = Drawing.Image.FromFile(out & " Chart.jpg")
            ' Comparing the image's format Guid with Jpeg's checks the encoding, not just the file
            ' extension.
            Assert.Equal(Drawing.Imaging.ImageFormat.Jpeg.Guid, img.RawFormat.Guid)
        End Using
    End Sub

    <Fact>
    Public Sub ResultsSavedAsDataSetWithoutSchemaHoldNoSchema()
        Dim file = Path.Combine(JobsSetup.Root(), "plain.ds.xml")
        ' The results are saved from the still-open window, with the file dialog answered with the
        ' plain.ds.xml path.
        RunInNewQueryWindow(DataFactory.InputTypes.SQLite, "SELECT 5 AS N", withResults:=Sub(w) JobsSetup.RunAnswering(Sub() JobsSetup.ClickItem(w, "Save Results to File"), JobsSetup.FileAnswer(file)))
        Assert.Contains("<N>5</N>", IO.File.ReadAllText(file))
        Assert.DoesNotContain("xs:schema", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub RunWithParametersDialogRunsAndSavesAsChosen()
        Dim outDir = Path.Combine(JobsSetup.Root(), "rwp")
        Dim autoRun As Control = Nothing, atAutoRun As Control = Nothing
        RunInNewQueryWindow(DataFactory.InputTypes.SQLite, "SELECT 5 AS N", withResults:=
            Sub(w) JobsSetup.RunAnswering(Sub() JobsSetup.ClickItem(w, "Run With Parameters"),
                                          Function(d)
                                              ' Any dialog other than the parameters dialog is
                                              ' cancelled.
                                              If TypeOf d IsNot frmRunQueryParameters Then Return DialogResult.Cancel
                                              ' Other tab: a click at the Auto Run switch's centre reaches the switch, not its label beside it.
                                              CType(JobsSetup.Field(d, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(JobsSetup.Field(d, "XtraTabPage2"), DevExpress.XtraTab.XtraTabPage)
                                              autoRun = CType(JobsSetup.Field(d, "chkAutoRun"), Control)
                                              ' The control found at the switch's centre is
                                              ' compared with the switch below, which shows that
                                              ' no sibling such as its label covers it.
                                              atAutoRun = autoRun.Parent.GetChildAtPoint(New Drawing.Point(autoRun.Left + autoRun.Width \ 2, autoRun.Top + autoRun.Height \ 2))
                                              CType(JobsSetup.Field(d, "txtFolder"), Control).Text = outDir
                                              CType(JobsSetup.Field(d, "txtOutputFileName"), Control).Text = "five"
                                              CType(JobsSetup.Field(d, "flagsCommandFlags"), ucFlags).Value = RunQueryParameters.RunQueryParametersFlags.SaveToCSV
                                              ' PerformClick runs OK's own handler, so validation
                                              ' and the run happen as they would on a real click;
                                              ' returning None leaves the dialog to close itself.
                                              CType(JobsSetup.Field(d, "btnOk"), Button).PerformClick()
                                              Return DialogResult.None
                                          End Function))
        Assert.Same(autoRun, atAutoRun)
        Dim csv = Path.Combine(outDir, "five.csv")
        ' The background run writes the file, so it is polled for instead of being read at once.
        Assert.True(JobsSetup.WaitFor(Function() File.Exists(csv), 30, answer:=False), "no output file")
        Assert.Equal({"N", "5"}, File.ReadAllLines(csv).Where(Function(l) l.Trim() <> "").Select(Function(l) l.Trim(""""c)))
    End Sub

    <Fact>
    Public Sub RunWithParametersDialogStaysOpenOnInvalidParameters()
        Dim afterOk As DialogResult? = Nothing
        Dim clicking = False
        RunInNewQueryWindow(DataFactory.InputTypes.SQLite, "SELECT 5 AS N", withResults:=
            Sub(w) JobsSetup.RunAnswering(Sub() JobsSetup.ClickItem(w, "Run With Parameters"),
                                          Function(d)
                                              ' The error message is answered; the dialog is closed once OK has been tried.
                                              If TypeOf d IsNot frmRunQueryParameters Then Return DialogResult.Cancel
                                              ' Calls for this dialog that come in while OK's
                                              ' handler is still running are left unanswered.
                                              If clicking Then Return DialogResult.None
                                              ' After one OK attempt the dialog is cancelled, so
                                              ' the test can finish.
                                              If afterOk.HasValue Then Return DialogResult.Cancel
                                              clicking = True
                                              ' Saving to a file with no output folder does not validate.
                                              CType(JobsSetup.Field(d, "txtFolder"), Control).Text = ""
                                              CType(JobsSetup.Field(d, "flagsCommandFlags"), ucFlags).Value = RunQueryParameters.RunQueryParametersFlags.SaveToCSV
                                              CType(JobsSetup.Field(d, "btnOk"), Button).PerformClick()
                                              ' The dialog's result is read just after the click;
                                              ' None means that OK did not accept the parameters.
                                              afterOk = d.DialogResult
                                              clicking = False
                                              Return DialogResult.None
                                          End Function))
        Assert.Contains(JobsSetup.Dialogs, Function(t) t.Contains("Please set the output folder"))
        Assert.Equal(DialogResult.None, afterOk)
    End Sub

    <Fact>
    Public Sub AfterTheTrialExportsRefuse()
        Dim cfg = AlreLor.CommonServiceProviders.Configuration
        ' The key is built from the major version; its value is saved here and written back in
        ' Finally, so the trial state is left as it was.
        Dim key = "DFR_" & GlobalAppProperties.AppContext.ApplicationVersionMajor
        Dim first = cfg.GetConfig(key)
        ' A start date 21 days in the past makes IsTrialExpired true, as the next assertion
        ' checks.
        cfg.SetConfig(key, Date.Now.AddDays(-21).ToString("yyyy-MM-dd HH:mm:ss"), True)
        Try
            Assert.True(MyAppSettings.IsTrialExpired)
            Dim out = ExportRun("expired")
            ' Neither output file exists, so the trial gate refused the export while the query
            ' itself still ran.
            Assert.False(File.Exists(out & ".csv"))
            Assert.False(File.Exists(out & ".xlsx"))
        Finally
            cfg.SetConfig(key, CStr(first), True)
        End Try
    End Sub
End Class
