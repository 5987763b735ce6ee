Imports AlreLor.LogParserLizard

''' <summary>
''' A MySQL query against a MariaDB server (Debian's mariadb-server) that the test starts on 127.0.0.1,
''' with the connection string the options hold for new database queries; SQL Server and OLE DB queries reach
''' their connection (no such host here) and report its failure.
''' </summary>
<Collection("Jobs")>
Public Class JobsMySqlTests

    <Fact>
    Public Sub QueryRunsAgainstLocalMariaDb()
        ' The data directory sits under the per-run root, so each run initialises a new server
        ' there; mariadb-install-db is waited on because mariadbd needs the system tables it
        ' creates before it can start.
        Dim dir = Path.Combine(JobsSetup.Root(), "mariadb")
        ' A free port keeps the server from clashing with any other listener on the machine.
        Dim port = JobsSetup.FreePort()
        Process.Start("mariadb-install-db", $"--no-defaults --datadir={dir} --user=root --auth-root-authentication-method=normal --skip-test-db").WaitForExit()
        ' The socket, pid and error files are placed beside the data directory, so the server
        ' writes nothing outside the run's root; the process handle is kept for the Kill in
        ' Finally.
        Dim server = Process.Start(New ProcessStartInfo("mariadbd", $"--no-defaults --datadir={dir} --user=root --bind-address=127.0.0.1 --port={port} --socket={dir}.sock --pid-file={dir}.pid --log-error={dir}.err") With {.UseShellExecute = False})
        Dim options = MyAppSettings.OtherOptions
        Dim saved = options.OLEDBConnectionString
        Try
            ' The server is polled until its port listens, with a limit of 30; the test fails here
            ' rather than at the query if the server never comes up.
            Assert.True(JobsSetup.WaitFor(Function() JobsSetup.Listening(port), 30, answer:=False), "MariaDB did not start")
            ' The shared option is changed only once the server is up, and the saved value is put
            ' back in Finally so later tests in the Jobs collection see it unchanged.
            options.OLEDBConnectionString = $"Server=127.0.0.1;Port={port};Uid=root;Database=mysql;SslMode=None"
            ' One batch creates, fills and groups the table: '/a' totals 2 + 3 = 5 and '/b' totals
            ' 4, so descending order puts '/a' first.
            Dim ds = JobsQueryTests.RunInNewQueryWindow(DataFactory.InputTypes.MySQL,
                "CREATE TABLE hits (page VARCHAR(20), n INT); INSERT INTO hits VALUES ('/a', 2), ('/b', 4), ('/a', 3); SELECT page, SUM(n) AS total FROM hits GROUP BY page ORDER BY total DESC")
            ' The last table is taken because the SELECT is the batch's final statement.
            Dim t = ds.Tables(ds.Tables.Count - 1)
            Assert.Equal({"/a", "/b"}, t.Rows.Cast(Of DataRow)().Select(Function(r) r("page").ToString()))
            Assert.Equal(5L, CLng(t.Rows(0)("total")))
        Finally
            options.OLEDBConnectionString = saved
            ' Waiting for the killed server to exit lets the data directory's files be released
            ' before the next test.
            server.Kill()
            server.WaitForExit()
        End Try
    End Sub

    <Theory>
    <InlineData(DataFactory.InputTypes.TSQL)>
    <InlineData(DataFactory.InputTypes.OLEDB)>
    Public Sub SqlServerAndOleDbQueriesReportTheFailedConnection(queryType As DataFactory.InputTypes)
        ' Root is called for its setup before the shared options are read and changed.
        JobsSetup.Root()
        ' Nothing listens on a newly found free port, so each query type fails when it connects.
        Dim port = JobsSetup.FreePort()
        Dim options = MyAppSettings.OtherOptions
        Dim saved = {options.SqlServerConnectionString, options.OLEDBConnectionString}
        ' Connect Timeout=5 keeps the SQL client's wait for the refused connection short.
        options.SqlServerConnectionString = $"Data Source=127.0.0.1,{port};User ID=sa;Password=pw;Connect Timeout=5"
        options.OLEDBConnectionString = $"Provider=SQLOLEDB;Data Source=127.0.0.1,{port};User ID=sa;Password=pw"
        ' Clearing the recorded dialogs first means the assertion below sees only messages from
        ' this run.
        JobsSetup.Dialogs.Clear()
        Try
            Dim t = JobsQueryTests.RunInNewQueryWindow(queryType, "SELECT 1 AS N").Tables(0)
            ' A failed run yields a table named for the error instead of result rows.
            Assert.StartsWith("COMMAND EXECUTION ERROR", t.TableName)
            Assert.Contains(JobsSetup.Dialogs, Function(d) d.Contains("There were errors while executing the script"))
            If queryType = DataFactory.InputTypes.TSQL Then Assert.StartsWith("System.Data.SqlClient.SqlException", t.Rows(0)("Exception").ToString())
        Finally
            options.SqlServerConnectionString = saved(0)
            options.OLEDBConnectionString = saved(1)
        End Try
    End Sub
End Class
