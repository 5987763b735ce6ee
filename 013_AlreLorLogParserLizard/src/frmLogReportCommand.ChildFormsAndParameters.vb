' Turns the current query and its settings into side actions for the log report form. It builds a
' Log Parser command line from property objects for the selected input and output formats. It
' opens the pivot grid, tree map, chart, dashboard and Snap report windows over the current
' Results data. It also runs the batch export set by a RunQueryParameters object. Layouts edited
' in child windows are written back into Query.MetaData and saved with Query.SaveMetaData, and
' IsDirty is raised where the form's own state changed. ProcessRunParameters writes each chosen
' file and hands it to ProcessFileAfterCreating, which may open it, email it or run a shell
' command on it.
#Region " Imports "

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Text
Imports DevExpress.Dashboard.Export
Imports DevExpress.Snap
Imports DevExpress.XtraCharts.Designer
Imports DevExpress.XtraCharts.Wizard
Imports DevExpress.XtraEditors
Imports AlreLor.Extensions
Imports AlreLor.LogParserLizard.DataFactory
Imports AlreLor.RunningApplication
Imports AlreLor.Services
Imports AlreLor.Services.Data
Imports AlreLor.Services.RunningApplication
Imports AlreLor.Services.Security
Imports AlreLor.Services.UI
Imports AlreLor.WinForms
Imports AlreLor.WinForms.WinHelpers
Imports uhttpsharp.Extensions
Imports AlreLor.LogParserLizard.LplHelpers
Imports AlreLor.Helpers
Imports AlreLor.Services.RunningApplication.ExceptionHandlersWithMsgBoxes

#End Region

Partial Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region " Fields "

#End Region

#Region " Private Properies and Variables "

#End Region

#Region " Command Line Copy "

    ''' <summary>
    ''' Builds "logparser &lt;input options&gt; [&lt;output options&gt;] &lt;query&gt;" and, if the
    ''' query text is not empty, copies it to the clipboard, shows it in a message box and logs it
    ''' to the main output pane. The input options come from a properties object for the selected
    ''' format, filled from Query.fld_Options by SetObject. The output options come the same way
    ''' from Query.fld_OutputProperties. The query used is the preprocessed Query.fld_Query, not the
    ''' editor text.
    ''' </summary>
    Private Sub CopyCommandLineToClipboard()
        Dim strQuerySql = txtCommand.Text
        strQuerySql = PreProcessQuery(Query.fld_Query)

        Dim sbParameters As New StringBuilder
        Dim iInputFormat As InputTypes = GetSelectedLogFormatType()
        Dim iOutputFormat As OutputTypes = GetSelectedOutputFormatType()

        ' This range check depends on the declaration order of InputTypes: every value from REGEX
        ' on is one of this program's own input types, which the command line cannot run.
        If iInputFormat >= InputTypes.REGEX Then
            MessageBoxes.ShowError($"The {iInputFormat.ToString.TrimEnd("I"c)} input type Is available only In Log Parser Lizard And can't be used in logparser command line.", "")
            Exit Sub
        End If

        sbParameters.Append("logparser ")

        Dim oInputFormatProperites = GetInputFormatPropertiesObject(iInputFormat, "")
        SetObject(oInputFormatProperites, Query.fld_Options)
        sbParameters.Append(GetLogparserCommandLineParameters(oInputFormatProperites))


        ' When OutputTypes.None is selected, no output part is written, so the line holds only the
        ' input options and the query.
        If iOutputFormat <> OutputTypes.None Then
            sbParameters.Append(" ")
            Dim oOutputFormatProperites = GetOutputFormatPropertiesObject(iOutputFormat)
            SetObject(oOutputFormatProperites, Query.fld_OutputProperties)
            sbParameters.Append(GetLogparserCommandLineParameters(oOutputFormatProperites))
        End If

        sbParameters.Append(" ")
        sbParameters.Append(CommandLineArguments.EncodeParameterArgument(strQuerySql))

        ' An empty preprocessed query leaves the clipboard untouched, and no message is shown.
        If strQuerySql <> "" Then
            ' ReSharper disable once PossibleNullReferenceException
            ClipboardThreadSafe.SetText(sbParameters.ToString)
            MessageBoxes.ShowInfo(sbParameters.ToString, "Log Parser Command Line")
            'ReSharper disable once PossibleNullReferenceException
            AppForms?.AppMainForm?.Output.AppendLine($"This command was copied to the clipboard: {sbParameters.ToString}", Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Builds the same option text as CopyCommandLineToClipboard, without the "logparser" prefix or
    ''' the query. If creating a format object raises the one class-not-registered COM error matched
    ''' here by its exact message, that error is logged as a debug exception. Its message is then
    ''' appended to whatever options were already built and returned as the text. Any other
    ''' exception propagates to the caller.
    ''' </summary>
    Private Function GetQueryParameters() As String
        Dim sbParameters As New StringBuilder
        Dim iInputFormat As InputTypes = GetSelectedLogFormatType()
        Dim iOutputFormat As OutputTypes = GetSelectedOutputFormatType()

        Try
            Dim oInputFormatProperites = GetInputFormatPropertiesObject(iInputFormat, "")
            SetObject(oInputFormatProperites, Query.fld_Options)
            sbParameters.Append(GetLogparserCommandLineParameters(oInputFormatProperites))

            If iOutputFormat <> OutputTypes.None Then
                sbParameters.Append(" ")
                Dim oOutputFormatProperites = GetOutputFormatPropertiesObject(iOutputFormat)
                SetObject(oOutputFormatProperites, Query.fld_OutputProperties)
                sbParameters.Append(GetLogparserCommandLineParameters(oOutputFormatProperites))
            End If

        Catch ex As Runtime.InteropServices.COMException When ex.Message =
                                                                "Retrieving the COM class factory for component with CLSID {9BE3E5B2-BBC3-40BB-AAFE-C94DDA631D32} failed due to the following error: 80040154 Class not registered (Exception from HRESULT: 0x80040154 (REGDB_E_CLASSNOTREG))."
            ExceptionHandler.HandleDebugException(ex)
            sbParameters.Append(ex.Message)
        End Try
        Return sbParameters.ToString
    End Function

    ''' <summary>
    ''' Asks for a save path and exits if the dialog returns Nothing. Otherwise ReplaceString is
    ''' given FROM and the same word preceded by an INTO clause naming the chosen file in single
    ''' quotes, so where FROM is replaced, the output target lands ahead of it, e.g. SELECT * FROM x
    ''' becomes SELECT *  INTO 'out.csv' FROM x.
    ''' </summary>
    Private Sub ChooseOuputFile()

        Dim fname = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowSaveFile("", Nothing, Nothing, 0)
        If ReferenceEquals(fname, Nothing) Then Exit Sub

        With txtCommand
            .Text = ReplaceString(.Text, "FROM", " INTO '" & fname & "' FROM", False)
        End With

    End Sub

#End Region

#Region " Open Child Forms "

    ''' <summary>
    ''' LayoutSaved is wired before any layout loads, so later saves reach PivotGridLayoutSaved. The
    ''' layout is loaded before the form opens and the data after it, and LoadLayout's return value
    ''' replaces the stored path in Query.MetaData. A stored path that is empty or no longer exists
    ''' is ignored, and with no Results the grid opens without data.
    ''' </summary>
    Private Sub OpenPivotGrid()
        m_PivotGrid = New frmPivotGrid With {.Text = Text + " [Pivot Table]"}
        AddHandler m_PivotGrid.LayoutSaved, AddressOf PivotGridLayoutSaved
        If Query IsNot Nothing AndAlso Query.MetaData.PivotGridLayoutFile <> "" AndAlso IO.File.Exists(Query.MetaData.PivotGridLayoutFile) Then Query.MetaData.PivotGridLayoutFile = m_PivotGrid.LoadLayout((Query.MetaData.PivotGridLayoutFile))
        AppForms.OpenForm(m_PivotGrid, True)
        If Results IsNot Nothing Then m_PivotGrid.LoadData(Results.Data)
    End Sub

    ''' <summary>
    ''' Follows the same sequence as OpenPivotGrid for the tree map view, using TreeMapLayoutFile
    ''' and TreeMapLayoutSaved.
    ''' </summary>
    Private Sub OpenTreeMap()
        m_TreeMap = New frmTreeMapView With {.Text = Text + " [TreeMap]"}
        AddHandler m_TreeMap.LayoutSaved, AddressOf TreeMapLayoutSaved

        If Query IsNot Nothing AndAlso Query.MetaData.TreeMapLayoutFile <> "" AndAlso IO.File.Exists(Query.MetaData.TreeMapLayoutFile) Then Query.MetaData.TreeMapLayoutFile = m_TreeMap.LoadLayout(Query.MetaData.TreeMapLayoutFile)
        AppForms.OpenForm(m_TreeMap, True)
        If Results IsNot Nothing Then m_TreeMap.LoadData(Results.Data)
    End Sub

    ''' <summary>
    ''' The busy animation is stopped before the modal wizard opens. Only an OK result with a Query
    ''' present persists anything: the chart, now holding the wizard's edits, is serialized to a
    ''' stream, stored as Base64 text in Query.MetaData.ChartLayout and saved. The chart is then
    ''' marked visible and focused, and the form is flagged dirty. Cancel leaves the metadata
    ''' untouched.
    ''' </summary>
    Private Sub OpenChartWizard()

        WorkingIndicator.Current.StopAnimation()

        Dim wizard As New ChartWizard(chrtResultsChart)
        If wizard.ShowDialog() = DialogResult.OK Then
            If Query IsNot Nothing Then
                ' create a memory stream instance
                Dim memoryStream As New IO.MemoryStream()

                ' Save the chart to a MemoryStream.
                chrtResultsChart.SaveToStream(memoryStream)

                ' Convert byte array to Base64String            
                Dim str64 As String = Convert.ToBase64String(memoryStream.ToArray())

                ' Base64 lets the binary chart layout be stored in a text metadata field.
                Query.MetaData.ChartLayout = str64
                Query.SaveMetaData()
                ' Under a debugger, the chart is also exposed in the application's property
                ' window.
                If Debugger.IsAttached Then WinForms.GlobalProperties.AppForms.PropertiesObject = chrtResultsChart
                IsDirty = True
                IsChartVisible = True
                FocusChart()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Persists the chart the same way as OpenChartWizard, but for the full chart designer; here
    ''' the designer is built before the animation stops.
    ''' </summary>
    Private Sub OpenChartDesigner()

        Dim designer As New ChartDesigner(chrtResultsChart)

        WorkingIndicator.Current.StopAnimation()
        If designer.ShowDialog() = DialogResult.OK Then
            If Query IsNot Nothing Then
                ' create a memory stream instance
                Dim memoryStream As New IO.MemoryStream()

                ' Save the chart to a MemoryStream.
                chrtResultsChart.SaveToStream(memoryStream)

                ' Convert byte array to Base64String            
                Dim str64 As String = Convert.ToBase64String(memoryStream.ToArray())

                Query.MetaData.ChartLayout = str64
                Query.SaveMetaData()
                If Debugger.IsAttached Then WinForms.GlobalProperties.AppForms.PropertiesObject = chrtResultsChart
                IsDirty = True
                IsChartVisible = True
                FocusChart()
            End If
        End If

    End Sub


    ''' <summary>
    ''' When RunDesigner returns True, the dashboard layout string is saved into
    ''' Query.MetaData.DashboardLayout, and the dashboard is made visible and focused.
    ''' </summary>
    Private Sub OpenDashboardDesigner()
        If ucDashboardViewerEx.RunDesigner() Then
            Query.MetaData.DashboardLayout = ucDashboardViewerEx.GetLayoutString
            Query.SaveMetaData()
            IsDirty = True
            IsDashboardVisible = True
            FocusDashboard()
        End If
    End Sub


    ''' <summary>
    ''' Picks a Snap report file, renders it against the current Results and shows a maximized print
    ''' preview. The stored ReportFile is reused when it exists; a stored path to a missing file is
    ''' cleared and the metadata saved at once. The open dialog appears when no usable file remains
    ''' or bAlwaysShowFileDialog is True, and a Nothing result from it ends the method.
    ''' </summary>
    Private Sub OpenReport(bAlwaysShowFileDialog As Boolean)
        Dim fname As String = ""
        If Query IsNot Nothing AndAlso Query.MetaData.ReportFile <> "" Then
            Try
                If IO.File.Exists(Query.MetaData.ReportFile) Then
                    fname = Query.MetaData.ReportFile
                Else
                    Query.MetaData.ReportFile = ""
                    Query.SaveMetaData()
                End If
            Catch ex As Exception
                ' Errors while checking the stored path are swallowed unless a debugger is
                ' attached, in which case they are rethrown.
                If Debugger.IsAttached Then Throw ex
            End Try

        End If

        If fname = "" OrElse bAlwaysShowFileDialog Then
            fname = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowOpenFile("LPL Report Designer File (*.snx)|*.snx|All files (*.*)|*.*", 0, Nothing)
            If ReferenceEquals(fname, Nothing) Then Exit Sub
        End If

        ' The Snap document is wrapped in a PrintableComponentLink, whose CreateDocument builds
        ' the pages into the PrintingSystem that becomes the preview's document source.
        Dim server As New SnapDocumentServer
        server.LoadDocument(fname)
        If Results IsNot Nothing Then server.Document.DataSource = Results.Data
        ' Creates a Print Preview form.
        Dim ps As New DevExpress.XtraPrinting.PrintingSystem
        Dim pcl As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        pcl.Component = server

        pcl.CreateDocument()
        Dim preview As New frmPrintPreview With {.Text = "Preview - " + Text}
        preview.DocumentViewer1.DocumentSource = ps
        preview.WindowState = FormWindowState.Maximized
        preview.Show()

        ' The chosen file becomes the stored ReportFile only when it differs, so reopening the
        ' same report does not mark the form dirty.
        If Query IsNot Nothing AndAlso Query.MetaData.ReportFile <> fname Then
            Query.MetaData.ReportFile = fname
            Query.SaveMetaData()
            IsDirty = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the Snap editor with Results bound as its data source before any template loads, so
    ''' Fields.Update can fill the template's fields from that data. A stored template that fails to
    ''' load is reported as a warning, and the editor still opens.
    ''' </summary>
    Private Sub OpenWysiwigReportDesigner()
        WinForms.GlobalProperties.AppForms.StatusBarText = "Opening WYSIWYG Report Designer form..."
        Dim frm As New frmSnapReportEdit
        If Results IsNot Nothing Then frm.SnapControl1.DataSource = Results.Data
        frm.WindowState = FormWindowState.Maximized

        If Query IsNot Nothing AndAlso Query.MetaData.ReportFile <> "" Then
            Try
                frm.SnapControl1.LoadDocumentTemplate(Query.MetaData.ReportFile)
                frm.SnapControl1.Document.Fields.Update()

            Catch ex As Exception
                ExceptionHandler.HandleWarningException(ex)
            End Try
        End If

        frm.Show()
    End Sub

#End Region

#Region " Process Parameters from Output Files Dialog Box "

    ''' <summary>
    ''' Runs up to three follow-ups for one freshly written file, each in its own Try, so a failure
    ''' becomes a warning and the next step still runs. The file is opened with its associated
    ''' program when OpenSavedFiles is set and emailed as an attachment when SendEmail is set.
    ''' RunThisCommandAfterEachFileIsCreated is run when that text is not blank.
    ''' </summary>
    Private Sub ProcessFileAfterCreating(fname As String, rp As RunQueryParameters)
        If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.OpenSavedFiles) Then
            Try
                ' The quotes keep a path containing spaces as a single file name.
                Diagnostics.Process.Start($"""{fname}""")

            Catch ex As Exception
                ExceptionHandler.HandleWarningException("OPEN SAVED FILE FAILED", ex)
            End Try
        End If

        If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SendEmail) Then
            Try
                'ReSharper disable once PossibleNullReferenceException
                AppForms?.AppMainForm?.Output.AppendDebugLine("Sending email")
                Dim queryName = Query.sfld_QueryName
                Dim groupName = Query.QueryGroupName
                Dim sbEmailBody As New StringBuilder
                With sbEmailBody
                    .Append("<h3>")
                    .Append(Query.sfld_QueryName)
                    .Append("</h3>")
                    .Append("<h4>")
                    .Append(groupName)
                    .Append("</h4>")
                    .Append("<h4>")
                    ' The elapsed time since _startTime is cut to its first 8 characters, so 1 h 2
                    ' min 3.5 s, printed as 01:02:03.5000000, shows as 01:02:03. The counts use
                    ' thousand separators, e.g. 1234567 appears as 1,234,567.
                    .Append(((((("Total: Input records processed: " + Results.InputUnitsProcessed.ToString("#,##0")) + ", Output records: " + Results.OutputUnitsProcessed.ToString("#,##0")) + ", Time: ") + DateTime.Now.Subtract(_startTime).
                        ToString.Substring(0, 8))).ToString)
                    .Append("</h4>")
                    .Append("<p>")
                    .Append(Query.fld_Description)
                    .Append("</p>")
                    .Append("<p>Attached file: ")
                    .Append(IO.Path.GetFileName(fname))
                    .Append("</p>")
                    .Append("<p>Time sent: ")
                    .Append(DateTime.Now.ToString("U"))
                    .Append("</p>")
                End With
                Dim DefaultEmailOptions = MyAppSettings.OtherOptions.DefaultEmailOptions
                Dim emailSender As New EmailSender(DefaultEmailOptions)
                ' The subject template from the default email options has {QueryName} and
                ' {QueryGroup} replaced. The body is the HTML built above, and the file is the
                ' only attachment.
                emailSender.SendMail(DefaultEmailOptions.Subject.Replace("{QueryName}", queryName).Replace("{QueryGroup}", groupName), sbEmailBody.ToString, New String() {fname})
            Catch ex As Exception
                ExceptionHandler.HandleWarningException("SEND EMAIL FAILED (Please check your email and SMTP application settings in the Settings dialog box).", ex)
            End Try
        End If

        If rp.RunThisCommandAfterEachFileIsCreated.Trim <> "" Then
            Try
                ' The command is a String.Format template: {0} is the full file name, {1} its
                ' folder and {2} the query's fld_QueryName. So "copy {0} D:\Archive" with the file
                ' C:\Out\Hits.csv runs copy C:\Out\Hits.csv D:\Archive, with no quotes added
                ' around the values.
                Dim strShellCommand = String.Format(rp.RunThisCommandAfterEachFileIsCreated, fname, IO.Path.GetDirectoryName(fname), Query.fld_QueryName)
                'ReSharper disable once PossibleNullReferenceException
                AppForms?.AppMainForm?.Output.AppendDebugLine("Running shell command: ")
                Shell(strShellCommand)
            Catch ex As Exception
                ExceptionHandler.HandleWarningException("RUN SHELL COMMAND FAILED", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs the batch export set in the output-files options. It builds a base path from the folder
    ''' and file name, optionally stamps them with the date or date-time, and creates the folder. It
    ''' then writes every format whose flag is set and passes each file to ProcessFileAfterCreating.
    ''' Finally, it may close the window or exit the application. DisableWaringDialogBox is held
    ''' True for the run and cleared at the end; a Nothing argument does nothing.
    ''' </summary>
    Private Sub ProcessRunParameters(rp As RunQueryParameters)
        If rp Is Nothing Then Exit Sub
        DisableWaringDialogBox = True

        ' An empty OutputFileName falls back to the trimmed query name, and an empty OutputFolder
        ' falls back to the default output folder from settings. Characters not allowed in a file
        ' name or path become spaces, so "Hits: daily" becomes "Hits  daily".
        Dim strFileName As String = If(rp.OutputFileName = "", Query.sfld_QueryName.Trim(), rp.OutputFileName)
        strFileName = strFileName.ReplaceAll(IO.Path.GetInvalidFileNameChars, " ")
        Dim strOutputfolder = If(rp.OutputFolder = "", MyAppSettings.OtherOptions.DefaultOutputFolder, rp.OutputFolder.Trim)
        strOutputfolder = strOutputfolder.ReplaceAll(IO.Path.GetInvalidPathChars, " ")

        ' The date is added to the folder's text, so it extends the last folder name, not the
        ' path.
        If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.AppendDateTimeToFolderName) Then
            strOutputfolder += DateTime.Now.ToString(" yyyy-MM-dd HH-mm-ss")
        ElseIf rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.AppendDateToFolderName) Then
            strOutputfolder += DateTime.Today.ToString(" yyyy-MM-dd")
        End If

        ' The file-name stamp is a prefix ending in a space, so Hits becomes "yyyy-MM-dd HH-mm-ss
        ' Hits" with the stamp filled in. As for the folder, the date-time flag wins over the
        ' date-only flag.
        If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.AppendDateTimeToFileName) Then
            strFileName = DateTime.Now.ToString("yyyy-MM-dd HH-mm-ss ") + strFileName
        ElseIf rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.AppendDateToFileName) Then
            strFileName = DateTime.Now.ToString("yyyy-MM-dd ") + strFileName
        End If

        ' A missing folder is created first.
        If Not IO.Directory.Exists(strOutputfolder) Then CreateFolderRecursive(strOutputfolder)

        strOutputfolder = strOutputfolder.ReplaceAll(IO.Path.GetInvalidPathChars, " ")
        ' From here on, strFileName is a base path without an extension, and each export adds its
        ' own suffix. C:\Out\Hits yields Hits.csv, Hits Chart.jpg or Hits Report.xlsx, while the
        ' grid save below writes Hits.xlsx, so the two Excel flags produce separate files.
        strFileName = IO.Path.Combine(strOutputfolder, strFileName)

        ' Nothing is written when the grid has no rows and DontSaveEmptyReports is set; the close
        ' flags below are still honored.
        If (grdReport.RowCount > 0) OrElse Not rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.DontSaveEmptyReports) Then
            Try
                ' Each format sits in its own Try, so one failed export is reported as a warning
                ' and the rest still run. ProcessFileAfterCreating follows the save inside the
                ' same Try, so a file that failed to save is not opened, mailed or passed to the
                ' shell command. The Finally closes the wait form whatever happens inside.
                AppForms?.ShowWaitForm("Export in progress...", Nothing)

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToCSV) Then
                        SaveResultsToFile(strFileName & ".csv")
                        ProcessFileAfterCreating(strFileName & ".csv", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToTSV) Then
                        SaveResultsToFile(strFileName & ".tsv")
                        ProcessFileAfterCreating(strFileName & ".tsv", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToXML) Then
                        SaveResultsToFile(strFileName & ".dt.xml")
                        ProcessFileAfterCreating(strFileName & ".dt.xml", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveChartImage) Then
                        SaveChartImage(strFileName & " Chart.jpg")
                        ProcessFileAfterCreating(strFileName & " Chart.jpg", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToXls) Then
                        ExportResultsView(strFileName & " Report.xls", False)
                        ProcessFileAfterCreating(strFileName & " Report.xls", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try


                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToXlsx) Then
                        ExportResultsView(strFileName & " Report.xlsx", False)
                        ProcessFileAfterCreating(strFileName & " Report.xlsx", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToPDF) Then
                        ExportResultsView(strFileName & ".pdf", False)
                        ProcessFileAfterCreating(strFileName & ".pdf", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToHTML) Then
                        ExportResultsView(strFileName & ".html", False)
                        ProcessFileAfterCreating(strFileName & ".html", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToMHT) Then
                        ExportResultsView(strFileName & ".mht", False)
                        ProcessFileAfterCreating(strFileName & ".mht", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToTextFile) Then
                        ExportResultsView(strFileName & ".txt", False)
                        ProcessFileAfterCreating(strFileName & ".txt", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveToWordRTF) Then
                        ExportResultsView(strFileName & ".rtf", False)
                        ProcessFileAfterCreating(strFileName & ".rtf", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveGridToXlsx) Then
                        grdReport.Save(strFileName & ".xlsx", True)
                        ProcessFileAfterCreating(strFileName & ".xlsx", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveGridToXls) Then
                        grdReport.Save(strFileName & ".xls", True)
                        ProcessFileAfterCreating(strFileName & ".xls", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveDashboardImage) Then
                        FocusDashboard()
                        ucDashboardViewerEx.ExportImage(strFileName & " Dashboard.jpg", False)
                        ProcessFileAfterCreating(strFileName & " Dashboard.jpg", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveDashboardPdf) Then
                        FocusDashboard()
                        ucDashboardViewerEx.ExportDocument(strFileName & " Dashboard.pdf", False)
                        ProcessFileAfterCreating(strFileName & " Dashboard.pdf", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try


                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveReportPdf) Then
                        ExportDefaultReport(strFileName & " Report.pdf")
                        ProcessFileAfterCreating(strFileName & " Report.pdf", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

                Try
                    If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SaveReportRtf) Then
                        ExportDefaultReport(strFileName & " Report.rtf")
                        ProcessFileAfterCreating(strFileName & " Report.rtf", rp)
                    End If
                Catch ex As Exception
                    ExceptionHandler.HandleWarningException(ex)
                End Try

            Finally
                AppForms?.CloseWaitForm()
            End Try
        End If


        ' CloseApplicationOnFinish takes precedence over CloseWindowOnFinish. The window closes
        ' first, and the whole application exits only when m_RunningQueries is at most 1, so other
        ' queries still counted as running keep the application alive.
        If rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.CloseApplicationOnFinish) Then
            Close()
            If m_RunningQueries <= 1 Then
                Application.Exit()
            End If
        ElseIf rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.CloseWindowOnFinish) Then
            Close()
        End If

        ' Reached after the close calls as well, because Close does not end this method.
        DisableWaringDialogBox = False
    End Sub

#End Region

End Class
