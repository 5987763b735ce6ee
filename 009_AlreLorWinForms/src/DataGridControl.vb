' Wraps a DevExpress GridControl in a user control that loads a data source, gives every grid view
' it registers the same set of view options, and serves one toolbar-command enumeration that feeds
' the ribbon, the row-indicator menu and the cell context menu. Data comes in through the
' DataSource setter, which releases the previous source, registers the main view and reloads any
' pivot windows. GridLayout saves and restores the view as a Base64 layout string, then matches
' its columns to the current source. Commands arrive as enum values or names and land in
' ExecuteCommand, and UpdateMenuStates copies check states back into menus. Row bookmarks and
' colour marks live in one per-view dictionary keyed by data source row index, which the row
' style, row indicator and scroll annotation handlers all read; most members act on ActiveView,
' the focused view.
Imports AlreLor.Services.UI
Imports AlreLor.CommonServiceProviders
Imports AlreLor.Utilities
Imports AlreLor.Extensions
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.IO

Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Annotations
Imports DevExpress.XtraEditors.Container
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Export
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Helpers
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.Text
Imports System.Reflection
Imports DevExpress.XtraPrinting
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Views.Grid
Imports Humanizer

Public Class DataGridControl

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' The filter history form is created on first access through frmFilterHistory and stays
        ' hidden here; only the FilterHistory command toggles it visible.
        frmFilterHistory.Visible = False
        frmFilterHistory.StartPosition = FormStartPosition.Manual
        ' Places the history form near the bottom-right corner of the primary screen's working
        ' area, 50 pixels in from each edge; for a 1920x1040 working area and a 400x300 form the
        ' location is (1470, 690).
        frmFilterHistory.Location = New Point(Screen.PrimaryScreen.WorkingArea.Width - frmFilterHistory.Width - 50, Screen.PrimaryScreen.WorkingArea.Height - frmFilterHistory.Height - 50)
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' Extensions the share wizard exports to, one temporary file each; every entry picks a branch
    ''' in Save by file ending, and "txt" has no branch of its own, so it goes through the plain
    ''' text export fallback.
    ''' </summary>
    Public Shared ReadOnly Property SupportedExportFormatsOfDataGrid() As String() = {"xlsx", "txt", "xls", "csv", "pdf", "rtf", "docx", "html", "mht"}

    ''' <summary>
    ''' Raised after layout-affecting actions so a host can persist GridLayout; bClearLayout is True
    ''' only when raised from ClearLayout, and every other raiser in this class passes False.
    ''' </summary>
    Public Event GridLayoutChanged(ByVal sender As Object, ByVal bClearLayout As Boolean)
    ''' <summary>
    ''' Position in the ToggleColumnCaptions cycle, running 1 to 11 and then back to 0; it is one
    ''' counter for the whole control, not one per view.
    ''' </summary>
    Private m_columnCaptionStyle As Integer = 0

    Public Event UpdateToolbarCommands(ByVal sender As Object)
    ''' <summary>
    ''' Toggled by the ShowPreviewOnDoubleClick and ShowTextEditorAsModalForm commands: the first
    ''' picks preview window or text editor as the double-click fallback, the second is passed as
    ''' the modal flag when the text editor opens.
    ''' </summary>
    Private _bShowPreviewWindowOnDobuleClick As Boolean = True
    Private _bShowEditorModal As Boolean = True
    ''' <summary>
    ''' Backing field for frmFilterHistory, filled lazily by the getter so the form exists before
    ''' RegisterViewEventHandlers subscribes its filter-changed handler.
    ''' </summary>
    Private m_frmFilterHistory As frmGridFiltersHistory = Nothing
    ''' <summary>
    ''' Bookmarks per view: each GridView maps colours to sets of data source row indices.
    ''' Color.Transparent holds plain bookmarks, drawn as an indicator icon; any other colour paints
    ''' the row background. Storing source indices rather than row handles keeps marks on the same
    ''' records after sorting or filtering.
    ''' </summary>
    Public m_BookmarkRowColors As New Dictionary(Of GridView, Dictionary(Of Color, HashSet(Of Integer)))

    ''' <summary>
    ''' The grid's focused view; nearly every property and command in the class reads or changes
    ''' this view, so results follow whichever detail or master view currently has focus.
    ''' </summary>
    Public Property ActiveView() As DevExpress.XtraGrid.Views.Grid.GridView
        Get
            Return GridControl?.FocusedView
        End Get
        Set(ByVal value As DevExpress.XtraGrid.Views.Grid.GridView)
            GridControl.FocusedView = value
        End Set
    End Property
    Public Property frmFilterHistory() As frmGridFiltersHistory
        Get
            If m_frmFilterHistory Is Nothing Then
                m_frmFilterHistory = New frmGridFiltersHistory()
            End If
            Return m_frmFilterHistory
        End Get
        Set(ByVal value As frmGridFiltersHistory)
            m_frmFilterHistory = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the colour dictionary of the active view and creates an empty one the first time a
    ''' view is asked for, so the bookmark methods can add colours without a separate existence
    ''' check.
    ''' </summary>
    Public ReadOnly Property BookmarkRowColors As Dictionary(Of Color, HashSet(Of Integer))
        Get
            If Not m_BookmarkRowColors.ContainsKey(ActiveView) Then m_BookmarkRowColors(ActiveView) = New Dictionary(Of Color, HashSet(Of Integer))
            Return m_BookmarkRowColors(ActiveView)
        End Get
    End Property

    ''' <summary>
    ''' Reads the active view's clipboard header option; DefaultBoolean.Default is reported as False
    ''' here, while UpdateMenuStates treats anything other than False as checked.
    ''' </summary>
    Public Property CopyWithHeaders() As Boolean
        Get
            Return ActiveView.OptionsClipboard.CopyColumnHeaders = DefaultBoolean.True
        End Get
        Set(ByVal value As Boolean)
            ActiveView.OptionsClipboard.CopyColumnHeaders = If(value, DefaultBoolean.True, DefaultBoolean.False)
        End Set
    End Property

    Public Property CopyFormatted() As Boolean
        Get
            Return ActiveView.OptionsClipboard.ClipboardMode = DevExpress.Export.ClipboardMode.Formatted
        End Get
        Set(ByVal value As Boolean)
            ActiveView.OptionsClipboard.ClipboardMode = If(value, DevExpress.Export.ClipboardMode.Formatted, DevExpress.Export.ClipboardMode.PlainText)
        End Set
    End Property

    Public Property DisposeDataSource As Boolean = True

    ''' <summary>
    ''' Stored in the active view's print options, so each view keeps its own value; the Selection
    ''' only menu item reads it back through UpdateMenuStates.
    ''' </summary>
    Public Property SaveSelectionOnly() As Boolean
        Get
            Return ActiveView.OptionsPrint.PrintSelectedRowsOnly
        End Get
        Set(ByVal value As Boolean)
            ActiveView.OptionsPrint.PrintSelectedRowsOnly = value
        End Set
    End Property

    ''' <summary>
    ''' The setter turns custom, error, focused-row and selected-row annotations on or off together,
    ''' but the getter reports only the custom (bookmark) annotations flag.
    ''' </summary>
    Public Property ShowScrollBarsAnnotations() As Boolean
        Get
            Return ActiveView.OptionsScrollAnnotations.ShowCustomAnnotations = DefaultBoolean.True
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ActiveView.OptionsScrollAnnotations.ShowCustomAnnotations = DefaultBoolean.True
                ActiveView.OptionsScrollAnnotations.ShowErrors = DefaultBoolean.True
                ActiveView.OptionsScrollAnnotations.ShowFocusedRow = DefaultBoolean.True
                ActiveView.OptionsScrollAnnotations.ShowSelectedRows = DefaultBoolean.True
            Else
                ActiveView.OptionsScrollAnnotations.ShowCustomAnnotations = DefaultBoolean.False
                ActiveView.OptionsScrollAnnotations.ShowErrors = DefaultBoolean.False
                ActiveView.OptionsScrollAnnotations.ShowFocusedRow = DefaultBoolean.False
                ActiveView.OptionsScrollAnnotations.ShowSelectedRows = DefaultBoolean.False
            End If
        End Set
    End Property
    ''' <summary>
    ''' The active view's caption; SaveAs, the share and mail temp files and pivot window titles all
    ''' derive names from it.
    ''' </summary>
    Public Property Caption() As String
        Get
            Return ActiveView.ViewCaption
        End Get
        Set(ByVal value As String)
            ActiveView.ViewCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Name of the column that the application's properties window was showing when the data source
    ''' was replaced; the GridLayout setter uses it to show the same column again after a restore.
    ''' </summary>
    Private m_tmpSelectdGridColumNameForPropertiesWindow As String = ""

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public WriteOnly Property DataSource() As Object
        Set(ByVal value As Object)
            ' Replacing the source with a different object first clears and disposes the old one
            ' through CleanDataSourceMemory, subject to DisposeDataSource; assigning the same
            ' object again skips that step.
            If value IsNot GridControl?.DataSource Then CleanDataSourceMemory()
            m_tmpSelectdGridColumNameForPropertiesWindow = Nothing
            ' Remembers the column name only when the properties window currently holds a
            ' GridColumn; otherwise the name stays Nothing and the GridLayout setter does not
            ' touch the properties window.
            If GlobalProperties.AppForms?.PropertiesObject IsNot Nothing AndAlso TypeOf GlobalProperties.AppForms?.PropertiesObject Is DevExpress.XtraGrid.Columns.GridColumn Then
                m_tmpSelectdGridColumNameForPropertiesWindow = DirectCast(GlobalProperties.AppForms?.PropertiesObject, DevExpress.XtraGrid.Columns.GridColumn).Name
            End If

            ' A DataTable is bound directly and the main GridView goes through RegisterView, so
            ' options, edit mode, handlers and column sizes are applied again for the new columns.
            If TypeOf value Is DataTable Then
                Dim tbl As DataTable = DirectCast(value, DataTable)
                GridControl.DataSource = tbl
                RegisterView(GridView)
            ElseIf TypeOf value Is DataSet Then
                ' For a DataSet the empty DataMember binds the grid to the set itself, and the
                ' first master row is expanded so its detail view gets created; those detail views
                ' reach RegisterView through the ViewRegistered handler.
                Dim ds As DataSet = DirectCast(value, DataSet)
                GridControl.DataSource = ds
                GridControl.DataMember = ""
                ActiveView.ExpandMasterRow(0)
            Else
                GridControl.DataSource = value
            End If
            ' Every pivot window created so far, including hidden ones kept for reuse, reloads
            ' from the grid's new source so none keeps showing the old data.
            If m_PivotGrids IsNot Nothing Then
                For Each pg As frmPivotGrid In m_PivotGrids
                    pg.LoadData(GridControl.DataSource)
                Next
            End If
        End Set
    End Property

    <Global.System.ComponentModel.Browsable(False)>
    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property GridLayout() As String
        Get

            ' Stamps the layout with the application name and version and asks it to carry
            ' appearance, format rules and all options; AddNewColumns and RemoveOldColumns govern
            ' how a later restore treats columns that differ from the saved layout.
            ActiveView.OptionsLayout.LayoutVersion = GlobalProperties.AppContext.ApplicationNameAndVersion
            ActiveView.OptionsLayout.StoreAppearance = True
            ActiveView.OptionsLayout.StoreFormatRules = True
            ActiveView.OptionsLayout.StoreAllOptions = True
            ActiveView.OptionsLayout.Columns.StoreAppearance = True
            ActiveView.OptionsLayout.Columns.StoreAllOptions = True
            ActiveView.OptionsLayout.Columns.AddNewColumns = True
            ActiveView.OptionsLayout.Columns.RemoveOldColumns = False

            ' The layout stream is turned into Base64 so the whole layout can be stored and passed
            ' around as a plain string.
            Dim ms As MemoryStream = New MemoryStream()
            ActiveView.SaveLayoutToStream(ms)
            Dim byteData As Byte() = ms.ToArray()
            Dim id As String = Convert.ToBase64String(byteData)

            Return id
        End Get
        Set(ByVal value As String)
            Try
                ' An empty layout string means no saved layout: the columns are rebuilt from the
                ' data source and nothing else changes.
                If value = "" Then
                    ActiveView.PopulateColumns()
                    Return
                End If

                ' The same options as in the getter are set before restoring, because these
                ' options control what RestoreLayoutFromStream reads back into the view.
                ActiveView.OptionsLayout.LayoutVersion = GlobalProperties.AppContext.ApplicationNameAndVersion
                ActiveView.OptionsLayout.StoreAppearance = True
                ActiveView.OptionsLayout.StoreFormatRules = True
                ActiveView.OptionsLayout.StoreAllOptions = True
                ActiveView.OptionsLayout.Columns.StoreAppearance = True
                ActiveView.OptionsLayout.Columns.StoreAllOptions = True
                ActiveView.OptionsLayout.Columns.AddNewColumns = True
                ActiveView.OptionsLayout.Columns.RemoveOldColumns = False

                Dim byteData() As Byte = Convert.FromBase64String(value)
                Dim ms = New System.IO.MemoryStream(byteData)
                ms.Seek(0, System.IO.SeekOrigin.Begin)
                ActiveView.RestoreLayoutFromStream(ms)
                ' The conditional formatting and group summary menu items are switched on again
                ' after the restore, which can otherwise bring back whatever menu options were
                ' saved.
                ActiveView.OptionsMenu.ShowConditionalFormattingItem = True
                ActiveView.OptionsMenu.ShowGroupSummaryEditorItem = True

                ' Matches columns to the current source. Example: source fields A, B and C, and a
                ' layout holding bound A and D plus a calculated X. B and C are added as bound
                ' columns, D is removed because the source has no such field, and X stays because
                ' it is unbound.
                Dim pcollDSColumns As ComponentModel.PropertyDescriptorCollection = ListBindingHelper.GetListItemProperties(GridControl.DataSource)
                For currCol As Integer = 0 To pcollDSColumns.Count - 1
                    If ActiveView.Columns.ColumnByFieldName(pcollDSColumns(currCol).Name) Is Nothing Then
                        ActiveView.Columns.AddField(pcollDSColumns(currCol).Name).UnboundType = UnboundColumnType.Bound
                    End If
                Next
                Dim iNotBoundColumnsCount As Integer = 0
                ' Candidate columns are collected into a list first, so the view's column
                ' collection is not changed while it is being enumerated.
                Dim lstColumnsToRemove As List(Of GridColumn) = ActiveView.Columns.Where(Function(c) pcollDSColumns(c.FieldName) Is Nothing).ToList
                lstColumnsToRemove.ForEach(
                    Sub(c)
                        If c.UnboundType = UnboundColumnType.Bound Then
                            ActiveView.Columns.Remove(c)
                        Else
                            iNotBoundColumnsCount += 1
                        End If
                    End Sub)
                lstColumnsToRemove.Clear()
                ' After the reconciliation, any column left hidden raises an alert whose click
                ' action opens the column chooser.
                If ActiveView.VisibleColumns.Count < ActiveView.Columns.Count Then
                    ServiceProviders.Instance.GetProvider(Of IAlertNotfications).ShowAlertInformationInfo("There are hidden fields after restoring layout. You can simply clear layout to reload all data fields or click here to open Column Chooser to arrange columns manually.", 4, Sub() ActiveView.ShowCustomization())
                End If
                ' Shows the remembered column in the properties window again, but only if that
                ' window is visible and a column of that name exists after the restore; failures
                ' here are logged without undoing the restored layout.
                Try
                    Dim bVisible As Boolean? = GlobalProperties.AppForms?.PropertiesWindowVisible
                    If (bVisible AndAlso Not String.IsNullOrEmpty(m_tmpSelectdGridColumNameForPropertiesWindow)) AndAlso ActiveView.Columns.ColumnByName(m_tmpSelectdGridColumNameForPropertiesWindow) IsNot Nothing Then
                        If GlobalProperties.AppForms IsNot Nothing Then GlobalProperties.AppForms.PropertiesObject = ActiveView.Columns.ColumnByName(m_tmpSelectdGridColumNameForPropertiesWindow)
                    End If
                Catch ex As Exception
                    GlobalProperties.ExceptionHandler.HandleDebugException(ex)
                End Try

            Catch ex As Exception
                GlobalProperties.ExceptionHandler.HandleDebugException(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Setting the value applies edit mode to the active view only; other views get it when they
    ''' next pass through RegisterView.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
        Get
            Return m_ReadOnly
        End Get
        Set(ByVal value As Boolean)
            m_ReadOnly = value
            SetEditMode(ActiveView, Not m_ReadOnly)
        End Set
    End Property
    ''' <summary>
    ''' The grid starts read-only; SetEditMode is always called with the inverse of this flag.
    ''' </summary>
    Private m_ReadOnly As Boolean = True


    ''' <summary>
    ''' Subscribes the main view's handlers and applies the current edit mode when the control
    ''' loads; errors go to the application exception handler and do not stop the load.
    ''' </summary>
    Private Sub FormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            RegisterViewEventHandlers(GridView)
            SetEditMode(ActiveView, Not m_ReadOnly)
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl with Keys.C (67) is swallowed when the trial has expired, which blocks the grid's
    ''' built-in copy; otherwise it passes through. Only plain F3 (114) or Ctrl+F (70) get past the
    ''' second test, and both open the find panel.
    ''' </summary>
    Private Sub GridView1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Control AndAlso e.KeyValue = 67 Then
            If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then
                e.Handled = True
            End If
            Return
        ElseIf ((e.Modifiers <> 0 OrElse e.KeyValue <> 114) AndAlso Not (e.Control And e.KeyValue = 70)) Then
            Return
        End If
        'Handle key presses
        Dim view As GridView = DirectCast(sender, GridView)
        e.Handled = True
        view.ShowFindPanel()
    End Sub

    ''' <summary>
    ''' Only left-button double clicks are handled; the mouse position is taken from the cursor and
    ''' converted to grid coordinates because the event arguments are not used for the hit test.
    ''' </summary>
    Private Sub GridView1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf e IsNot DXMouseEventArgs OrElse DirectCast(e, DXMouseEventArgs).Button <> MouseButtons.Left Then Return
        Dim view As GridView = DirectCast(sender, GridView)
        Dim pt As Point = view.GridControl.PointToClient(MousePosition)
        DoRowDoubleClick(view, pt)
    End Sub

    Public Property DoubleClickCommandString As String = ""
    Private m_bRunDoubleClickCommand As Boolean = False
    Private m_dontAskForHyperlinkOpen As Boolean = False
    ''' <summary>
    ''' Priority on double click: a hyperlink cell opens its target, then a configured
    ''' DoubleClickCommandString runs, and otherwise the preview window or the text editor opens.
    ''' Each earlier step returns only after it launches something, so a declined confirmation falls
    ''' through to the next step.
    ''' </summary>
    Private Async Sub DoRowDoubleClick(view As GridView, pt As Point)
        Try
            Dim info As GridHitInfo = view.CalcHitInfo(pt)
            If info.InRowCell Then
                If TypeOf info.Column.ColumnEdit Is RepositoryItemHyperLinkEdit Then
                    Dim v As Object = view.GetRowCellValue(info.RowHandle, info.Column)
                    ' A null cell becomes an empty target, which IsWebAddress rejects, so the
                    ' generic "open this item" confirmation is asked instead.
                    Dim target As String = If(IsNothing(v), String.Empty, v.ToString)
                    Dim bWebAddress As Boolean = IsWebAddress(target)
                    ' Web links are confirmed once per control instance and then open without
                    ' asking; any other target, such as a file path, is confirmed with its text on
                    ' every double click.
                    If (bWebAddress AndAlso m_dontAskForHyperlinkOpen) OrElse GlobalProperties.MessageBoxes.ShowConfirm(If(bWebAddress, "Would you like to open this URL (this message will not be shown anymore after your confirmation)?", "Would you like to open this item?" & vbNewLine & vbNewLine & target), "") Then
                        If bWebAddress Then m_dontAskForHyperlinkOpen = True
                        Dim p = New Process()
                        p.StartInfo.FileName = target
                        p.StartInfo.Verb = "open"
                        p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                        p.Start()
                        Return
                    End If

                End If
            End If
            ' Fills placeholders before running the command. Example: columns Id and Name, double
            ' click on the Name cell of a row with Id 7 and Name "Ann": "tool {1} {Name_Text}
            ' {CellValue} {RowNumber}" becomes "tool 7 Ann Ann" followed by the row handle.
            If Not String.IsNullOrWhiteSpace(DoubleClickCommandString) AndAlso (info.InRow OrElse info.InRowCell) Then
                Dim cmd As String = DoubleClickCommandString
                Dim val As String = ""
                Dim displayval As String = ""
                If info.Column IsNot Nothing Then
                    val = info.View.GetRowCellValue(info.RowHandle, info.Column).ToString
                    displayval = info.View.GetRowCellDisplayText(info.RowHandle, info.Column)
                End If
                cmd = AlreLor.Utilities.StringHelpers.ReplaceString(cmd, "{CellValue}", val, False)
                cmd = AlreLor.Utilities.StringHelpers.ReplaceString(cmd, "{CellText}", displayval, False)
                cmd = AlreLor.Utilities.StringHelpers.ReplaceString(cmd, "{RowNumber}", info.RowHandle.ToString, False)
                ' Column numbers in placeholders start at 1 and follow the order of the view's
                ' column collection, which includes hidden columns, so {3} may refer to a column
                ' that is not shown.
                Dim iColumnIndex As Integer = 1
                For Each col As GridColumn In info.View.Columns
                    val = info.View.GetRowCellValue(info.RowHandle, col)?.ToString
                    displayval = info.View.GetRowCellDisplayText(info.RowHandle, col)
                    cmd = AlreLor.Utilities.StringHelpers.ReplaceString(cmd, "{" & col.FieldName & "}", val, False)
                    cmd = AlreLor.Utilities.StringHelpers.ReplaceString(cmd, "{" & iColumnIndex & "}", val, False)
                    cmd = AlreLor.Utilities.StringHelpers.ReplaceString(cmd, "{" & iColumnIndex & "_Text}", displayval, False)
                    cmd = AlreLor.Utilities.StringHelpers.ReplaceString(cmd, "{" & col.FieldName & "_Text}", displayval, False)
                    iColumnIndex += 1
                Next
                ' Commands that parse as absolute http or https URLs need one confirmation for the
                ' lifetime of the control; after that the flag lets them run without asking.
                If IsWebAddress(cmd) Then
                    If Not m_bRunDoubleClickCommand AndAlso GlobalProperties.MessageBoxes.ShowConfirm("The following command will run on mouse double-click event. Do you agree (this message will not be displayed next time)?" & vbNewLine & vbNewLine & cmd, "") Then
                        m_bRunDoubleClickCommand = True
                    End If
                    If m_bRunDoubleClickCommand Then
                        Process.Start(cmd)
                        Return
                    End If
                ElseIf GlobalProperties.MessageBoxes.ShowConfirm("The following command will run on mouse double-click event. Do you agree?" & vbNewLine & vbNewLine & cmd, "") Then
                    Process.Start(cmd)
                    Return
                End If
            End If
            ' Reached when no hyperlink or command was launched, including after a declined
            ' confirmation.
            If _bShowPreviewWindowOnDobuleClick Then
                ShowPreviewWindow()
            Else
                ShowSelectionTextInEditor()
            End If
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Shared Function IsWebAddress(ByVal target As String) As Boolean
        Dim uri As Uri = Nothing
        If String.IsNullOrWhiteSpace(target) Then Return False
        Return Uri.TryCreate(target, UriKind.Absolute, uri) AndAlso (uri.Scheme = Uri.UriSchemeHttp OrElse uri.Scheme = Uri.UriSchemeHttps)
    End Function


    ''' <summary>
    ''' Extends the column header menu. When the grid's own menu already contains a "Not Fixed"
    ''' item, that item only starts a new group; otherwise a custom set of fixing, footer, save,
    ''' select, format and property items is appended.
    ''' </summary>
    Private Sub GridView1_PopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs)
        Dim view As GridView = DirectCast(sender, GridView)
        If e.MenuType = GridMenuType.Column Then
            Dim menu As DevExpress.XtraGrid.Menu.GridViewColumnMenu = TryCast(e.Menu, DevExpress.XtraGrid.Menu.GridViewColumnMenu)
            ' A column menu opened outside a specific column has no Column, and every added item
            ' needs one, so the handler stops here.
            If menu.Column Is Nothing Then Return


            menu.Column.ShowUnboundExpressionMenu = False
            Dim bNotFixedItem As Boolean = True
            ' Looks for the built-in item by its caption text, so this depends on the grid's own
            ' menu captions.
            For i As Integer = 0 To menu.Items.Count - 1
                If menu.Items(i).Caption = "Not Fixed" Then
                    menu.Items(i).BeginGroup = True
                    bNotFixedItem = False
                    Exit For
                End If
            Next
            If bNotFixedItem Then
                Dim mnuNotFixed As DXMenuItem = CreateMenuCheckItem("Not Fixed", menu.Column, MenuInfo.MenuCommands.ColumnFixedNone, Nothing)
                mnuNotFixed.BeginGroup = True
                menu.Items.Add(mnuNotFixed)
                menu.Items.Add(CreateMenuCheckItem("Fixed Left", menu.Column, MenuInfo.MenuCommands.ColumnFixedLeft, Nothing))
                menu.Items.Add(CreateMenuCheckItem("Fixed Right", menu.Column, MenuInfo.MenuCommands.ColumnFixedRight, Nothing))
                mnuNotFixed = CreateMenuItem("Show/Hide Footer", menu.Column, MenuInfo.MenuCommands.GridShowFooter, Nothing)
                mnuNotFixed.BeginGroup = True
                menu.Items.Add(mnuNotFixed)
                mnuNotFixed = CreateMenuItem("Show/Hide Group Footer", menu.Column, MenuInfo.MenuCommands.GridShowGroupFooter, Nothing)
                menu.Items.Add(mnuNotFixed)
                mnuNotFixed = CreateMenuItem("Save View As...", menu.Column, MenuInfo.MenuCommands.SaveAs, GlobalProperties.GlobalImages.GetImage16x16("SaveAs"))
                mnuNotFixed.BeginGroup = True
                menu.Items.Add(mnuNotFixed)
                mnuNotFixed = CreateMenuItem("Select Column", menu.Column, MenuInfo.MenuCommands.SelectColumn, GlobalProperties.GlobalImages.GetImage16x16("SelectTableColumn"))
                mnuNotFixed.BeginGroup = True
                menu.Items.Add(mnuNotFixed)
                mnuNotFixed = CreateMenuItem("Format Cells...", menu.Column, MenuInfo.MenuCommands.FormatCells, GlobalProperties.GlobalImages.GetImage16x16("Scripts"))
                mnuNotFixed.BeginGroup = True
                menu.Items.Add(mnuNotFixed)
                mnuNotFixed = CreateMenuItem("Advanced Column Properties", menu.Column, MenuInfo.MenuCommands.ColumnProperties, GlobalProperties.GlobalImages.GetImage16x16("formula"))
                mnuNotFixed.BeginGroup = False
                menu.Items.Add(mnuNotFixed)
                ' Calculated (unbound) columns get an edit item at the very top; the former first
                ' item then starts its own group so the separator falls after the new item.
                If menu.Column.UnboundType <> UnboundColumnType.Bound Then
                    mnuNotFixed = CreateMenuItem("Edit calculated field...", menu.Column, MenuInfo.MenuCommands.CalculatedField, GlobalProperties.GlobalImages.GetImage16x16("AddCalculatedField"))
                    mnuNotFixed.BeginGroup = True
                    menu.Items.Insert(0, mnuNotFixed)
                    menu.Items(1).BeginGroup = True
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' A left click on the column button at the corner where the headers meet the row indicators
    ''' selects all rows.
    ''' </summary>
    Private Sub GridView1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        Dim info As GridHitInfo = view.CalcHitInfo(e.Location)
        If info.HitTest = GridHitTest.ColumnButton AndAlso e.Button = MouseButtons.Left Then
            view.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Runs for every view the grid registers, including detail views created when a master row is
    ''' expanded, so each gets the same options, handlers and column sizing as the main view.
    ''' </summary>
    Private Sub GridControl_ViewRegistered(ByVal sender As Object, ByVal e As ViewOperationEventArgs) Handles GridControl.ViewRegistered
        Dim view As GridView = TryCast(e.View, GridView)

        If view Is Nothing Then
            Return
        End If
        RegisterView(view)
        AutoResizeAndFormatColumns(view)
    End Sub
    ''' <summary>
    ''' Paints colour-marked rows. The row handle is converted to a data source index before the
    ''' lookup, matching how marks are stored; because the toggle methods keep each row in a single
    ''' colour set, at most one colour matches.
    ''' </summary>
    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs)
        If m_BookmarkRowColors?.Count = 0 Then Return
        Dim view As GridView = TryCast(sender, GridView)
        If view Is Nothing Then Return
        If m_BookmarkRowColors.ContainsKey(view) Then
            Dim dict As Dictionary(Of Color, HashSet(Of Integer)) = m_BookmarkRowColors(view)
            For Each bkm As KeyValuePair(Of Color, HashSet(Of Integer)) In dict
                ' Plain bookmarks are skipped here; they are shown by an icon in the row indicator
                ' and do not change the row colour.
                If bkm.Key = Color.Transparent Then Continue For
                If bkm.Value.Contains(view.GetDataSourceRowIndex(e.RowHandle)) Then
                    ' High priority lets the mark colour override the odd/even and selection
                    ' appearances; the text colour is switched to the skin's white for contrast.
                    e.HighPriority = True
                    e.Appearance.BackColor = bkm.Key
                    Dim FirstLineColor As Color = DevExpress.LookAndFeel.DXSkinColors.IconColors.White
                    e.Appearance.ForeColor = FirstLineColor
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Produces scrollbar marks from the bookmark dictionary. When no view has any marks the
    ''' handler returns before touching e.Annotations, so the grid's default annotations stay in
    ''' place.
    ''' </summary>
    Private Sub GridView1_CustomScrollAnnotation(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.GridCustomScrollAnnotationsEventArgs)
        If m_BookmarkRowColors?.Count = 0 Then Return
        Dim view As GridView = TryCast(sender, GridView)
        If view Is Nothing Then Return
        ' From here the annotation list is replaced, so a view without a dictionary entry shows an
        ' empty custom list.
        e.Annotations = New List(Of DevExpress.XtraGrid.Views.Grid.GridScrollAnnotationInfo)()
        If Not m_BookmarkRowColors.ContainsKey(view) Then Return
        For Each pair As KeyValuePair(Of Color, HashSet(Of Integer)) In m_BookmarkRowColors(view)
            Dim markColor As Color = pair.Key
            ' Plain bookmarks have no colour of their own, so they are drawn in the skin's black
            ' colour on the scrollbar.
            If markColor = Color.Transparent Then markColor = SkinHelpers.Instance.BlackSkinColor
            For Each row As Integer In pair.Value
                ' Stored source indices are converted back to current row handles, so a mark
                ' follows its record when rows are re-sorted.
                Dim rowHandle As Integer = view.GetRowHandle(row)
                Dim ann As New GridScrollAnnotationInfo() With {.Color = markColor, .RowHandle = rowHandle}
                e.Annotations.Add(ann)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Shows row numbers in the indicator. Handle 1233 is displayed as "1,234" (one-based, with the
    ''' current culture's grouping separator); negative handles such as group rows get no text, and
    ''' the default indicator image is removed.
    ''' </summary>
    Private Sub gridView1_CustomDrawRowIndicator(ByVal sender As Object, ByVal e As RowIndicatorCustomDrawEventArgs)
        Try
            If e.Info.IsRowIndicator Then
                If e.RowHandle >= 0 Then
                    e.Info.DisplayText = (e.RowHandle + 1).ToString("#,##0")
                Else
                    e.Info.DisplayText = ""
                End If
                e.Info.ImageIndex = -1
            End If
        Catch ex As Exception
        End Try
        Try
            If e.RowHandle >= 0 Then
                If m_BookmarkRowColors?.Count = 0 Then Return
                Dim view As GridView = TryCast(sender, GridView)
                If view Is Nothing Then Return
                ' Indicator images 6 and 7 are replaced with image 0 on the focused row and with
                ' no image elsewhere; this runs only when some view has bookmarks.
                If e.Info.ImageIndex = 6 OrElse e.Info.ImageIndex = 7 Then
                    e.Info.ImageIndex = If(e.RowHandle = view.FocusedRowHandle, 0, -1)
                End If
                ' For a plainly bookmarked row the default indicator is drawn first and the
                ' bookmark icon is then painted right-aligned inside the indicator bounds.
                If IsRowBookamrked(view, e.RowHandle) Then
                    e.DefaultDraw()

                    Dim image As Image = GlobalProperties.GlobalImages.GetSvgImage("Actions_Bookmark", 12, 12)
                    ' Compute the image location - place the image at the right of the layout bounds.
                    Dim location As Rectangle = PlacementHelper.Arrange(image.Size, e.Bounds, ContentAlignment.MiddleRight)
                    ' Draw the image.
                    e.Cache.DrawImageUnscaled(image, location)
                    ' Handle the event to notify the grid that the default drawing is already performed.
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lets the host refresh toolbar states whenever focus moves to another view, such as into a
    ''' detail grid.
    ''' </summary>
    Private Sub GridControl_FocusedViewChanged(sender As Object, e As ViewFocusEventArgs) Handles GridControl.FocusedViewChanged
        Try
            RaiseEvent UpdateToolbarCommands(e.View)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Removes each handler before adding it, so registering a view more than once ends with the
    ''' same subscriptions as a single registration instead of stacking extra ones.
    ''' </summary>
    Protected Overridable Sub RegisterViewEventHandlers(ByVal v As GridView)
        RemoveHandler v.CustomDrawRowIndicator, New RowIndicatorCustomDrawEventHandler(AddressOf gridView1_CustomDrawRowIndicator)
        RemoveHandler v.KeyDown, New KeyEventHandler(AddressOf GridView1_KeyDown)
        RemoveHandler v.DoubleClick, New EventHandler(AddressOf GridView1_DoubleClick)
        RemoveHandler v.PopupMenuShowing, New PopupMenuShowingEventHandler(AddressOf GridView1_PopupMenuShowing)
        RemoveHandler v.MouseDown, New MouseEventHandler(AddressOf GridView1_MouseDown)
        RemoveHandler v.CustomScrollAnnotation, New EventHandler(Of DevExpress.XtraGrid.Views.Grid.GridCustomScrollAnnotationsEventArgs)(AddressOf GridView1_CustomScrollAnnotation)
        RemoveHandler v.CustomDrawRowIndicator, New RowIndicatorCustomDrawEventHandler(AddressOf gridView1_CustomDrawRowIndicator)
        RemoveHandler v.RowStyle, New RowStyleEventHandler(AddressOf GridView1_RowStyle)
        ' The filter history form listens to filter changes of every registered view; using the
        ' frmFilterHistory property here also creates that form if it does not exist yet.
        RemoveHandler v.ColumnFilterChanged, AddressOf frmFilterHistory.GridView_ColumnFilterChangedHandler
        RemoveHandler v.MouseUp, AddressOf View_MouseUp

        AddHandler v.CustomDrawRowIndicator, New RowIndicatorCustomDrawEventHandler(AddressOf gridView1_CustomDrawRowIndicator)
        AddHandler v.KeyDown, New KeyEventHandler(AddressOf GridView1_KeyDown)
        AddHandler v.DoubleClick, New EventHandler(AddressOf GridView1_DoubleClick)
        AddHandler v.PopupMenuShowing, New PopupMenuShowingEventHandler(AddressOf GridView1_PopupMenuShowing)
        AddHandler v.MouseDown, New MouseEventHandler(AddressOf GridView1_MouseDown)
        AddHandler v.CustomScrollAnnotation, New EventHandler(Of DevExpress.XtraGrid.Views.Grid.GridCustomScrollAnnotationsEventArgs)(AddressOf GridView1_CustomScrollAnnotation)
        AddHandler v.CustomDrawRowIndicator, New RowIndicatorCustomDrawEventHandler(AddressOf gridView1_CustomDrawRowIndicator)
        AddHandler v.RowStyle, New RowStyleEventHandler(AddressOf GridView1_RowStyle)
        AddHandler v.ColumnFilterChanged, AddressOf frmFilterHistory.GridView_ColumnFilterChangedHandler
        AddHandler v.MouseUp, AddressOf View_MouseUp
    End Sub

    ''' <summary>
    ''' Central handler for every ToolbarCommands value. Toggles flip options on the active view,
    ''' and actions call the helper methods below; any exception, including the one for an unhandled
    ''' value, goes to the application exception handler.
    ''' </summary>
    Public Sub ExecuteCommand(ByVal cmd As ToolbarCommands)
        Try
            ' The global exception stack is cleared first, so it holds only errors raised by this
            ' command.
            AlreLor.Services.GlobalExcStackReportingException.GlobalExceptionStackService?.Exceptions.Clear()
            Select Case cmd
                Case ToolbarCommands.CopyHeaders
                    ' These three toggles change the active view's own options, so they persist
                    ' for that view and shape later default copies and exports.
                    CopyWithHeaders = Not CopyWithHeaders
                Case ToolbarCommands.CopyFormatted
                    CopyFormatted = Not CopyFormatted
                Case ToolbarCommands.SaveSelectionOnly
                    SaveSelectionOnly = Not SaveSelectionOnly
                Case ToolbarCommands.CurrentViewOnly

                Case ToolbarCommands.ConditionalFormatting
                    ConditionalFormating()
                Case ToolbarCommands.AddCalculatedField
                    EditCalculatedColumn(ActiveView.FocusedColumn)
                Case ToolbarCommands.Properties
                    If GlobalProperties.AppForms IsNot Nothing Then GlobalProperties.AppForms.PropertiesObject = GridView
                Case ToolbarCommands.ColumnChooser
                    ActiveView.ShowCustomization()
                Case ToolbarCommands.ToggleColumnCaptions
                Try
                    GridControl.SuspendLayout()
                    ' Advances the caption style once per command. For field "OrderDate" the
                    ' captions run: Order date, Order Date, OrderDate, ORDER DATE, order date,
                    ' ORDERDATE, orderdate, ORDER_DATE, order_date, ORDER-DATE, order-date, and on
                    ' the twelfth press back to the raw field name.
                    m_columnCaptionStyle += 1
                    For Each c As GridColumn In ActiveView?.Columns
                        Select Case m_columnCaptionStyle
                            Case 1
                                c.Caption = c.FieldName.Humanize(Humanizer.LetterCasing.Sentence)
                            Case 2
                                c.Caption = c.FieldName.Humanize(Humanizer.LetterCasing.Title)
                            Case 3
                                c.Caption = c.FieldName.Humanize(Humanizer.LetterCasing.Title).Dehumanize()
                            Case 4
                                c.Caption = c.FieldName.Humanize(Humanizer.LetterCasing.AllCaps)
                            Case 5
                                c.Caption = c.FieldName.Humanize(Humanizer.LetterCasing.LowerCase)
                            Case 6
                                c.Caption = c.FieldName.ToUpper()
                            Case 7
                                c.Caption = c.FieldName.ToLower()
                            Case 8 ' Humanize replace space with underscore
                                c.Caption = c.FieldName.Humanize(Humanizer.LetterCasing.AllCaps).Replace(" ", "_")
                            Case 9
                                c.Caption = c.FieldName.Humanize(Humanizer.LetterCasing.LowerCase).Replace(" ", "_")
                            Case 10
                                c.Caption = c.FieldName.Humanize(Humanizer.LetterCasing.AllCaps).Replace(" ", "-")
                            Case 11
                                c.Caption = c.FieldName.Humanize(Humanizer.LetterCasing.LowerCase).Replace(" ", "-")
                            ' A value past 11 restores field names and resets the counter to 0, so
                            ' the next press starts again at style 1.
                            Case Else
                                c.Caption = c.FieldName
                                m_columnCaptionStyle = 0
                        End Select
                    Next

                Finally
                    GridControl.ResumeLayout()
                End Try

                ' Clears every column's display format string and type, so values show their raw
                ' ToString form until formats are applied again.
                Case ToolbarCommands.RemoveColumnFormatting
                    Try
                        GridControl.SuspendLayout()
                        For Each c As GridColumn In ActiveView?.Columns
                            c.DisplayFormat.FormatString = ""
                            c.DisplayFormat.FormatType = FormatType.None
                        Next
                    Finally
                        GridControl.ResumeLayout()
                    End Try

                ' The update brackets batch the column changes into a single redraw and data
                ' refresh.
                Case ToolbarCommands.ShowAllColumns
                    Try
                        ActiveView.BeginUpdate()
                        ActiveView.BeginDataUpdate()
                        For Each c As GridColumn In ActiveView?.Columns
                            c.Visible = True
                        Next
                    Finally
                        ActiveView.EndDataUpdate()
                        ActiveView.EndUpdate()
                    End Try

                ' Hides a visible column when no row's DataRow holds a non-null, non-whitespace
                ' value in it; the scan of a column stops at the first filled cell, and rows that
                ' yield no DataRow, such as group rows, are skipped.
                Case ToolbarCommands.HideEmptyColumns
                    Try
                        ActiveView.BeginUpdate()
                        ActiveView.BeginDataUpdate()
                        For Each c As GridColumn In ActiveView?.Columns
                            If Not c.Visible Then Continue For

                            Dim bAllEmpty As Boolean = True
                            For rowHandle As Integer = 0 To ActiveView.RowCount - 1
                                Dim dr As DataRow = ActiveView.GetDataRow(rowHandle)
                                If dr Is Nothing Then Continue For
                                If Not dr.IsNull(c.FieldName) AndAlso Not String.IsNullOrWhiteSpace(dr(c.FieldName)?.ToString) Then
                                    bAllEmpty = False
                                    Exit For
                                End If
                            Next
                            If bAllEmpty Then c.Visible = False
                        Next
                    Finally
                        ActiveView.EndDataUpdate()
                        ActiveView.EndUpdate()
                    End Try
                Case ToolbarCommands.PivotGrid
                    ShowPivotGrid()
                Case ToolbarCommands.EditForm
                    ' Opens the popup edit form even in read-only mode by turning editing on
                    ' temporarily; the previous editable flag and editing mode are restored in
                    ' Finally.
                    Dim bIsEditable As Boolean = ActiveView.OptionsBehavior.Editable
                    Dim oEditMode As GridEditingMode = ActiveView.OptionsBehavior.EditingMode
                    Try
                        ActiveView.OptionsBehavior.Editable = True
                        ActiveView.OptionsBehavior.EditingMode = GridEditingMode.EditFormInplace
                        ActiveView.ShowPopupEditForm()
                    Finally
                        ActiveView.OptionsBehavior.Editable = bIsEditable
                        ActiveView.OptionsBehavior.EditingMode = oEditMode
                    End Try

                Case ToolbarCommands.GroupPanel
                    ActiveView.OptionsView.ShowGroupPanel = Not ActiveView.OptionsView.ShowGroupPanel
                Case ToolbarCommands.ExpandAllGroups
                    ActiveView.ExpandAllGroups()
                Case ToolbarCommands.CollapseAllGroups
                    ActiveView.CollapseAllGroups()
                Case ToolbarCommands.FilterEditor
                    ActiveView.ShowFilterEditor(Nothing)
                Case ToolbarCommands.ShowFindPanel
                    ActiveView.ShowFindPanel()
                Case ToolbarCommands.AutoFilterRow
                    ActiveView.OptionsView.ShowAutoFilterRow = Not ActiveView.OptionsView.ShowAutoFilterRow

                Case ToolbarCommands.ClearFilter
                    ActiveView.ClearColumnsFilter()
                ' Toggles the shared filter history window and focuses it when it becomes visible;
                ' the previous and next commands step through the history it holds.
                Case ToolbarCommands.FilterHistory
                    frmFilterHistory.Visible = Not frmFilterHistory.Visible
                    If frmFilterHistory.Visible Then frmFilterHistory.Focus()
                Case ToolbarCommands.FilterPrevious
                    frmFilterHistory.PreviousFilter()
                Case ToolbarCommands.FilterNext
                    frmFilterHistory.NextFilter()
                Case ToolbarCommands.Copy
                    CopySelectionToClipboard()
                Case ToolbarCommands.CopyWithHeaders
                    CopySelectionToClipboard(True, False)
                Case ToolbarCommands.CopyWithoutHeaders
                    CopySelectionToClipboard(False, False)
                Case ToolbarCommands.CopyFormattedWithHeaders
                    CopySelectionToClipboard(True, True)
                Case ToolbarCommands.CopyFormattedWithoutHeaders
                    CopySelectionToClipboard(False, True)
                ' Flips the find panel between Search and Filter; any behaviour other than Search
                ' is switched to Search first.
                Case ToolbarCommands.FindBehiveInSearchMode
                    If ActiveView.OptionsFind.Behavior <> FindPanelBehavior.Search Then
                        ActiveView.OptionsFind.Behavior = FindPanelBehavior.Search
                    Else
                        ActiveView.OptionsFind.Behavior = FindPanelBehavior.Filter
                    End If


                ' Switching to check-box row selection also turns MultiSelect on; turning it off
                ' returns to cell selection, not to the mode in use before.
                Case ToolbarCommands.CheckBoxSelection
                    If ActiveView.OptionsSelection.MultiSelectMode <> GridMultiSelectMode.CheckBoxRowSelect Then
                        ActiveView.OptionsSelection.MultiSelect = True
                        ActiveView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect
                    Else
                        ActiveView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
                    End If

                ' Toggles between cell and row selection; from any mode other than cell selection,
                ' including check boxes, it goes to cell selection.
                Case ToolbarCommands.CellSelection
                    If ActiveView.OptionsSelection.MultiSelectMode <> GridMultiSelectMode.CellSelect Then
                        ActiveView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
                    Else
                        ActiveView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
                    End If

                Case ToolbarCommands.SingleRowSelection
                    ActiveView.OptionsSelection.MultiSelect = Not ActiveView.OptionsSelection.MultiSelect
                Case ToolbarCommands.SelectAll
                    ' SelectAll works only with multi-select, so it is switched on first if the
                    ' view was in single-row mode.
                    If Not ActiveView.OptionsSelection.MultiSelect Then ActiveView.OptionsSelection.MultiSelect = True
                    ActiveView.SelectAll()
                Case ToolbarCommands.ClearSelection
                    ActiveView.ClearSelection()
                Case ToolbarCommands.PreviewSelection, ToolbarCommands.ShowPreview
                    ShowPreviewWindow()
                Case ToolbarCommands.AddToNotesSelectedRows
                    AddSelectedRowsToNotes()
                Case ToolbarCommands.AddToNotesSelectedText
                    AddSelectionToNotes()
                Case ToolbarCommands.ShowInNotepad
                    ShowInNotepad()
                Case ToolbarCommands.PrepareAIPrompt
                    PrepareAIPrompt()
                Case ToolbarCommands.Print
                    Print()
                Case ToolbarCommands.PrintPreview
                    PrintPreview()
                Case ToolbarCommands.SaveAs
                    SaveAs()
                Case ToolbarCommands.Share
                    OpenShareDialogBox()
                Case ToolbarCommands.SendMail
                    OpenSendMailDialogBox()
                ' Data is refreshed before ClearLayout rebuilds columns, so the new columns match
                ' the current source.
                Case ToolbarCommands.ClearLayout
                    ActiveView.RefreshData()
                    ClearLayout()
                Case ToolbarCommands.ColumnHeaders
                    ActiveView.OptionsView.ShowColumnHeaders = Not ActiveView.OptionsView.ShowColumnHeaders
                Case ToolbarCommands.Footer
                    ActiveView.OptionsView.ShowFooter = Not ActiveView.OptionsView.ShowFooter
                Case ToolbarCommands.GroupFooter
                    ' Group footers are either hidden or always visible; any mode other than
                    ' Hidden counts as shown and switches to Hidden.
                    ActiveView.OptionsView.GroupFooterShowMode = If(ActiveView.OptionsView.GroupFooterShowMode = GroupFooterShowMode.Hidden, GroupFooterShowMode.VisibleAlways, GroupFooterShowMode.Hidden)
                Case ToolbarCommands.TruncateLargeText
                    ' Both text toggles act on the repository item registered under
                    ' "textMultilineEdit"; when the grid has no such item the command does
                    ' nothing.
                    Dim editor As Misc.RepositoryItemMultiLineButtonEdit = ActiveView.GridControl.RepositoryItems("textMultilineEdit")
                    If editor IsNot Nothing Then editor.TruncateText = Not editor.TruncateText
                Case ToolbarCommands.HighlightCellText
                    Dim editor As Misc.RepositoryItemMultiLineButtonEdit = ActiveView.GridControl.RepositoryItems("textMultilineEdit")
                    If editor IsNot Nothing Then editor.HighlightCellText = Not editor.HighlightCellText
                Case ToolbarCommands.RowIndicator
                    ActiveView.OptionsView.ShowIndicator = Not ActiveView.OptionsView.ShowIndicator
                Case ToolbarCommands.GroupedColumns
                    ActiveView.OptionsView.ShowGroupedColumns = Not ActiveView.OptionsView.ShowGroupedColumns
                ' Flips odd and even row appearances on their own and copies the results into the
                ' print options, so printouts and exports match the screen.
                Case ToolbarCommands.OddEvenRow
                    ActiveView.OptionsView.EnableAppearanceOddRow = Not ActiveView.OptionsView.EnableAppearanceOddRow
                    ActiveView.OptionsView.EnableAppearanceEvenRow = Not ActiveView.OptionsView.EnableAppearanceEvenRow
                    ActiveView.OptionsPrint.EnableAppearanceOddRow = ActiveView.OptionsView.EnableAppearanceOddRow
                    ActiveView.OptionsPrint.EnableAppearanceEvenRow = ActiveView.OptionsView.EnableAppearanceEvenRow
                Case ToolbarCommands.HorizontalLines
                    ' DefaultBoolean.Default counts as lines shown, so the first toggle from the
                    ' default hides them.
                    If ActiveView.OptionsView.ShowHorizontalLines = DefaultBoolean.Default OrElse ActiveView.OptionsView.ShowHorizontalLines = DefaultBoolean.True Then
                        ActiveView.OptionsView.ShowHorizontalLines = DefaultBoolean.False
                    Else
                        ActiveView.OptionsView.ShowHorizontalLines = DefaultBoolean.True
                    End If
                Case ToolbarCommands.VerticalLines
                    If ActiveView.OptionsView.ShowVerticalLines = DefaultBoolean.Default OrElse ActiveView.OptionsView.ShowVerticalLines = DefaultBoolean.True Then
                        ActiveView.OptionsView.ShowVerticalLines = DefaultBoolean.False
                    Else
                        ActiveView.OptionsView.ShowVerticalLines = DefaultBoolean.True
                    End If
                Case ToolbarCommands.ScrollBarAnnotations
                    ShowScrollBarsAnnotations = Not ShowScrollBarsAnnotations
                Case ToolbarCommands.EditMode
                    [ReadOnly] = Not [ReadOnly]
                Case ToolbarCommands.CellMerge
                    ActiveView.OptionsView.AllowCellMerge = Not ActiveView.OptionsView.AllowCellMerge
                Case ToolbarCommands.ColumnAutoWidth
                    ActiveView.OptionsView.ColumnAutoWidth = Not ActiveView.OptionsView.ColumnAutoWidth
                Case ToolbarCommands.RowAutoHeight
                    ActiveView.OptionsView.RowAutoHeight = Not ActiveView.OptionsView.RowAutoHeight
                Case ToolbarCommands.ShowPreviewOnDoubleClick
                    _bShowPreviewWindowOnDobuleClick = Not _bShowPreviewWindowOnDobuleClick
                Case ToolbarCommands.ShowTextEditorAsModalForm
                    _bShowEditorModal = Not _bShowEditorModal
                Case ToolbarCommands.ToggleBookmarks
                    ToggleBookmarkSelection()
                Case ToolbarCommands.NextBookmark
                    ' Navigation moves through all custom scroll annotations, which include both
                    ' plain bookmarks and coloured marks.
                    If BookmarkRowColors IsNot Nothing AndAlso BookmarkRowColors.Count > 0 Then
                        ActiveView.MoveToNextScrollAnnotation(ScrollAnnotationKind.CustomScrollAnnotation)
                    End If
                Case ToolbarCommands.PreviousBookmark
                    If BookmarkRowColors IsNot Nothing AndAlso BookmarkRowColors.Count > 0 Then
                        ActiveView.MoveToPrevScrollAnnotation(ScrollAnnotationKind.CustomScrollAnnotation)
                    End If
                Case ToolbarCommands.ClearBookmarks
                    ClearBookmarks()
                ' Each mark command toggles one skin colour on the selected rows, or on the
                ' focused row when none are selected; a row holds at most one colour.
                Case ToolbarCommands.MarkError
                    ToggleSelectedRowsColor(SkinHelpers.Instance.ErrorColor)
                Case ToolbarCommands.MarkWarning
                    ToggleSelectedRowsColor(SkinHelpers.Instance.WarningColor)
                Case ToolbarCommands.MarkQuestion
                    ToggleSelectedRowsColor(SkinHelpers.Instance.QuestionColor)
                Case ToolbarCommands.MarkSuccess
                    ToggleSelectedRowsColor(SkinHelpers.Instance.SuccessColor)
                Case ToolbarCommands.DoubleClickCommand
                    ' Cancelling the input box returns Nothing and keeps the previous command;
                    ' confirming an empty string clears it, which restores the default
                    ' double-click behaviour.
                    Dim val As String = InputBox.Show("Run this command on mouse double click in data grid. You can pass these parametars: {CellValue}, {CellText}, {RowNumber} as well as the value/text of any cell in the row by using {ColumnName}/{ColumnName_Text} or {ColumnIndex}, {ColumnIndex_Text} where ColumnName is the displayed caption of the column and ColumnIndex is the index number of the column (starting with {1}. For instance, to do a Google Search on double click on the cell text you can use this command: http://www.google.com/search?q={CellText}", "Run this command on mouse double click on grid row/cell", DoubleClickCommandString)
                    If val IsNot Nothing Then
                        DoubleClickCommandString = val
                    End If
                Case ToolbarCommands.ClearFormattingRules
                    ActiveView.FormatConditions.Clear()
                    ActiveView.FormatRules.Clear()
                ' Reached only by a value without a case above; the exception is caught below and
                ' reported.
                Case Else
                    Throw New NotImplementedException("Grid command handler is not implemented: " & cmd.ToString)
            End Select
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a pivot window on the grid's current data source and warns when there is none.
    ''' </summary>
    Private Sub ShowPivotGrid()
        Dim ds As Object = GridControl.DataSource
        If ds Is Nothing Then
            GlobalProperties.MessageBoxes.ShowWarning("There is no data loaded", "")
            Return
        End If
        If m_PivotGrids Is Nothing Then m_PivotGrids = New List(Of frmPivotGrid)
        Dim frm As frmPivotGrid
        ' The most recently created window is reused unless there are none yet or Ctrl is held, in
        ' which case a new one is created as an MDI child of the form that hosts this control.
        If m_PivotGrids.Count = 0 OrElse System.Windows.Forms.Control.ModifierKeys = Keys.Control Then
            frm = New frmPivotGrid()
            frm.MdiParent = FindForm()?.MdiParent
            ' Closing by the user only hides the window, so it stays in the list for reuse. Hidden
            ' windows are disposed when this control is disposed.
            AddHandler frm.FormClosing, Sub(s As Object, e As FormClosingEventArgs)
                                            If e.CloseReason <> CloseReason.UserClosing Then Return
                                            DirectCast(s, Form).Visible = False
                                            e.Cancel = True
                                        End Sub
            ' Titles number the windows by creation order: with two existing windows, a Ctrl-click
            ' on a grid captioned "Sales" creates "Sales [Pivot Table 3]".
            frm.Text = String.Format("{0} [Pivot Table {1}]", Caption, m_PivotGrids.Count + 1)
            m_PivotGrids.Add(frm)
        Else
            frm = m_PivotGrids(m_PivotGrids.Count - 1)
        End If
        frm.LoadData(ds)
        GlobalProperties.AppForms.OpenForm(frm, False, True)
    End Sub

    ''' <summary>
    ''' Sends the active view to the application's preview pane while a busy indicator is shown over
    ''' this control.
    ''' </summary>
    Private Sub ShowPreviewWindow()
        WorkingIndicator.Current.LongOperationOnUI(
            Sub()
                GlobalProperties.AppForms?.SetPreviewContent(ActiveView)
            End Sub, Me)
    End Sub
    ''' <summary>
    ''' Turns the selection into one "Caption: value" line per cell, with a dashed line between
    ''' rows. Example: cells A=1 and B=2 in one row and A=3 in the next become "A: 1", "B: 2", a
    ''' dashed line, then "A: 3". Empty or whitespace text is not sent.
    ''' </summary>
    Public Sub AddSelectionToNotes()
        Dim rowsText As String = GetSelectedText(False, True)?.Replace(vbNewLine, vbNewLine & "-------------------------------" & vbNewLine).Replace(vbTab, vbNewLine)
        If String.IsNullOrWhiteSpace(rowsText) Then Return
        WorkingIndicator.Current.LongOperationOnUI(Sub() GlobalProperties.AppForms?.AddToNotes(rowsText), Me)
    End Sub
    Public Sub ShowInNotepad()
        Dim rowsText As String = GetSelectedText(False, True)?.Replace(vbNewLine, vbNewLine & "-------------------------------" & vbNewLine).Replace(vbTab, vbNewLine)
        If String.IsNullOrWhiteSpace(rowsText) Then Return
        WinHelpers.ExternalWinPrograms.ShowInNotepad(rowsText)
    End Sub
    Public Sub PrepareAIPrompt()
        Dim rowsText As String = GetSelectedText(False, True)?.Replace(vbNewLine, vbNewLine & "-------------------------------" & vbNewLine).Replace(vbTab, vbNewLine)
        If String.IsNullOrWhiteSpace(rowsText) Then Return
        WinHelpers.ExternalWinPrograms.PrepareAIPrompt(rowsText)
    End Sub
    ''' <summary>
    ''' Hands the whole active view to the notes window, which takes the row data itself instead of
    ''' a text rendering.
    ''' </summary>
    Public Sub AddSelectedRowsToNotes()
        WorkingIndicator.Current.LongOperationOnUI(
            Sub()
                GlobalProperties.AppForms?.AddToNotes(ActiveView)
            End Sub, Me)
    End Sub
    ''' <summary>
    ''' Resets the active view to the control's defaults: filters, grouping, sorting, selection,
    ''' document and format conditions are cleared. Layout is suspended throughout and resumed in
    ''' Finally even when a step throws.
    ''' </summary>
    Public Sub ClearLayout()
        Try
            GridControl.SuspendLayout()
            ActiveView.ResetAutoFilterConditions()
            ActiveView.ClearColumnErrors()
            ActiveView.ClearDocument()
            ActiveView.ClearGrouping()
            ActiveView.ClearSelection()
            ActiveView.ClearSorting()
            ActiveView.FormatConditions.Clear()
            ActiveView.ActiveFilterString = ""
            SetGridProperties(ActiveView)
            ' PopulateColumns recreates columns from the data source, so calculated columns and
            ' custom captions are dropped; the event passes True so listeners can discard a stored
            ' layout.
            ActiveView.PopulateColumns()
            AutoResizeAndFormatColumns()
            RaiseEvent GridLayoutChanged(Me, True)
        Finally
            GridControl.ResumeLayout()
        End Try
    End Sub
    ''' <summary>
    ''' Applies the control's standard options to one view: find panel in filter mode, classic
    ''' column filters, cell multi-selection, auto filter row, footers, print and layout storage
    ''' settings, and the embedded navigator. The BeginUpdate/EndUpdate pair batches all changes
    ''' into one redraw.
    ''' </summary>
    Private Sub SetGridProperties(ByVal gview As GridView)
        Try
            gview.BeginUpdate()

            gview.OptionsFind.AllowFindPanel = True
            gview.OptionsFind.AlwaysVisible = False
            gview.OptionsFind.ClearFindOnClose = True
            gview.OptionsFind.HighlightFindResults = True
            gview.OptionsFind.ShowCloseButton = True
            gview.OptionsFind.FindDelay = 700
            gview.OptionsFind.FindFilterColumns = "*"
            gview.OptionsFind.Behavior = FindPanelBehavior.Filter
            gview.OptionsFind.FindMode = FindMode.Always
            gview.OptionsFind.ShowClearButton = True
            gview.OptionsFind.ShowFindButton = True

            gview.OptionsFind.SearchInPreview = False
            gview.OptionsFind.ParserKind = DevExpress.Data.Filtering.FindPanelParserKind.Mixed
            gview.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Default

            gview.OptionsClipboard.ShowProgress = DevExpress.Export.ProgressMode.Automatic

            gview.OptionsFilter.AllowColumnMRUFilterList = True
            gview.OptionsFilter.AllowMRUFilterList = True
            gview.OptionsFilter.AllowFilterEditor = True
            gview.OptionsFilter.AllowMultiSelectInCheckedFilterPopup = True
            gview.OptionsFilter.ColumnFilterPopupMode = ColumnFilterPopupMode.Classic
            gview.OptionsFilter.DefaultFilterEditorView = FilterEditorViewMode.VisualAndText
            gview.OptionsFilter.ShowAllTableValuesInCheckedFilterPopup = True
            gview.OptionsFilter.ShowAllTableValuesInFilterPopup = True
            gview.OptionsFilter.UseNewCustomFilterDialog = True

            gview.OptionsSelection.MultiSelect = True
            gview.OptionsSelection.UseIndicatorForSelection = True
            gview.OptionsSelection.EnableAppearanceFocusedCell = False
            gview.OptionsSelection.EnableAppearanceFocusedRow = True
            gview.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
            gview.OptionsSelection.ShowCheckBoxSelectorInPrintExport = DefaultBoolean.False

            gview.OptionsView.ColumnAutoWidth = False
            gview.OptionsView.RowAutoHeight = True
            gview.OptionsView.HeaderFilterButtonShowMode = DevExpress.XtraEditors.Controls.FilterButtonShowMode.Button
            gview.OptionsView.EnableAppearanceEvenRow = True
            gview.OptionsView.EnableAppearanceOddRow = True
            gview.OptionsView.ShowAutoFilterRow = True
            gview.OptionsView.ShowIndicator = True
            gview.OptionsView.ShowFooter = True
            gview.OptionsView.ShowGroupPanel = False
            gview.OptionsView.WaitAnimationOptions = WaitAnimationOptions.Panel
            gview.OptionsView.GroupFooterShowMode = GroupFooterShowMode.Hidden
            gview.OptionsView.NewItemRowPosition = NewItemRowPosition.None
            gview.OptionsView.BestFitMode = GridBestFitMode.Fast
            ' Best-fit sizing looks at no more than 1001 rows, which bounds the time it takes on
            ' large results.
            gview.OptionsView.BestFitMaxRowCount = 1001

            gview.OptionsCustomization.AllowColumnMoving = True
            gview.OptionsCustomization.AllowColumnResizing = True
            gview.OptionsCustomization.AllowFilter = True
            gview.OptionsCustomization.AllowGroup = True
            gview.OptionsCustomization.AllowSort = True
            gview.OptionsCustomization.AllowQuickHideColumns = True
            gview.OptionsCustomization.AllowRowSizing = False

            gview.OptionsHint.ShowCellHints = True
            gview.OptionsHint.ShowColumnHeaderHints = True
            gview.OptionsHint.ShowFooterHints = True
            gview.OptionsBehavior.CacheValuesOnRowUpdating = CacheRowValuesMode.Disabled
            gview.OptionsBehavior.AllowAddRows = DefaultBoolean.False
            gview.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
            gview.OptionsBehavior.AllowFixedGroups = DefaultBoolean.False
            ' Views start read-only and non-editable here; RegisterView calls SetEditMode
            ' afterwards so the control's ReadOnly flag decides the final state.
            gview.OptionsBehavior.Editable = False
            gview.OptionsBehavior.ReadOnly = True
            gview.OptionsClipboard.CopyColumnHeaders = DefaultBoolean.False
            gview.OptionsClipboard.ClipboardMode = DevExpress.Export.ClipboardMode.PlainText
            gview.OptionsPrint.AllowCancelPrintExport = True
            gview.OptionsPrint.AutoWidth = True
            gview.OptionsPrint.EnableAppearanceEvenRow = False
            gview.OptionsPrint.EnableAppearanceOddRow = True
            gview.OptionsPrint.ExpandAllDetails = True
            gview.OptionsPrint.ExpandAllGroups = True
            gview.OptionsPrint.PrintDetails = True
            gview.OptionsPrint.PrintFixedColumnsOnEveryPage = True
            gview.OptionsPrint.PrintFooter = True
            gview.OptionsPrint.PrintGroupFooter = True
            gview.OptionsPrint.PrintHeader = True
            gview.OptionsPrint.PrintHorzLines = True
            gview.OptionsPrint.PrintPreview = True
            gview.OptionsPrint.PrintSelectedRowsOnly = False
            gview.OptionsPrint.PrintVertLines = True
            gview.OptionsPrint.ShowPrintExportProgress = Environment.UserInteractive
            gview.OptionsPrint.UsePrintStyles = True
            gview.OptionsPrint.PrintFilterInfo = False

            gview.OptionsScrollAnnotations.ShowCustomAnnotations = DefaultBoolean.True
            gview.OptionsScrollAnnotations.ShowErrors = DefaultBoolean.True
            gview.OptionsScrollAnnotations.ShowFocusedRow = DefaultBoolean.True
            gview.OptionsScrollAnnotations.ShowSelectedRows = DefaultBoolean.True

            gview.AppearancePrint.HeaderPanel.TextOptions.VAlignment = VertAlignment.Top
            gview.AppearancePrint.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            gview.AppearancePrint.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            gview.AppearancePrint.OddRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            gview.OptionsDetail.AllowZoomDetail = True
            gview.OptionsDetail.AutoZoomDetail = False
            gview.OptionsDetail.DetailMode = DetailMode.Classic
            gview.OptionsDetail.EnableDetailToolTip = True
            gview.OptionsDetail.EnableMasterViewMode = True
            gview.OptionsDetail.ShowDetailTabs = True
            gview.OptionsDetail.ShowEmbeddedDetailIndent = DefaultBoolean.True
            gview.OptionsDetail.SmartDetailExpand = True
            gview.OptionsDetail.SmartDetailHeight = True
            gview.Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Top
            gview.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            gview.OptionsPrint.AutoWidth = True


            gview.OptionsMenu.ShowConditionalFormattingItem = True
            gview.OptionsMenu.ShowGroupSummaryEditorItem = True

            gview.OptionsLayout.StoreAppearance = True
            gview.OptionsLayout.StoreFormatRules = True
            gview.OptionsLayout.StoreAllOptions = True
            gview.OptionsLayout.Columns.StoreAppearance = True
            gview.OptionsLayout.Columns.StoreAllOptions = True
            gview.OptionsLayout.Columns.AddNewColumns = True
            gview.OptionsLayout.Columns.RemoveOldColumns = False

            ' The embedded navigator shows paging buttons and a "{0} of {1}" position text, with
            ' its edit buttons hidden; SetEditMode later swaps the paging buttons for cancel and
            ' remove while editing.
            With gview.GridControl
                .UseEmbeddedNavigator = True
                With .EmbeddedNavigator
                    .TextLocation = NavigatorButtonsTextLocation.[End]
                    .TextStringFormat = "{0} of {1}"

                    .Buttons.Edit.Visible = False

                    .Buttons.First.Visible = True
                    .Buttons.Last.Visible = True
                    .Buttons.NextPage.Visible = True
                    .Buttons.PrevPage.Visible = True

                    .Buttons.EndEdit.Visible = False
                    .Buttons.Append.Visible = False
                    .Buttons.Remove.Visible = False
                    .Buttons.CancelEdit.Visible = False
                End With
            End With

        Finally
            gview.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Switches one view between editing and read-only. Editing adds a new-item row at the bottom,
    ''' allows adding and deleting rows and shows the cancel and remove navigator buttons in place
    ''' of the paging buttons; read-only mode reverses each of these.
    ''' </summary>
    Private Sub SetEditMode(ByVal gview As GridView, ByVal bEdit As Boolean)
        Try
            gview.BeginUpdate()

            gview.OptionsBehavior.Editable = bEdit
            gview.OptionsBehavior.ReadOnly = Not bEdit
            If bEdit Then
                gview.OptionsBehavior.AllowAddRows = DefaultBoolean.True
                gview.OptionsBehavior.AllowDeleteRows = DefaultBoolean.True
                gview.OptionsBehavior.EditingMode = GridEditingMode.Inplace
                gview.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
                gview.OptionsView.ShowButtonMode = ShowButtonModeEnum.ShowOnlyInEditor


                With gview.GridControl.EmbeddedNavigator
                    .Buttons.CancelEdit.Visible = True
                    .Buttons.Remove.Visible = True

                    .Buttons.NextPage.Visible = False
                    .Buttons.PrevPage.Visible = False
                End With


            Else
                gview.OptionsBehavior.AllowAddRows = DefaultBoolean.False
                gview.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
                gview.OptionsBehavior.EditingMode = GridEditingMode.Default
                gview.OptionsView.NewItemRowPosition = NewItemRowPosition.None
                gview.OptionsView.ShowButtonMode = ShowButtonModeEnum.Default


                With gview.GridControl.EmbeddedNavigator
                    .Buttons.CancelEdit.Visible = False
                    .Buttons.Remove.Visible = False

                    .Buttons.NextPage.Visible = True
                    .Buttons.PrevPage.Visible = True
                End With

            End If
        Finally
            gview.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Exports the active view as UTF-8 text: a file ending in .csv, in any letter case, gets
    ''' commas, and any other name gets tabs. Values containing the separator are quoted; cancelling
    ''' the save dialog returns Nothing and exits.
    ''' </summary>
    Private Sub ExportToTextFile(ByVal fname As String)
        Dim file As String = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowSaveFile(fname,
                                                                            "Tab Separated Values files (*.tsv)|*.tsv|Comma Separated Values files (*.csv)|*.csv",
                                                                            Nothing, 0)
        If file Is Nothing Then Return
        If GlobalProperties.AppForms IsNot Nothing Then GlobalProperties.AppForms.StatusBarText = "Saving file..."

        Dim bComma As Boolean = False
        If file.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then bComma = True

        Dim comma = New TextExportOptions(",", Encoding.UTF8, TextExportMode.Value)
        Dim tab = New TextExportOptions(ControlChars.Tab, Encoding.UTF8, TextExportMode.Value)
        comma.QuoteStringsWithSeparators = True
        tab.QuoteStringsWithSeparators = True
        If bComma Then
            ActiveView.ExportToText(file, comma)
        Else
            ActiveView.ExportToText(file, tab)
        End If
        HelpersUI.ReportFileSaved(file)
    End Sub

    ''' <summary>
    ''' A bound column or Nothing starts a new calculated column; an unbound column opens its
    ''' expression editor. A new column raises GridLayoutChanged only when it was actually added.
    ''' </summary>
    Public Sub EditCalculatedColumn(column As GridColumn)
        If column Is Nothing OrElse column.UnboundType = UnboundColumnType.Bound Then
            Dim columnName As String = ""
            Dim iIndex As Integer = 1
            ' Proposes the first free default name: if "Calculated 1" and "Calculated 2" exist,
            ' the suggestion is "Calculated 3".
            Do
                columnName = "Calculated " & iIndex
                iIndex += 1
            Loop While ActiveView.Columns(columnName) IsNot Nothing
            Do
                columnName = InputBox.Show("Please enter the column name", "New calculated column", columnName)
                ' An empty answer ends the method; a cancelled box also ends it, since VB treats
                ' Nothing as equal to "". A name that is already taken shows an error and asks
                ' again.
                If columnName = "" Then Return
                If ActiveView.Columns(columnName) IsNot Nothing Then
                    GlobalProperties.MessageBoxes.ShowError("Column with name '" & columnName & "' already exists. Please choose a different column name", "")
                    Continue Do
                End If
            Loop While ActiveView.Columns(columnName) IsNot Nothing

            column = ActiveView.AddUnboundColumn(columnName, columnName)
            If column Is Nothing Then Return

            XtraGridHelpers.HelperFunctions.FormatColumn(column)
        Else
            ActiveView.ShowUnboundExpressionEditor(column)
        End If
        RaiseEvent GridLayoutChanged(Me, False)
    End Sub

    ''' <summary>
    ''' Opens the conditions editor on the focused column of the focused view as a dialog, then
    ''' raises GridLayoutChanged so the new rules can be saved with the layout.
    ''' </summary>
    Public Sub ConditionalFormating()
        Dim frm As New frmConditionsEditor(CType(GridControl.FocusedView, GridView).FocusedColumn, Me.ParentForm)
        frm.StartPosition = FormStartPosition.CenterScreen
        FindForm()?.Refresh()
        HelpersUI.ShowDialog(frm)
        RaiseEvent GridLayoutChanged(Me, False)
    End Sub

    Public Sub AutoResizeAndFormatColumns()
        AutoResizeAndFormatColumns(ActiveView)
    End Sub


    Public Sub Print()
        ActiveView.PrintDialog()
    End Sub

    Public Sub PrintPreview()
        ActiveView.ShowRibbonPrintPreview()
    End Sub

    ''' <summary>
    ''' Applies the shared column formatting helper before best-fitting widths, so widths are
    ''' measured on the formatted text.
    ''' </summary>
    Private Sub AutoResizeAndFormatColumns(ByVal gview As GridView)
        XtraGridHelpers.HelperFunctions.FormatColumns(gview, False)
        gview.BestFitColumns(True)
    End Sub
    Public Sub RefreshDataSource()
        GridControl.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Copies the selection with optional header and format overrides. Nothing means keep the
    ''' view's current setting; the original clipboard options are restored in Finally, so the
    ''' toolbar toggles are not changed by a one-off copy. Nothing is copied once the trial has
    ''' expired.
    ''' </summary>
    Public Sub CopySelectionToClipboard(Optional ByVal bIncludeHeaders As Boolean? = Nothing, Optional bIncludeFormating As Boolean? = Nothing)
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return
        Dim bCopyHeaders As DefaultBoolean = ActiveView.OptionsClipboard.CopyColumnHeaders
        Dim bCopyFormat As DevExpress.Export.ClipboardMode = ActiveView.OptionsClipboard.ClipboardMode
        Try
            If bIncludeHeaders IsNot Nothing AndAlso bIncludeHeaders Then
                ActiveView.OptionsClipboard.CopyColumnHeaders = DefaultBoolean.True
            ElseIf bIncludeHeaders IsNot Nothing AndAlso Not bIncludeHeaders Then
                ActiveView.OptionsClipboard.CopyColumnHeaders = DefaultBoolean.False
            End If
            If bIncludeFormating IsNot Nothing AndAlso bIncludeFormating Then
                ActiveView.OptionsClipboard.ClipboardMode = DevExpress.Export.ClipboardMode.Formatted
            ElseIf bIncludeFormating IsNot Nothing AndAlso Not bIncludeFormating Then
                ActiveView.OptionsClipboard.ClipboardMode = DevExpress.Export.ClipboardMode.PlainText
            End If
            ' CopyFormatted reads back the mode just set above, so this line leaves the chosen
            ' mode as it is.
            ActiveView.OptionsClipboard.ClipboardMode = If(CopyFormatted, DevExpress.Export.ClipboardMode.Formatted, DevExpress.Export.ClipboardMode.PlainText)
            ActiveView.CopyToClipboard()
        Finally
            ActiveView.OptionsClipboard.CopyColumnHeaders = bCopyHeaders
            ActiveView.OptionsClipboard.ClipboardMode = bCopyFormat
        End Try
    End Sub

    ''' <summary>
    ''' Builds tab-separated text from the selection. Cells found by GetSelectedCells are grouped
    ''' into lines by row handle, and bHeaders prefixes each cell with its caption or field name.
    ''' Example: Name="Ann" and Age=30 in one row and Name="Bob" in the next give "Name: Ann", a
    ''' tab, "Age: 30", a line break, then "Name: Bob".
    ''' </summary>
    Public Function GetSelectedText(bValues As Boolean, bHeaders As Boolean) As String
        Dim cells() As GridCell = ActiveView.GetSelectedCells()
        If cells IsNot Nothing AndAlso cells.Length <> 0 Then
            Dim sb As New System.Text.StringBuilder
            Dim prevRowHandle As Integer = -1
            Dim bFirstLine As Boolean = True
            Dim bFirstColumn As Boolean = True
            For Each cell As GridCell In cells
                Dim cellValue As String
                If bValues Then
                    cellValue = ActiveView.GetRowCellValue(cell.RowHandle, cell.Column)?.ToString
                Else
                    ' Columns using the multi-line editor give their raw value even in text mode,
                    ' so long text is not cut to its truncated display form.
                    If TypeOf cell.Column.ColumnEdit Is Misc.RepositoryItemMultiLineButtonEdit Then
                        cellValue = ActiveView.GetRowCellValue(cell.RowHandle, cell.Column)?.ToString
                    Else
                        cellValue = ActiveView.GetRowCellDisplayText(cell.RowHandle, cell.Column)?.ToString
                    End If
                End If
                ' A new line starts whenever the row handle changes, which assumes the selected
                ' cells come grouped by row.
                If prevRowHandle <> cell.RowHandle Then
                    If Not bFirstLine Then sb.AppendLine()
                    bFirstLine = False
                    bFirstColumn = True
                End If
                If Not bFirstColumn Then sb.Append(ControlChars.Tab)
                If bHeaders Then
                    sb.Append(If(String.IsNullOrEmpty(cell.Column.Caption), cell.Column.FieldName, cell.Column.Caption))
                    sb.Append(": ")
                End If
                sb.Append(If(cellValue, ""))

                bFirstColumn = False
                prevRowHandle = cell.RowHandle
            Next
            Return sb.ToString()
        Else
            ' Without selected cells the selected rows are used, each rendered over every column
            ' of the view, hidden ones included, and ended with a line break; with no selection at
            ' all the result is Nothing.
            Dim rows() As Integer = ActiveView.GetSelectedRows()
            If rows Is Nothing OrElse rows.Length = 0 Then Return Nothing
            Dim sb As New System.Text.StringBuilder
            Dim bFirstLine As Boolean = True
            Dim bFirstColumn As Boolean = True

            For Each irow As Integer In rows
                For Each c In ActiveView.Columns
                    Dim val As String = Nothing
                    If bValues Then
                        val = ActiveView.GetRowCellValue(irow, c)?.ToString
                    Else
                        If TypeOf c.ColumnEdit Is Misc.RepositoryItemMultiLineButtonEdit Then
                            val = ActiveView.GetRowCellValue(irow, c)?.ToString
                        Else
                            val = ActiveView.GetRowCellDisplayText(irow, c)?.ToString
                        End If
                    End If
                    If Not bFirstColumn Then sb.Append(ControlChars.Tab)
                    sb.Append(If(val, ""))
                    bFirstColumn = False
                Next
                sb.AppendLine()
                bFirstColumn = True
            Next
            Return sb.ToString()
        End If
    End Function

    ''' <summary>
    ''' Copies raw values (for example 1500) instead of display text; the companion method below
    ''' copies the formatted text (for example 1,500.00). Both do nothing once the trial has
    ''' expired.
    ''' </summary>
    Public Sub CopySelectedValuesToClipboard()
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return
        Dim txt As String = GetSelectedText(True, False)
        AlreLor.WinForms.WinHelpers.ClipboardThreadSafe.SetText(txt)
    End Sub

    Public Sub CopySelectedTextToClipboard()
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return
        Dim txt As String = GetSelectedText(False, False)
        AlreLor.WinForms.WinHelpers.ClipboardThreadSafe.SetText(txt)
    End Sub
    ''' <summary>
    ''' Opens the selected text in an editor that follows the control's ReadOnly flag and modal
    ''' setting; any non-empty returned text only triggers a warning, because edits are never
    ''' written back to the grid.
    ''' </summary>
    Public Sub ShowSelectionTextInEditor()
        Dim txt As String = GetSelectedText(False, False)
        Dim val As String = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowMultiLineTextEditor(txt, [ReadOnly], _bShowEditorModal)
        If Not String.IsNullOrEmpty(val) Then
            GlobalProperties.MessageBoxes.ShowWarning("The cell value won't be changed although you clicked OK. The data set is not editable.", "")
        End If
    End Sub

    ''' <summary>
    ''' Resolves the host control three parent levels up and returns Nothing when the chain is
    ''' shorter or ends in another type.
    ''' </summary>
    Protected ReadOnly Property ParentDataSetGridView() As ucDatasetGridView
        Get
            Return TryCast(Parent?.Parent?.Parent, ucDatasetGridView)
        End Get
    End Property
    Private m_SavedFileName As String = Nothing
    ''' <summary>
    ''' Picks the proposed file name in this order: the argument, the last file saved through Save,
    ''' then the view caption, passing the characters from Path.GetInvalidFileNameChars to
    ''' ReplaceAll with a space.
    ''' </summary>
    Public Sub SaveAs(Optional DefaultFileName As String = Nothing)
        If DefaultFileName Is Nothing Then
            If m_SavedFileName IsNot Nothing Then
                DefaultFileName = m_SavedFileName
            Else
                DefaultFileName = Caption.ReplaceAll(System.IO.Path.GetInvalidFileNameChars, " ")
            End If
        Else
            DefaultFileName = DefaultFileName.ReplaceAll(Path.GetInvalidFileNameChars, " ")
        End If

        Dim file As String = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowSaveFile(DefaultFileName,
                                                                                           AlreLor.WinForms.Services.WinCommonDialogsService.CreateDialogFilter(
                                                                                                                "Excel files (*.xlsx)|*.xlsx",
                                                                                                                "Excel 2003 files (*.xls)|*.xls",
                                                                                                                "Tab Separated File (*.tsv)|*.tsv",
                                                                                                                 "Comma Separated File (*.csv)|*.csv",
                                                                                                                 "Portable Document Format (*.pdf)|*.pdf",
                                                                                                                 "Word file (*.docx)|*.docx",
                                                                                                                 "HTML file (*.html)|*.html",
                                                                                                                  "Web Archive, single file (*.mht)|*.mht",
                                                                                                                  "Rich Text Format (*.rtf)|*.rtf",
                                                                                                                  "Text File (*.txt)|*.txt",
                                                                                                                 "All files (*.*)|*.*"),
                                                                                           Nothing, 0)
        If file Is Nothing Then Return
        Save(file)
    End Sub
    ''' <summary>
    ''' Chooses the exporter from the file name's ending, compared in lower case. PDF is exported
    ''' without the computed printing options, and any unmatched ending, including .tsv and .txt,
    ''' goes through the text export.
    ''' </summary>
    Public Sub Save(ByVal fname As String, Optional bReportFileSaved As Boolean = True)
        If GlobalProperties.AppForms IsNot Nothing Then GlobalProperties.AppForms.StatusBarText = "Saving results file " & fname
        Dim printOptions = PrintingHelpers.GetPrintingOptions(fname)

        With GridControl
            If fname.ToLower.EndsWith(".xlsx") Then
                .ExportToXlsx(fname, printOptions)
            ElseIf fname.ToLower.EndsWith(".xls") Then
                .ExportToXls(fname, printOptions)
            ElseIf fname.ToLower.EndsWith(".rtf") Then
                .ExportToRtf(fname, printOptions)
            ElseIf fname.ToLower.EndsWith(".pdf") Then
                .ExportToPdf(fname)
            ElseIf fname.ToLower.EndsWith(".csv") Then
                .ExportToCsv(fname, printOptions)
            ElseIf fname.ToLower.EndsWith(".docx") Then
                .ExportToDocx(fname, printOptions)
            ElseIf fname.ToLower.EndsWith(".html") Then
                .ExportToHtml(fname, printOptions)
            ElseIf fname.ToLower.EndsWith(".mht") Then
                .ExportToMht(fname, printOptions)
            Else
                .ExportToText(fname, printOptions)
            End If
        End With
        ' The path is remembered so the next SaveAs without an argument proposes the same file.
        m_SavedFileName = fname
        If bReportFileSaved Then HelpersUI.ReportFileSaved(fname)
    End Sub

    ''' <summary>
    ''' Prepares one temporary export target per supported format, named after the trimmed caption,
    ''' and hands them to the sharing wizard, which calls Save for the formats it needs.
    ''' </summary>
    Private Sub OpenShareDialogBox()
        Dim fname As String = Caption.Trim.ReplaceAll(Path.GetInvalidFileNameChars, " ")
        Dim files As New List(Of frmFileSharingWizard.FileExportDelegate)
        Try
            Dim baseFileName As String = Path.Combine(Path.GetTempPath(), fname)
            For Each fxt As String In SupportedExportFormatsOfDataGrid
                files.Add(New frmFileSharingWizard.FileExportDelegate() With {.FilePath = baseFileName & "." & fxt, .ExportDelegate = Sub(f As String) Save(f, True)})
            Next
            CommonUiDialogs.ShowFileSharingWizard(files, False)

        Finally
            ' After the wizard returns or throws, every temporary file that was created is
            ' deleted.
            For Each f In files
                If File.Exists(f.FilePath) Then
                    File.Delete(f.FilePath)
                End If
            Next
        End Try

    End Sub

    ''' <summary>
    ''' Exports the view to a temporary .xlsx named after the caption, passes it to the mail client,
    ''' and deletes the file in Finally.
    ''' </summary>
    Private Sub OpenSendMailDialogBox()
        Dim fname As String = Caption.Trim.ReplaceAll(Path.GetInvalidFileNameChars, " ") & ".xlsx"
        Try
            fname = Path.Combine(Path.GetTempPath(), fname)
            Save(fname)
            CommonUiDialogs.ShowEmailClient(fname, True)
        Finally
            If File.Exists(fname) Then
                File.Delete(fname)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Order matters: SetGridProperties resets views to read-only, so SetEditMode must follow to
    ''' apply the ReadOnly flag; handlers and column sizing come last, once options are in place.
    ''' </summary>
    Protected Sub RegisterView(ByVal gv As GridView)
        SetGridProperties(gv)
        SetEditMode(gv, Not m_ReadOnly)
        RegisterViewEventHandlers(gv)
        AutoResizeAndFormatColumns(gv)
    End Sub

    ''' <summary>
    ''' Resets every column caption to its field name, including hidden columns.
    ''' </summary>
    Public Sub SetColumnFieldsCaptions(view As GridView)
        For i As Integer = 0 To view.Columns.Count - 1
            view.Columns(i).Caption = view.Columns(i).FieldName
        Next
    End Sub

    Private m_PreviosView As DevExpress.XtraGrid.Views.Base.BaseView = Nothing

    ''' <summary>
    ''' Stored in each custom column-menu item's Tag so OnMenuClick knows which column and action
    ''' the click belongs to.
    ''' </summary>
    Private Class MenuInfo
        Public cmd As MenuCommands
        Public Column As GridColumn
        Public Sub New(ByVal column As GridColumn, ByVal style As MenuCommands)
            Me.Column = column
            Me.cmd = style
        End Sub
        Public Enum MenuCommands
            ColumnFixedNone = 1
            ColumnFixedLeft = 2
            ColumnFixedRight = 3
            GridShowFooter = 4
            GridShowGroupFooter = 5
            SelectColumn = 6
            MergeCells = 7
            ColumnProperties = 8
            GridProperties = 9
            FormatCells = 10
            CalculatedField = 11
            SaveAs = 12
        End Enum
    End Class

    ''' <summary>
    ''' The check mark shows the column's current fixed position, so in the custom menu only the
    ''' item matching that position appears checked.
    ''' </summary>
    Private Function CreateMenuCheckItem(ByVal caption As String, ByVal column As GridColumn, ByVal cmd As MenuInfo.MenuCommands, ByVal image As Image) As DXMenuCheckItem
        Dim itemChecked As Boolean = False
        Select Case cmd
            Case MenuInfo.MenuCommands.ColumnFixedNone
                itemChecked = column.Fixed = FixedStyle.None
            Case MenuInfo.MenuCommands.ColumnFixedLeft
                itemChecked = column.Fixed = FixedStyle.Left
            Case MenuInfo.MenuCommands.ColumnFixedRight
                itemChecked = column.Fixed = FixedStyle.Right
        End Select

        Dim item As DXMenuCheckItem = New DXMenuCheckItem(caption, itemChecked, image, New EventHandler(AddressOf OnMenuClick))
        item.Tag = New MenuInfo(column, cmd)
        Return item
    End Function

    Private Function CreateMenuItem(ByVal caption As String, ByVal column As GridColumn, ByVal cmd As MenuInfo.MenuCommands, ByVal image As Image) As DXMenuItem
        Dim item As DXMenuItem = New DXMenuItem(caption, New EventHandler(AddressOf OnMenuClick), image)
        item.Tag = New MenuInfo(column, cmd)
        Return item
    End Function

    ''' <summary>
    ''' Runs custom column-menu items; items whose Tag is not a MenuInfo are ignored, and errors go
    ''' to the application exception handler.
    ''' </summary>
    Private Sub OnMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim item As DXMenuItem = TryCast(sender, DXMenuItem)
            Dim info As MenuInfo = TryCast(item.Tag, MenuInfo)
            If info Is Nothing Then
                Return
            End If

            Select Case info.cmd
                Case MenuInfo.MenuCommands.ColumnFixedNone
                    info.Column.Fixed = FixedStyle.None
                Case MenuInfo.MenuCommands.ColumnFixedLeft
                    info.Column.Fixed = FixedStyle.Left
                Case MenuInfo.MenuCommands.ColumnFixedRight
                    info.Column.Fixed = FixedStyle.Right
                Case MenuInfo.MenuCommands.SelectColumn
                    ' Selects every row's cell in the clicked column, from row handle 0 to the
                    ' last row of the column's own view.
                    ActiveView.SelectCells(0, info.Column, info.Column.View.RowCount - 1, info.Column)
                Case MenuInfo.MenuCommands.GridShowFooter
                    ActiveView.OptionsView.ShowFooter = Not ActiveView.OptionsView.ShowFooter
                Case MenuInfo.MenuCommands.GridShowGroupFooter
                    ActiveView.OptionsView.GroupFooterShowMode = If(ActiveView.OptionsView.GroupFooterShowMode <> GroupFooterShowMode.VisibleAlways, GroupFooterShowMode.VisibleAlways, GroupFooterShowMode.Hidden)
                Case MenuInfo.MenuCommands.MergeCells
                    ActiveView.OptionsView.AllowCellMerge = Not ActiveView.OptionsView.AllowCellMerge
                Case MenuInfo.MenuCommands.ColumnProperties
                    If GlobalProperties.AppForms IsNot Nothing Then GlobalProperties.AppForms.PropertiesObject = info.Column
                Case MenuInfo.MenuCommands.GridProperties
                    If GlobalProperties.AppForms IsNot Nothing Then GlobalProperties.AppForms.PropertiesObject = ActiveView
                Case MenuInfo.MenuCommands.FormatCells
                    ' The format dialog returns a pair of format string and culture name, or
                    ' Nothing when cancelled; only the format string is applied to the column.
                    Dim formatString As String = info.Column.DisplayFormat.FormatString
                    Dim ts = CommonDevExpressUiDialogs.GetFormatString(formatString, Me)
                    If ts IsNot Nothing Then
                        Dim cultureName As String = ts.Item2
                        formatString = ts.Item1
                        info.Column.DisplayFormat.FormatString = formatString
                    End If

                Case MenuInfo.MenuCommands.SaveAs
                    SaveAs()
                ' Bound columns start a new calculated column instead of editing themselves;
                ' unbound ones open their expression editor.
                Case MenuInfo.MenuCommands.CalculatedField
                    If info.Column.UnboundType <> UnboundColumnType.Bound Then
                        EditCalculatedColumn(info.Column)
                    Else
                        EditCalculatedColumn(Nothing)
                    End If
            End Select
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Cell-menu commands. The attributes supply image, caption, tooltip and grouping when
    ''' ContextMenuHelpers builds the menu from this enum, and clicked items are mapped back to
    ''' these members by name in ExecuteCellContextMenuCommand.
    ''' </summary>
    Private Enum CellContextMenuCommands
        <MenuItemAttribute(ImageKey:="Edit", ToolTip:="Open a text editor with the selected text for easier review and quick edits (changes are not saved to the result set).")>
        ShowSelectedText
        <MenuItemAttribute(ImageKey:="Copy", BeginGroup:=True, ToolTip:="Copy the selected cells with text formatting (for example, 1,500.00).")>
        CopySelectedText
        <MenuItemAttribute(ImageKey:="Copy", ToolTip:="Copy the selected cells without text formatting (for example, 1500).")>
        CopySelectedValues
        <MenuItemAttribute(ImageKey:="Preview", Caption:="Preview selected rows", BeginGroup:=True)>
        PreviewSelection
        <MenuItemAttribute(ImageKey:="SelectTableColumn")>
        SelectEntireColumn
        ''' <summary>
        ''' Starts a separate "Focused Cell" section for the commands that act on the clicked cell's
        ''' value rather than the whole selection.
        ''' </summary>
        <MenuPageAttribute("Focused Cell")>
        <MenuItemAttribute(ImageKey:="Copy", ToolTip:="Copy the text of the focused cell regardless of the rest of the selection.")>
        CopyFocusedCell
        <MenuItemAttribute(ImageKey:="SelectTableRow", BeginGroup:=True)>
        SelectRowsWithThisCellValue
        <MenuItemAttribute(ImageKey:="Filter", BeginGroup:=True)>
        FilterRowsByThisCellValue
        <MenuItemAttribute(ImageKey:="ClearFilter")>
        ClearFilterForThisColumn
        <MenuItemAttribute(ImageKey:="Bookmark", BeginGroup:=True)>
        ToggleBookmarksForThisCellValue
        <MenuItemAttribute(ImageKey:="error", BeginGroup:=True)>
        MarkErrorsForThisCellValue
        <MenuItemAttribute(ImageKey:="warning")>
        MarkWarningForThisCellValue
        <MenuItemAttribute(ImageKey:="question")>
        MarkQuestionForThisCellValue
        <MenuItemAttribute(ImageKey:="success")>
        MarkSuccessForThisCellValue
        <MenuItemAttribute(ImageKey:="ClearBookmarks", BeginGroup:=True)>
        ClearBookmarksForThisCellValue
    End Enum

    ''' <summary>
    ''' Builds the right-click menu for a cell: cell commands first, then every toolbar command,
    ''' then a "More for selected text" submenu. The column, value and text are copied into locals
    ''' that the click handler captures.
    ''' </summary>
    Private Async Function CreateCellContextMenu(Column As GridColumn, cellValue As Object, cellText As String) As Task(Of DevExpress.Utils.Menu.DXPopupMenu)
        Dim cellText_Local As String = cellText
        Dim cellValue_Local As Object = cellValue
        Dim col_local As GridColumn = Column
        Dim menu1 As New DevExpress.Utils.Menu.DXPopupMenu(Me)


        ' Clicks are tried as cell commands first; otherwise the item's Tag, or its caption when
        ' the Tag is empty, must name a ToolbarCommands member, and its last dot-separated part is
        ' parsed and executed.
        AddHandler menu1.ItemClick, Sub(sender As Object, i As DevExpress.Utils.Menu.DXMenuItemEventArgs)
                                        If ExecuteCellContextMenuCommand(col_local, cellValue_Local, cellText_Local, sender, i) Then Return
                                        Dim cmd As String = If(String.IsNullOrEmpty(i.Item.Tag?.ToString), i.Item.Caption, i.Item.Tag.ToString)
                                        If cmd.StartsWith(GetType(ToolbarCommands).FullName) Then
                                            cmd = cmd.Substring(cmd.LastIndexOf("."c) + 1)
                                            ExecuteCommand(DirectCast([Enum].Parse(GetType(ToolbarCommands), cmd), ToolbarCommands))
                                        End If
                                    End Sub
        Try
            ContextMenuHelpers.ImportMenuItemsFromEnum(menu1, GetType(CellContextMenuCommands), True)
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then
                GlobalProperties.ExceptionHandler.HandleDebugException(ex)
            End If
        End Try

        ContextMenuHelpers.ImportMenuItemsFromEnum(menu1, GetType(ToolbarCommands), True)
        UpdateMenuStates(menu1)
        ' The first item does not start a group, so the menu does not open with a separator line.
        menu1.Items(0).BeginGroup = False

        Dim subMenu As New DevExpress.Utils.Menu.DXPopupMenu(Me)
        subMenu.BeginGroup = True
        subMenu.Caption = "More for selected text"
        Try
            ' The submenu works on the selected display text, or on the clicked cell's value when
            ' the selection yields no text; it is added only if it has items.
            Dim selectedtext As String = GetSelectedText(False, False)
            If String.IsNullOrWhiteSpace(selectedtext) Then selectedtext = cellValue_Local?.ToString
            ContextMenuHelpers.ImportMenuItemsForSomeTextString(subMenu, selectedtext)
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then
                GlobalProperties.ExceptionHandler.HandleDebugException(ex)
            End If
        End Try
        If subMenu.Items.Count > 0 Then menu1.Items.Add(subMenu)
        UpdateMenuStates(menu1)

        Return menu1
    End Function

    ''' <summary>
    ''' Returns False when the clicked item is not a cell command, which tells the caller to try
    ''' toolbar commands; item tags must begin with the enum's full type name and end with the
    ''' member name after the last dot.
    ''' </summary>
    Private Function ExecuteCellContextMenuCommand(Column As GridColumn, cellValue As Object, cellText As String, sender As Object, i As DXMenuItemEventArgs) As Boolean
        Try
            If i.Item.Tag Is Nothing Then Return False
            If Not i.Item.Tag.ToString.StartsWith(GetType(CellContextMenuCommands).FullName) Then Return False
            Dim cmd As String = i.Item.Tag.ToString.Substring(i.Item.Tag.ToString.LastIndexOf("."c) + 1)
            Select Case DirectCast([Enum].Parse(GetType(CellContextMenuCommands), cmd), CellContextMenuCommands)
                Case CellContextMenuCommands.ShowSelectedText
                    ShowSelectionTextInEditor()
                Case CellContextMenuCommands.CopySelectedText
                    CopySelectedTextToClipboard()
                Case CellContextMenuCommands.CopyFocusedCell
                    ' Copying the focused cell is blocked once the trial has expired; True is
                    ' still returned so the click counts as handled.
                    If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return True
                    WinHelpers.ClipboardThreadSafe.SetText(cellText)
                Case CellContextMenuCommands.CopySelectedValues
                    CopySelectedValuesToClipboard()
                Case CellContextMenuCommands.PreviewSelection
                    ExecuteCommand(ToolbarCommands.PreviewSelection)


                Case CellContextMenuCommands.SelectEntireColumn
                    ActiveView.SelectCells(0, Column, Column.View.RowCount - 1, Column)

                ' Selects every row whose value in this column equals the clicked value; the
                ' selection brackets apply all changes in one update.
                Case CellContextMenuCommands.SelectRowsWithThisCellValue
                    Try
                        ActiveView.BeginSelection()
                        Dim selectedRows As List(Of Integer) = XtraGridHelpers.HelperFunctions.GetRowHandlesByColumnValue(ActiveView, Column, cellValue)
                        For Each row As Integer In selectedRows
                            ActiveView.SelectRow(row)
                        Next
                    Finally
                        ActiveView.EndSelection()
                    End Try
                Case CellContextMenuCommands.FilterRowsByThisCellValue
                    ActiveView.SetAutoFilterValue(Column, cellValue, AutoFilterCondition.Equals)
                Case CellContextMenuCommands.ClearFilterForThisColumn
                    ActiveView.SetAutoFilterValue(Column, Nothing, AutoFilterCondition.Default)
                ' These cases find every row sharing the clicked value and toggle one colour on
                ' them, or clear all marks from them, through the same methods the toolbar
                ' commands use.
                Case CellContextMenuCommands.ToggleBookmarksForThisCellValue
                    Dim selectedRows As List(Of Integer) = XtraGridHelpers.HelperFunctions.GetRowHandlesByColumnValue(ActiveView, Column, cellValue)
                    ToggleBookmarks(selectedRows.ToArray, Color.Transparent)

                Case CellContextMenuCommands.MarkErrorsForThisCellValue
                    Dim selectedRows As List(Of Integer) = XtraGridHelpers.HelperFunctions.GetRowHandlesByColumnValue(ActiveView, Column, cellValue)
                    ToggleBookmarks(selectedRows.ToArray, SkinHelpers.Instance.ErrorColor)

                Case CellContextMenuCommands.MarkWarningForThisCellValue
                    Dim selectedRows As List(Of Integer) = XtraGridHelpers.HelperFunctions.GetRowHandlesByColumnValue(ActiveView, Column, cellValue)
                    ToggleBookmarks(selectedRows.ToArray, SkinHelpers.Instance.WarningColor)

                Case CellContextMenuCommands.MarkQuestionForThisCellValue
                    Dim selectedRows As List(Of Integer) = XtraGridHelpers.HelperFunctions.GetRowHandlesByColumnValue(ActiveView, Column, cellValue)
                    ToggleBookmarks(selectedRows.ToArray, SkinHelpers.Instance.QuestionColor)

                Case CellContextMenuCommands.MarkSuccessForThisCellValue
                    Dim selectedRows As List(Of Integer) = XtraGridHelpers.HelperFunctions.GetRowHandlesByColumnValue(ActiveView, Column, cellValue)
                    ToggleBookmarks(selectedRows.ToArray, SkinHelpers.Instance.SuccessColor)

                Case CellContextMenuCommands.ClearBookmarksForThisCellValue
                    Dim selectedRows As List(Of Integer) = XtraGridHelpers.HelperFunctions.GetRowHandlesByColumnValue(ActiveView, Column, cellValue)
                    ClearBookmarks(selectedRows.ToArray)

                Case Else
                    Throw New NotImplementedException
            End Select
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleAppException(ex)
        End Try
        ' True is returned even after an exception, so a failing cell command is not run a second
        ' time as a toolbar command.
        Return True
    End Function
    ''' <summary>
    ''' Raised while the row-indicator menu is built so a host can add items for the clicked row
    ''' before the menu is shown.
    ''' </summary>
    Public Event CreateRowIndicatorContextMenuEvent(ByVal sender As DataGridControl, ByVal menu As DXPopupMenu, ByVal rowHandle As Integer)
    ''' <summary>
    ''' Right-click dispatcher: the row indicator or the corner column button opens the
    ''' toolbar-command menu, a data cell opens the cell menu with that cell's value and text, and
    ''' other areas show nothing.
    ''' </summary>
    Private Async Sub View_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView


        If e.Button = MouseButtons.Right Then
            view = DirectCast(sender, GridView)
            Dim info As GridHitInfo = view.CalcHitInfo(e.Location)
            If info Is Nothing Then
                Return
            End If
            If info.HitTest = GridHitTest.RowIndicator OrElse (e.Button = MouseButtons.Right AndAlso info.HitTest = GridHitTest.ColumnButton) Then
                Dim m As New DevExpress.Utils.Menu.SkinMenuManager(DevExpress.LookAndFeel.UserLookAndFeel.Default)
                m.ShowPopupMenu(CreateRowIndicatorContextMenu(info.RowHandle), view.GridControl, e.Location)
            ElseIf info.HitTest = GridHitTest.RowCell Then
                Dim cellValue As Object = info.View.GetRowCellValue(info.RowHandle, info.Column)
                Dim cellText As String = info.View.GetRowCellDisplayText(info.RowHandle, info.Column)
                Dim m As New DevExpress.Utils.Menu.SkinMenuManager(DevExpress.LookAndFeel.UserLookAndFeel.Default)
                m.ShowPopupMenu(Await CreateCellContextMenu(info.Column, cellValue, cellText), view.GridControl, e.Location)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs a command given by its member name, as passed from a toolbar; an unknown name makes
    ''' Enum.Parse throw, which is reported. Toolbar states are refreshed after each command.
    ''' </summary>
    Public Sub ExecuteToolbarCommand(ByVal cmd As String, Optional ByVal e As DXMenuItemEventArgs = Nothing)
        Try
            If String.IsNullOrEmpty(cmd) Then Return
            Dim toolbarCmd As ToolbarCommands = CType([Enum].Parse(GetType(ToolbarCommands), cmd), ToolbarCommands)
            ExecuteCommand(toolbarCmd)
            m_PreviosView = ActiveView
            RaiseEvent UpdateToolbarCommands(ActiveView)
        Catch ex As Exception
            AlreLor.CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the full toolbar-command menu for the row indicator, with check states set, and maps
    ''' clicks back through the item Tag or caption in the same way as the cell menu.
    ''' </summary>
    Protected Function CreateRowIndicatorContextMenu(ByVal rowHandle As Integer) As DevExpress.Utils.Menu.DXPopupMenu
        Dim menu = New DevExpress.XtraGrid.Menu.GridViewMenu(ActiveView)
        ContextMenuHelpers.ImportMenuItemsFromEnum(menu, GetType(ToolbarCommands), True)
        UpdateMenuStates(menu)
        menu.Items(0).BeginGroup = False
        AddHandler menu.ItemClick, Sub(sender As Object, i As DevExpress.Utils.Menu.DXMenuItemEventArgs)
                                       Dim cmd As String = If(String.IsNullOrEmpty(i.Item.Tag?.ToString), i.Item.Caption, i.Item.Tag.ToString)
                                       If cmd.StartsWith(GetType(ToolbarCommands).FullName) Then
                                           cmd = cmd.Substring(cmd.LastIndexOf("."c) + 1)
                                           ExecuteCommand(DirectCast([Enum].Parse(GetType(ToolbarCommands), cmd), ToolbarCommands))
                                       End If
                                   End Sub

        ' Raised last so host additions appear after the built-in commands.
        RaiseEvent CreateRowIndicatorContextMenuEvent(Me, menu, rowHandle)
        Return menu
    End Function

    ''' <summary>
    ''' Walks the ToolbarCommands members by reflection and, for each marked as a check item, finds
    ''' its menu item by caption and sets Checked from the active view or the control's flags. Items
    ''' absent from the menu are skipped; errors are rethrown only under a debugger.
    ''' </summary>
    Protected Sub UpdateMenuStates(menu As DevExpress.Utils.Menu.DXPopupMenu)
        Try
            If ActiveView Is Nothing Then Return
            Dim t As Type = GetType(ToolbarCommands)

            For Each c In [Enum].GetValues(t)
                Dim f As FieldInfo = t.GetField([Enum].GetName(t, c))
                Dim a As MenuItemAttribute = DirectCast(Attribute.GetCustomAttribute(f, GetType(MenuItemAttribute), True), MenuItemAttribute)
                If a Is Nothing OrElse Not a.IsCheckItem Then Continue For
                ' The lookup caption is the enum description, replaced by the attribute's Caption
                ' when one is given, so it must match the caption the menu builder used.
                Dim cmdCaption As String = AlreLor.Utilities.EnumDescriptionAttribute.GetEnumDescription(CType(c, [Enum]))
                If Not String.IsNullOrWhiteSpace(a.Caption) Then cmdCaption = a.Caption
                Dim mnu As DXMenuCheckItem = ContextMenuHelpers.FindMenuItemRecursive(menu, cmdCaption)
                If mnu Is Nothing Then Continue For
                Select Case DirectCast(c, ToolbarCommands)
                    Case ToolbarCommands.GroupPanel
                        mnu.Checked = ActiveView.OptionsView.ShowGroupPanel
                    Case ToolbarCommands.AutoFilterRow
                        mnu.Checked = ActiveView.OptionsView.ShowAutoFilterRow
                    Case ToolbarCommands.SingleRowSelection
                        mnu.Checked = Not ActiveView.OptionsSelection.MultiSelect
                    Case ToolbarCommands.CopyHeaders
                        mnu.Checked = ActiveView.OptionsClipboard.CopyColumnHeaders <> DefaultBoolean.False
                    Case ToolbarCommands.CopyFormatted
                        mnu.Checked = ActiveView.OptionsClipboard.ClipboardMode = DevExpress.Export.ClipboardMode.Formatted
                    Case ToolbarCommands.CurrentViewOnly

                    Case ToolbarCommands.SaveSelectionOnly
                        mnu.Checked = SaveSelectionOnly
                    Case ToolbarCommands.ColumnHeaders
                        mnu.Checked = ActiveView.OptionsView.ShowColumnHeaders
                    Case ToolbarCommands.Footer
                        mnu.Checked = ActiveView.OptionsView.ShowFooter
                    Case ToolbarCommands.GroupFooter
                        mnu.Checked = ActiveView.OptionsView.GroupFooterShowMode <> GroupFooterShowMode.Hidden
                    Case ToolbarCommands.TruncateLargeText
                        Dim editor As Misc.RepositoryItemMultiLineButtonEdit = ActiveView.GridControl.RepositoryItems("textMultilineEdit")
                        If editor IsNot Nothing Then mnu.Checked = editor.TruncateText
                    Case ToolbarCommands.HighlightCellText
                        Dim editor As Misc.RepositoryItemMultiLineButtonEdit = ActiveView.GridControl.RepositoryItems("textMultilineEdit")
                        If editor IsNot Nothing Then mnu.Checked = editor.HighlightCellText
                    Case ToolbarCommands.RowIndicator
                        mnu.Checked = ActiveView.OptionsView.ShowIndicator
                    Case ToolbarCommands.GroupedColumns
                        mnu.Checked = ActiveView.OptionsView.ShowGroupedColumns
                    Case ToolbarCommands.OddEvenRow
                        mnu.Checked = ActiveView.OptionsView.EnableAppearanceOddRow
                    Case ToolbarCommands.HorizontalLines
                        mnu.Checked = ActiveView.OptionsView.ShowHorizontalLines <> DefaultBoolean.False
                    Case ToolbarCommands.VerticalLines
                        mnu.Checked = ActiveView.OptionsView.ShowVerticalLines <> DefaultBoolean.False
                    Case ToolbarCommands.EditMode
                        mnu.Checked = Not [ReadOnly]
                    Case ToolbarCommands.CellMerge
                        mnu.Checked = ActiveView.OptionsView.AllowCellMerge
                    Case ToolbarCommands.FindBehiveInSearchMode
                        mnu.Checked = ActiveView.OptionsFind.Behavior = FindPanelBehavior.Search
                    Case ToolbarCommands.ColumnAutoWidth
                        mnu.Checked = ActiveView.OptionsView.ColumnAutoWidth
                    Case ToolbarCommands.ShowPreviewOnDoubleClick
                        mnu.Checked = _bShowPreviewWindowOnDobuleClick
                    Case ToolbarCommands.ShowTextEditorAsModalForm
                        mnu.Checked = _bShowEditorModal
                    Case ToolbarCommands.RowAutoHeight
                        mnu.Checked = ActiveView.OptionsView.RowAutoHeight
                    Case ToolbarCommands.CheckBoxSelection
                        mnu.Checked = ActiveView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect
                    Case ToolbarCommands.CellSelection
                        mnu.Checked = ActiveView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
                    Case ToolbarCommands.ScrollBarAnnotations
                        mnu.Checked = ActiveView.OptionsScrollAnnotations.ShowCustomAnnotations = DefaultBoolean.True
                    ' A check item without a case here is only logged while a debugger is
                    ' attached, and its menu state is left unchanged.
                    Case Else
                        If Debugger.IsAttached Then
                            GlobalProperties.Logger.[Error]("There is toolbar check item that is not updated: " & mnu.Caption, Nothing)
                        End If
                End Select
            Next
        Catch ex As Exception
            If Debugger.IsAttached Then
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' True only for plain bookmarks (the Transparent set); rows carrying only a colour mark return
    ''' False, which is why the indicator icon appears just for plain bookmarks.
    ''' </summary>
    Public Function IsRowBookamrked(view As GridView, rowHandle As Integer) As Boolean
        If m_BookmarkRowColors?.Count = 0 Then Return False
        If view Is Nothing Then Return False
        If m_BookmarkRowColors.ContainsKey(view) Then
            Dim dict As Dictionary(Of Color, HashSet(Of Integer)) = m_BookmarkRowColors(view)
            If dict.Count = 0 Then Return False
            For Each bkm As KeyValuePair(Of Color, HashSet(Of Integer)) In dict
                If bkm.Key <> Color.Transparent Then Continue For
                If bkm.Value.Contains(view.GetDataSourceRowIndex(rowHandle)) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Removes every bookmark and colour mark of the active view only; other views keep theirs.
    ''' </summary>
    Public Sub ClearBookmarks()
        BookmarkRowColors?.Clear()
        RefreshView()
    End Sub
    ''' <summary>
    ''' Toggles plain bookmarks on the selected rows, or on the focused row when nothing is
    ''' selected.
    ''' </summary>
    Public Sub ToggleBookmarkSelection()
        Dim rHandles() As Integer = ActiveView.GetSelectedRows()
        If rHandles.Count = 0 Then
            rHandles = {ActiveView.FocusedRowHandle}
        End If
        ToggleBookmarks(rHandles, Color.Transparent)
    End Sub

    ''' <summary>
    ''' For a single row: a plainly bookmarked row is removed from every colour set, otherwise it
    ''' gets a plain bookmark.
    ''' </summary>
    Public Sub ToggleBookmark(ByVal rhandle As Integer)
        If IsRowBookamrked(ActiveView, rhandle) Then
            For Each bkm As KeyValuePair(Of Color, HashSet(Of Integer)) In BookmarkRowColors
                bkm.Value.Remove(ActiveView.GetDataSourceRowIndex(rhandle))
            Next
        Else
            ToggleRowColor(rhandle, Color.Transparent)
        End If
        RefreshView()
    End Sub
    ''' <summary>
    ''' Annotations are rebuilt and the layout invalidated so the row style and indicator handlers
    ''' repaint with the changed marks.
    ''' </summary>
    Public Sub RefreshView()
        ActiveView.RefreshScrollAnnotations(ScrollAnnotationKind.All)

        ActiveView.LayoutChanged()
    End Sub
    ''' <summary>
    ''' A row keeps one mark at most: it is first removed from every other colour, then toggled in
    ''' the requested colour's set, which is created on first use.
    ''' </summary>
    Public Sub ToggleRowColor(ByVal rowHandle As Integer, ByVal markColor As Color)
        For Each bkm As KeyValuePair(Of Color, HashSet(Of Integer)) In BookmarkRowColors
            If bkm.Key = markColor Then
                Continue For
            End If
            bkm.Value.Remove(ActiveView.GetDataSourceRowIndex(rowHandle))
        Next
        If Not BookmarkRowColors.ContainsKey(markColor) Then BookmarkRowColors(markColor) = New HashSet(Of Integer)
        If BookmarkRowColors(markColor).Contains(ActiveView.GetDataSourceRowIndex(rowHandle)) Then
            BookmarkRowColors(markColor).Remove(ActiveView.GetDataSourceRowIndex(rowHandle))
        Else
            BookmarkRowColors(markColor).Add(ActiveView.GetDataSourceRowIndex(rowHandle))
        End If
        RefreshView()
    End Sub
    Public Sub ClearBookmarks(ByVal sr() As Integer)
        For Each r As Integer In sr
            For Each bkm As KeyValuePair(Of Color, HashSet(Of Integer)) In BookmarkRowColors
                bkm.Value.Remove(ActiveView.GetDataSourceRowIndex(r))
            Next
        Next
        RefreshView()
    End Sub
    ''' <summary>
    ''' Toggles one colour for each row in turn. Example: rows mapping to source indices 4 and 9,
    ''' where 4 already has the warning colour and 9 has the error colour; toggling warning removes
    ''' 4 from it and moves 9 from error to warning. Null or empty input changes nothing.
    ''' </summary>
    Public Sub ToggleBookmarks(ByVal sr() As Integer, ByVal markColor As Color)

        If sr Is Nothing OrElse sr.Count = 0 Then Return
        For Each r As Integer In sr
            For Each bkm As KeyValuePair(Of Color, HashSet(Of Integer)) In BookmarkRowColors
                If bkm.Key = markColor Then
                    Continue For
                End If
                bkm.Value.Remove(ActiveView.GetDataSourceRowIndex(r))
            Next
            If Not BookmarkRowColors.ContainsKey(markColor) Then BookmarkRowColors(markColor) = New HashSet(Of Integer)
            If BookmarkRowColors(markColor).Contains(ActiveView.GetDataSourceRowIndex(r)) Then
                BookmarkRowColors(markColor).Remove(ActiveView.GetDataSourceRowIndex(r))
            Else
                BookmarkRowColors(markColor).Add(ActiveView.GetDataSourceRowIndex(r))
            End If
        Next
        RefreshView()
    End Sub

    ''' <summary>
    ''' Applies a colour to the selection, or to the focused row when nothing is selected, using the
    ''' same toggle rules.
    ''' </summary>
    Public Sub ToggleSelectedRowsColor(ByVal markColor As Color)
        Dim rHandles() As Integer = ActiveView.GetSelectedRows()
        If rHandles.Count = 0 Then
            rHandles = {ActiveView.FocusedRowHandle}
        End If
        ToggleBookmarks(rHandles, markColor)
    End Sub

    ''' <summary>
    ''' Moving or regrouping columns in the main view raises GridLayoutChanged so the host can save
    ''' the new layout; exceptions from listeners are swallowed.
    ''' </summary>
    Private Sub GridView_ColumnPositionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles GridView.ColumnPositionChanged
        Try
            RaiseEvent GridLayoutChanged(Me, False)
        Catch ex As Exception
        End Try
    End Sub


    Private Sub GridView_EndGrouping(ByVal sender As Object, ByVal e As EventArgs) Handles GridView.EndGrouping
        Try
            RaiseEvent GridLayoutChanged(Me, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Pivot windows created by ShowPivotGrid, in creation order; closing one only hides it, so it
    ''' stays here for reuse and for data reloads.
    ''' </summary>
    Private m_PivotGrids As List(Of frmPivotGrid) = Nothing

    ''' <summary>
    ''' On dispose, pivot windows the user has hidden are closed and disposed, while visible ones
    ''' stay open; the data source is then released under the DisposeDataSource rule.
    ''' </summary>
    Private Sub DataGridControl_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Try
            If m_PivotGrids IsNot Nothing Then
                For Each pg As frmPivotGrid In m_PivotGrids
                    If pg IsNot Nothing AndAlso Not pg.Visible Then
                        pg.Close()
                        pg.Dispose()
                    End If
                Next
            End If
            CleanDataSourceMemory()
        Catch ex As Exception
            If Debugger.IsAttached Then
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' When DisposeDataSource is set, the current DataSet or DataTable is emptied and the source is
    ''' then disposed if it implements IDisposable; all errors are swallowed so releasing never
    ''' interrupts a source change or dispose.
    ''' </summary>
    Private Sub CleanDataSourceMemory()
        Try
            If DisposeDataSource AndAlso GridControl.DataSource IsNot Nothing Then
                If GridControl.DataSource IsNot Nothing AndAlso TypeOf GridControl.DataSource Is DataSet Then
                    DirectCast(GridControl.DataSource, DataSet).Clear()
                ElseIf GridControl.DataSource IsNot Nothing AndAlso TypeOf GridControl.DataSource Is DataTable Then
                    DirectCast(GridControl.DataSource, DataTable).Clear()
                End If
                If GridControl.DataSource IsNot Nothing AndAlso TypeOf GridControl.DataSource Is IDisposable Then DirectCast(GridControl.DataSource, IDisposable).Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every grid command in one enum. Page, group and item attributes lay out the ribbon and
    ''' context menus, IsCheckItem members get their check state from UpdateMenuStates, and each
    ''' member has a case in ExecuteCommand, where CurrentViewOnly's case does nothing.
    ''' </summary>
    Public Enum ToolbarCommands
        <MenuPageAttribute(Caption:="Grid")>
        <MenuGroupAttribute(Caption:="Actions")>
        <MenuItemAttribute(ImageKey:="Preview")>
        ShowPreview = 1
        <MenuItemAttribute(ImageKey:="Pivot", Caption:="Pivot grid", ToolTip:="Open the pivot grid and chart to analyze the data in the currently selected grid view. Hold CTRL to always open a new Pivot Grid window.")>
        PivotGrid = 2
        <MenuItemAttribute(ImageKey:="FormatAsTable", BeginGroup:=True)>
        ConditionalFormatting = 3
        ToggleColumnCaptions = 4
        RemoveColumnFormatting = 5
        <MenuItemAttribute(ImageKey:="AddCalculatedField", Caption:="Calculated field...", ToolTip:="Add or edit a calculated field using the expression editor. If the focused column is a calculated field, it will be edited; otherwise, a new calculated field will be added.")>
        AddCalculatedField = 6
        <MenuItemAttribute(BeginGroup:=True)>
        EditForm = 7
        <MenuGroupAttribute(Caption:="Columns and Grouping")>
        <MenuItemAttribute(ImageKey:="AddColumn")>
        ColumnChooser = 8
        <MenuItemAttribute(BeginGroup:=True)>
        HideEmptyColumns = 9
        ShowAllColumns = 10
        <MenuItemAttribute(ImageKey:="ExpandFieldPivotTable", BeginGroup:=True)>
        ExpandAllGroups = 11
        <MenuItemAttribute(ImageKey:="CollapseFieldPivotTable")>
        CollapseAllGroups = 12
        <MenuGroupAttribute(Caption:="Advanced Properties")>
        <MenuItemAttribute(ImageKey:="Properties", Caption:="Advanced grid properties", BeginGroup:=True)>
        Properties = 13
        <MenuPageAttribute(Caption:="Filter")>
        <MenuGroupAttribute(Caption:="Find")>
        <MenuItemAttribute(ImageKey:="find", Shortcut:=Shortcut.CtrlF, ToolTip:="Highlights search results in cells across all columns. The Find panel uses the OR operator to search across all fields. It switches to AND only when a user explicitly adds the + sign. Example: ""administrator Bob +IT"" is treated as ""(administrator AND Bob) OR (Bob AND IT)"". To search for a string that contains a space, enclose it in quotation marks. Use - to exclude records that contain a specific word.")>
        ShowFindPanel = 14
        ''' <summary>
        ''' When checked, the find panel runs in Search mode and highlights matches instead of
        ''' hiding the rows that do not match.
        ''' </summary>
        <MenuItemAttribute(IsCheckItem:=True, Caption:="Show non-matching", ToolTip:="Controls whether records that do not match the Find query are hidden. If checked, the Find panel highlights results on the scrollbar; otherwise, it hides records that do not match the query.")>
        FindBehiveInSearchMode = 15
        <MenuGroupAttribute(Caption:="Filters")>
        <MenuItemAttribute(ImageKey:="filter")>
        FilterEditor = 16
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="MasterFilter", Shortcut:=Shortcut.CtrlShiftF)>
        AutoFilterRow = 17
        <MenuItemAttribute(ImageKey:="ClearFilter", BeginGroup:=True)>
        ClearFilter = 18
        <MenuGroupAttribute(Caption:="Filter History")>
        <MenuItemAttribute(ImageKey:="HistoryItem", BeginGroup:=True)>
        FilterHistory = 19
        <MenuItemAttribute(Caption:="Previous", ImageKey:="Prev", ToolTip:="Apply the previous filter from the filter history.", BeginGroup:=True, Shortcut:=Shortcut.CtrlShiftZ)>
        FilterPrevious = 20
        <MenuItemAttribute(Caption:="Next", ImageKey:="Next", ToolTip:="Apply the next filter from the filter history.", Shortcut:=Shortcut.CtrlShiftX)>
        FilterNext = 21
        <MenuPageAttribute(Caption:="Selection")>
        <MenuGroupAttribute(Caption:="Selection Actions")>
        <MenuItemAttribute(ImageKey:="Select All", BeginGroup:=True)>
        SelectAll = 22
        <MenuItemAttribute(ImageKey:="Clear")>
        ClearSelection = 23
        <MenuGroupAttribute(Caption:="Selection Type")>
        <MenuItemAttribute(ImageKey:="CheckButtons", IsCheckItem:=True, Shortcut:=Shortcut.CtrlShiftC)>
        CheckBoxSelection = 24
        <MenuGroupAttribute(Caption:="Copy Row Data")>
        <MenuItemAttribute(ImageKey:="Copy", Caption:="Copy with headers", ToolTip:="Copy values to the clipboard with headers.")>
        CopyWithHeaders = 25
        <MenuItemAttribute(ImageKey:="Copy", Caption:="Copy without headers", ToolTip:="Copy values to the clipboard without headers.")>
        CopyWithoutHeaders = 26
        <MenuItemAttribute(ImageKey:="Copy", Caption:="Copy formatted with headers", ToolTip:="Copy values and cell formatting to the clipboard with headers.")>
        <MenuGroupAttribute(Caption:="Copy Formatted Data")>
        CopyFormattedWithHeaders = 27
        <MenuItemAttribute(ImageKey:="Copy", Caption:="Copy formatted without headers", ToolTip:="Copy values and cell formatting to the clipboard without headers.")>
        CopyFormattedWithoutHeaders = 28
        <MenuGroupAttribute(Caption:="Copy to Clipboard")>
        <MenuItemAttribute(ImageKey:="Copy", ToolTip:="Default copy command. Copies values to the clipboard, including or excluding column headers and cell formatting based on the toolbar selection. You can also copy only values or display text via right-click on grid cells.")>
        Copy = 29
        <MenuItemAttribute(Caption:="With headers", ToolTip:="Check this to copy the selection with column headers when using default copy (Ctrl+C).", ImageKey:="GridColumnHeader", IsCheckItem:=True, BeginGroup:=True)>
        CopyHeaders = 30
        CopyFormatted = 31
        <MenuGroupAttribute(Caption:="Selected Rows")>
        <MenuItemAttribute(ImageKey:="Preview", Shortcut:=Shortcut.CtrlP)>
        PreviewSelection = 32
        <MenuItemAttribute(Caption:="Add to Notes", ImageKey:="Notes", ToolTip:="Append the selected text to the Notes window.")>
        AddToNotesSelectedText = 33
        <MenuItemAttribute(Caption:="Add to Notes (row data)", ImageKey:="Notes", ToolTip:="Append the selected rows' data to the Notes window.")>
        AddToNotesSelectedRows = 34
        <MenuItemAttribute(Caption:="Show in Notepad", ImageKey:="Notes", ToolTip:="Show the selected text in Windows Notepad.")>
        ShowInNotepad = 35
        <MenuItemAttribute(Caption:="Prepare AI Prompt", ImageKey:="Notes", ToolTip:="Prepare an AI prompt and copy it to the clipboard.")>
        PrepareAIPrompt = 36
        <MenuPageAttribute(Caption:="Export")>
        <MenuGroupAttribute(Caption:="Export Actions")>
        <MenuItemAttribute(ToolTip:="Open the Save As dialog box. Allows you to export data to various file formats, including MS Excel (xlsx), TSV, CSV, PDF, MS Word, HTML, and more.")>
        SaveAs = 37
        <MenuItemAttribute(ImageKey:="Share", ToolTip:="Open the file sharing wizard. Allows you to share exported data through various services.")>
        Share = 38
        <MenuItemAttribute(ImageKey:="SendMail", Caption:="Send by email", ToolTip:="Open the default email client and attach the Excel document to the email message.")>
        SendMail = 39
        <MenuItemAttribute(Caption:="Print", ToolTip:="Open the print dialog.", BeginGroup:=True)>
        Print = 40
        <MenuItemAttribute(Caption:="Print Preview", ToolTip:="Open the Print Preview window. Allows you to preview the printed document before printing or saving to a format such as PDF, MS Word, HTML, MHT, and more.")>
        PrintPreview = 41
        ''' <summary>
        ''' Keeps its own check state from the attribute; neither ExecuteCommand nor
        ''' UpdateMenuStates changes it.
        ''' </summary>
        <MenuGroupAttribute(Caption:="Export Options")>
        <MenuItemAttribute(Caption:="Current view only", IsCheckItem:=True, Checked:=False, ToolTip:="If checked, export commands include only data from the current view (for example, visible columns, grouping, summaries, sorting, and so on). If not checked, raw data from all tabs is exported to an Excel file with multiple sheets (for example, when multiple grid views are produced by queries separated with GO). Both options are useful and produce differently formatted Excel output, even for a single sheet.")>
        CurrentViewOnly = 42
        <MenuItemAttribute(Caption:="Selection only", IsCheckItem:=True, Checked:=False, ToolTip:="Check this to export only the selected rows/cells. If not checked, the entire grid is exported.")>
        SaveSelectionOnly = 43
        <MenuPageAttribute(Caption:="Behavior")>
        <MenuGroupAttribute(Caption:="Column and Cell Behavior")>
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="Edit")>
        EditMode = 44
        <MenuItemAttribute(IsCheckItem:=True, BeginGroup:=True, ImageKey:="Clip", ToolTip:="If checked, long text in cells is truncated to a few lines for better readability. Otherwise, the full text is displayed.")>
        TruncateLargeText = 45
        <MenuItemAttribute(IsCheckItem:=True, BeginGroup:=True, ToolTip:="Highlights errors and exception lines in text cells. Also highlights file paths, URLs, hashtags (words that begin with #), and renders simple HTML tags (<b></b>, <i></i>, <u></u>, <color=#00FF00></color>, etc.).")>
        HighlightCellText = 46
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="MergeTableCells", Shortcut:=Shortcut.CtrlM)>
        CellMerge = 47
        <MenuItemAttribute(ImageKey:="SelectTableRow", IsCheckItem:=True, Checked:=False, BeginGroup:=True)>
        SingleRowSelection = 48
        <MenuItemAttribute(ImageKey:="SelectTableCell", IsCheckItem:=True, Checked:=False)>
        CellSelection = 49
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="TableAutoFitWindow", BeginGroup:=True)>
        ColumnAutoWidth = 50
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="TableAutoFitContents")>
        RowAutoHeight = 51
        <MenuGroupAttribute(Caption:="Commands")>
        <MenuItemAttribute(IsCheckItem:=True, Checked:=True, ToolTip:="If checked, double-clicking a row shows the preview window. If not checked, a text editor is opened with the selected text.")>
        ShowPreviewOnDoubleClick = 52
        <MenuItemAttribute(IsCheckItem:=True, Checked:=True, ToolTip:="If checked, the text editor is shown as a dialog. If not checked, the text editor is shown as a window (multiple text editors can be opened).")>
        ShowTextEditorAsModalForm = 53
        <MenuItemAttribute(BeginGroup:=True, ImageKey:="MouseMode", ToolTip:="On row double-click, a system command is executed using this command line string. By default, the row preview window is shown.")>
        DoubleClickCommand = 54
        <MenuPageAttribute(Caption:="View")>
        <MenuGroupAttribute(Caption:="View Layout")>
        <MenuItemAttribute(ImageKey:="Clear", ToolTip:="Refresh the dataset, clear formatting, reset, and auto-size columns.")>
        ClearLayout = 55
        <MenuItemAttribute(ToolTip:="Clear all column and row formatting.")>
        ClearFormattingRules = 56
        <MenuGroupAttribute(Caption:="View Properties")>
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="Header")>
        ColumnHeaders = 57
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="Footer")>
        Footer = 58
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="RowIndex")>
        RowIndicator = 59
        <MenuGroupAttribute(Caption:="Rows and Lines")>
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="GridBandedRows")>
        OddEvenRow = 60
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="GridHorizontalLines")>
        HorizontalLines = 61
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="GridVerticalLines")>
        VerticalLines = 62
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="Actions_Bookmark")>
        ScrollBarAnnotations = 63
        <MenuGroupAttribute(Caption:="Group Panel")>
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="Group", BeginGroup:=True, Shortcut:=Shortcut.CtrlG)>
        GroupPanel = 64
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="Group", ToolTip:="Check this to display grouping columns within the view. Otherwise, when grouping is applied, group rows display grouping columns' values.")>
        GroupedColumns = 65
        <MenuItemAttribute(IsCheckItem:=True, ImageKey:="Footer")>
        GroupFooter = 66
        ''' <summary>
        ''' Bookmark commands share one per-view store: ToggleBookmarks sets plain marks, the Mark
        ''' commands set colours, and the Previous and Next items move through the scrollbar
        ''' annotations built from both.
        ''' </summary>
        <MenuPageAttribute(Caption:="Bookmarks")>
        <MenuItemAttribute(ImageKey:="Bookmark", Shortcut:=Shortcut.CtrlF2)>
        ToggleBookmarks = 67
        <MenuItemAttribute(ImageKey:="error", BeginGroup:=True, Shortcut:=Shortcut.CtrlE)>
        MarkError = 68
        <MenuItemAttribute(ImageKey:="warning", Shortcut:=Shortcut.CtrlW)>
        MarkWarning = 69
        <MenuItemAttribute(ImageKey:="question", Shortcut:=Shortcut.CtrlQ)>
        MarkQuestion = 70
        <MenuItemAttribute(ImageKey:="success", Shortcut:=Shortcut.CtrlR)>
        MarkSuccess = 71
        <MenuItemAttribute(ImageKey:="ClearBookmarks", BeginGroup:=True)>
        ClearBookmarks = 72
        <MenuItemAttribute(Caption:="Previous", ImageKey:="PreviousBookmark", Shortcut:=Shortcut.ShiftF2, BeginGroup:=True)>
        <MenuGroupAttribute(Caption:="Bookmark Navigation")>
        PreviousBookmark = 73
        <MenuItemAttribute(Caption:="Next", ImageKey:="NextBookmark", Shortcut:=Shortcut.F2)>
        NextBookmark = 74
    End Enum
End Class
