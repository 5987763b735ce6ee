' Lists every query of the loaded query set in a grid grouped by query group, where rows are
' checked with checkboxes and ribbon commands act on the checked queries. Load configures the grid
' once and then calls LoadData, which builds a DataTable by walking the query set's group and
' query cursors. Ribbon clicks become command strings for ExecuteCommand, which hands the checked
' GUIDs to QueriesUIHelpers. SaveBatch writes the checked GUIDs to a batch file. LoadBatchFile
' reads such a file, checks the matching rows and stores its path in m_BatchPath, which every
' later run passes along.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports AlreLor.LogParserLizard.DataLayer

Public Class frmAllQueries

    ''' <summary>
    ''' When Nothing, LoadBatchFile asks the user whether to run the batch; otherwise its Run flag
    ''' decides without a prompt.
    ''' </summary>
    Public Property RunBatchParameters As RunQueryParameters = Nothing

    ''' <summary>
    ''' Stays empty until LoadBatchFile sets it, and is passed to every RunSelectedQueries call made
    ''' from this form.
    ''' </summary>
    Private m_BatchPath As String = ""

    Private Sub frmAllQueries_Load(sender As Object, e As EventArgs) Handles Me.Load
        GridControl1.Dock = DockStyle.Fill
        ' Paired with ResumeLayout below, so the many option changes are applied before the grid
        ' lays out again; LoadData runs only after layout resumes.
        GridControl1.SuspendLayout()


        GridView1.OptionsFind.AllowFindPanel = True
        GridView1.OptionsFind.AlwaysVisible = True
        GridView1.OptionsFind.ClearFindOnClose = True
        GridView1.OptionsFind.HighlightFindResults = True
        GridView1.OptionsFind.ShowCloseButton = False
        GridView1.OptionsFind.FindDelay = 700
        ' "*" makes the always-visible find panel search every column, filtering 700 ms after
        ' typing stops.
        GridView1.OptionsFind.FindFilterColumns = "*"
        GridView1.OptionsFind.FindMode = DevExpress.XtraEditors.FindMode.Always
        GridView1.OptionsFind.ShowClearButton = True
        GridView1.OptionsFind.ShowFindButton = False
        GridView1.OptionsFind.SearchInPreview = True

        GridView1.OptionsFilter.AllowColumnMRUFilterList = False
        GridView1.OptionsFilter.AllowMRUFilterList = False
        GridView1.OptionsFilter.AllowFilterEditor = False
        GridView1.OptionsFilter.AllowMultiSelectInCheckedFilterPopup = True
        GridView1.OptionsFilter.DefaultFilterEditorView = DevExpress.XtraEditors.FilterEditorViewMode.Text
        GridView1.OptionsFilter.ShowAllTableValuesInCheckedFilterPopup = True
        GridView1.OptionsFilter.ShowAllTableValuesInFilterPopup = False
        GridView1.OptionsFilter.UseNewCustomFilterDialog = False

        GridView1.OptionsSelection.MultiSelect = True
        GridView1.OptionsSelection.UseIndicatorForSelection = False
        GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        GridView1.OptionsSelection.EnableAppearanceFocusedRow = True
        ' Checked rows are the selection that GetSelectedQuerieGuids reads, so every command acts
        ' on checked rows only.
        GridView1.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect

        GridView1.OptionsView.ColumnAutoWidth = True
        GridView1.OptionsView.HeaderFilterButtonShowMode = DevExpress.XtraEditors.Controls.FilterButtonShowMode.SmartTag
        GridView1.OptionsView.EnableAppearanceEvenRow = True
        GridView1.OptionsView.EnableAppearanceOddRow = True
        GridView1.OptionsView.ShowIndicator = False
        GridView1.OptionsView.ShowGroupedColumns = True
        GridView1.OptionsView.NewItemRowPosition = NewItemRowPosition.None
        GridView1.OptionsBehavior.CacheValuesOnRowUpdating = DevExpress.Data.CacheRowValuesMode.Disabled

        GridView1.OptionsCustomization.AllowColumnMoving = False
        GridView1.OptionsCustomization.AllowColumnResizing = True
        GridView1.OptionsCustomization.AllowFilter = True
        GridView1.OptionsCustomization.AllowGroup = True
        GridView1.OptionsCustomization.AllowQuickHideColumns = False
        GridView1.OptionsCustomization.AllowRowSizing = False
        GridView1.OptionsCustomization.AllowSort = True
        GridView1.OptionsHint.ShowCellHints = True
        GridView1.OptionsHint.ShowColumnHeaderHints = True
        GridView1.OptionsHint.ShowFooterHints = True

        GridView1.OptionsBehavior.AutoExpandAllGroups = True
        GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        GridView1.OptionsBehavior.AllowFixedGroups = DevExpress.Utils.DefaultBoolean.False
        ' The view stays editable, but LoadData turns editing off for each data column, so cell
        ' values themselves can't be changed.
        GridView1.OptionsBehavior.Editable = True
        GridView1.OptionsBehavior.ReadOnly = False
        GridView1.OptionsBehavior.CopyToClipboardWithColumnHeaders = True

        GridControl1.ResumeLayout()
        LoadData()
    End Sub

    Private Sub frm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    End Sub


    Private Sub GridView1_MouseUp(sender As Object, e As MouseEventArgs) Handles GridView1.MouseUp
        If e.Button <> MouseButtons.Right Then Return

        Dim hInfo As GridHitInfo
        hInfo = GridView1.CalcHitInfo(e.Location)
        ' Group rows have negative handles, so the handle check below limits the menu to data
        ' rows.
        If hInfo.InRow OrElse hInfo.InRowCell Then
            Dim rowHandle As Integer = hInfo.RowHandle
            If rowHandle >= 0 Then
                ' If any rows are checked, the menu covers all checked queries, which need not
                ' include the clicked row; otherwise it covers only the clicked row's query.
                If GridView1.SelectedRowsCount > 0 Then
                    Dim menuManager As New SkinMenuManager(DevExpress.LookAndFeel.UserLookAndFeel.Default)
                    menuManager.ShowPopupMenu(QueriesUIHelpers.CreateContextMenuForQuery(Me.GetSelectedQuerieGuids()), Me.GridView1.GridControl, e.Location)
                Else
                    ' The cell value is converted implicitly to String, and New Guid throws if it
                    ' is not in a valid GUID format.
                    Dim strQG As String = GridView1.GetRowCellValue(rowHandle, "QueryGUID")
                    Dim qg As New Guid(strQG)
                    Dim menuManager As New SkinMenuManager(DevExpress.LookAndFeel.UserLookAndFeel.Default)
                    menuManager.ShowPopupMenu(QueriesUIHelpers.CreateContextMenuForQuery(qg), Me.GridView1.GridControl, e.Location)
                End If
            End If
        End If
    End Sub

    Private Async Sub RibbonControl1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RibbonControl1.ItemClick
        Try
            ' The command runs inside the working indicator. A TargetInvocationException is
            ' unwrapped below, so the handler receives the exception raised by the command itself.
            Await AlreLor.WinForms.WorkingIndicator.Current.Execute(Me, True, Sub()
                                                                                     If TypeOf e.Item Is DevExpress.XtraBars.BarButtonItem Then
                                                                                         ' Tag takes priority as the command key, and the
                                                                                         ' caption is used when Tag is Nothing or empty; for
                                                                                         ' example, a button captioned "Save Batch" with no
                                                                                         ' tag yields "Save Batch". Items that aren't
                                                                                         ' BarButtonItem do nothing.
                                                                                         ExecuteCommand(If(String.IsNullOrEmpty(e.Item.Tag?.ToString()), e.Item.Caption, e.Item.Tag.ToString()))
                                                                                     End If
                                                                                 End Sub, True)
        Catch ex As Reflection.TargetInvocationException
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex.InnerException)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub


    Private Sub ExecuteCommand(cmd As String)
        ' Clears the global exception list before each command; the null-conditional skips this
        ' when no service is registered.
        AlreLor.Services.GlobalExcStackReportingException.GlobalExceptionStackService?.Exceptions.Clear()

        Me.GridView1.FocusedColumn = Nothing

        ' A string that matches no case is ignored. The two Run commands differ only in the
        ' Boolean passed to RunSelectedQueries.
        Select Case cmd
            Case "Run With Parameters"
                QueriesUIHelpers.RunSelectedQueries(GetSelectedQuerieGuids(), True, m_BatchPath)
            Case "Run Selected Queries"
                QueriesUIHelpers.RunSelectedQueries(GetSelectedQuerieGuids(), False, m_BatchPath)
            Case "Open Selected Queries"
                QueriesUIHelpers.OpenQueries(GetSelectedQuerieGuids())
            Case "Delete Selected Queries"
                QueriesUIHelpers.DeleteSelectedQueries(GetSelectedQuerieGuids())
            Case "MoveToGroup"
                QueriesUIHelpers.MoveSelectedQueries(GetSelectedQuerieGuids())
            Case "Reload Query Set"
                ' The main form's query set must be reloaded first, because LoadData reads that
                ' set.
                GlobalAppProperties.AppForms?.AppMainForm?.LoadQueries(Guid.Empty)
                Me.LoadData()
            Case "Save Batch"
                SaveBatch()
        End Select


    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        If GridView1.SelectedRowsCount > 0 Then
            ' DoubleClick gives no location, so the cursor position is converted to grid client
            ' coordinates for the hit test.
            Dim mousePosition As Point = GridView1.GridControl.PointToClient(Control.MousePosition)
            DoRowDoubleClick(GridView1, mousePosition)
        End If
    End Sub

    Private Sub GridView1_ShowFilterPopupListBox(sender As Object, e As FilterPopupListBoxEventArgs) Handles GridView1.ShowFilterPopupListBox
        Dim i As Integer = 0
        ' Removes the "(Custom)", "(Blanks)" and "(Non blanks)" entries. After each removal the
        ' index goes back to 0 and the scan restarts. For example, with [A, (Custom), (Blanks)],
        ' removing index 1 restarts the scan, which then finds (Blanks) at index 1.
        While i < e.ComboBox.Items.Count
            Dim item As String = CType(e.ComboBox.Items(i), FilterItem).Text
            If item = "(Custom)" OrElse item = "(Blanks)" OrElse item = "(Non blanks)" Then
                e.ComboBox.Items.RemoveAt(i)
                i = 0
            Else
                i += 1
            End If
        End While
    End Sub

    Public Sub LoadData()
        ' Without a query set this returns early, and the grid keeps whatever DataSource it had.
        If GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet Is Nothing Then
            GlobalAppProperties.MessageBoxes.ShowError("No query set is loaded. Please load one from the application menu.", "")
            Return
        End If

        ' Columns are added without a type, so DataTable stores them as String.
        Dim dt As New DataTable
        dt.Columns.Add("QueryGUID")
        dt.Columns.Add("QueryName")
        dt.Columns.Add("Description")
        dt.Columns.Add("Query")
        dt.Columns.Add("QueryType")
        dt.Columns.Add("QueryGroupName")

        ' Nested cursor walk: for each group, the queries cursor is rewound and scanned in full,
        ' and queries whose group GUID matches the current group are added. A query whose group
        ' GUID matches no group never appears. The rewind is required because the previous pass
        ' left the shared cursor at EOF.
        With GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Groups
            .Rewind()
            Do Until .EOF
                Dim groupName = .sfld_QueryGroupName
                With GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries
                    .Rewind()
                    Do Until .EOF
                        Dim newRow As DataRow = Nothing
                        Try
                            If GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries.fld_QueryGroupGUID = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Groups.fld_QueryGroupGUID Then
                                newRow = dt.NewRow
                                newRow("QueryGUID") = .fld_QueryGUID
                                newRow("QueryGroupName") = groupName
                                newRow("QueryName") = .fld_QueryName
                                newRow("Description") = .fld_Description
                                newRow("Query") = .fld_Query
                                newRow("QueryType") = .QueryInputFormat
                                dt.Rows.Add(newRow)
                            End If
                        Catch ex As Exception
                            If newRow IsNot Nothing Then
                                newRow("Description") = $"Error loading query {.fld_QueryName} with ID {.fld_QueryGUID} from the query set. Other queries will load normally. Details: " & ex.Message
                                dt.Rows.Add(newRow)
                            End If
                        End Try
                        ' MoveNext sits outside the Try, so the loop advances even after a failing
                        ' query.
                        .MoveNext()
                    Loop
                End With
                .MoveNext()

            Loop
        End With

        ' Binding generates the grid columns from the DataTable, so the names used below must
        ' match those added above.
        GridControl1.DataSource = dt
        ' The GUID column is hidden, but the selection, menu and batch code all read it.
        GridView1.Columns("QueryGUID").Visible = False
        GridView1.Columns("QueryName").OptionsFilter.AllowFilter = False
        GridView1.Columns("Description").OptionsFilter.AllowFilter = False
        GridView1.Columns("Query").OptionsFilter.AllowFilter = False
        GridView1.Columns("QueryName").OptionsColumn.AllowEdit = False
        GridView1.Columns("Description").OptionsColumn.AllowEdit = False
        GridView1.Columns("Query").OptionsColumn.AllowEdit = False
        GridView1.Columns("QueryType").OptionsColumn.AllowEdit = False
        GridView1.Columns("QueryGroupName").OptionsColumn.AllowEdit = False
        ' Grouping by group name, together with AutoExpandAllGroups, shows each group expanded.
        GridView1.Columns("QueryGroupName").Group()

    End Sub



    Private Function GetSelectedQuerieGuids() As Guid()
        Me.GridView1.FocusedColumn = Nothing
        ' GetSelectedRows returns row handles. Negative handles belong to group rows and are
        ' skipped.
        Dim selectedRows() As Integer = GridView1.GetSelectedRows
        Dim selectedGuids As New List(Of Guid)
        For Each r As Integer In selectedRows
            If r >= 0 Then
                selectedGuids.Add(New Guid(GridView1.GetDataRow(r)("QueryGUID").ToString()))
            End If
        Next

        Return selectedGuids.ToArray()
    End Function

    Private Sub SaveBatch()
        Me.GridView1.FocusedColumn = Nothing

        ' A Nothing result means the dialog was cancelled, and no file is written.
        Dim saveFile As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService).ShowSaveFile("Log Parser Lizard Batch", "Log Parser Lizard batch file (*.lplbat)|*.lplbat", Nothing, 0)
        If saveFile IsNot Nothing Then
            AlreLor.WinForms.GlobalProperties.AppForms.StatusBarText = $"Saving batch file: {saveFile}"
            Dim batchContent As New System.Text.StringBuilder
            ' LoadBatchFile skips the first line whatever its content, so this header must stay a
            ' single line. One GUID per line follows it.
            batchContent.Append("#Log Parser Lizard v2.8.0 Batch file")
            batchContent.Append(vbNewLine)
            For Each r In GetSelectedQuerieGuids()
                batchContent.Append(r.ToString())
                batchContent.Append(vbNewLine)
            Next

            ' WriteAllText replaces an existing file of the same name.
            IO.File.WriteAllText(saveFile, batchContent.ToString)
        End If
    End Sub


    Public Sub LoadBatchFile(path As String)
        ' Loads the grid if it has no data yet. If no query set exists, DataSource stays Nothing
        ' and no rows get selected.
        If Me.GridView1.DataSource Is Nothing Then LoadData()
        Dim batchContent As String = IO.File.ReadAllText(path)
        Dim batchGuids As New List(Of Guid)
        ' Each token is trimmed below, so stray line-break characters left by the split don't
        ' affect parsing.
        Dim tokens = batchContent.Split(vbNewLine)
        Dim first As Boolean = True
        For Each line In tokens
            Try
                If first Then
                    first = False
                    Continue For
                End If

                ' Blank lines are ignored. A line that is not a valid GUID throws, is passed to
                ' the debug handler and is skipped, while the remaining lines still load.
                If line.Trim <> "" Then
                    batchGuids.Add(New Guid(line.Trim))
                End If

            Catch ex As Exception
                GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
            End Try
        Next


        ' Checks each data row whose GUID appears in the batch. GUIDs with no matching row are
        ' ignored, and rows that were already checked stay checked.
        For i = 0 To GridView1.DataRowCount - 1
            Dim queryGuid As New Guid(GridView1.GetRow(i)("QueryGUID").ToString())
            Dim idx As Integer = batchGuids.IndexOf(queryGuid)
            If idx >= 0 Then
                GridView1.SelectRow(i)
            End If
        Next

        ' The path is stored before any run, so later Run commands from the ribbon pass it as
        ' well.
        m_BatchPath = path

        ' Without parameters the user confirms interactively; with parameters, only their Run flag
        ' starts the checked queries.
        If RunBatchParameters Is Nothing Then
            If GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to run the batch now?", "") Then
                QueriesUIHelpers.RunSelectedQueries(GetSelectedQuerieGuids(), True, m_BatchPath)
            End If
        Else
            If RunBatchParameters.Run Then
                QueriesUIHelpers.RunSelectedQueries(GetSelectedQuerieGuids(), True, m_BatchPath)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Opens the row under the given point in the main form. Hits outside rows, and on group rows
    ''' (negative handles), do nothing.
    ''' </summary>
    Private Sub DoRowDoubleClick(view As GridView, pt As Point)
        Dim info As GridHitInfo
        info = view.CalcHitInfo(pt)
        If info.InRow OrElse info.InRowCell Then
            Dim rowHandle As Integer = (info.RowHandle)
            If rowHandle >= 0 Then
                Dim strQG As String = GridView1.GetRowCellValue(rowHandle, "QueryGUID")
                Dim qg As New Guid(strQG)
                GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(qg)
            End If
        End If
    End Sub
End Class
