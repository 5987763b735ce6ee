Imports AlreLor.LogParserLizard

''' <summary>Issue 31, gap 3: Home > Show Output Window and Show Queries show their panels on the main window, beside the documents.</summary>
<Collection("Jobs")>
Public Class JobsPanelsTests

    <Fact>
    Public Sub ShowQueriesShowsTheQueriesPanel()
        Dim main = JobsSetup.MainWindowBehindLicenceCheck()
        Try
            Dim output = CType(JobsSetup.Field(main, "pnlOutputWindow"), Control)
            Dim panel = CType(JobsSetup.Field(main, "pnlQueries"), Control)
            Dim queries = CType(JobsSetup.Field(JobsSetup.Field(main, "UcQueriesNavBar1"), "nbarQueries"), TreeView)
            JobsSetup.OnUi(main, Sub()
                                     Assert.False(output.Visible)
                                     JobsSetup.ClickItem(main, "ShowOutputWindow")
                                     JobsSetup.ClickItem(main, "ShowQueriesWindow")
                                 End Sub)
            JobsSetup.OnUi(main, Sub()
                                     ' The output window across the bottom with its original height, the queries at the left with
                                     ' their original width, the documents' area in the rest.
                                     Dim documents = main.Controls.OfType(Of MdiClient)().Single()
                                     Assert.True(output.Visible)
                                     Assert.True(panel.Visible)
                                     Assert.Equal(New Drawing.Rectangle(0, main.ClientSize.Height - 200, main.ClientSize.Width, 200), output.Bounds)
                                     Assert.Equal(documents.Bottom, output.Top)
                                     Assert.Equal(0, panel.Left)
                                     Assert.Equal(221, panel.Width)
                                     Assert.Equal(panel.Right, documents.Left)
                                     Assert.Equal(output.Top, panel.Bottom)
                                     Assert.Contains("SQLite Samples", queries.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
                                     Assert.Equal(main.RectangleToScreen(panel.Bounds).Bottom, queries.Parent.RectangleToScreen(queries.Bounds).Bottom)
                                 End Sub)
        Finally
            JobsSetup.CloseForm(main)
        End Try
    End Sub
End Class
