Imports System.Net
Imports AlreLor.LogParserLizard.LocalWebServer
Imports Newtonsoft.Json.Linq

''' <summary>The local web server lists the saved queries and runs one, behind Basic authentication.</summary>
<Collection("Jobs")>
Public Class JobsWebServerTests

    ''' <summary>
    ''' The web server singleton is started while the main window holds the loaded query set, which
    ''' the API serves.
    ''' </summary>
    <Fact>
    Public Sub ApiListsQueriesAndRunsOneBehindBasicAuth()
        Dim main = JobsSetup.MainWindow()
        Dim server = WebServer.Instance
        ' FreePort has the system pick a loopback port and releases it, so the server can bind
        ' that port itself.
        server.ServerPortHTTP = JobsSetup.FreePort()
        server.BasicAuthentication = True
        Assert.True(server.StartServer())
        Try
            Assert.Equal($"http://127.0.0.1:{server.ServerPortHTTP}/", server.HttpURL)
            Dim fetch = Function(path As String, user As String) As String
                            Using c As New WebClient()
                                ' Basic authentication sends "user:password" encoded in Base64.
                                ' Passing Nothing as the user sends no header at all.
                                If user IsNot Nothing Then c.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(user))
                                Return c.DownloadString(server.HttpURL & path)
                            End Using
                        End Function
            ' A wrong password must surface as a WebException whose response carries status 401.
            Dim denied = Assert.Throws(Of WebException)(Sub() fetch("api/queries", "admin:wrong"))
            Assert.Equal(HttpStatusCode.Unauthorized, CType(denied.Response, HttpWebResponse).StatusCode)

            ' The two listings are cross-checked. The sample query's GroupId must name the "SQLite
            ' Samples" group, and that group must list the same QueryId.
            Dim q = JObject.Parse(fetch("api/queries", "admin:admin"))("Queries").Where(Function(x) x("Name").ToString() = "Numbers and squares").First()
            Dim group = JObject.Parse(fetch("api/queries/grouped", "admin:admin"))("QueryGroups").Single(Function(g) g("GroupId").ToString() = q("GroupId").ToString())
            Assert.Equal("SQLite Samples", group("GroupName").ToString())
            Assert.Contains(group("Queries"), Function(x) x("QueryId").ToString() = q("QueryId").ToString())

            ' RunUrl begins with "/", which is trimmed because HttpURL already ends in one.
            Dim run = JObject.Parse(fetch(q("RunUrl").ToString().TrimStart("/"c), "admin:admin"))
            Assert.Equal("Numbers and squares", run("QueryName").ToString())
            ' Takes the first property under Data and then its value, the row array. The sample
            ' query returns 10 rows.
            Dim rows = run("Data").First.First
            Assert.Equal(10, rows.Count())
        Finally
            server.StopServer()
            JobsSetup.CloseForm(main)
        End Try
    End Sub
End Class
