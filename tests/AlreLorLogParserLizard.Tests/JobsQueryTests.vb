Imports AlreLor.LogParserLizard
Imports AlreLor.LogParserLizard.DataLayer

''' <summary>Issue 8, job 1: a new query window runs a query over a log file and shows the rows.</summary>
<Collection("Jobs")>
Public Class JobsQueryTests

    Private Shared Function RunInNewQueryWindow(queryType As DataFactory.InputTypes, text As String) As DataSet
        JobsSetup.Root()
        Dim qs As New QueriesSet(MyAppSettings.DefaultQuerySet)
        qs.LoadSet()
        Dim q As New LplQuries(qs)
        q.IsNewQuery = True
        q.AddNew()
        q.fld_QueryType = queryType
        q.fld_QueryName = "New Query 1"
        q.fld_Query = text
        Dim f = JobsSetup.ShowOnUi(Function() JobsSetup.AsAppForm(New frmLogReportCommand With {.Query = q}))
        Try
            JobsSetup.OnUi(f, Sub() f.RunQuery())
            Assert.True(JobsSetup.WaitFor(Function() CBool(f.Invoke(Function() f.Results IsNot Nothing AndAlso Not CType(JobsSetup.Field(f, "BackgroundWorker1"), ComponentModel.BackgroundWorker).IsBusy))), "query did not finish; " & JobsSetup.OpenFormsText())
            Dim shown As Object = Nothing
            JobsSetup.OnUi(f, Sub() shown = CType(CType(JobsSetup.Field(f, "grdReport"), AlreLor.WinForms.ucDatasetGridView).DataSource, DataSet).Copy())
            Return CType(shown, DataSet)
        Finally
            JobsSetup.CloseForm(f)
        End Try
    End Function

    <Fact>
    Public Sub SqliteQueryOverCsvLogShowsRowsInGrid()
        Dim log = Path.Combine(JobsSetup.Root(), "hits.csv")
        File.WriteAllLines(log, {"Page,Hits", "/index.html,5", "/about.html,2", "/index.html,3"})
        Dim ds = RunInNewQueryWindow(DataFactory.InputTypes.SQLite,
            $"CREATE VIRTUAL TABLE hits USING ParsingModule('{log}', '-i:CSV');" & vbCrLf &
            "SELECT Page, SUM(Hits) AS Total FROM hits GROUP BY Page ORDER BY Total DESC")
        Dim t = ds.Tables(ds.Tables.Count - 1)
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal("/index.html", t.Rows(0)("Page").ToString())
        Assert.Equal(8L, CLng(t.Rows(0)("Total")))
    End Sub

    <Fact>
    Public Sub ComEngineFormatReachesStandInAndSaysSo()
        Dim ds = RunInNewQueryWindow(DataFactory.InputTypes.CSVI, "SELECT * FROM x.csv")
        Dim t = ds.Tables(0)
        Assert.StartsWith("COMMAND EXECUTION ERROR", t.TableName)
        Assert.Contains("log-query engine is not installed", t.Rows(0)("Message").ToString())
        ' The error is also reported to the user once the batches have run.
        Assert.Contains(JobsSetup.Dialogs, Function(d) d.Contains("There were errors while executing the script"))
    End Sub
End Class
