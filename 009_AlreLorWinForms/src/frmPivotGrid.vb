' Hosts a pivot browser control and drives it from a ribbon. Clicks on ribbon buttons go through
' RibbonControl1_ItemClick into ExecuteCommand, which picks a command from each item's Tag or
' caption. The commands cover export, layout files, clipboard copies, sharing, email and adding
' formula fields. Load copies the grid's view options into the ribbon check items, and the
' CheckedChanged handlers write each check back, so the ribbon and the grid options stay in step.
' Callers supply data through LoadData, and Export, ExportView, grid copy and email stop early
' once the trial flag reports expiry.
Imports System.IO
Imports System.Reflection
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Commands
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Localization
Imports DevExpress.XtraExport
Imports DevExpress.XtraPivotGrid
Imports AlreLor.Extensions
Imports AlreLor.Services
Imports AlreLor.Services.UI
Imports AlreLor.WinFormsCS


Public Class frmPivotGrid
    ''' <summary>
    ''' Raised only by SaveLayout, after the layout XML has been written, and carries the path the
    ''' user chose.
    ''' </summary>
    Public Event LayoutSaved(sender As frmPivotGrid, fileName As String)

    Private Sub frmPivotGrid_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Collapsing the chart group and expanding the field group sets the starting view every
        ' time the form opens.
        BrowserPivot2.Dock = DockStyle.Fill
        BrowserPivot2.grpPivotChar.Expanded = False
        BrowserPivot2.grpFields.Expanded = True

        'load grid options 
        chkCompact.Checked = BrowserPivot2.pivotGrid.OptionsView.RowTotalsLocation = PivotRowTotalsLocation.Tree

        chkShowColumnTotals.Checked = BrowserPivot2.pivotGrid.OptionsView.ShowColumnTotals
        chkShowRowTotals.Checked = BrowserPivot2.pivotGrid.OptionsView.ShowRowTotals

        chkShowRowGrandTotals.Checked = BrowserPivot2.pivotGrid.OptionsView.ShowRowGrandTotals
        btnShowColumnGrandTotals.Checked = BrowserPivot2.pivotGrid.OptionsView.ShowColumnGrandTotals

        chkColumnTotalsPositionLeft.Checked = BrowserPivot2.pivotGrid.OptionsView.ColumnTotalsLocation = PivotTotalsLocation.Near

        chkCaseSensitive.Checked = BrowserPivot2.pivotGrid.OptionsData.CaseSensitive
        chkHrizonatalLines.Checked = BrowserPivot2.pivotGrid.OptionsView.ShowHorzLines
        btnVerticalLines.Checked = BrowserPivot2.pivotGrid.OptionsView.ShowVertLines


        'load column and row total location
        If BrowserPivot2.pivotGrid.OptionsView.RowTotalsLocation = PivotRowTotalsLocation.Tree Then
            ' A Tree location is the compact layout, so the top/bottom toggle is cleared because
            ' Near and Far only apply outside compact mode.
            chkCompact.Checked = True
            btnRowTotalsTop.Checked = False
        Else
            chkCompact.Checked = False
            ' Near maps to the top toggle being checked, and Far leaves it unchecked.
            btnRowTotalsTop.Checked = BrowserPivot2.pivotGrid.OptionsView.RowTotalsLocation = PivotRowTotalsLocation.Near
        End If
    End Sub

    Private Sub frmPivotGrid_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' When Extensions is Nothing the comparison yields Nothing rather than True, so the form
        ' stays open.
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired = True Then
            Close()
        End If
    End Sub

    Private Sub RibbonControl1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles RibbonControl1.ItemClick
        Try
            If TypeOf e.Item Is BarButtonItem Then
                ' A non-empty Tag wins over the caption; for example, a button with no Tag and
                ' caption "Export" dispatches "Export". Check items are not BarButtonItems, so
                ' they skip this path and rely on their own CheckedChanged handlers.
                ExecuteCommand(If(String.IsNullOrEmpty(e.Item.Tag?.ToString()), e.Item.Caption, e.Item.Tag.ToString()))
            End If

        Catch ex As TargetInvocationException
            GlobalProperties.ExceptionHandler.HandleAppException(ex.InnerException)
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The value is passed straight to the browser control as its data source; nothing is validated
    ''' or copied here.
    ''' </summary>
    Public Sub LoadData(value As Object)
        BrowserPivot2.DataSource = value
    End Sub


    Private Sub ExecuteCommand(cmd As String)
        'clear Stack reporting infos 
        GlobalExcStackReportingException.GlobalExceptionStackService?.Exceptions.Clear()

        ' The strings must match a Tag or caption exactly, with the same case and spelling as
        ' written here, and any string that matches no case does nothing.
        Select Case cmd
            Case "Export"
                Export()
            Case "Export view"
                ExportView()
            Case "Save Layout"
                SaveLayout()
            Case "Load Layout"
                LoadLayout()
            Case "Clear layout"
                ClearLayout()
            Case "SaveChart"
                BrowserPivot2.PivotChartControl1.SaveChart("")
            Case "Copy Chart Image To Clipboard"
                BrowserPivot2.PivotChartControl1.CopyChartToClipboard()
            Case "Copy grid to clipboard"
                CopyGridDataToClipboard()
            Case "PrintGrid"
                ' The field group is collapsed before the layout control's print preview, as
                ' ExportView does before exporting the layout.
                BrowserPivot2.grpFields.Expanded = False
                BrowserPivot2.LayoutControl1.ShowRibbonPrintPreview()
            Case "Copy selection w/ headers"
                ' The user's setting is saved and then restored in Finally, so it comes back even
                ' if the copy throws.
                Dim oldVal = BrowserPivot2.pivotGrid.OptionsBehavior.CopyToClipboardWithFieldValues
                Try
                    BrowserPivot2.pivotGrid.OptionsBehavior.CopyToClipboardWithFieldValues = True
                    BrowserPivot2.pivotGrid.Cells.CopySelectionToClipboard()
                Finally
                    BrowserPivot2.pivotGrid.OptionsBehavior.CopyToClipboardWithFieldValues = oldVal
                End Try
            Case "Copy selection w/o headers"
                Dim oldVal = BrowserPivot2.pivotGrid.OptionsBehavior.CopyToClipboardWithFieldValues
                Try
                    BrowserPivot2.pivotGrid.OptionsBehavior.CopyToClipboardWithFieldValues = False
                    BrowserPivot2.pivotGrid.Cells.CopySelectionToClipboard()
                Finally
                    BrowserPivot2.pivotGrid.OptionsBehavior.CopyToClipboardWithFieldValues = oldVal
                End Try
            Case "Add Filed"
                AddField()
            Case "Share"
                OpenShareDialogBox()
            Case "Send by email"
                OpenSendMailDialogBox()
            Case "togleFields"
                BrowserPivot2.grpFields.Expanded = Not BrowserPivot2.grpFields.Expanded
            Case "togleChart"
                BrowserPivot2.grpPivotChar.Expanded = Not BrowserPivot2.grpPivotChar.Expanded
        End Select
    End Sub


#Region "ModuleSpecificcapabilities"

    ''' <summary>
    ''' Exports only the pivot grid, not the surrounding layout, and picks the format from the
    ''' chosen file's ending.
    ''' </summary>
    Private Sub Export()
        'get the file path
        Dim filePath = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)().ShowSaveFile(Me.Text, "Excel 2007 file (*.xlsx)|*.xlsx|Excel file (*.xls)|*.xls|PDF document (*.pdf)|*.pdf|Text file (*.txt)|*.txt|HTML file (*.html)|*.html|Image (*.png)|*.png|Web Archive, single file (*.mht)|*.mht|Rich Text Format (*.rtf)|*.rtf|Comma Separated Values (CSV) file (*.csv)|*.csv", Nothing, 0)

        ' A cancelled dialog returns Nothing. The trial check comes after the dialog, so with an
        ' expired trial the user still picks a path and nothing is written.
        If filePath Is Nothing Then Return
        If GlobalProperties.AppContext.Extensions.IsTrialExpired Then Return

        'Save the file
        GlobalProperties.AppForms.StatusBarText = "Saving file..."
        With BrowserPivot2.pivotGrid
            ' Endings are matched without the dot and ignoring case. For example, "Data.XLSX" goes
            ' to ExportToXlsx, and "data.log" matches no branch and falls through to plain text.
            If (filePath.EndsWith("xlsx", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToXlsx(filePath)
            ElseIf (filePath.EndsWith("xls", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToXls(filePath)
            ElseIf (filePath.EndsWith("pdf", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToPdf(filePath)
            ElseIf (filePath.EndsWith("txt", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToText(filePath)
            ElseIf (filePath.EndsWith("html", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToHtml(filePath)
            ElseIf (filePath.EndsWith("png", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToImage(filePath)
            ElseIf (filePath.EndsWith("mht", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToMht(filePath)
            ElseIf (filePath.EndsWith("rtf", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToRtf(filePath)
            ElseIf (filePath.EndsWith("csv", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToCsv(filePath)
            Else
                .ExportToText(filePath)
            End If

            ' This is reached only when the export returned normally; an exception skips it and
            ' goes to the ribbon handler's catch.
            HelpersUI.ReportFileSaved(filePath)
        End With
    End Sub

    ''' <summary>
    ''' Exports the whole layout control instead of the grid alone, so the chart is included when
    ''' shown. It offers no PNG or CSV filter and opens on filter index 3.
    ''' </summary>
    Private Sub ExportView()
        'get the file path
        Dim filePath = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)().ShowSaveFile(Me.Text, "Excel 2007 file (*.xlsx)|*.xlsx|Excel file (*.xls)|*.xls|PDF document (*.pdf)|*.pdf|Text file (*.txt)|*.txt|HTML file (*.html)|*.html|Web Archive, single file (*.mht)|*.mht|Rich Text Format (*.rtf)|*.rtf", Nothing, 3)


        If filePath Is Nothing Then Return
        If GlobalProperties.AppContext.Extensions.IsTrialExpired Then Return

        'Save the file
        GlobalProperties.AppForms.StatusBarText = "Saving file..."
        ' The field group is collapsed before export and is not expanded again afterwards.
        BrowserPivot2.grpFields.Expanded = False
        With BrowserPivot2.LayoutControl1
            If (filePath.EndsWith("xlsx", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToXlsx(filePath)
            ElseIf (filePath.EndsWith("xls", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToXls(filePath)
            ElseIf (filePath.EndsWith("pdf", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToPdf(filePath)
            ElseIf (filePath.EndsWith("txt", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToText(filePath)
            ElseIf (filePath.EndsWith("html", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToHtml(filePath)

            ElseIf (filePath.EndsWith("mht", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToMht(filePath)
            ElseIf (filePath.EndsWith("rtf", StringComparison.OrdinalIgnoreCase)) Then
                .ExportToRtf(filePath)
            Else
                .ExportToText(filePath)
            End If

            HelpersUI.ReportFileSaved(filePath)
        End With
    End Sub

    ''' <summary>
    ''' No trial check applies here, and a cancelled dialog writes nothing and raises no event.
    ''' </summary>
    Private Sub SaveLayout()
        Dim pivotFile = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)().ShowSaveFile(Me.Text, "Pivot grid layout file (*.lplpglf)|*.lplpglf", Nothing, 0)
        If pivotFile IsNot Nothing Then
            BrowserPivot2.pivotGrid.SaveLayoutToXml(pivotFile)

            RaiseEvent LayoutSaved(Me, pivotFile)
        End If
    End Sub


    ''' <summary>
    ''' With an empty name the user is asked for a file. The result is the path that was used, or ""
    ''' when the dialog was cancelled. If restoring fails, the error goes to the warning handler and
    ''' the attempted name is still returned, so callers cannot tell a failed load from a good one
    ''' by the result alone.
    ''' </summary>
    Public Function LoadLayout(Optional fname As String = "") As String
        Try
            If fname = "" Then
                Dim newFileName = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowOpenFile("Pivot grid layout file (*.lplpglf)|*.lplpglf", 0, Nothing)
                If newFileName IsNot Nothing Then
                    fname = newFileName
                Else
                    fname = ""
                End If
            End If
            If fname <> "" Then BrowserPivot2.pivotGrid.RestoreLayoutFromXml(fname)
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleWarningException(ex)
        End Try
        Return fname
    End Function

    Public Sub ClearLayout()
        Try
            ' The reset runs only after the user confirms, and errors are reported as warnings
            ' rather than app exceptions.
            If GlobalProperties.MessageBoxes.ShowConfirm("Are you sure you want to reset the current view?", "") Then
                BrowserPivot2.ClearLayout()
            End If
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleWarningException(ex)
        End Try
    End Sub

    Protected Sub CopyGridDataToClipboard()
        ' An expired trial blocks the whole-grid copy, but the "Copy selection" commands in
        ' ExecuteCommand have no such check.
        If GlobalProperties.AppContext.Extensions.IsTrialExpired Then Return
        BrowserPivot2.CopyToClipboard()
    End Sub

    Public Sub AddField()
        Dim fieldName As String = ""

        ' The loop asks again until the name is unused or empty. For example, entering an existing
        ' "Sales" shows the error and prompts again, and an empty result leaves without adding
        ' anything.
        Do
            fieldName = InputBox.Show("Please enter a column name. After adding it, right-click the new field to set the formula expression and/or field properties.", "New formula column", "Formula column")
            If fieldName = "" Then Exit Sub
            If BrowserPivot2.pivotGrid.Fields(fieldName) IsNot Nothing Then
                GlobalProperties.MessageBoxes.ShowError("A field named '" & fieldName & "' already exists. Please choose a different column name.", "")
            End If
        Loop While BrowserPivot2.pivotGrid.Fields(fieldName) IsNot Nothing


        ' The field is a decimal unbound field in the data area with expression "0", so every cell
        ' reads zero until the user edits the formula in the editor opened below.
        Dim field As New PivotGridField(fieldName, PivotArea.DataArea) With {
            .UnboundType = UnboundColumnType.Decimal,
            .UnboundExpression = "0"
        }
        field.Options.ShowUnboundExpressionMenu = True
        field.Visible = True

        BrowserPivot2.pivotGrid.Fields.Add(field)
        BrowserPivot2.pivotGrid.ShowUnboundExpressionEditor(field)
    End Sub

    Private Sub OpenShareDialogBox()
        ' The form title is trimmed and passed with the invalid file name characters and a space
        ' to ReplaceAll to build a base file name for the temp files.
        Dim safeFileName = Me.Text.Trim().ReplaceAll(Path.GetInvalidFileNameChars(), " ")
        Dim fileExportations As New List(Of frmFileSharingWizard.FileExportDelegate)

        ' No files are written here. The wizard receives target paths in the temp folder, together
        ' with delegates that produce the files on demand.
        Dim excelFilePath = Path.Combine(Path.GetTempPath(), safeFileName + ".xlsx")
        Dim pdfFilePath = Path.Combine(Path.GetTempPath(), safeFileName + ".pdf")

        fileExportations.Add(
            New frmFileSharingWizard.FileExportDelegate With {
                .FilePath = excelFilePath,
                .ExportDelegate = Sub(fname As String) BrowserPivot2.pivotGrid.ExportToXlsx(fname)
                }
            )

        fileExportations.Add(
            New frmFileSharingWizard.FileExportDelegate With {
                .FilePath = pdfFilePath,
                .ExportDelegate = Sub(fname As String)
                                      ' The PDF delegate collapses the field group and exports the
                                      ' whole layout, while the Excel delegate exports the grid
                                      ' only.
                                      BrowserPivot2.grpFields.Expanded = False
                                      BrowserPivot2.LayoutControl1.ExportToPdf(fname)
                                  End Sub
                }
            )

        CommonUiDialogs.ShowFileSharingWizard(fileExportations, True)
    End Sub

    Private Sub OpenSendMailDialogBox()
        ' When Extensions is Nothing the condition is Nothing, which If treats as false, so the
        ' email proceeds.
        If GlobalProperties.AppContext.Extensions?.IsTrialExpired Then Return

        Dim safeFileName = Me.Text.Trim().ReplaceAll(Path.GetInvalidFileNameChars(), " ")
        Dim excelFilePath = Path.Combine(Path.GetTempPath(), safeFileName + ".xlsx")

        Try
            safeFileName = Path.Combine(Path.GetTempPath(), safeFileName)

            ' The grid is exported to the temp workbook first, so the email client call receives
            ' an existing file.
            BrowserPivot2.pivotGrid.ExportToXlsx(excelFilePath)

            CommonUiDialogs.ShowEmailClient(excelFilePath, True)

        Finally
            ' The workbook is deleted once ShowEmailClient returns or throws, so the temp file
            ' exists only for the length of that call.
            If File.Exists(excelFilePath) Then File.Delete(excelFilePath)
        End Try
    End Sub
#End Region

#Region "ShowPropertiesLogic"

    ''' <summary>
    ''' Each handler in this region writes its item's checked state straight into the matching grid
    ''' option; Load performs the reverse copy.
    ''' </summary>
    Private Sub chkShowColumnTotals_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkShowColumnTotals.CheckedChanged
        BrowserPivot2.pivotGrid.OptionsView.ShowColumnTotals = chkShowColumnTotals.Checked
    End Sub

    Private Sub chkShowRowTotals_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkShowRowTotals.CheckedChanged
        BrowserPivot2.pivotGrid.OptionsView.ShowRowTotals = chkShowRowTotals.Checked
    End Sub


    ''' <summary>
    ''' Compact mode forces row totals on and uses the Tree location. Turning it off restores Near
    ''' or Far from the top toggle and ShowRowTotals from its own check. For example, with row
    ''' totals unchecked, compact still shows them, and leaving compact hides them again.
    ''' </summary>
    Private Sub chkCompact_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkCompact.CheckedChanged
        If chkCompact.Checked Then
            BrowserPivot2.pivotGrid.OptionsView.ShowRowTotals = True
            BrowserPivot2.pivotGrid.OptionsView.RowTotalsLocation = PivotRowTotalsLocation.Tree
        Else
            BrowserPivot2.pivotGrid.OptionsView.RowTotalsLocation = If(btnRowTotalsTop.Checked, PivotRowTotalsLocation.Near, PivotRowTotalsLocation.Far)
            BrowserPivot2.pivotGrid.OptionsView.ShowRowTotals = chkShowRowTotals.Checked
        End If
    End Sub

    ''' <summary>
    ''' Choosing a top or bottom position leaves compact mode by clearing chkCompact. When that
    ''' changes the check, chkCompact's handler runs and sets the location again from
    ''' btnRowTotalsTop.
    ''' </summary>
    Private Sub btnRowTotalsTop_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles btnRowTotalsTop.CheckedChanged
        If btnRowTotalsTop.Checked Then
            BrowserPivot2.pivotGrid.OptionsView.RowTotalsLocation = PivotRowTotalsLocation.Near
        Else
            BrowserPivot2.pivotGrid.OptionsView.RowTotalsLocation = PivotRowTotalsLocation.Far
        End If
        chkCompact.Checked = False
    End Sub

    ''' <summary>
    ''' Near puts column totals before the values, and Far puts them after.
    ''' </summary>
    Private Sub chkColumnTotalsPositionLeft_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkColumnTotalsPositionLeft.CheckedChanged
        BrowserPivot2.pivotGrid.OptionsView.ColumnTotalsLocation = If(chkColumnTotalsPositionLeft.Checked, PivotTotalsLocation.Near, PivotTotalsLocation.Far)
    End Sub

    ''' <summary>
    ''' The handler is attached to chkCaseSensitive and controls case-sensitive grouping of data
    ''' values, whatever its method name suggests.
    ''' </summary>
    Private Sub chkValuesPositionRows_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkCaseSensitive.CheckedChanged
        BrowserPivot2.pivotGrid.OptionsData.CaseSensitive = chkCaseSensitive.Checked
    End Sub

    ''' <summary>
    ''' Only the column grand totals are affected; row grand totals have their own item below.
    ''' </summary>
    Private Sub btnShowColumnGrandTotals_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles btnShowColumnGrandTotals.CheckedChanged
        BrowserPivot2.pivotGrid.OptionsView.ShowColumnGrandTotals = btnShowColumnGrandTotals.Checked
    End Sub

    Private Sub chkShowRowGrandTotals_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkShowRowGrandTotals.CheckedChanged
        BrowserPivot2.pivotGrid.OptionsView.ShowRowGrandTotals = chkShowRowGrandTotals.Checked
    End Sub

    Private Sub chkHrizonatalLines_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkHrizonatalLines.CheckedChanged
        BrowserPivot2.pivotGrid.OptionsView.ShowHorzLines = chkHrizonatalLines.Checked
    End Sub

    Private Sub btnVerticalLines_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles btnVerticalLines.CheckedChanged
        BrowserPivot2.pivotGrid.OptionsView.ShowVertLines = btnVerticalLines.Checked
    End Sub

#End Region

End Class
