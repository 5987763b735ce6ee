Imports System.Drawing
Imports AlreLor.LogParserLizard

''' <summary>Home > Show Output Window and Show Queries show their panels on the main window, between its ribbon and status bar, beside the documents.</summary>
<Collection("Jobs")>
Public Class JobsPanelsTests

    <Fact>
    Public Sub ShowQueriesShowsTheQueriesPanel()
        Dim main = JobsSetup.MainWindowBehindLicenceCheck()
        Try
            Dim output = CType(JobsSetup.Field(main, "pnlOutputWindow"), DevExpress.XtraBars.Docking.DockPanel)
            Dim panel = CType(JobsSetup.Field(main, "pnlQueries"), DevExpress.XtraBars.Docking.DockPanel)
            Dim ribbon = CType(JobsSetup.Field(main, "RibbonControl1"), Control)
            Dim status = CType(JobsSetup.Field(main, "RibbonStatusBar1"), Control)
            Dim queries = CType(JobsSetup.Field(JobsSetup.Field(main, "UcQueriesNavBar1"), "nbarQueries"), TreeView)
            Dim documents = CType(main.Invoke(Function() main.Controls.OfType(Of MdiClient)().Single()), MdiClient)
            ' Mono takes a window's bounds from the X server's replies as they come in: a layout is checked once it has settled
            ' (the same in two looks 200 ms apart).
            Dim settled = Sub(expected As String, actual As Func(Of String))
                              Dim last As String = Nothing
                              JobsSetup.WaitFor(Function()
                                                    Dim seen = CStr(main.Invoke(actual))
                                                    Dim same = (seen = last)
                                                    last = seen
                                                    Return same AndAlso seen = expected
                                                End Function, 10, answer:=False)
                              Assert.Equal(expected, last)
                          End Sub
            Dim text = Function(rs As IEnumerable(Of Rectangle)) String.Join(" ", rs)
            Dim w = 0, h = 0, top = 0, bottom = 0
            JobsSetup.OnUi(main, Sub()
                                     Assert.False(output.Visible)
                                     ' The main window hides its status bar as it loads; shown, it takes the bottom below the panels.
                                     status.Visible = True
                                     JobsSetup.ClickItem(main, "ShowOutputWindow")
                                     JobsSetup.ClickItem(main, "ShowQueriesWindow")
                                     w = main.ClientSize.Width : h = main.ClientSize.Height : top = ribbon.Height : bottom = h - status.Height
                                     Assert.Contains("SQLite Samples", queries.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
                                 End Sub)
            ' The ribbon across the top, the status bar across the bottom; between them the queries at the left with their
            ' original width (the first panel, nearest the edge), the output window across the rest of the bottom with its
            ' original height, and the documents' area in the rest.
            settled(text({New Rectangle(0, 0, w, top), Rectangle.FromLTRB(0, bottom, w, h), Rectangle.FromLTRB(0, top, 221, bottom),
                          Rectangle.FromLTRB(221, bottom - 200, w, bottom), Rectangle.FromLTRB(221, top, w, bottom - 200)}),
                    Function() text({ribbon, status, panel, output, documents}.Select(Function(c) c.Bounds)))
            ' The queries reach the panel's bottom.
            settled("0", Function() (main.RectangleToScreen(panel.Bounds).Bottom - queries.Parent.RectangleToScreen(queries.Bounds).Bottom).ToString())
            ' Closed, the panels leave the documents all the room between the ribbon and the status bar.
            JobsSetup.OnUi(main, Sub()
                                     output.Close()
                                     panel.Close()
                                 End Sub)
            settled(Rectangle.FromLTRB(0, top, w, bottom).ToString(), Function() documents.Bounds.ToString())
        Finally
            JobsSetup.CloseForm(main)
        End Try
    End Sub
End Class
