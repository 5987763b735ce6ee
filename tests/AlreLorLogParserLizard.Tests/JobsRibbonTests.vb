Imports AlreLor.LogParserLizard
Imports AlreLor.LogParserLizard.DataLayer

''' <summary>A gallery behind a ribbon button is picked from the menu it shows as.</summary>
<Collection("Jobs")>
Public Class JobsRibbonTests

    <Fact>
    Public Sub QueryTypeMenuSetsTheQueryType()
        Dim setFile = Path.Combine(JobsSetup.Root(), "types.xml")
        Dim qid = JobsSetup.NewQuerySet(setFile, "Types", "SELECT 1")
        Dim qs As New QueriesSet(setFile)
        qs.LoadSet()
        ' The window gets a clone of the query, so changing its type does not alter the loaded
        ' set.
        Dim w = JobsSetup.ShowOnUi(Function() JobsSetup.AsAppForm(New frmLogReportCommand With {.Query = qs.GetQueryClone(qid)}))
        Try
            JobsSetup.OnUi(w, Sub()
                                  ' Query > Query Type > the group > the type, each menu opened as the mouse does.
                                  Dim items = CType(JobsSetup.Field(w, "RibbonControl1"), MenuStrip).Items
                                  For Each p In {"Query", "Query Type", "Relational Databases (RDBMS)", "MySQL Database Query"}
                                      ' Captions are compared after spaces and line breaks are
                                      ' collapsed, since a caption can wrap across lines.
                                      Dim m = items.OfType(Of ToolStripMenuItem)().First(Function(i) String.Join(" ", i.Text.Split({" "c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)) = p)
                                      ' An item with a submenu is opened and the next caption is
                                      ' looked for among its items; the last item, a leaf, is
                                      ' clicked.
                                      If m.HasDropDownItems Then m.ShowDropDown() : items = m.DropDownItems Else m.PerformClick()
                                  Next
                              End Sub)
            Assert.Equal(DataFactory.InputTypes.MySQL, CType(w.Query.fld_QueryType, DataFactory.InputTypes))
            ' The data source label follows the chosen type as well as the query's own field.
            Assert.Equal("MySQL Database Query", CType(JobsSetup.Field(w, "lblDataSourceType"), DevExpress.XtraBars.BarItem).Caption)
        Finally
            JobsSetup.CloseForm(w)
        End Try
    End Sub
End Class
