Imports System.Runtime.InteropServices
Imports AlreLor.LogParserLizard

''' <summary>All Queries shows the query set's rows below its ribbon and opens the selected query.</summary>
<Collection("Jobs")>
Public Class JobsAllQueriesTests

    <DllImport("libX11")>
    Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11")>
    Private Shared Function XDefaultRootWindow(display As IntPtr) As IntPtr
    End Function
    <DllImport("libX11")>
    Private Shared Function XInternAtom(display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    End Function
    <DllImport("libX11")>
    Private Shared Function XChangeProperty(display As IntPtr, window As IntPtr, [property] As IntPtr, type As IntPtr, format As Integer, mode As Integer, ByRef data As IntPtr, count As Integer) As Integer
    End Function
    <DllImport("libX11")>
    Private Shared Function XCloseDisplay(display As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Makes the window the active one as a desktop's window manager does when the user clicks it: the root window's
    ''' _NET_ACTIVE_WINDOW names it (Mono reads Form.ActiveForm from there; Xvfb here runs no window manager).
    ''' </summary>
    Private Shared Sub MakeActive(f As Form)
        Dim d = XOpenDisplay(IntPtr.Zero)
        Dim w = CType(f.Invoke(Function() f.Handle), IntPtr)
        XChangeProperty(d, XDefaultRootWindow(d), XInternAtom(d, "_NET_ACTIVE_WINDOW", False), New IntPtr(33), 32, 0, w, 1)
        XCloseDisplay(d)
        Assert.True(JobsSetup.WaitFor(Function() CBool(f.Invoke(Function() Form.ActiveForm Is f)), 10, answer:=False), "the window is not active")
    End Sub

    <Fact>
    Public Sub AllQueriesShowsTheRowsBelowItsRibbonAndOpensTheSelectedQuery()
        Dim main = JobsSetup.MainWindowBehindLicenceCheck()
        Try
            MakeActive(main)
            main.BeginInvoke(Sub() JobsSetup.ClickItem(main, "All Queries"))
            Dim all As Form = Nothing
            Assert.True(JobsSetup.WaitFor(Function()
                                              all = CType(main.Invoke(Function() main.MdiChildren.FirstOrDefault(Function(c) TypeOf c Is frmAllQueries AndAlso c.Visible)), Form)
                                              Return all IsNot Nothing
                                          End Function, 30, answer:=False), "All Queries did not open")
            all.Invoke(Sub()
                           Dim grid = CType(JobsSetup.Field(all, "GridControl1"), DevExpress.XtraGrid.GridControl)
                           Dim ribbon = CType(JobsSetup.Field(all, "RibbonControl1"), Control)
                           Dim row = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("QueryName").Value) = "SQLite version")
                           ' The sample query's row is on screen, below the ribbon.
                           Assert.True(grid.Top >= ribbon.Bottom, $"grid at {grid.Bounds} under the ribbon at {ribbon.Bounds}")
                           Assert.True(grid.GetRowDisplayRectangle(row.Index, False).Height > 0, "the row is not shown")
                           ' Clicked, the row is selected; then the ribbon's Open Selected Queries.
                           grid.CurrentCell = row.Cells("QueryName")
                           all.BeginInvoke(Sub() JobsSetup.ClickItem(all, "Open Selected Queries"))
                       End Sub)
            Assert.True(JobsSetup.WaitFor(Function() CBool(main.Invoke(Function() main.MdiChildren.Any(Function(c) TypeOf c Is frmLogReportCommand AndAlso c.Text = "SQLite version"))), 30, answer:=False), "no query window; " & JobsSetup.OpenFormsText())
        Finally
            JobsSetup.CloseForm(main)
        End Try
    End Sub
End Class
