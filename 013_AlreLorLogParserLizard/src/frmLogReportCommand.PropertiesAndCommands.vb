' Defines the state and command handling of a query window that edits and runs a log query and
' shows its results in grid, chart, dashboard and editor panels. The Load handler reads the
' query's stored flags and metadata, sets which panels are visible, and restores chart and
' dashboard layouts through tasks that hand the work back to the UI thread. When Query is Nothing
' the window is a read-only data view: Load hides the editing ribbon pages, buttons and all
' panels, and IsDirty ignores changes. Ribbon clicks reach ExecuteCommand, which selects an action
' by the clicked item's Tag string.
Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.IO
Imports System.Runtime.InteropServices
Imports DevExpress.Dashboard
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports AlreLor.Extensions
Imports AlreLor.LogParserLizard.Common
Imports AlreLor.LogParserLizard.DataLayer
Imports AlreLor.Services
Imports AlreLor.WinForms
Imports LogParserLizard.LogParserLizard.Common
Imports MySql.Data.MySqlClient

Partial Public Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region " Members "

#End Region

#Region "Properties"
    ''' <summary>
    ''' Returns Nothing when no query is set, which IsDataViewOnly uses to switch the form into
    ''' data-view mode.
    ''' </summary>
    Public Property Query As LplQuries
        Get
            If m_Query Is Nothing Then Return Nothing
            SyncLock m_Query
                Return m_Query
            End SyncLock
        End Get
        Set(value As LplQuries)
            SyncLock Me
                m_Query = value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Yields an empty string when there is no query, so callers get no Nothing here.
    ''' </summary>
    Public ReadOnly Property QueryProperties As String
        Get
            If Query Is Nothing Then Return ""
            Return Query.sfld_Options
        End Get
    End Property

    ''' <summary>
    ''' Several commands in ExecuteCommand check this for Nothing and show "No data." instead of
    ''' exporting.
    ''' </summary>
    Public ReadOnly Property Results As LplExecutionResults
        Get
            Return Me.m_Results
        End Get
    End Property

    Public Property FileName As String

    ''' <summary>
    ''' The dirty state lives only in the window title: a trailing asterisk means unsaved changes.
    ''' For example, a title of "Errors" becomes "Errors*" when set to True, and setting False trims
    ''' every trailing asterisk back to "Errors".
    ''' </summary>
    Public Property IsDirty As Boolean
        Get
            Return Me.Text.EndsWith("*")
        End Get
        Set(value As Boolean)
            Try
                ' Data-view windows never show the dirty marker.
                If IsDataViewOnly Then Return
                If Me.Text.EndsWith("*") Then
                    If Not value Then Me.Text = Me.Text.TrimEnd("*"c)
                Else
                    If value Then Me.Text = Me.Text & "*"
                End If
            Catch ex As Exception
                ' Errors are swallowed in normal runs but rethrown under a debugger so they
                ' surface while debugging.
                If Debugger.IsAttached Then Throw
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Reports whether the grid's layout group is shown. If the control sits inside a parent group,
    ''' that group's visibility is used instead. It returns False when the grid has no layout item.
    ''' </summary>
    Public Property IsGridVisible As Boolean
        Get
            Dim visible As Boolean
            Dim item As DevExpress.XtraLayout.BaseLayoutItem = LayoutControl1.GetItemByControl(grdReport)
            If item IsNot Nothing Then
                If item.Parent IsNot Nothing Then item = item.Parent
                visible = item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            End If
            Return visible
        End Get
        Set(value As Boolean)
            Dim item As DevExpress.XtraLayout.BaseLayoutItem = LayoutControl1.GetItemByControl(grdReport)
            If item IsNot Nothing Then
                If item.Parent IsNot Nothing Then item = item.Parent
                ' Hiding uses OnlyInCustomization rather than removing the item, so the group
                ' stays available in layout customization. The matching ribbon check box is then
                ' synced to the result.
                item.Visibility = IIf(value, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.OnlyInCustomization)
                chkGridVisible.Checked = item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works like IsGridVisible but for the chart, and keeps chkChartVisible in step.
    ''' </summary>
    Private Property IsChartVisible As Boolean
        Get
            Dim visible As Boolean
            Dim item As DevExpress.XtraLayout.BaseLayoutItem = LayoutControl1.GetItemByControl(chrtResultsChart)
            If item IsNot Nothing Then
                If item.Parent IsNot Nothing Then item = item.Parent
                visible = item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            End If
            Return visible
        End Get
        Set(value As Boolean)
            Dim item As DevExpress.XtraLayout.BaseLayoutItem = LayoutControl1.GetItemByControl(chrtResultsChart)
            If item IsNot Nothing Then
                If item.Parent IsNot Nothing Then item = item.Parent
                item.Visibility = IIf(value, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.OnlyInCustomization)
                chkChartVisible.Checked = item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works like IsGridVisible but for the query editor, and keeps chkEditorVisible in step.
    ''' </summary>
    Private Property IsQueryVisible As Boolean
        Get
            Dim visible As Boolean
            Dim item As DevExpress.XtraLayout.BaseLayoutItem = LayoutControl1.GetItemByControl(txtCommand)
            If item IsNot Nothing Then
                If item.Parent IsNot Nothing Then item = item.Parent
                visible = item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            End If
            Return visible
        End Get
        Set(value As Boolean)
            Dim item As DevExpress.XtraLayout.BaseLayoutItem = LayoutControl1.GetItemByControl(txtCommand)
            If item IsNot Nothing Then
                If item.Parent IsNot Nothing Then item = item.Parent
                item.Visibility = IIf(value, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.OnlyInCustomization)
                chkEditorVisible.Checked = item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works like IsGridVisible but for the dashboard viewer, and keeps chkDashboardVisible in
    ''' step.
    ''' </summary>
    Private Property IsDashboardVisible As Boolean
        Get
            Dim visible As Boolean
            Dim item As DevExpress.XtraLayout.BaseLayoutItem = LayoutControl1.GetItemByControl(ucDashboardViewerEx)
            If item IsNot Nothing Then
                If item.Parent IsNot Nothing Then item = item.Parent
                visible = item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            End If
            Return visible
        End Get
        Set(value As Boolean)
            Dim item As DevExpress.XtraLayout.BaseLayoutItem = LayoutControl1.GetItemByControl(ucDashboardViewerEx)
            If item IsNot Nothing Then
                If item.Parent IsNot Nothing Then item = item.Parent
                item.Visibility = IIf(value, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.OnlyInCustomization)
                chkDashboardVisible.Checked = item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            End If
        End Set
    End Property

    ''' <summary>
    ''' True when the form only displays data and has no query to edit or run.
    ''' </summary>
    Private ReadOnly Property IsDataViewOnly As Boolean
        Get
            Return Query Is Nothing
        End Get
    End Property

#End Region

#Region "Work Methods"
    ''' <summary>
    ''' Sets up the window from the query. The order is: legacy features, then layout, then the
    ''' data-view early exit, then panel flags, then editor text, then chart and dashboard layouts,
    ''' then format lists.
    ''' </summary>
    Private Sub frmLogReportCommand_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ShowLegacyFreatures(MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.EnableLegacyFeatures))


            ' A layout that fails to load only writes a warning to the main window's output, so
            ' the form still opens with its default arrangement.
            Try
                LoadLayouts()
                ' The layout comes from an embedded resource whose name includes the
                ' QueryWindowLayout setting.
                LayoutControl1.RestoreLayoutFromStream(LplHelpers.GetResourceStream("Query.Form.Layout." & MyAppSettings.QueryWindowLayout & ".xml"))
            Catch ex As Exception
                GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendWarningLine("Error loading window layout: " & ex.Message)
            End Try

            ' A data-view window hides query pages, run and save buttons, the quick access
            ' toolbar, the status bar and every panel, then stops before any query data is read.
            If Me.IsDataViewOnly Then
                pageQuery.Visible = False
                pageTools.Visible = False

                btnRunQuery.Visibility = BarItemVisibility.Never
                btnRunWithParameters.Visibility = BarItemVisibility.Never
                btnSaveQuery.Visibility = BarItemVisibility.Never
                btnInputProperties.Visibility = BarItemVisibility.Never

                RibbonControl1.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden

                chkEditorVisible.Visibility = BarItemVisibility.Never

                StatusBar.Visible = False

                IsQueryVisible = False
                IsGridVisible = False
                IsChartVisible = False
                IsDashboardVisible = False

                Return
            End If

            Me.Text = Query.fld_QueryName.Trim
            grdReport.Caption = Query.fld_QueryName.Trim

            pageQuery.Visible = True
            btnRunQuery.Visibility = BarItemVisibility.Always
            btnRunWithParameters.Visibility = BarItemVisibility.Always
            Me.IsQueryVisible = Not MyAppSettings.HideQueryEditor

            FocusResultsView(True)

            chkEditorVisible.Checked = True
            ' A flags value of 0 means defaults: only the editor is checked. Otherwise each check
            ' box follows its own flag.
            If Query.fld_Flags = 0 Then
                chkEditorVisible.Checked = True
                chkGridVisible.Checked = False
                chkChartVisible.Checked = False
                chkDashboardVisible.Checked = False
                chkCompressNullValues.Checked = False
            Else
                chkEditorVisible.Checked = Not Query.CheckFlag(LplQuries.QueryFlags.HideEditor)
                chkGridVisible.Checked = Query.CheckFlag(LplQuries.QueryFlags.DisplayGrid)
                chkChartVisible.Checked = Query.CheckFlag(LplQuries.QueryFlags.DisplayChart)
                chkDashboardVisible.Checked = Query.CheckFlag(LplQuries.QueryFlags.DisplayDashboard)
                ' The null-compression box reads bit value 8 of fld_Flags directly instead of
                ' going through CheckFlag.
                chkCompressNullValues.Checked = (Query.fld_Flags And 8) <> 0
                ' A query saved with its chart shown forces the legacy features on, so its chart
                ' remains reachable.
                If Query.CheckFlag(LplQuries.QueryFlags.DisplayChart) Then ShowLegacyFreatures(True)
            End If

            If Not chkEditorVisible.Checked AndAlso Me.IsQueryVisible Then
                Me.IsQueryVisible = False
            End If

            ' Panel visibility is finally applied from the check boxes, so these lines decide what
            ' is shown and replace the editor visibility set from HideQueryEditor earlier.
            Me.IsQueryVisible = chkEditorVisible.Checked
            Me.IsGridVisible = chkGridVisible.Checked
            Me.IsChartVisible = chkChartVisible.Checked
            Me.IsDashboardVisible = chkDashboardVisible.Checked


            Me.txtCommand.Text = Me.Query.fld_Query

            ShowDescription(Me.Query.sfld_Description.Trim)

            ' The chart layout is restored only when the chart toggle is not hidden. The task runs
            ' its work through CallOnUIThread on the chart control, so loading happens on the UI
            ' thread after Load has moved on.
            If chkChartVisible.Visibility <> BarItemVisibility.Never Then
                Dim doLoadChartTask As New Task(
                Sub()
                    ExtensionsUI.CallOnUIThread(chrtResultsChart, Sub()
                        If Query.MetaData.ChartLayout <> "" Then
                            Try
                                ' The saved chart layout is stored as Base64 text and decoded into
                                ' a stream for the chart. A failure goes to the debug exception
                                ' handler and leaves the chart empty.
                                Dim stream = New MemoryStream(Convert.FromBase64String(Query.MetaData.ChartLayout))
                                chrtResultsChart.LoadFromStream(stream)
                            Catch ex As Exception
                                GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
                            End Try
                        Else
                            ' Any nonzero stored chart type counts as True here. The query is then
                            ' switched to NewChart and shown a hint about the new charts, while a
                            ' zero type gets the generic empty-chart hint.
                            If Query.fld_ChartType Then
                                Query.fld_ChartType = DataLayer.LplQuries.ChartTypes.NewChart
                                chrtResultsChart.EmptyChartText.Text = "Log Parser Lizard now supports new and improved charts. Please run the query to load the data and add new series to the chart. Use Chart Wizard to quickly design a professional chart layout."
                            Else
                                chrtResultsChart.EmptyChartText.Text = "There are no visible series to show in the chart. Please run the query to load the data and add new series if needed. Use Chart Wizard to quickly design a professional chart layout."
                            End If
                            Dim titleTemplate As New DevExpress.XtraCharts.ChartTitle
                            ' The hidden title template takes the query name, passed through
                            ' ReplaceAll with the invalid file-name characters and a space.
                            titleTemplate.Text = If(Query Is Nothing, Me.Text, Query.sfld_QueryName).ReplaceAll(Path.GetInvalidFileNameChars, " ")
                            titleTemplate.Visible = False

                            chrtResultsChart.Titles.Add(titleTemplate)

                        End If
                    End Sub)
                End Sub)

                doLoadChartTask.Start()

            End If

            ' The dashboard layout is restored the same way as the chart, but without a visibility
            ' check, and only when a stored layout string exists.
            Dim doLoadDashboardTask As New Task(
                Sub()
                    ExtensionsUI.CallOnUIThread(ucDashboardViewerEx, Sub()
                        If Query.MetaData.DashboardLayout <> "" Then
                            Try
                                ucDashboardViewerEx.SeLayoutString(Query.MetaData.DashboardLayout)
                            Catch ex As Exception
                                GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
                            End Try
                        End If
                    End Sub)
                End Sub)

            doLoadDashboardTask.Start()


            ' This setting makes the editor read-only but leaves it visible.
            If MyAppSettings.DisableQueryEditor Then
                txtCommand.ReadOnlyMode = True
            End If

            ' The format lists are filled first, and then the query's stored input and output
            ' format types are selected.
            LoadLogFormatTypes()

            SetInputLogFormatType(Query.fld_QueryType)
            SetOutputFormatType(Query.fld_OutputFormat)

            LoadSnippets()

            If MyAppSettings.RunQueryOnOpen Then
            End If

        Catch ex As Exception
            ' Any other setup failure goes to the application exception handler. The window stays
            ' open in whatever state it had reached.
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Commands are dispatched on the bar item's Tag, which holds each command's key.
    ''' Nothing is awaited, so the handler runs synchronously.
    ''' </summary>
    Private Async Sub RibbonControl1_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RibbonControl1.ItemClick

        ExecuteCommand(CStr(e.Item.Tag))

    End Sub
    ''' <summary>
    ''' Maps a command key to its action. A key that matches no Case does nothing.
    ''' </summary>
    Private Sub ExecuteCommand(cmd As String)

        ' The global exception stack is cleared first, so errors collected during this command are
        ' not mixed with earlier ones.
        GlobalExcStackReportingException.GlobalExceptionStackService?.Exceptions.Clear()
        Select Case cmd
            Case "Generate"
                ' The auto-run timer is turned off before a manual run.
                Me.tmrAutoRun.Enabled = False
                RunQuery(Nothing)
            Case "Run With Parameters"
                RunWithParameters()
            Case "ExportToExcel"
                If Me.Results Is Nothing Then
                    GlobalAppProperties.MessageBoxes.ShowError("No data.", "")
                    Exit Sub
                End If
                ' The export file name is the query name, or the window title when there is no
                ' query, with invalid file-name characters handled by ReplaceAll.
                grdReport.SaveAs(If(Query Is Nothing, Me.Text, Query.sfld_QueryName).ReplaceAll(Path.GetInvalidFileNameChars, " "))
            Case "Save Results to File"
                If Me.Results Is Nothing Then
                    GlobalAppProperties.MessageBoxes.ShowError("No data.", "")
                    Exit Sub
                End If
                SaveResultsToFile("")
            Case "ExportToDocument"
                If Me.Results Is Nothing Then
                    GlobalAppProperties.MessageBoxes.ShowError("No data.", "")
                    Exit Sub
                End If
                ExportResultsView("", False)
            Case "LogFormatProperties"
                ShowQueryProperties(0)
            Case "SaveChart"
                If Me.Results Is Nothing Then
                    GlobalAppProperties.MessageBoxes.ShowError("No data.", "")
                    Exit Sub
                End If
                SaveChartImage("")
            Case "Save"
                ' A query opened from a file is saved back to that file. Otherwise it is saved
                ' through SaveQuery, with the second argument taken from IsNewQuery.
                If FileName <> "" Then
                    SaveQueryToFile(False)
                Else
                    SaveQuery(False, Query?.IsNewQuery)
                End If
            ' Rename and Save As both pass True as the second argument and differ only in the
            ' first.
            Case "Rename"
                SaveQuery(False, True)
            Case "Save Query As..."
                SaveQuery(True, True)
            Case "Save to File"
                SaveQueryToFile(True)
            Case "PrintGrid"
                ExportResultsView("", True)
            Case "Chart Wizard"
                OpenChartWizard()
            Case "Chart Designer"
                OpenChartDesigner()
            Case "LIST_OF_COLUMNS"
                ShowListOfColumns()

            Case "Logparser Export Properties"
                LogFormatExportProperties()
            Case "Copy command line to Clipboard"
                CopyCommandLineToClipboard()
            Case "Dashboard Designer"
                OpenDashboardDesigner()
            Case "Open Pivot Grid"
                OpenPivotGrid()
            Case "TreeMap"
                OpenTreeMap()
            Case "Output File"
                ChooseOuputFile()

            Case "Copy Chart Image To Clipboard"
                CopyChartToClipboard()

            Case "Clear Grid Layout"
                ' After confirmation, the stored grid layout is blanked and the metadata is saved
                ' at once. The query is also marked dirty, because other query data still needs an
                ' explicit save.
                If GlobalAppProperties.MessageBoxes.ShowConfirm($"Are you sure you want to reset the data grid properties? Please note that you must also save the query if you want to keep the changes in the data set.", "") Then
                    grdReport.ClearLayout()
                    Query.MetaData.GridLayout = ""
                    Query.SaveMetaData()
                    IsDirty = True
                End If
            Case "Load chart properties"
                Call LoadChartProperties()
            Case "Save chart properties"
                Call SaveChartProperties()
            Case "Clear Chart Layout"
                ClearChartProperties()

            Case "Open Report"
                OpenReport(False)
            Case "Open Report File"
                OpenReport(True)
            Case "WYSIWYG Report Designer"
                OpenWysiwigReportDesigner()
            Case "Load Dashboard Layout"
                LoadDashboardProperties()
            Case "Save Dashboard Layout"
                SaveDashboardProperties()
            Case "Clear Dashboard Layout"
                ClearDashboardProperties()
            Case "Copy Dashboard Image To Clipboard"
                ucDashboardViewerEx.CopyDashboardToClipboard()
            Case "Insert Current Query Properties in the Query Editor"
                InsertQueryPropertiesInTheQueryEditor()
            Case "Save Dashboard Image"
                ' These three exports do nothing, and show no message, when the trial has expired.
                If Not MyAppSettings.IsTrialExpired Then ucDashboardViewerEx.ExportImage(If(Query Is Nothing, Me.Text, Query.sfld_QueryName).ReplaceAll(Path.GetInvalidFileNameChars, " "), True)
            Case "Save Dashboard Document"
                If Not MyAppSettings.IsTrialExpired Then ucDashboardViewerEx.ExportDocument(If(Query Is Nothing, Me.Text, Query.sfld_QueryName).ReplaceAll(Path.GetInvalidFileNameChars, " "), True)
            Case "Export Default Report"
                If Not MyAppSettings.IsTrialExpired Then ExportDefaultReport("")
            Case "Share"
                OpenShareDialogBox()
        End Select
    End Sub

#End Region
End Class
