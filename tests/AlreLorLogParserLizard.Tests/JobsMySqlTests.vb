Imports System.Net
Imports AlreLor.LogParserLizard

''' <summary>
''' Issue 8: a MySQL query against a MariaDB server (Debian's mariadb-server) that the test starts on 127.0.0.1,
''' with the connection string the options hold for new database queries.
''' </summary>
<Collection("Jobs")>
Public Class JobsMySqlTests

    <Fact>
    Public Sub QueryRunsAgainstLocalMariaDb()
        Dim dir = Path.Combine(JobsSetup.Root(), "mariadb")
        Dim free As New Sockets.TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Process.Start("mariadb-install-db", $"--no-defaults --datadir={dir} --user=root --auth-root-authentication-method=normal --skip-test-db").WaitForExit()
        Dim server = Process.Start(New ProcessStartInfo("mariadbd", $"--no-defaults --datadir={dir} --user=root --bind-address=127.0.0.1 --port={port} --socket={dir}.sock --pid-file={dir}.pid --log-error={dir}.err") With {.UseShellExecute = False})
        Dim options = MyAppSettings.OtherOptions
        Dim saved = options.OLEDBConnectionString
        Try
            Assert.True(JobsSetup.WaitFor(Function()
                                              Using c As New Sockets.TcpClient()
                                                  Try
                                                      c.Connect(IPAddress.Loopback, port)
                                                      Return True
                                                  Catch ex As Sockets.SocketException
                                                      Return False
                                                  End Try
                                              End Using
                                          End Function, 30, answer:=False), "MariaDB did not start")
            options.OLEDBConnectionString = $"Server=127.0.0.1;Port={port};Uid=root;Database=mysql;SslMode=None"
            Dim ds = JobsQueryTests.RunInNewQueryWindow(DataFactory.InputTypes.MySQL,
                "CREATE TABLE hits (page VARCHAR(20), n INT); INSERT INTO hits VALUES ('/a', 2), ('/b', 4), ('/a', 3); SELECT page, SUM(n) AS total FROM hits GROUP BY page ORDER BY total DESC")
            Dim t = ds.Tables(ds.Tables.Count - 1)
            Assert.Equal({"/a", "/b"}, t.Rows.Cast(Of DataRow)().Select(Function(r) r("page").ToString()))
            Assert.Equal(5L, CLng(t.Rows(0)("total")))
        Finally
            options.OLEDBConnectionString = saved
            server.Kill()
            server.WaitForExit()
        End Try
    End Sub
End Class
