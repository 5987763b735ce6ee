' A WinForms user control that shows data in DataGridControl grids, one per tab page of
' XtraTabControl1: one tab per DataTable of a DataSet, one per query of each SqlDataSource in a
' list, or a single tab for any other object. Assigning DataSource cleans up the previous source,
' and the loaders dispose the old grids, build new pages, store each grid in its page's Tag and in
' AllGrids, and restore saved layouts from a dictionary keyed by grid caption. A ribbon built from
' DataGridControl.ToolbarCommands sends clicks to ExecuteToolbarCommand or
' ToolbarButtonCheckStateChanged, and UpdateRibbonStates copies the active view's options back
' onto the check items. Save, Print and PrintPreview either hand off to the active grid or export
' every grid: merged Excel workbooks, or a composite print link that puts a caption heading before
' each visible grid. Every tab page must hold its grid in Tag, because ActiveGridControl,
' GetVisibleGrids and the active-grid setters find grids only through it.
Imports System.IO
Imports DevExpress.XtraBars
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraPrinting
Imports AlreLor.Services.UI
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.DataAccess.Sql
Imports AlreLor.ApplicationBuildingBlocks
Imports AlreLor.Extensions
Imports System.Runtime.CompilerServices

Public Class ucDatasetGridView
    ''' <summary>
    ''' Filled by CreateRibbon in the constructor and stays Nothing in design mode;
    ''' UpdateRibbonStates looks up check items in it by command id.
    ''' </summary>
    Public Ribbon As DevExpress.XtraBars.Ribbon.RibbonControl = Nothing

    ''' <summary>
    ''' When False, Print and PrintPreview use the active grid's own printing instead of a composite
    ''' link over all visible grids.
    ''' </summary>
    Public Property UsePrintingSystem As Boolean = True
    ''' <summary>
    ''' Read only while a grid is being created, so changing it after loading does not affect grids
    ''' that already exist.
    ''' </summary>
    Public Property ShowFindPanelOnView As Boolean = True

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Tab headers sit at the bottom; the loaders hide them unless more than one page exists.
        XtraTabControl1.HeaderLocation = DevExpress.XtraTab.TabHeaderLocation.Bottom
        ' The ribbon is built before any grid exists, so the first UpdateRibbonStates call finds
        ' no active view and returns at once.
        CreateRibbon()
        ' Removes any pages left by the designer, so that every page that follows comes from a
        ' loader and carries a grid in its Tag.
        DeleteAllGrids()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' Read only by LoadDataSet(DataSet): when False, tables that have parent relations get hidden
    ''' pages. Hidden grids stay in AllGrids, so Excel exports still include them, but
    ''' GetVisibleGrids and printing skip them.
    ''' </summary>
    Public Property ShowRelationshipChildTables As Boolean = True
    ''' <summary>
    ''' Counts every tab page, hidden ones included.
    ''' </summary>
    Public ReadOnly Property ViewsCount As Integer
        Get
            Return XtraTabControl1.TabPages.Count
        End Get
    End Property

    ''' <summary>
    ''' When True, CleanDataSourceMemory clears and disposes the previous source when a different
    ''' one is assigned and when the control is disposed; set it to False if the caller still uses
    ''' the data afterwards.
    ''' </summary>
    Public Property DisposeDataSource As Boolean = True

    ''' <summary>
    ''' One filter-history form is created on first use and handed to every grid, so all tabs share
    ''' the same filter history.
    ''' </summary>
    Dim m_frmFilterHistory As frmGridFiltersHistory = Nothing
    Protected ReadOnly Property frmFilterHistory As frmGridFiltersHistory
        Get
            If m_frmFilterHistory Is Nothing Then
                m_frmFilterHistory = New frmGridFiltersHistory()
            End If
            Return m_frmFilterHistory
        End Get
    End Property

    ''' <summary>
    ''' Raised after the caption-keyed layout dictionary has been updated, so a handler that reads
    ''' GridLayout sees the new state.
    ''' </summary>
    Public Event GridLayoutChanged(sender As Object)
    ''' <summary>
    ''' Forwarded unchanged from whichever grid built the row-indicator menu, so a host can add
    ''' items to it.
    ''' </summary>
    Public Event CreateRowIndicatorContextMenuEvent(sender As DataGridControl, Menu As DevExpress.Utils.Menu.DXPopupMenu, rowHandle As Integer)

    Private m_DataSet As Object = Nothing
    ''' <summary>
    ''' The setter cleans the old source only when a different object is assigned; re-assigning the
    ''' same object skips cleanup but still rebuilds every tab. CleanDataSourceMemory reads
    ''' m_DataSet, which still holds the old value at that point.
    ''' </summary>
    Public Property DataSource As Object
        Get
            Return m_DataSet
        End Get
        Set(value As Object)
            If value IsNot m_DataSet Then
                CleanDataSourceMemory()
            End If

            ' Nothing clears all tabs and returns early, so the ribbon keeps whatever check states
            ' it last had.
            If value Is Nothing Then
                DeleteAllGrids()
                m_DataSet = Nothing
                Return
            End If

            m_DataSet = value

            ' A DataSet gives one tab per table and a List(Of SqlDataSource) gives one tab per
            ' query; anything else, including a single DataTable or SqlDataSource, becomes one
            ' tab.
            If TypeOf (value) Is DataSet Then
                LoadDataSet(DirectCast(value, DataSet))
            ElseIf TypeOf (value) Is System.Collections.Generic.List(Of SqlDataSource) Then
                Me.LoadDataSet(DirectCast(value, System.Collections.Generic.List(Of SqlDataSource)))
            Else
                LoadDataObject(value)
            End If
            UpdateRibbonStates()
        End Set
    End Property

    ''' <summary>
    ''' Maps a grid Caption to that grid's serialized layout. It is Nothing while no layout is
    ''' stored, which makes the GridLayout getter return Nothing.
    ''' </summary>
    Private m_GridLayouts As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Layouts are applied only when tables are loaded, so this must be set before DataSource to
    ''' affect the grids. A blank value leaves the current dictionary in place, and a parse failure
    ''' is swallowed unless a debugger is attached.
    ''' </summary>
    Public Property GridLayout As String
        Get
            If m_GridLayouts Is Nothing Then
                Return Nothing
            End If
            Return AlreLor.Utilities.SerializationHelpers.DumpObject(m_GridLayouts)
        End Get
        Set(value As String)
            Try
                If String.IsNullOrWhiteSpace(value) Then
                    Return
                End If
                m_GridLayouts = AlreLor.Utilities.SerializationHelpers.CreateObject(GetType(Dictionary(Of String, String)), value)
            Catch ex As Exception
                If Debugger.IsAttached Then Throw ex
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns grids in tab order, skipping hidden pages; a page without a Tag is treated as a
    ''' broken state and throws.
    ''' </summary>
    Public Function GetVisibleGrids() As List(Of DataGridControl)
        Dim gridControl As New List(Of DataGridControl)
        For Each p As DevExpress.XtraTab.XtraTabPage In XtraTabControl1.TabPages
            If p.PageVisible Then
                If p.Tag Is Nothing Then
                    Throw New System.NullReferenceException("DEBUG: p.tag can't be null it has to be ucDataRridRbnCtl object")
                End If
                gridControl.Add(DirectCast(p.Tag, DataGridControl))
            End If
        Next
        Return gridControl
    End Function

    ''' <summary>
    ''' The getter returns Nothing when no page is selected, for example after DeleteAllGrids. The
    ''' setter selects the page whose Tag is the given grid and ignores grids that are not hosted
    ''' here.
    ''' </summary>
    Public Property ActiveGridControl As DataGridControl
        Get
            Return DirectCast(XtraTabControl1?.SelectedTabPage?.Tag, DataGridControl)
        End Get
        Set(value As DataGridControl)
            If value Is Nothing Then
                Return
            End If
            For Each p As DevExpress.XtraTab.XtraTabPage In XtraTabControl1.TabPages
                If value Is p.Tag Then
                    'Focus on the selected View
                    XtraTabControl1.SelectedTabPage = p
                    Return
                End If
            Next

        End Set
    End Property

    ''' <summary>
    ''' Matches through value.GridControl, so a detail view of a grid also resolves to that grid's
    ''' page, and then focuses that exact view inside the grid.
    ''' </summary>
    Public Property ActiveGridView As DevExpress.XtraGrid.Views.Grid.GridView
        Get
            Return DirectCast(XtraTabControl1?.SelectedTabPage?.Tag, DataGridControl)?.ActiveView
        End Get
        Set(value As DevExpress.XtraGrid.Views.Grid.GridView)
            If value Is Nothing Then
                Return
            End If
            For Each p As DevExpress.XtraTab.XtraTabPage In XtraTabControl1.TabPages
                If value.GridControl Is p.Tag Then
                    'Focus on the selected View
                    XtraTabControl1.SelectedTabPage = p
                    value.GridControl.FocusedView = value
                    Return
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Appends one grid captioned "Data" with no data source; it does not call DeleteAllGrids, so
    ''' existing tabs are kept.
    ''' </summary>
    Private Sub AddEmptyGrid()
        Try
            ' The header is hidden because this path assumes a single page; layout is suspended
            ' while the page and grid are built and resumed in Finally even if construction
            ' throws.
            XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False
            Me.XtraTabControl1.SuspendLayout()
            Dim tp As DevExpress.XtraTab.XtraTabPage = XtraTabControl1.TabPages.Add
            tp.Margin = New Padding(0)

            Dim rg As New DataGridControl()
            rg.Caption = "Data"
            rg.frmFilterHistory = Me.frmFilterHistory

            rg.Dock = DockStyle.Fill
            rg.DataSource = Nothing

            tp.Tag = rg
            rg.DoubleClickCommandString = DoubleClickCommandString
            tp.Controls.Add(rg)
            ' The two named handlers are removed again by DeleteAllGrids before the grid is
            ' disposed.
            AddHandler rg.GridLayoutChanged, AddressOf grdReport_GridLayoutChanged
            AddHandler rg.CreateRowIndicatorContextMenuEvent, AddressOf grdReport_CreateRowIndicatorContextMenuEvent
            If ShowFindPanelOnView Then
                rg.ActiveView.ShowFindPanel()
            End If
            AllGrids.Add(rg)
            rg.AutoResizeAndFormatColumns()
            tp.Tag = rg
            tp.Controls.Add(rg)
        Finally
            XtraTabControl1.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Clears existing tabs and shows one object in a single grid. The caption is d.ToString, which
    ''' for a type without its own ToString is the type name; a blank result becomes "Table 1".
    ''' Unlike LoadDataSet, no saved layout is applied here.
    ''' </summary>
    Private Sub LoadDataObject(d As Object)
        Try
            XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False
            Me.XtraTabControl1.SuspendLayout()

            DeleteAllGrids()

            Dim tp As DevExpress.XtraTab.XtraTabPage = XtraTabControl1.TabPages.Add
            tp.Margin = New Padding(0)

            Dim rg As New DataGridControl()
            If d IsNot Nothing Then
                rg.Caption = d.ToString
            Else
                rg.Caption = Nothing
            End If
            If String.IsNullOrWhiteSpace(rg.Caption) Then
                rg.Caption = "Table 1"
            End If
            rg.frmFilterHistory = Me.frmFilterHistory

            rg.Dock = DockStyle.Fill
            rg.DataSource = d

            tp.Tag = rg
            rg.DoubleClickCommandString = DoubleClickCommandString
            ' A SqlDataSource bound directly needs a data member, so the grid shows its first
            ' query; the source must have at least one query.
            If TypeOf (d) Is DevExpress.DataAccess.Sql.SqlDataSource Then
                rg.GridControl.DataMember = DirectCast(d, DevExpress.DataAccess.Sql.SqlDataSource).Queries(0).Name
            End If
            tp.Controls.Add(rg)
            AddHandler rg.GridLayoutChanged, AddressOf grdReport_GridLayoutChanged
            AddHandler rg.CreateRowIndicatorContextMenuEvent, AddressOf grdReport_CreateRowIndicatorContextMenuEvent
            If ShowFindPanelOnView Then
                rg.ActiveView.ShowFindPanel()
            End If
            AllGrids.Add(rg)
            rg.AutoResizeAndFormatColumns()
        Finally
            Me.XtraTabControl1.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Every grid made by the loaders, in creation order, including grids on hidden pages. Excel
    ''' exports, ClearLayout and RowCount walk this list, while printing uses only visible grids.
    ''' </summary>
    Public ReadOnly Property AllGrids As New List(Of DataGridControl)()

    ''' <summary>
    ''' With bAppend True the current tabs stay and the tables are added after them. Unnamed tables
    ''' are numbered only among themselves: tables "", "Orders", "" give tabs "Table 1", "Orders",
    ''' "Table 2". The grid caption is the raw TableName, not the tab text, so layout keys and sheet
    ''' names come from the table name.
    ''' </summary>
    Public Sub LoadDataSet(ds As System.Data.DataSet, Optional bAppend As Boolean = False)
        Try

            XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False
            Me.XtraTabControl1.SuspendLayout()

            If Not bAppend Then
                DeleteAllGrids()
            End If

            Dim nTableIndex As Integer = 1
            Dim bFreezeParentRelationColumns As Boolean = True

            For Each tbl As DataTable In ds.Tables
                Dim tp As DevExpress.XtraTab.XtraTabPage = XtraTabControl1.TabPages.Add
                tp.Margin = New Padding(0)

                If String.IsNullOrWhiteSpace(tbl.TableName) Then
                    tp.Text = "Table " & nTableIndex.ToString
                    nTableIndex += 1
                Else
                    tp.Text = tbl.TableName
                End If

                Dim rg As New DataGridControl()
                rg.frmFilterHistory = Me.frmFilterHistory
                rg.Caption = tbl.TableName
                rg.Dock = DockStyle.Fill
                rg.DataSource = tbl
                rg.DoubleClickCommandString = DoubleClickCommandString
                ' Lets a grid's own option changes refresh the ribbon; errors are swallowed so a
                ' ribbon failure cannot escape the grid's event.
                AddHandler rg.UpdateToolbarCommands,
                    Sub(sender As Object)
                        Try
                            UpdateRibbonStates()
                        Catch ex As Exception
                        End Try
                    End Sub

                tp.Tag = rg
                ' Example: a table "Orders" with 5 columns, 120 rows and one child relation gets a
                ' tooltip listing those counts and "Have child relations: True".
                tp.Tooltip = $"Table name: {tp.Text}{vbCrLf}" &
                    $"Columns: {tbl.Columns.Count}{vbCrLf}" &
                    $"Rows {tbl.Rows.Count}{vbCrLf}" &
                    $"Have child relations: {tbl.ChildRelations.Count > 0}{vbCrLf}" &
                    $"Have parent relations: {tbl.ParentRelations.Count > 0}"

                tp.Controls.Add(rg)

                rg.DoubleClickCommandString = DoubleClickCommandString


                AddHandler rg.GridLayoutChanged, AddressOf grdReport_GridLayoutChanged
                AddHandler rg.CreateRowIndicatorContextMenuEvent, AddressOf grdReport_CreateRowIndicatorContextMenuEvent
                If ShowFindPanelOnView Then
                    rg.ActiveView.ShowFindPanel()
                End If
                AllGrids.Add(rg)

                ' Only tables that are the child side of a relation can be hidden; top-level
                ' tables always stay visible.
                If tbl.ParentRelations.Count > 0 Then
                    tp.PageVisible = Me.ShowRelationshipChildTables
                End If

                'Load grid layout
                If m_GridLayouts?.ContainsKey(rg.Caption) Then
                    Try
                        Dim l = m_GridLayouts(rg.Caption)
                        If Not String.IsNullOrWhiteSpace(l) Then
                            rg.GridLayout = l
                        End If
                    Catch ex As Exception
                        If Debugger.IsAttached Then GlobalProperties.ExceptionHandler.HandleDebugException(ex)
                    End Try
                End If

                ' Runs after the saved layout has been applied.
                rg.AutoResizeAndFormatColumns()
                bFreezeParentRelationColumns = False

            Next

            ' Headers appear only when more than one page exists, hidden pages included.
            If XtraTabControl1.TabPages.Count > 1 Then
                XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.True
            End If

        Finally
            XtraTabControl1.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Unhooks the forwarding handlers before disposing each grid, so a disposed grid raises no
    ''' events into this control, then empties both the tab pages and AllGrids. The DataSource
    ''' itself is left untouched.
    ''' </summary>
    Private Sub DeleteAllGrids()
        For Each rg As DataGridControl In AllGrids
            RemoveHandler rg.GridLayoutChanged, AddressOf grdReport_GridLayoutChanged
            RemoveHandler rg.CreateRowIndicatorContextMenuEvent, AddressOf grdReport_CreateRowIndicatorContextMenuEvent
            rg.Dispose()
        Next
        XtraTabControl1.TabPages.Clear()
        AllGrids.Clear()
    End Sub

    ''' <summary>
    ''' Clears existing tabs and makes one page for each query of each source. Entries that are
    ''' Nothing fail the TypeOf test and are skipped. For an unnamed source the counter advances per
    ''' query, so an unnamed source with two queries gives "Table 1" and "Table 2".
    ''' </summary>
    Private Sub LoadDataSet(ds As System.Collections.Generic.List(Of SqlDataSource))

        Try
            XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False
            Me.XtraTabControl1.SuspendLayout()

            DeleteAllGrids()

            Dim nTableIndex As Integer = 1
            Dim bFreezeParentRelationColumns As Boolean = True

            For Each tbl As SqlDataSource In ds
                If TypeOf (tbl) Is SqlDataSource Then
                    For Each v In tbl.Queries
                        Dim tp As DevExpress.XtraTab.XtraTabPage = XtraTabControl1.TabPages.Add
                        tp.Margin = New Padding(0)

                        If String.IsNullOrWhiteSpace(tbl.Name) Then
                            tp.Text = "Table " & nTableIndex.ToString
                            nTableIndex += 1
                        Else
                            ' Every query of one SqlDataSource gets the source name as its tab
                            ' text and caption. All of its pages therefore share a layout key, and
                            ' their sheet names are made unique only by the exports' suffix rule.
                            tp.Text = tbl.Name
                        End If

                        Dim rg As New DataGridControl()
                        rg.frmFilterHistory = Me.frmFilterHistory
                        ' The caption is taken from the tab text, so unnamed sources still get a
                        ' non-blank "Table N" caption for layouts and sheet names.
                        rg.Caption = tp.Text
                        rg.Dock = DockStyle.Fill
                        ' Each grid binds to the whole source and picks its query through
                        ' DataMember, so several grids can share one SqlDataSource.
                        rg.DataSource = tbl
                        rg.GridControl.DataMember = v.Name
                        AddHandler rg.UpdateToolbarCommands,
                            Sub(sender As Object)
                                Try
                                    UpdateRibbonStates()
                                Catch ex As Exception
                                End Try
                            End Sub

                        tp.Tag = rg

                        tp.Controls.Add(rg)

                        rg.DoubleClickCommandString = DoubleClickCommandString

                        AddHandler rg.GridLayoutChanged, AddressOf grdReport_GridLayoutChanged
                        AddHandler rg.CreateRowIndicatorContextMenuEvent, AddressOf grdReport_CreateRowIndicatorContextMenuEvent
                        If ShowFindPanelOnView Then
                            rg.ActiveView.ShowFindPanel()
                        End If

                        AllGrids.Add(rg)

                        'Load grid layout
                        If m_GridLayouts?.ContainsKey(rg.Caption) Then
                            Try
                                Dim l = m_GridLayouts(rg.Caption)
                                If Not String.IsNullOrWhiteSpace(l) Then
                                    rg.GridLayout = l
                                End If
                            Catch ex As Exception
                                If Debugger.IsAttached Then GlobalProperties.ExceptionHandler.HandleDebugException(ex)
                            End Try
                        End If

                        rg.AutoResizeAndFormatColumns()
                        bFreezeParentRelationColumns = False
                    Next
                End If
            Next
            If XtraTabControl1.TabPages.Count > 1 Then
                XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.True
            End If

        Finally
            XtraTabControl1.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Used as the default file name by SaveAs and as the base of the temporary file names for
    ''' sharing and mail.
    ''' </summary>
    Public Property Caption As String = "Dataset View"
    ''' <summary>
    ''' Copied to each grid when it is created; changing it later does not update existing grids.
    ''' </summary>
    Public Property DoubleClickCommandString As String = Nothing

    ''' <summary>
    ''' Get/Set if save command and other export commands will export current view only or all views in a single file
    ''' </summary>
    ''' <returns></returns>
    Public Property ExportCurrentViewOnly As Boolean = False

    ''' <summary>
    ''' A clear request or a blank layout removes the caption's entry, and an emptied dictionary is
    ''' reset to Nothing so GridLayout returns Nothing. Grids that share a caption share one entry,
    ''' and the last change wins. The event is raised even when the update failed.
    ''' </summary>
    Private Sub grdReport_GridLayoutChanged(sender As Object, bClearLayout As Boolean)
        Try
            Dim rg As DataGridControl = sender
            If bClearLayout OrElse String.IsNullOrWhiteSpace(rg.GridLayout) Then
                m_GridLayouts?.Remove(rg.Caption)
                If m_GridLayouts?.Count = 0 Then
                    m_GridLayouts = Nothing
                End If
            Else
                If m_GridLayouts Is Nothing Then
                    m_GridLayouts = New Dictionary(Of String, String)
                End If
                m_GridLayouts(rg.Caption) = rg.GridLayout
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then Throw
        End Try
        RaiseEvent GridLayoutChanged(sender)
    End Sub

    Private Sub grdReport_CreateRowIndicatorContextMenuEvent(sender As DataGridControl, Menu As DevExpress.Utils.Menu.DXPopupMenu, rowHandle As Integer)
        RaiseEvent CreateRowIndicatorContextMenuEvent(sender, Menu, rowHandle)
    End Sub

    ''' <summary>
    ''' Reached from Save only when an active grid exists and its SaveSelectionOnly is False.
    ''' </summary>
    Private Sub ExportToExcelXlsx(fpath As String, xlsxeo As XlsxExportOptionsEx)
        ' The flag becomes the negation of SaveSelectionOnly, and Nothing when no grid is active.
        Dim bExportSingelSheet As Boolean? = ActiveGridControl?.SaveSelectionOnly
        bExportSingelSheet = If(bExportSingelSheet.HasValue, Not bExportSingelSheet, bExportSingelSheet)

        ' Net effect: the DataSet shortcut runs only when an active grid exists, SaveSelectionOnly
        ' is False and the source is a DataSet. It writes the DataSet through CreateExcelFile and
        ' bypasses the grids. With no active grid the final test fails and the merged-sheet path
        ' runs.
        If (bExportSingelSheet Is Nothing OrElse bExportSingelSheet) AndAlso TypeOf (DataSource) Is DataSet AndAlso bExportSingelSheet IsNot Nothing Then
            CreateExcelFile.CreateExcelDocument(DirectCast(DataSource, DataSet), fpath)
        Else
            Dim nIndex As Integer = 1
            ' A new Workbook starts with one default sheet; it is kept while sheets are appended
            ' and removed after the loop, so a grid captioned like that sheet is renamed with a
            ' suffix by the duplicate check.
            Using allDocument As New Workbook()
                For Each rg As DataGridControl In AllGrids
                    ' Each grid exports to its own randomly named temporary file, which the
                    ' Finally deletes, ignoring any error from the delete.
                    Dim tmpPath As String = Path.Combine(Path.GetTempPath(), "lpl" & Guid.NewGuid().ToString("N") & ".tmp")
                    Try

                        rg.GridControl.ExportToXlsx(tmpPath, xlsxeo)
                        ' The scratch workbook exists only to read the first sheet of the grid's
                        ' own export and copy it into the combined workbook.
                        Using wb = New DevExpress.Spreadsheet.Workbook() 'Just to get the firs sheet
                            wb.LoadDocument(tmpPath, DevExpress.Spreadsheet.DocumentFormat.Xlsx)

                            ' Characters that Excel does not allow in sheet names are replaced
                            ' with spaces and the result is trimmed.
                            Dim name = rg.Caption.ReplaceAll("\/?:*[]".ToCharArray, " ").Trim()

                            ' Names over 31 characters are cut to 30 here, while the .xls export
                            ' keeps 31; a 40-character caption becomes 30 characters.
                            If name.Length > 31 Then
                                name = name.Substring(0, 30)
                            End If
                            'Check for name duplicates
                            For Each v In allDocument.Worksheets
                                If v.Name = name Then
                                    Dim suffix As String = "_" & nIndex.ToString
                                    ' The base is shortened so the name stays within 31
                                    ' characters: a 30-character name with "_1" keeps 29
                                    ' characters and ends at 31.
                                    name = name.Substring(0, Math.Min(name.Length, 31 - suffix.Length)) & suffix
                                    nIndex += 1
                                    Exit For
                                End If
                            Next
                            Dim src = allDocument.Worksheets.Add(name)
                            Dim tmpSheet = wb.Worksheets(0)
                            src.CopyFrom(tmpSheet)

                            ' Turns the copied used range into an Excel table with a header row
                            ' and no totals row, using the built-in style with numeric id 16 taken
                            ' from the scratch workbook.
                            Dim dataRange = src.GetDataRange()
                            Dim worksheetTable = src.Tables.Add(dataRange, True)
                            worksheetTable.ShowTotals = False
                            worksheetTable.Style = wb.TableStyles(CType(16, BuiltInTableStyleId))

                            Dim columnLeftIndex = dataRange.LeftColumnIndex
                            Dim columnRightIndex = dataRange.RightColumnIndex
                            ' Every column of the data range wraps its text, aligns to the top and
                            ' gets an 8-point font before auto-fitting.
                            For i = columnLeftIndex To columnRightIndex
                                Dim wsNamesCol = src.Columns(i)
                                wsNamesCol.Alignment.WrapText = True
                                wsNamesCol.Alignment.Vertical = SpreadsheetVerticalAlignment.Top
                                If wsNamesCol.Font IsNot Nothing Then
                                    src.Columns(i).Font.Size = 8
                                End If
                            Next

                            ' Auto-fit runs after the font change, so column widths and row
                            ' heights are measured with the smaller text.
                            src.Columns.AutoFit(dataRange.LeftColumnIndex, dataRange.RightColumnIndex)
                            src.Rows.AutoFit(dataRange.TopRowIndex, dataRange.BottomRowIndex)

                            src.HeaderFooterOptions.DifferentFirst = True

                        End Using

                    Finally
                        Try
                            File.Delete(tmpPath)
                        Catch
                        End Try
                    End Try
                Next
                ' Removes the initial default sheet, which is always at index 0 because every
                ' grid's sheet was added after it.
                If allDocument.Worksheets.Count > 0 Then
                    allDocument.Worksheets.RemoveAt(0)
                End If
                allDocument.Worksheets.ActiveWorksheet = allDocument.Worksheets(0)
                ' The workbook properties come from the export options; Comments maps to
                ' Description and Tags to Keywords.
                allDocument.DocumentProperties.Author = xlsxeo.DocumentOptions.Author
                allDocument.DocumentProperties.Application = xlsxeo.DocumentOptions.Application
                allDocument.DocumentProperties.Company = xlsxeo.DocumentOptions.Company
                allDocument.DocumentProperties.Subject = xlsxeo.DocumentOptions.Subject
                allDocument.DocumentProperties.Category = xlsxeo.DocumentOptions.Category
                allDocument.DocumentProperties.Description = xlsxeo.DocumentOptions.Comments
                allDocument.DocumentProperties.Keywords = xlsxeo.DocumentOptions.Tags
                allDocument.DocumentProperties.Title = xlsxeo.DocumentOptions.Title

                allDocument.SaveDocument(fpath, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Builds the same merged workbook as the .xlsx path for every grid in AllGrids, but through
    ''' memory streams and without table styling or the DataSet shortcut.
    ''' </summary>
    Private Sub ExportToExcelXls(fpath As String, xlseo As XlsExportOptionsEx)
        Using allDocument As New Workbook()
            Dim nIndex As Integer = 1
            For Each rg As DataGridControl In AllGrids
                Using st As New MemoryStream(), wb As New DevExpress.Spreadsheet.Workbook() 'Just to get the firs sheet
                    rg.GridControl.ExportToXls(st, xlseo)
                    ' The export leaves the stream at its end, so it is rewound before the scratch
                    ' workbook reads it.
                    st.Seek(0, SeekOrigin.Begin)

                    wb.LoadDocument(st, DevExpress.Spreadsheet.DocumentFormat.Xls)

                    Dim name = rg.Caption.ReplaceAll("\/?:*[]".ToCharArray, " ").Trim()

                    ' Unlike the .xlsx path, names are cut to the full 31 characters.
                    If name.Length > 31 Then
                        name = name.Substring(0, 31)
                    End If
                    'Check for name duplicates
                    For Each v In allDocument.Worksheets
                        If v.Name = name Then
                            Dim suffix As String = "_" & nIndex.ToString
                            name = name.Substring(0, Math.Min(name.Length, 31 - suffix.Length)) & suffix
                            nIndex += 1
                            Exit For
                        End If
                    Next
                    Dim src = allDocument.Worksheets.Add(name)
                    src.CopyFrom(wb.Worksheets(0))
                End Using
            Next
            ' Drops the new workbook's default sheet, which sits first because every grid's sheet
            ' was appended after it.
            If allDocument.Worksheets.Count > 0 Then
                allDocument.Worksheets.RemoveAt(0)
            End If
            allDocument.Worksheets.ActiveWorksheet = allDocument.Worksheets(0)
            allDocument.DocumentProperties.Author = xlseo.DocumentOptions.Author
            allDocument.DocumentProperties.Application = xlseo.DocumentOptions.Application
            allDocument.DocumentProperties.Company = xlseo.DocumentOptions.Company
            allDocument.DocumentProperties.Subject = xlseo.DocumentOptions.Subject
            allDocument.DocumentProperties.Category = xlseo.DocumentOptions.Category
            allDocument.DocumentProperties.Description = xlseo.DocumentOptions.Comments
            allDocument.DocumentProperties.Keywords = xlseo.DocumentOptions.Tags
            allDocument.DocumentProperties.Title = xlseo.DocumentOptions.Title

            allDocument.SaveDocument(fpath, DevExpress.Spreadsheet.DocumentFormat.Xls)
        End Using
    End Sub

    ''' <summary>
    ''' The chosen file name decides the format, because Save dispatches on the extension. Invalid
    ''' file-name characters in the default name are replaced with spaces, and a cancelled dialog
    ''' returns Nothing, so nothing is saved.
    ''' </summary>
    Public Sub SaveAs(Optional DefaultFileName As String = Nothing)
        If DefaultFileName Is Nothing Then
            DefaultFileName = Me.Caption.ReplaceAll(Path.GetInvalidFileNameChars, " ")
        Else
            DefaultFileName = DefaultFileName.ReplaceAll(Path.GetInvalidFileNameChars, " ")
        End If

        Dim filepath As String = AlreLor.ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService).ShowSaveFile(
            DefaultFileName,
            AlreLor.WinForms.Services.WinCommonDialogsService.CreateDialogFilter(
                {"Excel files (*.xlsx)|*.xlsx",
                "Excel 2003 files (*.xls)|*.xls",
                "Tab Separated File (*.tsv)|*.tsv",
                "Comma Separated File (*.csv)|*.csv",
                "Portable Document Format (*.pdf)|*.pdf",
                "Word file (*.docx)|*.docx",
                "HTML file (*.html)|*.html",
                "Web Archive, single file (*.mht)|*.mht",
                "Rich Text Format (*.rtf)|*.rtf",
                "Text File (*.txt)|*.txt",
                "All files (*.*)|*.*"}),
            Nothing,
            0)
        If filepath Is Nothing Then Return

        Save(filepath)
    End Sub

    ''' <summary>
    ''' Builds a composite link over the caller's printing system: for each visible grid, a heading
    ''' link that draws the grid's caption and then a component link that prints the grid itself.
    ''' Hidden grids are left out of previews, prints and document exports.
    ''' </summary>
    Public Function CreateCompositePrintingLink(printSystem As PrintingSystem) As DevExpress.XtraPrintingLinks.CompositeLink
        Dim compositeLink As New DevExpress.XtraPrintingLinks.CompositeLink(printSystem)

        For Each rg As DataGridControl In GetVisibleGrids()
            Dim mainLink As New Link(printSystem)
            AddHandler mainLink.CreateDetailArea, Sub(s, e)
                                                      ' The heading is a borderless, dark-red, bold
                                                      ' 12-point caption across the full page width, with
                                                      ' an anchor named after the caption.
                                                      Dim textBrick As TextBrick = TryCast(printSystem.CreateBrick("TextBrick"), TextBrick)
                                                      textBrick.Text = rg.Caption
                                                      textBrick.Font = New System.Drawing.Font("sans serif", 12, System.Drawing.FontStyle.Bold)
                                                      textBrick.BorderWidth = 0
                                                      textBrick.AnchorName = rg.Caption
                                                      textBrick.HorzAlignment = DevExpress.Utils.HorzAlignment.Near
                                                      textBrick.Padding = New PaddingInfo(5, 0, 0, 0)
                                                      textBrick.BackColor = System.Drawing.Color.White
                                                      textBrick.ForeColor = System.Drawing.Color.DarkRed
                                                      Dim sizeF As System.Drawing.SizeF = e.Graph.MeasureString(textBrick.Text, textBrick.Font)
                                                      ' The band height is the measured text height plus
                                                      ' 15 units of spacing.
                                                      Dim height As Single = sizeF.Height + 15
                                                      Dim integralHeight As New System.Drawing.RectangleF(0, 0, e.Graph.ClientPageSize.Width, height)
                                                      textBrick.Rect = integralHeight
                                                      e.Graph.DrawBrick(textBrick)
                                                      e.Graph.PrintingSystem.InsertPageBreak(0)
                                                  End Sub
            Dim detailLink As PrintableComponentLink = New PrintableComponentLink(printSystem) With {.Component = rg.GridControl}

            compositeLink.Links.Add(mainLink)
            compositeLink.Links.Add(detailLink)
        Next

        Return compositeLink
    End Function

    ''' <summary>
    ''' The trial check comes first. The active grid previews itself when the printing system is off
    ''' or only the current view is wanted; otherwise all visible grids are previewed, and the
    ''' printing system is disposed once the dialog call returns.
    ''' </summary>
    Public Sub PrintPreview()
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return 'just in case
        If Not UsePrintingSystem OrElse ExportCurrentViewOnly Then
            ActiveGridControl?.PrintPreview()
            Return
        End If

        Try
            Using printSystem As New PrintingSystem()
                Dim compositeLink As DevExpress.XtraPrintingLinks.CompositeLink = CreateCompositePrintingLink(printSystem)
                compositeLink.ShowRibbonPreviewDialog(DevExpress.LookAndFeel.UserLookAndFeel.Default)
            End Using

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The document is created before the print dialog opens, so the dialog works with every
    ''' visible grid already laid out.
    ''' </summary>
    Public Sub Print()
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return 'just in case
        If Not UsePrintingSystem Then
            ActiveGridControl?.Print()
            Return
        End If

        Try
            Using printSystem As New PrintingSystem()
                Dim compositeLink As DevExpress.XtraPrintingLinks.CompositeLink = CreateCompositePrintingLink(printSystem)
                compositeLink.CreateDocument()
                printSystem.PrintDlg()
            End Using
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Dispatches on the extension, ignoring case, so "Report.XLSX" takes the .xlsx path.
    ''' Extensions without a branch (.tsv, .csv, .html, .mht and others) fall back to the active
    ''' grid's own save, and the final report is skipped for them. The working indicator is stopped
    ''' in Finally, even on the early returns.
    ''' </summary>
    Public Sub Save(fname As String, Optional bReportFileSaved As Boolean = True)
        ' An expired trial returns before the status text or working indicator is touched.
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return 'just in case
        Try
            If GlobalProperties.AppForms IsNot Nothing Then
                GlobalProperties.AppForms.StatusBarText = "Saving results file " & fname
            End If
            WorkingIndicator.Current.StartAnimation(Me)
            ' Without a grid page there is nothing to save. Either flag delegates to the active
            ' grid. Multi-table export only runs when both flags are off.
            If ActiveGridControl Is Nothing Then
                Return
            End If
            If Me.ExportCurrentViewOnly OrElse ActiveGridControl.SaveSelectionOnly Then
                ActiveGridControl.Save(fname, bReportFileSaved)
                Return
            End If
            ' ".xlsx" is tested first, although ".xls" would not match it either, because EndsWith
            ' compares the whole suffix.
            If fname.ToLower().EndsWith(".xlsx") Then
                ExportToExcelXlsx(fname, PrintingHelpers.GetPrintingOptions(fname))
            ElseIf fname.ToLower().EndsWith(".xls") Then
                ExportToExcelXls(fname, PrintingHelpers.GetPrintingOptions(fname))
            ElseIf fname.ToLower().EndsWith(".rtf") Then
                ' Document formats go through the composite link, so only visible grids are
                ' written, with options chosen from the file name by PrintingHelpers.
                Using ps As New PrintingSystem(), lnk As DevExpress.XtraPrintingLinks.CompositeLink = CreateCompositePrintingLink(ps)
                    lnk.ExportToRtf(fname, PrintingHelpers.GetPrintingOptions(fname))
                End Using
            ElseIf fname.ToLower().EndsWith(".pdf") Then
                Using ps As New PrintingSystem(), lnk As DevExpress.XtraPrintingLinks.CompositeLink = CreateCompositePrintingLink(ps)
                    lnk.ExportToPdf(fname, PrintingHelpers.GetPrintingOptions(fname))
                End Using
            ElseIf fname.ToLower().EndsWith(".docx") Then
                Using ps As New PrintingSystem(), lnk As DevExpress.XtraPrintingLinks.CompositeLink = CreateCompositePrintingLink(ps)
                    lnk.ExportToDocx(fname, PrintingHelpers.GetPrintingOptions(fname))
                End Using
            ElseIf fname.ToLower().EndsWith(".txt") Then
                Using ps As New PrintingSystem(), lnk As DevExpress.XtraPrintingLinks.CompositeLink = CreateCompositePrintingLink(ps)
                    lnk.ExportToText(fname, PrintingHelpers.GetPrintingOptions(fname))
                End Using
            Else
                'Old technique
                ActiveGridControl.Save(fname, True)
                bReportFileSaved = False
            End If
            If bReportFileSaved Then
                HelpersUI.ReportFileSaved(fname)
            End If

        Finally
            WorkingIndicator.Current.StopAnimation()
        End Try
        Return
    End Sub

#Region "Ribbon Code"

    'Ribbon Code

    Private Sub OpenShareDialogBox()
        ' Prepares one export per format the grid supports, each to a temporary file named after
        ' Caption. The wizard calls the delegates to save each file without the saved-file report.
        ' The Finally deletes only files that actually exist, since a format may never have been
        ' exported.
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return 'just in case

        Dim f As String = Caption.Trim.ReplaceAll(IO.Path.GetInvalidFileNameChars(), " ")
        Dim files As New List(Of frmFileSharingWizard.FileExportDelegate)
        Try
            Dim ftemp = Path.Combine(Path.GetTempPath(), f)
            For Each t In DataGridControl.SupportedExportFormatsOfDataGrid
                files.Add(
                New frmFileSharingWizard.FileExportDelegate() With {
                    .FilePath = ftemp & "." & t,
                    .ExportDelegate = Sub(p)
                                          Save(p, bReportFileSaved:=False)
                                      End Sub
                })
            Next
            CommonUiDialogs.ShowFileSharingWizard(files, False)
        Finally
            For Each fltemp In files
                If File.Exists(fltemp.FilePath) Then
                    File.Delete(fltemp.FilePath)
                End If
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Saves an .xlsx copy to the temporary folder, opens the mail client with it and deletes it
    ''' afterwards. If Save returns early, for example on an expired trial, no file exists and the
    ''' delete is skipped.
    ''' </summary>
    Private Sub OpenSendMailDialogBox()
        Dim f As String = Caption.Trim.ReplaceAll(IO.Path.GetInvalidFileNameChars(), " ") & ".xlsx"
        Try
            f = Path.Combine(Path.GetTempPath(), f)
            Save(f, False)
            CommonUiDialogs.ShowEmailClient(f, True)
        Finally
            If File.Exists(f) Then
                File.Delete(f)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Walks every ToolbarCommands value through reflection and updates only members marked with a
    ''' MenuItemAttribute whose IsCheckItem is True, finding the bar item by the command's integer
    ''' value. It does nothing without an active view, and errors escape only under a debugger.
    ''' </summary>
    Protected Sub UpdateRibbonStates()
        Try

            If ActiveGridView Is Nothing Then
                Return
            End If

            Dim t As Type = GetType(DataGridControl.ToolbarCommands)
            For Each bi In [Enum].GetValues(t)
                Dim fi As Reflection.FieldInfo = t.GetField([Enum].GetName(t, bi))
                Dim attr As MenuItemAttribute = Attribute.GetCustomAttribute(fi, GetType(MenuItemAttribute), True)
                If attr IsNot Nothing Then
                    If attr.IsCheckItem Then
                        Dim barItem As DevExpress.XtraBars.BarCheckItem = RibbonMenuHelpers.GetRibonItemById(Ribbon, CType(bi, Integer))
                        Select Case CType(bi, DataGridControl.ToolbarCommands)
                            Case DataGridControl.ToolbarCommands.GroupPanel
                                barItem.Checked = ActiveGridView.OptionsView.ShowGroupPanel
                            Case DataGridControl.ToolbarCommands.AutoFilterRow
                                barItem.Checked = ActiveGridView.OptionsView.ShowAutoFilterRow
                            Case DataGridControl.ToolbarCommands.SingleRowSelection
                                barItem.Checked = Not ActiveGridView.OptionsSelection.MultiSelect
                            Case DataGridControl.ToolbarCommands.CopyHeaders
                                barItem.Checked = ActiveGridView.OptionsClipboard.CopyColumnHeaders <> DevExpress.Utils.DefaultBoolean.False
                            Case DataGridControl.ToolbarCommands.CopyFormatted
                                barItem.Checked = ActiveGridView.OptionsClipboard.ClipboardMode = DevExpress.Export.ClipboardMode.Formatted
                            ' The SaveSelectionOnly case is empty, so that item's check state is
                            ' not set here; Visual Basic cases do not fall through to
                            ' CurrentViewOnly.
                            Case DataGridControl.ToolbarCommands.SaveSelectionOnly
                            Case DataGridControl.ToolbarCommands.CurrentViewOnly
                                ' The only item that reflects this control's own state rather than
                                ' the active view's options.
                                barItem.Checked = ExportCurrentViewOnly
                            Case DataGridControl.ToolbarCommands.ColumnHeaders
                                barItem.Checked = ActiveGridView.OptionsView.ShowColumnHeaders
                            Case DataGridControl.ToolbarCommands.Footer
                                barItem.Checked = ActiveGridView.OptionsView.ShowFooter
                            Case DataGridControl.ToolbarCommands.GroupFooter
                                barItem.Checked = ActiveGridView.OptionsView.GroupFooterShowMode <> DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.Hidden
                            Case DataGridControl.ToolbarCommands.TruncateLargeText
                                ' Reads the grid's "textMultilineEdit" repository item; if it is
                                ' missing or of another type, the item keeps its current check
                                ' state.
                                Dim repository As Misc.RepositoryItemMultiLineButtonEdit = TryCast(ActiveGridView.GridControl.RepositoryItems("textMultilineEdit"), Misc.RepositoryItemMultiLineButtonEdit)
                                If Not repository Is Nothing Then
                                    barItem.Checked = repository.TruncateText
                                End If
                            Case DataGridControl.ToolbarCommands.HighlightCellText
                                Dim repository As Misc.RepositoryItemMultiLineButtonEdit = TryCast(ActiveGridView.GridControl.RepositoryItems("textMultilineEdit"), Misc.RepositoryItemMultiLineButtonEdit)
                                If Not repository Is Nothing Then
                                    barItem.Checked = repository.HighlightCellText
                                End If
                            Case DataGridControl.ToolbarCommands.RowIndicator
                                barItem.Checked = ActiveGridView.OptionsView.ShowIndicator
                            Case DataGridControl.ToolbarCommands.GroupedColumns
                                barItem.Checked = ActiveGridView.OptionsView.ShowGroupedColumns
                            Case DataGridControl.ToolbarCommands.OddEvenRow
                                barItem.Checked = ActiveGridView.OptionsView.EnableAppearanceOddRow
                            Case DataGridControl.ToolbarCommands.HorizontalLines
                                barItem.Checked = ActiveGridView.OptionsView.ShowHorizontalLines <> DevExpress.Utils.DefaultBoolean.False
                            Case DataGridControl.ToolbarCommands.VerticalLines
                                barItem.Checked = ActiveGridView.OptionsView.ShowVerticalLines <> DevExpress.Utils.DefaultBoolean.False
                            Case DataGridControl.ToolbarCommands.EditMode
                                barItem.Checked = Not ActiveGridControl.ReadOnly
                            Case DataGridControl.ToolbarCommands.CellMerge
                                barItem.Checked = ActiveGridView.OptionsView.AllowCellMerge
                            Case DataGridControl.ToolbarCommands.FindBehiveInSearchMode
                                barItem.Checked = ActiveGridView.OptionsFind.Behavior = DevExpress.XtraEditors.FindPanelBehavior.Search
                            Case DataGridControl.ToolbarCommands.ColumnAutoWidth
                                barItem.Checked = ActiveGridView.OptionsView.ColumnAutoWidth
                            Case DataGridControl.ToolbarCommands.RowAutoHeight
                                barItem.Checked = ActiveGridView.OptionsView.RowAutoHeight
                            Case DataGridControl.ToolbarCommands.CheckBoxSelection
                                barItem.Checked = ActiveGridView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
                            Case DataGridControl.ToolbarCommands.CellSelection
                                barItem.Checked = ActiveGridView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CellSelect
                            Case DataGridControl.ToolbarCommands.ScrollBarAnnotations
                                barItem.Checked = ActiveGridView.OptionsScrollAnnotations.ShowCustomAnnotations = DevExpress.Utils.DefaultBoolean.True
                            ' A check command with no case here is only logged, and only while a
                            ' debugger is attached.
                            Case Else
                                If Debugger.IsAttached Then
                                    GlobalProperties.Logger.Error("There is toolbar check item that is not updated: " & barItem.Caption, Nothing)
                                End If
                        End Select
                    End If
                End If
            Next
        Catch ex As Exception
            If Debugger.IsAttached Then Throw
        End Try
    End Sub
    ''' <summary>
    ''' Command names are parsed by name; an unknown name is ignored, while a numeric string also
    ''' parses. SaveAs, Print, PrintPreview, Share and SendMail are handled by this control, every
    ''' other command goes to the active grid, and the ribbon is refreshed afterwards.
    ''' </summary>
    Public Sub ExecuteToolbarCommand(cmd As String, Optional e As DevExpress.XtraBars.ItemClickEventArgs = Nothing)
        If String.IsNullOrEmpty(cmd) Then
            Return
        End If
        Dim ocmd As DataGridControl.ToolbarCommands
        Try
            ocmd = [Enum].Parse(GetType(DataGridControl.ToolbarCommands), cmd)
        Catch ex As ArgumentException
            Return
        End Try

        ' sts means the command was handled here; the Case Else resets it so the command is passed
        ' on to the grid.
        Dim sts As Boolean = False
        sts = True
        Select Case ocmd
            Case DataGridControl.ToolbarCommands.SaveAs
                SaveAs()
            Case DataGridControl.ToolbarCommands.Print
                Print()
            Case DataGridControl.ToolbarCommands.PrintPreview
                PrintPreview()
            Case DataGridControl.ToolbarCommands.Share
                OpenShareDialogBox()
            Case DataGridControl.ToolbarCommands.SendMail
                OpenSendMailDialogBox()
            Case Else
                sts = False
        End Select

        If Not sts Then
            ActiveGridControl?.ExecuteCommand(ocmd)
        End If

        UpdateRibbonStates()
    End Sub

    ''' <summary>
    ''' Unlike ExecuteToolbarCommand, an unrecognized name makes Enum.Parse throw here, since there
    ''' is no catch. CurrentViewOnly flips the property, and UpdateRibbonStates then sets the item's
    ''' check from it.
    ''' </summary>
    Protected Overridable Sub ToolbarButtonCheckStateChanged(cmd As String, bChecked As Boolean, e As DevExpress.XtraBars.ItemClickEventArgs)
        If String.IsNullOrEmpty(cmd) Then
            Return
        End If
        Dim ocmd As DataGridControl.ToolbarCommands = [Enum].Parse(GetType(DataGridControl.ToolbarCommands), cmd)
        Dim sts As Boolean = True
        Select Case ocmd
            Case DataGridControl.ToolbarCommands.CurrentViewOnly
                ExportCurrentViewOnly = Not ExportCurrentViewOnly
            Case Else
                sts = False
        End Select
        If Not sts Then
            ActiveGridControl?.ExecuteCommand(ocmd)
        End If
        UpdateRibbonStates()
    End Sub
    ''' <summary>
    ''' Skipped in design mode, which leaves Ribbon as Nothing. The helper builds items from the
    ''' ToolbarCommands enum and wires clicks and check changes to the two handlers.
    ''' </summary>
    Public Sub CreateRibbon()
        If SkinHelpers.IsInDesignMode Then
            Return
        End If

        Ribbon =
            RibbonMenuHelpers.CreateRibbon(
                Me,
                GetType(DataGridControl.ToolbarCommands),
                AddressOf ExecuteToolbarCommand,
                AddressOf ToolbarButtonCheckStateChanged
                    )
        Ribbon.Minimized = False
    End Sub

#End Region

    ''' <summary>
    ''' Switching tabs changes the active view, so the check items are refreshed to match it; errors
    ''' go only to the debug handler.
    ''' </summary>
    Private Sub XtraTabControl1_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        Try
            UpdateRibbonStates()
        Catch ex As Exception
            If Debugger.IsAttached Then CommonServiceProviders.ExceptionHandler.HandleDebugException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets each grid's layout; ?. skips any Nothing entries in the list.
    ''' </summary>
    Public Sub ClearLayout()
        For Each rg In AllGrids
            rg?.ClearLayout()
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the ribbon once the control loads, after any data assigned before loading has
    ''' built its grids.
    ''' </summary>
    Private Sub ucDatasetGridView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateRibbonStates()
    End Sub

    ''' <summary>
    ''' The grids are disposed before the data they are bound to is cleaned up.
    ''' </summary>
    Private Sub ucDatasetGridView_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        Try

            DeleteAllGrids()
            CleanDataSourceMemory()
        Catch ex As Exception
            If Debugger.IsAttached Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when DisposeDataSource is True. A DataSet or DataTable has its rows cleared and is
    ''' then disposed, like any IDisposable source; a List(Of SqlDataSource) is not IDisposable and
    ''' is not disposed. A full garbage collection is forced, and any error is swallowed.
    ''' </summary>
    Private Sub CleanDataSourceMemory()
        Try
            If DisposeDataSource Then
                If DataSource IsNot Nothing Then
                    If TypeOf DataSource Is DataSet Then
                        DirectCast(DataSource, DataSet).Clear()
                    ElseIf TypeOf DataSource Is DataTable Then
                        DirectCast(DataSource, DataTable).Clear()
                    End If

                    If TypeOf DataSource Is IDisposable Then
                        DirectCast(DataSource, IDisposable).Dispose()
                    End If
                    GC.Collect()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sums the row counts of every grid, including grids on hidden pages; a grid without a
    ''' GridView adds 0.
    ''' </summary>
    Public ReadOnly Property RowCount As Long
        Get
            Dim c As Long = 0
            For Each rg In AllGrids
                c += If(rg.GridView?.RowCount, 0)
            Next
            Return c
        End Get
    End Property
End Class
