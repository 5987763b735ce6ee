Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.DataAccess.Sql
Imports AlreLor.WinForms.XtraDataSources

Public Class ConnectionStorageTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub ConnectionsWhoseNamesDifferAfterADotAreKeptApart()
        Dim store As New FileDataSourcesStorageSercive()
        Dim name = "Sales" & Guid.NewGuid().ToString("N")
        Try
            store.SaveConnection(name & ".2023", New SqlDataConnection(name & ".2023", New CustomStringConnectionParameters("XpoProvider=SQLite;Data Source=a.db")), False)
            store.SaveConnection(name & ".2024", New SqlDataConnection(name & ".2024", New CustomStringConnectionParameters("XpoProvider=SQLite;Data Source=b.db")), False)
            Assert.True(store.Contains(name & ".2023"))
            Assert.Equal({name & ".2023", name & ".2024"}, store.GetConnections().Select(Function(c) c.Name).Where(Function(n) n.StartsWith(name)))
        Finally
            For Each f In Directory.GetFiles(FileDataSourcesStorageSercive.GlobalDbConnectionStorageLocation, name & "*")
                File.Delete(f)
            Next
        End Try
    End Sub
End Class
