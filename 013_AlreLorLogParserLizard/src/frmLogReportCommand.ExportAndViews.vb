' Builds printable and exportable output from the results form and manages chart, dashboard and
' focus state around it. ExportResultsView assembles one DevExpress PrintingSystem whose composite
' link stacks a title, the dashboard, the chart and the grid, in that order and only for views
' that are shown, then either opens a preview or exports by file extension. ExportDefaultReport
' does the same for a Snap report file stored in the query metadata, bound to Results.Data. The
' Focus helpers move keyboard focus to the query editor or the first visible results view. The
' rest load, save and clear chart and dashboard layouts and insert a batch-properties line into
' the query text.
Imports AlreLor.Extensions

Partial Public Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' With no fname and no preview, a save dialog asks for the path, and only a path picked there
    ''' turns on the per-format export options dialog. An fname passed by the caller is exported
    ''' silently with default options. The extension of fname picks the export format.
    ''' </summary>
    Private Sub ExportResultsView(Optional ByVal fname As String = "", Optional ByVal bPrintPreview As Boolean = False)
        ' Without results there is nothing to print, so no dialog is shown either.
        If Results Is Nothing Then Return

        Dim bAskOptions As Boolean = False
        If fname = "" AndAlso Not bPrintPreview Then
            ' The suggested file name is the query name, or the form caption when Query is
            ' Nothing, run through ReplaceAll with the invalid file-name characters and a space.
            ' The filter lists PDF first, and index 0 is passed.
            Dim res As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowSaveFile(If(Query Is Nothing, Me.Text, Query.sfld_QueryName).ReplaceAll(System.IO.Path.GetInvalidFileNameChars, " "),
                                                                                                                        "Portable Document Format (*.pdf)|*.pdf|Excel 2007 files (*.xlsx)|*.xlsx|Excel files (*.xls)|*.xls|Word RTF file (*.rtf)|*.rtf|HTML file (*.html)|*.html|MHT file (*.mht)|*.mht|JPEG image (*.jpg)|*.jpg|Text CSV file (*.csv)|*.csv|Text file (*.txt)|*.txt|All files (*.*)|*.*", Nothing, 0)
            If res Is Nothing Then Return
            fname = res
            ' Set only on this path, so callers that pass a file name never see the export options
            ' dialog.
            bAskOptions = True
        End If

        ' Checked after the save dialog, so the user can pick a path and still have nothing
        ' written.
        If MyAppSettings.IsTrialExpired Then
            Return
        End If

        ' Serializes export and preview builds on this form; they share the chrtprnt field, which
        ' a second build running at the same time would overwrite.
        SyncLock Me
            Dim ps As DevExpress.XtraPrinting.PrintingSystem = New DevExpress.XtraPrinting.PrintingSystem()
            Try
                ' The same sanitized name as the save dialog suggestion; it also becomes the PDF
                ' title and the header text.
                ps.Document.Name = If(Query Is Nothing, Me.Text, Query.sfld_QueryName).ReplaceAll(System.IO.Path.GetInvalidFileNameChars, " ")
                ps.ShowPrintStatusDialog = True

                ' Exporting from inside the preview window then does not open the written file
                ' afterwards.
                ps.ExportOptions.PrintPreview.ActionAfterExport = DevExpress.XtraPrinting.ActionAfterExport.None

                ps.ExportOptions.Pdf.DocumentOptions.Title = ps.Document.Name
                ps.ExportOptions.Pdf.DocumentOptions.Author = "Log Parser Lizard - AlreLor (www.alrelor.example)"
                ps.ExportOptions.Pdf.DocumentOptions.Application = "Log Parser Lizard"
                ps.ExportOptions.Pdf.ConvertImagesToJpeg = False

                ' CSV output is written as UTF-8 whatever export options the user later edits.
                ps.ExportOptions.Csv.Encoding = System.Text.Encoding.UTF8

                ps.ExportOptions.Image.Format = System.Drawing.Imaging.ImageFormat.Jpeg

                ' Unregistered builds get a text watermark; ShowBehind False draws it over the
                ' content, not under it.
                If Not GlobalAppProperties.LicenseHelpers.IsRegisteredProduct Then
                    ps.Watermark.Text = "LOG PARSER LIZARD - TRIAL"
                    ps.Watermark.TextTransparency = 160
                    ps.Watermark.ShowBehind = False
                End If

                'Hide toolbar buttons that will have no effect
                If ps.GetCommandVisibility(DevExpress.XtraPrinting.PrintingSystemCommand.FindText) <> DevExpress.XtraPrinting.CommandVisibility.None Then
                    ps.SetCommandVisibility(DevExpress.XtraPrinting.PrintingSystemCommand.FindText, DevExpress.XtraPrinting.CommandVisibility.None)
                End If
                If ps.GetCommandVisibility(DevExpress.XtraPrinting.PrintingSystemCommand.SearchText) <> DevExpress.XtraPrinting.CommandVisibility.None Then
                    ps.SetCommandVisibility(DevExpress.XtraPrinting.PrintingSystemCommand.SearchText, DevExpress.XtraPrinting.CommandVisibility.None)
                End If
                ' Page setup stays available in the preview toolbar, while find and search were
                ' hidden just above.
                ps.SetCommandVisibility(DevExpress.XtraPrinting.PrintingSystemCommand.PageSetup, DevExpress.XtraPrinting.CommandVisibility.All)

                ' Child links print in the order they are added: title text, dashboard, chart,
                ' grid.
                Dim compositeLink As DevExpress.XtraPrintingLinks.CompositeLink = New DevExpress.XtraPrintingLinks.CompositeLink()
                ps.Links.Add(compositeLink)

                Dim pageFooter As String = "Page [Page # of Pages #]"
                Dim reportFooter As String = "Log Parser Lizard (www.alrelor.example)"
                Dim datePrinted As String = "[Date Printed] [Time Printed]"
                Dim reportHeader As String = ps.ExportOptions.Pdf.DocumentOptions.Title
                ' PageHeaderFooter is cast with TryCast; if the cast fails, the output simply has
                ' no header or footer.
                Dim ph = TryCast(compositeLink.PageHeaderFooter, DevExpress.XtraPrinting.PageHeaderFooter)
                If ph IsNot Nothing Then
                    ' The header is cleared before the three columns are added: title on the left,
                    ' blank centre, print date and time on the right. The footer gets the product
                    ' text on the left and the page counter on the right.
                    ph.Header.Content.Clear()
                    ph.Header.Content.AddRange(New String() {reportHeader, "", datePrinted})
                    ph.Footer.Content.AddRange(New String() {reportFooter, "", pageFooter})
                End If

                ' A text section holding the document name, always added first, so even an export
                ' with no visible view has a title.
                Dim textLink As PrintingTextLink = New PrintingTextLink(ps)
                textLink.Text = ps.Document.Name
                compositeLink.Links.Add(textLink)

                ' The dashboard is added only when it is shown and has at least one item; its
                ' content is drawn by link_PrintDashboardArea.
                If Me.IsDashboardVisible AndAlso ucDashboardViewerEx.Dashboard.Items.Count > 0 Then
                    Dim linkDashboard As DevExpress.XtraPrinting.Link = New DevExpress.XtraPrinting.Link(ps)
                    AddHandler linkDashboard.CreateDetailArea, AddressOf Me.link_PrintDashboardArea
                    compositeLink.Links.Add(linkDashboard)
                End If

                ' The chart gets its own landscape page. The printer is kept in the chrtprnt field
                ' because link_CreateDetailArea draws through it when the document is generated,
                ' and the Finally block releases it.
                If IsChartVisible AndAlso chrtResultsChart.Series.Count > 0 Then
                    Dim linkChart As DevExpress.XtraPrinting.Link = New DevExpress.XtraPrinting.Link(ps)
                    linkChart.Landscape = True
                    chrtprnt = New DevExpress.XtraCharts.Printing.ChartPrinter(chrtResultsChart)
                    chrtprnt.Initialize(linkChart.PrintingSystem, linkChart)
                    chrtprnt.SizeMode = DevExpress.XtraCharts.Printing.PrintSizeMode.Zoom
                    chrtprnt.ImageFormat = DevExpress.XtraCharts.Printing.PrintImageFormat.Metafile
                    AddHandler linkChart.CreateDetailArea, AddressOf Me.link_CreateDetailArea
                    compositeLink.Links.Add(linkChart)
                End If

                If Me.IsGridVisible Then
                    ' The grid builds its own printing link; DirectCast throws
                    ' InvalidCastException if the returned object is not a LinkBase.
                    Dim grdLink As Object = grdReport.CreateCompositePrintingLink(ps)
                    compositeLink.Links.Add(DirectCast(grdLink, DevExpress.XtraPrinting.LinkBase))
                End If

                ' In preview mode the link becomes the document source of a maximized, non-modal
                ' window, and nothing is written to disk.
                If bPrintPreview Then
                    Dim frmPrintPreview As frmPrintPreview = New frmPrintPreview
                    frmPrintPreview.Text = "Print Preview - " & Me.Text
                    frmPrintPreview.DocumentViewer1.DocumentSource = compositeLink
                    frmPrintPreview.WindowState = FormWindowState.Maximized
                    frmPrintPreview.Show()
                Else
                    WinForms.GlobalProperties.AppForms.StatusBarText = "Saving results file " & fname
                    ' EndsWith on the lowercased name, so "Report.PDF" goes to PDF. A name such as
                    ' "x.htm" or one with no extension matches none of the branches and falls
                    ' through to plain text.
                    If fname.ToLower.EndsWith(".xlsx") Then
                        ' Cancelling the options dialog returns inside Try, so the Finally block
                        ' still releases the chart printer and disposes ps, but no file is written
                        ' and no save is reported.
                        If bAskOptions = True AndAlso DevExpress.XtraPrinting.ExportOptionsTool.EditExportOptions(ps.ExportOptions.Xlsx, ps) <> Windows.Forms.DialogResult.OK Then Return
                        compositeLink.ExportToXlsx(fname)
                    ElseIf fname.ToLower.EndsWith(".xls") Then
                        If bAskOptions = True AndAlso DevExpress.XtraPrinting.ExportOptionsTool.EditExportOptions(ps.ExportOptions.Xls, ps) <> Windows.Forms.DialogResult.OK Then Return
                        compositeLink.ExportToXls(fname)
                    ElseIf fname.ToLower.EndsWith(".rtf") Then
                        If bAskOptions = True AndAlso DevExpress.XtraPrinting.ExportOptionsTool.EditExportOptions(ps.ExportOptions.Rtf, ps) <> Windows.Forms.DialogResult.OK Then Return
                        compositeLink.ExportToRtf(fname)
                    ElseIf fname.ToLower.EndsWith(".html") Then
                        If bAskOptions = True AndAlso DevExpress.XtraPrinting.ExportOptionsTool.EditExportOptions(ps.ExportOptions.Html, ps) <> Windows.Forms.DialogResult.OK Then Return
                        compositeLink.ExportToHtml(fname)
                    ElseIf fname.ToLower.EndsWith(".mht") Then
                        If bAskOptions = True AndAlso DevExpress.XtraPrinting.ExportOptionsTool.EditExportOptions(ps.ExportOptions.Mht, ps) <> Windows.Forms.DialogResult.OK Then Return
                        compositeLink.ExportToMht(fname)
                    ElseIf fname.ToLower.EndsWith(".pdf") Then
                        If bAskOptions = True AndAlso DevExpress.XtraPrinting.ExportOptionsTool.EditExportOptions(ps.ExportOptions.Pdf, ps) <> Windows.Forms.DialogResult.OK Then Return
                        compositeLink.ExportToPdf(fname)
                    ElseIf fname.ToLower.EndsWith(".csv") Then
                        If bAskOptions = True AndAlso DevExpress.XtraPrinting.ExportOptionsTool.EditExportOptions(ps.ExportOptions.Csv, ps) <> Windows.Forms.DialogResult.OK Then Return
                        compositeLink.ExportToCsv(fname)
                    ElseIf fname.ToLower.EndsWith(".jpg") Then
                        If bAskOptions = True AndAlso DevExpress.XtraPrinting.ExportOptionsTool.EditExportOptions(ps.ExportOptions.Image, ps) <> Windows.Forms.DialogResult.OK Then Return
                        compositeLink.ExportToImage(fname)
                    Else
                        If bAskOptions = True AndAlso DevExpress.XtraPrinting.ExportOptionsTool.EditExportOptions(ps.ExportOptions.Text, ps) <> Windows.Forms.DialogResult.OK Then Return
                        compositeLink.ExportToText(fname)
                    End If

                    ' Reached only after one of the export branches has run, never in preview
                    ' mode.
                    WinForms.HelpersUI.ReportFileSaved(fname)

                End If

            Finally
                If chrtprnt IsNot Nothing Then chrtprnt.Release()
                ' The preview window keeps using ps after this method returns.
                If Not bPrintPreview Then ps.Dispose()
            End Try

        End SyncLock
    End Sub

    Private Sub link_CreateDetailArea(sender As Object, e As DevExpress.XtraPrinting.CreateAreaEventArgs)
        ' Relies on chrtprnt having been set and initialized for this link in ExportResultsView
        ' before the document is generated.
        chrtprnt.CreateDetail(e.Graph)
    End Sub

    ''' <summary>
    ''' Draws the dashboard snapshot into the top part of the page. The rectangle spans the full
    ''' client width, and its height is half the client height minus 20; for a client height of 1000
    ''' that is 480.
    ''' </summary>
    Private Sub link_PrintDashboardArea(sender As Object, e As DevExpress.XtraPrinting.CreateAreaEventArgs)
        'Format the dashboard image.
        Dim brick As DevExpress.XtraPrinting.ImageBrick = New DevExpress.XtraPrinting.ImageBrick()
        ' Squeeze shrinks a large image to fit the rectangle.
        brick.SizeMode = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        brick.BorderWidth = 0
        'Get the dashboard image. 
        brick.Image = ucDashboardViewerEx.GetImage()
        e.Graph.DrawBrick(brick, New RectangleF(0, 0, e.Graph.ClientPageSize.Width, e.Graph.ClientPageSize.Height / 2 - 20))
    End Sub

    ''' <summary>
    ''' Exits without touching the clipboard once the trial has expired, matching the export guards.
    ''' </summary>
    Protected Sub CopyChartToClipboard()
        If MyAppSettings.IsTrialExpired Then Return

        Using stream As System.IO.MemoryStream = New System.IO.MemoryStream
            chrtResultsChart.ExportToImage(stream, System.Drawing.Imaging.ImageFormat.Png)
            ' ExportToImage leaves the stream position at the end, so it is rewound before Bitmap
            ' reads the PNG back from the start.
            stream.Seek(0, IO.SeekOrigin.Begin)
            Using target As Bitmap = New Bitmap(stream)
                Clipboard.SetImage(target)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' When bSelectQuery is True, focus goes to the query editor. Otherwise it goes to the first of
    ''' grid, chart and dashboard whose layout item is visible. The grid and chart branches return
    ''' after focusing; the dashboard is tried last.
    ''' </summary>
    Private Sub FocusResultsView(ByVal bSelectQuery As Boolean)
        ' Focus is left where it is while tmrAutoRun is enabled; each Focus method in this file
        ' starts with the same guard.
        If tmrAutoRun.Enabled Then Return

        Dim itm As DevExpress.XtraLayout.BaseLayoutItem
        If bSelectQuery Then
            itm = Me.LayoutControl1.GetItemByControl(txtCommand)
            If itm IsNot Nothing Then
                ' When the control sits inside a group, the parent group is both checked and
                ' focused, so a hidden group blocks focus even if the inner item is visible.
                If itm.Parent IsNot Nothing Then
                    itm = itm.Parent
                End If
                If itm.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
                    LayoutControl1.FocusHelper.FocusElement(itm, False)
                End If
            End If

        Else
            itm = Me.LayoutControl1.GetItemByControl(grdReport)
            If itm IsNot Nothing Then
                If itm.Parent IsNot Nothing Then
                    itm = itm.Parent
                End If
                If itm.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
                    LayoutControl1.FocusHelper.FocusElement(itm, False)
                    Return
                End If
            End If

            itm = Me.LayoutControl1.GetItemByControl(chrtResultsChart)
            If itm IsNot Nothing Then
                If itm.Parent IsNot Nothing Then
                    itm = itm.Parent
                End If
                If itm.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
                    LayoutControl1.FocusHelper.FocusElement(itm, False)
                    Return
                End If
            End If

            itm = Me.LayoutControl1.GetItemByControl(ucDashboardViewerEx)
            If itm IsNot Nothing Then
                If itm.Parent IsNot Nothing Then
                    itm = itm.Parent
                End If
                If itm.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
                    LayoutControl1.FocusHelper.FocusElement(itm, False)
                End If
            Else
                'ignore, no visible results view 
            End If
        End If

    End Sub

    ''' <summary>
    ''' Focuses the grid alone, using the same parent-group and visibility rule as FocusResultsView.
    ''' </summary>
    Private Sub FocusGrid()
        If tmrAutoRun.Enabled Then Return

        Dim itm As DevExpress.XtraLayout.BaseLayoutItem = Me.LayoutControl1.GetItemByControl(grdReport)
        If itm IsNot Nothing Then
            If itm.Parent IsNot Nothing Then
                itm = itm.Parent
            End If
            If itm.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
                LayoutControl1.FocusHelper.FocusElement(itm, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Focuses the dashboard alone, using the same parent-group and visibility rule.
    ''' </summary>
    Private Sub FocusDashboard()
        If tmrAutoRun.Enabled Then Return

        Dim itm As DevExpress.XtraLayout.BaseLayoutItem = Me.LayoutControl1.GetItemByControl(ucDashboardViewerEx)
        If itm IsNot Nothing Then
            If itm.Parent IsNot Nothing Then
                itm = itm.Parent
            End If
            If itm.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
                LayoutControl1.FocusHelper.FocusElement(itm, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Focuses the chart alone, using the same parent-group and visibility rule.
    ''' </summary>
    Private Sub FocusChart()
        If tmrAutoRun.Enabled Then Return

        Dim itm As DevExpress.XtraLayout.BaseLayoutItem = Me.LayoutControl1.GetItemByControl(chrtResultsChart)
        If itm IsNot Nothing Then
            If itm.Parent IsNot Nothing Then
                itm = itm.Parent
            End If
            If itm.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
                LayoutControl1.FocusHelper.FocusElement(itm, False)
            End If
        End If

    End Sub

    Private Sub OpenReportDesigner()

    End Sub

    ''' <summary>
    ''' Exports the query's Snap report file filled with the current results. If no report file is
    ''' set, or the stored path no longer exists, the user first picks one, and it is saved into the
    ''' query metadata so later exports reuse it.
    ''' </summary>
    Private Sub ExportDefaultReport(Optional ByVal fname As String = "")
        If String.IsNullOrWhiteSpace(Query.MetaData.ReportFile) OrElse Not IO.File.Exists(Query.MetaData.ReportFile) Then
            GlobalAppProperties.MessageBoxes.ShowInfo("No default report file is selected. Select the file that will be used as the default LPL report file for this query.", "")
            Dim reportFile As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowOpenFile("LPL Report Designer File (*.snx)|*.snx|All files (*.*)|*.*", 0, Nothing)
            If String.IsNullOrWhiteSpace(reportFile) Then
                Return 'On Cancel return
            End If
            Try
                Query.MetaData.ReportFile = reportFile
                Query.SaveMetaData()
            Catch ex As Exception
                ' With a debugger attached the error is rethrown. Otherwise a failure to save the
                ' metadata is swallowed, and the export goes on with the picked file, which is
                ' already set on Query.MetaData.
                If Debugger.IsAttached Then Throw ex
                'Incase there is an error we protect the export option
            End Try
        End If

        Dim bAskOptions As Boolean = False
        'If string is emptry/null, show a save file dialog
        If fname = "" Then
            ' This dialog offers only PDF, RTF and all files, but a name typed with another
            ' extension is still routed by the branches below.
            Dim res As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowSaveFile(If(Query Is Nothing, Me.Text, Query.sfld_QueryName).ReplaceAll(System.IO.Path.GetInvalidFileNameChars, " "),
                                                                                                                        "Portable Document Format (*.pdf)|*.pdf|Word RTF file (*.rtf)|*.rtf|All files (*.*)|*.*", Nothing, 0)
            If res Is Nothing Then Return
            fname = res
            bAskOptions = True
        End If

        ' As in ExportResultsView, the trial check comes after the file dialog.
        If MyAppSettings.IsTrialExpired Then
            'Protect export
            Return
        End If

        Using snapDocumentServer As DevExpress.Snap.SnapDocumentServer = New DevExpress.Snap.SnapDocumentServer()
            snapDocumentServer.LoadDocument(Query.MetaData.ReportFile)
            ' The loaded report is bound to Results.Data before the printing link renders it.
            snapDocumentServer.Document.DataSource = Results.Data

            Using ps As DevExpress.XtraPrinting.PrintingSystem = New DevExpress.XtraPrinting.PrintingSystem()
                Using link As DevExpress.XtraPrinting.PrintableComponentLink = New DevExpress.XtraPrinting.PrintableComponentLink(ps)
                    link.Component = snapDocumentServer
                    ' CreateDocument renders the Snap document into ps once; every export branch
                    ' below writes that same rendered document.
                    link.CreateDocument()

                    'Export options
                    WinForms.GlobalProperties.AppForms.StatusBarText = "Saving results file " & fname

                    If fname.ToLower.EndsWith(".xlsx") Then
                        link.ExportToXlsx(fname)

                    ElseIf fname.ToLower.EndsWith(".xls") Then
                        link.ExportToXls(fname)

                    ElseIf fname.ToLower.EndsWith(".rtf") Then
                        link.ExportToRtf(fname)

                    ElseIf fname.ToLower.EndsWith(".pdf") Then
                        ' Only PDF gets explicit options, carrying the same title, author and
                        ' application metadata as ExportResultsView. The other formats use the
                        ' link's defaults.
                        Dim pdfOptions As DevExpress.XtraPrinting.PdfExportOptions = New DevExpress.XtraPrinting.PdfExportOptions()
                        pdfOptions.DocumentOptions.Title = If(Query Is Nothing, Me.Text, Query.sfld_QueryName).ReplaceAll(System.IO.Path.GetInvalidFileNameChars, " ")
                        pdfOptions.DocumentOptions.Author = "Log Parser Lizard - AlreLor (www.alrelor.example)"
                        pdfOptions.DocumentOptions.Application = "Log Parser Lizard"
                        pdfOptions.ConvertImagesToJpeg = False
                        link.ExportToPdf(fname, pdfOptions)

                    ElseIf fname.ToLower.EndsWith(".csv") Then
                        link.ExportToCsv(fname)

                    ElseIf fname.ToLower.EndsWith(".jpg") Then
                        link.ExportToImage(fname)

                    Else
                        ' Any extension not matched above, including no extension, is written as
                        ' plain text.
                        link.ExportToText(fname)

                    End If

                    WinForms.HelpersUI.ReportFileSaved(fname)
                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Opens the query properties dialog preset with the current input and output formats and their
    ''' properties. On OK it inserts a "-- BATCH PROPERTIES:" line into the query editor and marks
    ''' the query dirty.
    ''' </summary>
    Private Sub InsertQueryPropertiesInTheQueryEditor()
        Try

            ' The explanatory help is shown before the dialog only when IsNotPowerUser is True.
            If MyAppSettings.IsNotPowerUser Then
                Dim sHelp As New System.Text.StringBuilder()
                sHelp.Append("If LPL finds ""-- LPL PROPS:"" as a comment in the first line of each query, it parses that line and loads the query properties (ignoring the values set in the UI). ")
                sHelp.Append("To keep the UI settings and override only specific properties, include ""--mergeproperties"" in the properties list. ")
                sHelp.Append("To set properties for the entire batch (multiple queries separated by GO), use ""-- BATCH PROPERTIES:"". ")
                sHelp.Append("This is useful when you run multiple queries of different types from a single command text. Queries can be separated with GO, JOIN_ON_FIRST_COLUMN, JOIN_ON_SAME_COLUMNS, or similar multi-query keywords. ")
                sHelp.Append("For more information, see the online help at https://support.alrelor.example")
                GlobalAppProperties.MessageBoxes.ShowInfo(sHelp.ToString, "")
            End If

            Dim frmQueryProperties As New frmQueryProperties
            frmQueryProperties.QueryInputType = GetSelectedLogFormatType()
            frmQueryProperties.QueryInputProperties = Me.QueryProperties
            frmQueryProperties.QueryOutputType = GetSelectedOutputFormatType()
            frmQueryProperties.QueryOutputProperties = Me.Query.fld_OutputProperties
            frmQueryProperties.XtraTabControl1.SelectedTabPageIndex = 0

            If WinForms.HelpersUI.ShowDialog(frmQueryProperties) = Windows.Forms.DialogResult.OK Then
                Dim inputFormat As DataFactory.InputTypes = frmQueryProperties.QueryInputType
                Dim outputFormat As DataFactory.OutputTypes = frmQueryProperties.QueryOutputType
                ' The line is built as the prefix, then the input format parameters. When the
                ' output type is not None, a space and the output parameters follow, and a line
                ' break ends it.
                Dim s As New System.Text.StringBuilder("-- BATCH PROPERTIES: ")

                ' A fresh properties object for the chosen format receives the dialog values
                ' through SetObject, and only then is it turned into command-line parameters.
                Dim oInputProps As Object = DataFactory.GetInputFormatPropertiesObject(inputFormat, "")
                LplHelpers.SetObject(oInputProps, frmQueryProperties.QueryInputProperties)
                s.Append(LplHelpers.GetLogparserCommandLineParameters(oInputProps))
                If outputFormat <> DataFactory.OutputTypes.None Then
                    s.Append(" ")
                    Dim oOutputProps As Object = DataFactory.GetOutputFormatPropertiesObject(outputFormat)
                    LplHelpers.SetObject(oOutputProps, frmQueryProperties.QueryOutputProperties)
                    s.Append(LplHelpers.GetLogparserCommandLineParameters(oOutputProps))
                End If
                s.AppendLine("")

                'Replace selected text, line, or add line
                Me.txtCommand.InsertOrReplaceSelectedText(s.ToString)
                Me.IsDirty = True
            End If

        Catch ex As System.Reflection.TargetInvocationException
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex.InnerException)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raises an alert only for users where IsNotPowerUser is True, and only when focus is outside
    ''' this form.
    ''' </summary>
    Private Sub ShowFinishNotification()
        If MyAppSettings.IsNotPowerUser Then
            'Windows or main app not focused, show toast
            If Me.ContainsFocus = False Then
                ' Clicking the alert focuses the form and calls FocusResultsView(m_Results Is
                ' Nothing). With no results it focuses the query editor; with results, the first
                ' visible results view.
                ServiceProviders.Instance.GetProvider(Of Services.UI.IAlertNotfications).ShowAlertInformation(Me.Text, "Query execution has finished: " & lblStatusBarText.Caption, GlobalAppProperties.GlobalImages.GetImage32x32("database"), 5, Sub()
                                                                                                                                                                                                                                                                Me.Focus()
                                                                                                                                                                                                                                                                FocusResultsView(m_Results Is Nothing)
                                                                                                                                                                                                                                                            End Sub)
            End If

        End If

    End Sub

    Private Sub LoadChartProperties()
        Dim fname As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowOpenFile("LPL Chart Properties File (*.LplChartProps)|*.LplChartProps|All files (*.*)|*.*", 0, Nothing)
        ' A cancelled dialog returns Nothing, and the chart is left untouched.
        If fname Is Nothing Then Return
        WinForms.GlobalProperties.AppForms.StatusBarText = "Loading file..."
        chrtResultsChart.LoadFromFile(fname)

    End Sub

    ''' <summary>
    ''' The wait form is closed in Finally, so it does not stay open if SaveToFile throws. The ?.
    ''' operator skips both calls when AppForms is Nothing.
    ''' </summary>
    Private Sub SaveChartProperties()
        Dim fname As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowSaveFile(Query.sfld_QueryName, "LPL Chart Properties File (*.LplChartProps)|*.LplChartProps|All files (*.*)|*.*", Nothing, 0)
        If fname Is Nothing Then Return
        WinForms.GlobalProperties.AppForms.StatusBarText = "Saving file..."
        Try
            GlobalAppProperties.AppForms?.ShowWaitForm(Nothing, Nothing)

            chrtResultsChart.SaveToFile(fname)
        Finally
            GlobalAppProperties.AppForms?.CloseWaitForm()
        End Try

    End Sub

    ''' <summary>
    ''' After confirmation, clears every series and data-member binding, resets chart text and
    ''' patterns, and empties the stored chart layout in the query metadata, saving it at once.
    ''' </summary>
    Private Sub ClearChartProperties()
        If GlobalAppProperties.MessageBoxes.ShowConfirm("Are you sure?", "") = False Then Return

        chrtResultsChart.ClearCache()
        chrtResultsChart.Series.Clear()
        chrtResultsChart.SeriesDataMember = Nothing
        If chrtResultsChart.SeriesTemplate IsNot Nothing Then
            chrtResultsChart.SeriesTemplate.ValueDataMembers.Clear()
            chrtResultsChart.SeriesTemplate.DataFilters.Clear()
            chrtResultsChart.SeriesTemplate.ArgumentDataMember = Nothing
            chrtResultsChart.SeriesTemplate.ToolTipHintDataMember = Nothing
        End If

        chrtResultsChart.ResetLegendTextPattern()
        chrtResultsChart.ResetSummaryFunctions()
        chrtResultsChart.ResetText()

        Query.MetaData.ChartLayout = ""
        Query.SaveMetaData()

        ' The data source is detached and the chart refreshed so that no rendered points from the
        ' old setup remain. The chart is then rebound to the grid's data source with crosshair
        ' labels but no crosshair lines.
        chrtResultsChart.DataSource = Nothing
        chrtResultsChart.RefreshData()
        chrtResultsChart.Refresh()

        chrtResultsChart.DataSource = grdReport.DataSource
        chrtResultsChart.CrosshairOptions.HighlightPoints = True
        chrtResultsChart.CrosshairOptions.ShowArgumentLine = False
        chrtResultsChart.CrosshairOptions.ShowArgumentLabels = True
        chrtResultsChart.CrosshairOptions.ShowValueLine = False
        chrtResultsChart.CrosshairOptions.ShowValueLabels = True
        chrtResultsChart.RefreshData()
        chrtResultsChart.Refresh()

        ' The chart is reset, but the query is still marked dirty, so the cleared state is part of
        ' what gets saved.
        Me.IsDirty = True
    End Sub

    Private Sub LoadDashboardProperties()

        Dim fname As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowOpenFile("LPL Dashboard Properties File (*.LplDashboardProps)|*.LplDashboardProps|All files (*.*)|*.*", 0, Nothing)

        If fname Is Nothing Then
            Return
        End If

        WinForms.GlobalProperties.AppForms.StatusBarText = "Loading file..."
        ' Loading a layout replaces the dashboard definition, so the current results are bound
        ' again when there are any; without results the dashboard stays without data.
        ucDashboardViewerEx.Dashboard.LoadFromXml(fname)
        If Results IsNot Nothing Then ucDashboardViewerEx.SetDataSet(Results.Data)

    End Sub
    Private Sub SaveDashboardProperties()

        Dim fname As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowSaveFile(Query.sfld_QueryName, "LPL Dashboard Properties File (*.LplDashboardProps)|*.LplDashboardProps|All files (*.*)|*.*", Nothing, 0)

        If fname Is Nothing Then Return
        WinForms.GlobalProperties.AppForms.StatusBarText = "Saving file..."
        ucDashboardViewerEx.Dashboard.SaveToXml(fname)
        ' The save is reported through the IReportFileSaved service, where the export methods use
        ' HelpersUI.ReportFileSaved.
        ServiceProviders.Instance.GetProvider(Of Services.Logging.IReportFileSaved).ReportFileSaved(fname)

    End Sub
    Private Sub ClearDashboardProperties()
        If GlobalAppProperties.MessageBoxes.ShowConfirm("Are you sure you want to clear Dashboard view?", "") = False Then Return

        ' The stored layout in the query metadata is also emptied and saved right away, and the
        ' query is marked dirty. When results exist, the reset dashboard is bound to them again.
        ucDashboardViewerEx.ResetDashboard()
        Query.MetaData.DashboardLayout = ""
        Query.SaveMetaData()
        Me.IsDirty = True
        If Results IsNot Nothing Then ucDashboardViewerEx.SetDataSet(Results.Data)

    End Sub

End Class
