Imports AlreLor.LogParserLizard

''' <summary>Query Databases opens the connection before its connection dialog closes.</summary>
<Collection("Jobs")>
Public Class JobsQueryDatabasesTests

    <Fact>
    Public Sub UnreachableServerIsReportedInTheConnectionDialog()
        Dim port = JobsSetup.FreePort()
        Dim main = JobsSetup.MainWindow()
        Dim before = main.MdiChildren.Length
        Dim tries = 0
        JobsSetup.Dialogs.Clear()
        ' OK with a MySQL server at a closed port, then (the failure answered) Cancel in the dialog still open.
        JobsSetup.RunAnswering(Sub() JobsSetup.ClickItem(main, "QueryDatabases"),
                               Function(d)
                                   Dim box = JobsSetup.AllControls(d).OfType(Of TextBox)().FirstOrDefault(Function(b) b.Name = "ConnectionString")
                                   If box Is Nothing Then Return DialogResult.OK
                                   ' Under the failure's message the dialog waits (disabled) until the message is answered.
                                   If Not d.Enabled Then Return DialogResult.None
                                   tries += 1
                                   If tries > 1 Then Return DialogResult.Cancel
                                   box.Text = $"XpoProvider=MySql;Server=127.0.0.1;Port={port};Uid=root;Database=mysql;SslMode=None"
                                   Return DialogResult.OK
                               End Function)
        Assert.Equal(2, tries)
        Assert.Contains(JobsSetup.Dialogs, Function(d) d.StartsWith("Data Connection: Unable to connect to any of the specified MySQL hosts."))
        Assert.Equal(before, main.MdiChildren.Length)
    End Sub
End Class
