' Runs the query typed in the form's editor and shows its results. RunQuery checks for a busy
' worker, prepares the text through OnPrepareQuery and PreProcessQuery (import lines, inline
' VB.Net through EvaluateVbNetScript, then #NAME# placeholders), and hands the final text with the
' query's options to BackgroundWorker1. When the worker completes, the handler stores the results
' and OnFinished binds them to the grid, chart, dashboard, pivot grid and tree map, after which
' UpdateStatusBarInfo writes the totals. m_RunQueryParameters, _startTime, the auto-run timer and
' the global message-box suppression flag carry settings from RunQuery to this completion path.
' The other members open the run-parameter and query-property dialogs and keep the format
' galleries, editor language and code completion in step with the selected input format.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Threading
Imports AlreLor.ApplicationBuildingBlocksVB

Partial Public Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Runs when the background job ends, whether it finished, failed or was cancelled.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) _
        Handles BackgroundWorker1.RunWorkerCompleted
        ' The running-query counter is decremented before the disposal check so it stays balanced
        ' even when the form has already closed.
        Interlocked.Decrement(m_RunningQueries)
        If Me.IsDisposed Then
            Exit Sub
        End If
        btnStop.Enabled = False
        activityIndicator.Stopped = True
        ' The previous result set is disposed before it is replaced, so each run releases the data
        ' the last one loaded; a cancelled run keeps no result at all.
        If m_Results IsNot Nothing Then m_Results.Dispose()
        If e.Cancelled Then
            m_Results = Nothing
        Else
            m_Results = CType(e.Result, LplExecutionResults)
        End If

        If m_Results IsNot Nothing Then
            lblStatusBarText.Caption = "Loading records is finished. Please wait while Log Parser Lizard is rendering the data..."
            ' DoEvents lets the new status-bar caption paint before OnFinished binds the data to
            ' the views.
            Application.DoEvents()
        End If
        ' Order matters here: OnFinished binds the data and applies run parameters, then
        ' UpdateStatusBarInfo writes totals and elapsed time, then the loading panel is hidden;
        ' the finish notification appears only when results exist.
        OnFinished()
        UpdateStatusBarInfo(e.Cancelled)
        Me.grdReport.ActiveGridView?.HideLoadingPanel()
        If m_Results IsNot Nothing Then
            ShowFinishNotification()
        End If
    End Sub

    ''' <summary>
    ''' Calling this while the worker is busy only offers to cancel the job; the new run is not
    ''' queued, so it has to be started again once cancellation completes. rp is Nothing for an
    ''' ordinary run, which also turns message-box suppression off.
    ''' </summary>
    Public Sub RunQuery(Optional rp As RunQueryParameters = Nothing)
        If BackgroundWorker1.IsBusy Then
            If GlobalAppProperties.MessageBoxes.ShowConfirm("Still working... Do you want to cancel the running job?", "") Then
                BackgroundWorker1.CancelAsync()
                GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendLine("Running is canceled or waiting for cancellation.", Nothing)
            End If
        Else
            ' Kept for the completion path, where OnFinished passes it to ProcessRunParameters
            ' unless the run was cancelled.
            m_RunQueryParameters = rp
            ' Parameters with auto-run (the command line's or Run with Parameters') start the timer
            ' once; its ticks run again with the parameters kept in the metadata. The setting is in
            ' seconds and the timer uses milliseconds, for example 30 becomes 30000.
            If rp IsNot Nothing AndAlso rp.AutoRun AndAlso Not tmrAutoRun.Enabled Then
                ' The counter is reset only when the timer is started here; a run that arrives
                ' while the timer is already enabled leaves the interval and the counter as they
                ' are.
                m_AutoRunCounter = 1
                tmrAutoRun.Interval = rp.AutoRunIntervalInSec * 1000
                tmrAutoRun.Enabled = True
                Query.MetaData.RunParameters = LplHelpers.DumpObject(rp)
            End If
            ' Suppression is set before OnPrepareQuery so that even its empty-query error stays
            ' silent in unattended runs; OnFinished switches suppression back off after a run.
            If rp IsNot Nothing AndAlso rp.CheckRunFlags(RunQueryParameters.RunQueryParametersFlags.SuppressMessageBoxes) Then
                GlobalAppProperties.MessageBoxes.SuppressMessageBoxes = True 'suppress error messages
            Else
                GlobalAppProperties.MessageBoxes.SuppressMessageBoxes = False
            End If

            ' UpdateStatusBarInfo subtracts this value to get the elapsed time, so it must be set
            ' before the worker starts.
            _startTime = DateTime.Now
            lblStatusBarText.Caption = "Pending..."

            Dim msg As String = String.Format("========== Command execution started: {0:d} {0:T}. Query: {2} - {3} (Query ID={1}).  ==========" _
                                              , _startTime, Query.fld_QueryGUID.ToString().ToUpper(), Query.fld_QueryName, Query.QueryGroupName)

            GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendHighlightLine(msg)
            LogHelper.Log.Info(msg)
            WinForms.GlobalProperties.AppForms.StatusBarText = "Running queries..."
            Dim qry As String

            ' OnPrepareQuery refuses an empty editor and otherwise stores the format types and the
            ' text to run on Query; a refusal ends the run before the worker is started.
            If Not OnPrepareQuery() Then
                Exit Sub
            End If

            GlobalAppProperties.AppStateService.SetValue("LastQueryTypeUsed", GetSelectedLogFormatType)

            qry = m_Query.fld_Query

            ' PreProcessQuery returns "" when inline VB.Net fails to compile, the case caught
            ' below; the compile error box has already been shown by then.
            qry = PreProcessQuery(qry)

            If qry = "" Then
                GlobalAppProperties.Logger.Error("Error while preparing query", Nothing)
                Exit Sub
            End If

            Dim sb As New Text.StringBuilder
            sb.AppendLine("Parameters: " & GetQueryParameters())
            sb.AppendLine("Query:")
            sb.AppendLine(qry)

            GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendInformationLine(sb.ToString.Trim)

            ' The worker receives a five-element array in this order: processed query text, input
            ' options, output properties, input type and output format.
            BackgroundWorker1.RunWorkerAsync(New Object() {qry, Query.sfld_Options, Query.fld_OutputProperties, Query.fld_QueryType, Query.fld_OutputFormat})
        End If
    End Sub

    ''' <summary>
    ''' Opens the run-parameters dialog for this query, seeded with its saved parameters or a fresh
    ''' set. OK saves the parameters to the metadata and runs; Yes saves them and marks the form
    ''' dirty without running; any other result changes nothing.
    ''' </summary>
    Public Sub RunWithParameters()
        Dim FrmRunQueryParams As New frmRunQueryParameters
        FrmRunQueryParams.QueryName = Query.fld_QueryName

        Dim lst As New List(Of Guid) From {
            Query.fld_QueryGUID
        }
        FrmRunQueryParams.SelectedIDs = lst

        Dim prms As RunQueryParameters = Query.RunParameters

        If prms Is Nothing Then prms = New RunQueryParameters

        FrmRunQueryParams.Parameters = prms

        Dim dlgres As DialogResult = WinForms.HelpersUI.ShowDialog(FrmRunQueryParams)
        Select Case dlgres
            Case Windows.Forms.DialogResult.OK

                prms = FrmRunQueryParams.Parameters
                ' Turning the timer off first lets RunQuery's auto-run branch start it again with
                ' the new interval, because that branch runs only while the timer is off.
                tmrAutoRun.Enabled = False

                Query.MetaData.RunParameters = LplHelpers.DumpObject(prms)
                Query.SaveMetaData()

                RunQuery(prms)
            Case DialogResult.Yes
                prms = FrmRunQueryParams.Parameters
                IsDirty = True

                'now save the parameters in the metadata
                Query.MetaData.RunParameters = LplHelpers.DumpObject(prms)
                Query.SaveMetaData()

        End Select
    End Sub

    ''' <summary>
    ''' Writes the totals of the finished run to the status bar, the output window and the log. A
    ''' disposed or hidden form skips all of it, including the completion line.
    ''' </summary>
    Private Sub UpdateStatusBarInfo(bCanceled As Boolean)
        If Me.IsDisposed OrElse Not Me.Visible Then Exit Sub

        Dim nInputUnitsProcessed As Integer = 0
        Dim nOutputUnitsProcessed As Integer = 0
        Dim nOutputColumns As Integer = 0
        If Results IsNot Nothing Then
            nInputUnitsProcessed = Results.InputUnitsProcessed
            nOutputUnitsProcessed = Results.OutputUnitsProcessed
            nOutputColumns = Results.OutputColumns
            ' With the null-conditional chain a missing log yields Nothing, which the If treats as
            ' False, so only a log with visible text is echoed.
            If Results?.OutputLog?.Trim.Length > 0 Then
                Dim s As String = Results.OutputLog.Trim
                GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendLine(Results.OutputLog.Trim, Nothing)
                LogHelper.Log.Info(s)
            End If
        End If
        ' Counts use the "#,##0" pattern, so 1234567 becomes 1,234,567 with the current culture's
        ' group separator. An elapsed TimeSpan string such as 00:00:05.1234567 is cut to 00:00:05.
        lblStatusBarText.Caption = String.Format("Total: Input records processed: {0}, Output records: {1}, Output columns: {2}, Time: {3}" _
                                                 , nInputUnitsProcessed.ToString("#,##0"), nOutputUnitsProcessed.ToString("#,##0"), nOutputColumns _
                                                 , DateTime.Now.Subtract(_startTime).ToString().Substring(0, 8)) 'show only the first 8 characters

        ' {5} reads "finished WITH ERRORS" when bCanceled is True and "finished" otherwise; {4}
        ' repeats the status caption built just above.
        Dim msg As String = String.Format("========== Command execution {5}: {0:d} {0:T}. {4}. Query: {2} - {3} (Query ID={1}).  ==========" _
                                          , DateTime.Now, Query.fld_QueryGUID.ToString().ToUpper(), Query.sfld_QueryName, Query.QueryGroupName, lblStatusBarText.Caption,
                                          If(bCanceled, "finished WITH ERRORS", "finished"))
        GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendHighlightLine(msg & vbCrLf)
        LogHelper.Log.Info(msg)

        Application.DoEvents() 'To update the status bar an other controls.

    End Sub

    ''' <summary>
    ''' Turns the stored query text into the text handed to the worker. Import lines and inline
    ''' VB.Net are processed first, so the placeholder passes that follow also apply to text those
    ''' steps produce. Placeholders are replaced twice: first with the LAST_RUN values and the
    ''' query's own define lines, then again after the constants table has been added to the same
    ''' dictionary.
    ''' </summary>
    Public Function PreProcessQuery(qry As String) As String
        qry = AlreLor.TextUtils.TextHelpers.ProcessImportText(qry, "--")
        qry = EvaluateVbNetScript(qry)

        Dim dict As New Dictionary(Of String, String)
        ' OnFinished stores LastRun in UTC, so LAST_RUN_UTC formats it as is and LAST_RUN converts
        ' it to local time; both use millisecond precision.
        dict("LAST_RUN_UTC") = Query.MetaData.AdvancedProperties.LastRun.ToString("yyyy-MM-dd HH:mm:ss.fff")
        dict("LAST_RUN") = Query.MetaData.AdvancedProperties.LastRun.ToLocalTime.ToString("yyyy-MM-dd HH:mm:ss.fff")

        ' Matches comment lines such as "-- define: LIMIT 100" or "--define: LIMIT=100", capturing
        ' LIMIT as const and 100 as value. The value is taken lazily up to the first line break,
        ' so a define on the last line with no line break after it is not matched.
        Dim matches As MatchCollection = Regex.Matches(qry, "^\s*--\s*(?:define)\:\s+(?<const>\w+)\s*(?:\s+|=)\s*(?<value>.*?)(?:\r\n|\r|\n|\n\r)",
                               RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.ExplicitCapture)

        For Each m As Match In matches
            If Not String.IsNullOrEmpty(m.Groups(0).Value) Then
                ' Assigning by key means a later define of the same name replaces an earlier one,
                ' and a define named LAST_RUN or LAST_RUN_UTC replaces the built-in value.
                dict.Item(m.Groups("const").Value) = m.Groups("value").Value
            End If
        Next

        ' The pattern #(\w+)# means placeholders are written like #LIMIT#. Because this pass runs
        ' before constants are added, a define wins over a constant of the same name: its
        ' placeholder is already gone when the second pass runs.
        qry = AlreLor.Utilities.StringHelpers.ReplacePlaceholders(qry, dict, "#(\w+)#")

        'Substitute constants
        For Each r As DataRow In LogParserConstants.Current.Constants.Rows
            Dim sv As String = r("Value").ToString
            ' A value starting with ".net." in any case has those five characters removed and the
            ' rest passed to GetSharedPropertyValue, so ".NET.System.Environment.MachineName" asks
            ' for System.Environment.MachineName. If that call throws, the exception goes to the
            ' debug handler and the text without the prefix is used as the value.
            If sv.ToLower.StartsWith(".net.") Then
                sv = sv.Remove(0, 5)
                Try
                    sv = AlreLor.Utilities.ReflectionHelpers.GetSharedPropertyValue(sv)
                Catch ex As Exception
                    GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
                End Try
            Else
                sv = sv.ToString
            End If
            ' A Nothing value becomes an empty string, so every row of the constants table gets an
            ' entry.
            dict(CType(r("Key"), String)) = If(sv Is Nothing, "", sv.ToString)
        Next

        ' The second pass replaces constant placeholders, including any that appeared inside
        ' define values substituted by the first pass.
        qry = AlreLor.Utilities.StringHelpers.ReplacePlaceholders(qry, dict, "#(\w+)#")

        Return qry
    End Function

    ''' <summary>
    ''' Runs the inline VB.Net blocks found by m_regexVbScript and returns the query unchanged when
    ''' scripting is off or no block is found. Any compile error makes the result "", which RunQuery
    ''' treats as a failed preparation.
    ''' </summary>
    Private Function EvaluateVbNetScript(qry As String) As String
        If Not MyAppSettings.UseVbNetScript Then Return qry

        Dim matches As MatchCollection = m_regexVbScript.Matches(qry)

        If matches.Count = 0 Then Return qry 'return query as is

        Dim bCompileError As Boolean = False
        Dim bExecuteInlineVBScriptSeparately As Boolean = MyAppSettings.ExecuteInlineVBScriptSeparately
        ' The query's first line can override the setting. It is lower-cased, leading -, ' and /
        ' characters are trimmed, and spaces, colons, equals signs and underscores are dropped, so
        ' "-- LplProps-ScriptMode = Separated" reduces to lplprops-scriptmodeseparated and forces
        ' separate mode.
        Dim s As String = AlreLor.Utilities.StringHelpers.RemoveChars(qry.Split({vbCr, vbLf}, StringSplitOptions.None)(0)?.ToLower.TrimStart("-"c, "'"c, "/"c), " "c, ":"c, "="c, "_"c)
        If s.StartsWith("lplprops-scriptmodeseparated") OrElse s.StartsWith("properties-scriptmodeseparated") OrElse
                                        s.StartsWith("queryproperties-scriptmodeseparated") Then
            bExecuteInlineVBScriptSeparately = True
        ElseIf s.StartsWith("lplprops-scriptmodecombined") OrElse s.StartsWith("properties-scriptmodecombined") OrElse
                                        s.StartsWith("queryproperties-scriptmodecombined") Then
            bExecuteInlineVBScriptSeparately = False
        End If

        Dim vbEval As New AlreLor.Utilities.VBEvalProvider

        ' Separate mode evaluates each block on its own against QueryProperties, so blocks share
        ' no variables. Every block is evaluated even after an error, so all compile errors get
        ' reported.
        If bExecuteInlineVBScriptSeparately Then
            Dim results As New System.Collections.Specialized.StringCollection
            For Each m As Match In matches
                Dim NewText As String = CStr(vbEval.Eval(m.Groups("VbCode").Value, QueryProperties)) 'we don't evaluate the replaced text

                Dim sb As New Text.StringBuilder()
                sb.AppendLine("VB.Net code:")
                sb.AppendLine(m.Groups("VbCode").Value)
                sb.Append(vbCrLf)

                If vbEval.CompilerErrors.Count = 0 Then
                    results.Add(NewText)
                Else
                    ' The marker keeps the results list aligned with the matches for the
                    ' replacement below; the query is discarded anyway because bCompileError makes
                    ' the method return "".
                    results.Add("<% COMPILE ERROR %>")
                    bCompileError = True

                    sb.AppendLine("INLINE VB.NET COMPILE ERRORS:")
                    For Each er As System.CodeDom.Compiler.CompilerError In vbEval.CompilerErrors
                        sb.Append("Line ")
                        sb.Append(er.Line)
                        sb.Append(" Column ")
                        sb.Append(er.Column)
                        sb.Append(": ")
                        sb.Append(er.ErrorNumber)
                        sb.Append(" ")
                        sb.AppendLine(er.ErrorText)
                    Next
                    GlobalAppProperties.MessageBoxes.ShowError(sb.ToString,
                                       "In-line VB.Net Compile Error. Note: scripting engine implements older versions of Visual Basic 9.0 ")

                End If
                GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendLine(sb.ToString.Trim, Nothing)
            Next

            'each script block is replaced by its result, in order
            Dim index As Integer = -1
            ' Replace visits the matches in the same order Matches found them on the same text, so
            ' the counter starting at -1 picks result 0 for the first block, 1 for the second, and
            ' so on.
            qry = m_regexVbScript.Replace(qry, Function(mt As Match)
                                                   index += 1
                                                   Return results(index)
                                               End Function)
        Else
            'The elements of the split are the following: text, script, text, script and so on.
            'Text is written to the output of the script, script code is added as is.
            Dim er As New System.Text.StringBuilder
            ' Combined mode builds a single VB program that appends every text piece to Output and
            ' inlines every script piece, so script blocks share variables and a loop written
            ' across blocks repeats the text between them.
            er.AppendLine("Dim Output As New System.Text.StringBuilder")

            Dim arrTextAndScripts() As String = m_regexVbScript.Split(qry)
            Dim bIsScript As Boolean = False
            For Each item As String In arrTextAndScripts
                If item IsNot Nothing Then
                    If bIsScript Then '* Add script *
                        er.AppendLine(item)
                    Else '* Add text *
                        ' Each text piece becomes a string literal. For example, the text a = "b"
                        ' followed by CRLF turns into Output.Append("a = ""b""") on one line,
                        ' Output.AppendLine() on the next, and then an empty Output.Append("").
                        er.Append("Output.Append(""")
                        'replace each " with ""
                        er.Append(item.Replace("""", """""").Replace(vbCrLf, """) " & vbCrLf &
                                                    "Output.AppendLine()" & vbCrLf &
                                                    "Output.Append("""))
                        er.Append(""")")
                        er.AppendLine()
                    End If
                End If

                ' The flag flips for every element, including Nothing ones, so the text/script
                ' alternation stays aligned with the positions of the split.
                bIsScript = Not bIsScript
            Next

            '*** return string variable
            er.AppendLine()
            er.AppendLine("Return Output.ToString()")


            Dim newText As String = CStr(vbEval.Eval(er.ToString(), QueryProperties)) 'we don't evaluate the replaced text

            Dim sb As New Text.StringBuilder()
            sb.Append("VB.Net code:")
            sb.Append(vbCrLf)
            sb.Append(er.ToString)
            sb.Append(vbCrLf)
            sb.Append(vbCrLf)

            bCompileError = False
            ' On success the program's return value replaces the whole query. On failure the
            ' generated program and its errors are shown in an error box.
            If vbEval.CompilerErrors.Count = 0 Then
                qry = newText
            Else
                bCompileError = True

                sb.Append("INLINE VB.NET COMPILE ERRORS:")
                sb.Append(vbCrLf)
                For Each c As System.CodeDom.Compiler.CompilerError In vbEval.CompilerErrors
                    sb.Append("Line ")
                    sb.Append(c.Line)
                    sb.Append(" Column ")
                    sb.Append(c.Column)
                    sb.Append(": ")
                    sb.Append(c.ErrorNumber)
                    sb.Append(" ")
                    sb.Append(c.ErrorText)
                    sb.Append(vbCrLf)
                Next

                GlobalAppProperties.MessageBoxes.ShowError(sb.ToString,
                                   "In-line VB.Net Compile Error. Note: scripting engine implements older versions of C# 4.0 and Visual Basic 9.0 ")
            End If

            ' The generated program is written as debug output on success and as an error on
            ' failure, so the exact code given to the engine can be checked.
            If Not bCompileError Then
                GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendDebug(sb.ToString)
            Else
                GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendError(sb.ToString)
            End If
        End If

        '*** return modified query:

        If bCompileError Then
            Return ""
        End If

        Return qry
    End Function

    ''' <summary>
    ''' Refuses a blank editor, then stores the selected input and output format types and the text
    ''' to run on Query. With RunSelectedText on and a non-empty selection, only the selection goes
    ''' into the query's text field.
    ''' </summary>
    Private Function OnPrepareQuery() As Boolean
        If txtCommand.Text.Trim = "" Then
            GlobalAppProperties.MessageBoxes.ShowError("Please enter a query.", "")
            Return False
        End If

        Query.fld_QueryType = GetSelectedLogFormatType()
        Query.fld_OutputFormat = GetSelectedOutputFormatType()

        'Check if there is selected text. If yes and the option RunSelectedText = True, then run only the selected
        If MyAppSettings.RunSelectedText AndAlso txtCommand.SelectedText <> "" Then
            Query.fld_Query = txtCommand.SelectedText
        Else
            Query.fld_Query = txtCommand.Text
        End If

        Return True

    End Function

    ''' <summary>
    ''' Reports the cancellation time and calls OnFinished with bCanceled True, which still binds
    ''' whatever Results holds but skips the run parameters and the LastRun update.
    ''' </summary>
    Protected Sub OnCanceled()
        GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendWarningLine(String.Format("Loading records canceled: {0:d} {0:T}.", DateTime.Now))
        OnFinished(True)
    End Sub

    ''' <summary>
    ''' Binds Results.Data to every result view. A missing result or an unsupported data type stops
    ''' before any view changes. Grid, chart and dashboard each sit in their own Try, so a view that
    ''' fails with the data only produces a warning and the others still load.
    ''' </summary>
    Private Sub OnFinished(Optional bCanceled As Boolean = False)
        If Results Is Nothing Then
            Dim msg As String = "An error occurred while executing the script. Result views have not been changed."
            GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendErrorLine(msg)
            LogHelper.Log.Info(msg)
            Exit Sub
        End If

        If Results.Data IsNot Nothing AndAlso Not Results.IsSupprtedType Then
            Dim msg As String = "ERROR: Unsupported result type. Result views have not been changed."
            GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendErrorLine(msg)
            GlobalAppProperties.MessageBoxes.ShowError(msg, "")
            Exit Sub
        End If

        Dim oData As Object = Results.Data

        Try
            grdReport.DataSource = oData
            ' The grid's double-click command comes from the query's saved run parameters, not
            ' from m_RunQueryParameters, and is left unchanged when none are saved.
            If Query.RunParameters IsNot Nothing Then
                grdReport.DoubleClickCommandString = Query.RunParameters.GridDoubleClickCommand
            End If

            If grdReport.ViewsCount > 0 Then
                IsGridVisible = True
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleWarningException("We are sorry, but it seems there was an error setting the grid properties for this data source. Please clear the grid layout by clicking the toolbar button, then run the query again to refresh the data.", ex)
        End Try

        Try
            ' The chart gets the first table of a DataSet that has at least one table, and Nothing
            ' when the DataSet has none.
            chrtResultsChart.DataSource = If(CType(oData, DataSet)?.Tables.Count > 0, CType(oData, DataSet)?.Tables(0), Nothing)
            chrtResultsChart.CrosshairOptions.HighlightPoints = True
            chrtResultsChart.CrosshairOptions.ShowArgumentLine = False
            chrtResultsChart.CrosshairOptions.ShowArgumentLabels = True
            chrtResultsChart.CrosshairOptions.ShowValueLine = False
            chrtResultsChart.CrosshairOptions.ShowValueLabels = True

            chrtResultsChart.RefreshData()
            chrtResultsChart.Refresh()

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleWarningException("We are sorry, but it seems there was an error setting the chart properties for this data source. Please clear the chart layout using the toolbar button, run the query to refresh the data, and then use Chart Wizard again to create new series.", ex)
        End Try

        Try
            ucDashboardViewerEx.SetDataSet(oData)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleWarningException("We are sorry, but it seems there was an error setting the dashboard properties for this data source. Please use Dashboard Designer, or clear the dashboard layout using the toolbar button and create a new dashboard.", ex)
        End Try

        ' Pivot grid and tree map are loaded only while they exist and are not disposed.
        If m_PivotGrid IsNot Nothing AndAlso Not m_PivotGrid.IsDisposed Then
            m_PivotGrid.LoadData(oData)
        End If

        If m_TreeMap IsNot Nothing AndAlso Not m_TreeMap.IsDisposed Then
            m_TreeMap.LoadData(oData)
        End If

        ' Only a run that was not cancelled applies its run parameters and stamps LastRun in UTC,
        ' which PreProcessQuery later exposes as LAST_RUN_UTC and LAST_RUN.
        If Not bCanceled Then
            If m_RunQueryParameters IsNot Nothing Then ProcessRunParameters(m_RunQueryParameters)

            Query.MetaData.AdvancedProperties.LastRun = Date.UtcNow
        End If

        'stop suppressing message boxes
        GlobalAppProperties.MessageBoxes.SuppressMessageBoxes = False

    End Sub

    ''' <summary>
    ''' Refills the layout list from the settings and selects the first entry.
    ''' </summary>
    Private Sub LoadLayouts()
        lstLayouts.Strings.Clear()

        For Each item As String In MyAppSettings.AvailibleQueryWindowLayouts
            lstLayouts.Strings.Add(item)
        Next

        lstLayouts.ItemIndex = 0

    End Sub

    ''' <summary>
    ''' Fills the input and output format galleries. Legacy and MS Log Parser input formats are
    ''' hidden only when the matching preference is set and the current query does not use that kind
    ''' of format, so the query's own format is not hidden by that flag.
    ''' </summary>
    Private Sub LoadLogFormatTypes()
        frmMain.LoadDataSourceTypes(galQueryTypes.Gallery,
             Not DataFactory.IsLegacyInputFormat(Query.fld_QueryType) AndAlso MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.HideLegacyInputFormats),
             Not DataFactory.IsMsLogParserFormat(Query.fld_QueryType) AndAlso MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.HideLogParserInputFormats), False)


        frmMain.LoadOutputTypes(galLogparserOutputTypes.Gallery)

    End Sub


    ''' <summary>
    ''' Opens the query-properties dialog on the given tab: 0 by default, and 1 when called from
    ''' LogFormatExportProperties. OK applies the chosen types and properties to Query and resyncs
    ''' the galleries. Yes instead writes them as a "-- QUERY PROPERTIES:" comment line at the top
    ''' of the editor text, leaving the query fields as they were.
    ''' </summary>
    Public Sub ShowQueryProperties(Optional SelectedTabPageIndex As Int32 = 0)
        Try

            Dim LogFormatPropertiesForm As New frmQueryProperties

            LogFormatPropertiesForm.QueryInputType = GetSelectedLogFormatType()
            LogFormatPropertiesForm.QueryInputProperties = QueryProperties
            LogFormatPropertiesForm.QueryOutputType = GetSelectedOutputFormatType()
            LogFormatPropertiesForm.QueryOutputProperties = Query.fld_OutputProperties
            LogFormatPropertiesForm.XtraTabControl1.SelectedTabPageIndex = SelectedTabPageIndex

            Select Case WinForms.HelpersUI.ShowDialog(LogFormatPropertiesForm)
                Case Windows.Forms.DialogResult.OK
                    Query.fld_QueryType = LogFormatPropertiesForm.QueryInputType
                    Query.fld_Options = LogFormatPropertiesForm.QueryInputProperties
                    Query.fld_OutputFormat = LogFormatPropertiesForm.QueryOutputType
                    Query.fld_OutputProperties = LogFormatPropertiesForm.QueryOutputProperties
                    IsDirty = True

                    SetInputLogFormatType(Query.fld_QueryType)
                    SetOutputFormatType(Query.fld_OutputFormat)

                    ShowDescription(Query.sfld_Description.Trim)
                Case Windows.Forms.DialogResult.Yes
                    Dim oInType As DataFactory.InputTypes = LogFormatPropertiesForm.QueryInputType
                    Dim oOutType As DataFactory.OutputTypes = LogFormatPropertiesForm.QueryOutputType

                    Dim sCmd As New System.Text.StringBuilder("-- QUERY PROPERTIES: ")

                    Dim oOptions As Object = DataFactory.GetInputFormatPropertiesObject(oInType, "")
                    LplHelpers.SetObject(oOptions, LogFormatPropertiesForm.QueryInputProperties)
                    sCmd.Append(LplHelpers.GetLogparserCommandLineParameters(oOptions))


                    ' Output options are appended only when an output type is chosen and the input
                    ' is an MS Log Parser format; otherwise the inserted line carries input
                    ' options only.
                    If oOutType <> DataFactory.OutputTypes.None AndAlso DataFactory.IsMsLogParserFormat(oInType) Then
                        Dim oOutOptions As Object = DataFactory.GetOutputFormatPropertiesObject(oOutType)
                        LplHelpers.SetObject(oOutOptions, LogFormatPropertiesForm.QueryOutputProperties)

                        sCmd.Append(LplHelpers.GetLogparserCommandLineParameters(oOutOptions))

                    End If

                    sCmd.AppendLine("")

                    txtCommand.Insert(sCmd.ToString() & vbCrLf, 0)
                    IsDirty = True
            End Select
            SetAllLabels()
        Catch ex2 As Reflection.TargetInvocationException
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex2.InnerException)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)

        End Try
    End Sub

    Private Sub LogFormatExportProperties()
        Try
            ' The output tab (index 1) opens only after an output format has been selected.
            If GetSelectedOutputFormatType() = DataFactory.OutputTypes.None Then
                GlobalAppProperties.MessageBoxes.ShowError("Please select a Log Parser output format type.", "")
                Exit Sub
            End If

            ShowQueryProperties(1)


        Catch ex4 As System.Reflection.TargetInvocationException
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex4.InnerException)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the gallery item whose Tag equals the enum's numeric string (format "d", so the value
    ''' 7 compares with "7") and clears all others. It then records the type on Query, picks the
    ''' editor language and shows or hides the controls used only by MS Log Parser formats.
    ''' </summary>
    Private Sub SetInputLogFormatType(logformatType As DataFactory.InputTypes)
        'set only one property to true for the log format
        For Each oGroup As DevExpress.XtraBars.Ribbon.GalleryItemGroup In galQueryTypes.Gallery.Groups
            For Each oItem As DevExpress.XtraBars.Ribbon.GalleryItem In oGroup.Items
                If oItem.Tag = logformatType.ToString("d") Then
                    oItem.Checked = True
                Else
                    oItem.Checked = False
                End If
            Next
        Next

        Query.fld_QueryType = logformatType

        Select Case logformatType
            Case DataFactory.InputTypes.BigQuery
                txtCommand.LoadLanguageDefinition(AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.Language.SQL)
            Case DataFactory.InputTypes.OLEDB, DataFactory.InputTypes.MySQL, DataFactory.InputTypes.MicrosoftSqlServerCompact
                txtCommand.LoadLanguageDefinition(AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.Language.Oracle11)
            Case DataFactory.InputTypes.TSQL
                txtCommand.LoadLanguageDefinition(AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.Language.TSQL)
            Case DataFactory.InputTypes.SQLite
                txtCommand.LoadLanguageDefinition(AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.Language.SQLite)
            Case DataFactory.InputTypes.VbDotNetDataSource
                txtCommand.LoadLanguageDefinition(AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.Language.vbnet)
            Case DataFactory.InputTypes.CsDotNetDataSource
                txtCommand.LoadLanguageDefinition(AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.Language.CSharp)
            Case DataFactory.InputTypes.PowerShellScript
                txtCommand.LoadLanguageDefinition(AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.Language.Powershell)
            Case Else
                ' MS Log Parser formats not listed above get Sql2008 highlighting, and every
                ' remaining type gets none.
                If DataFactory.IsMsLogParserFormat(logformatType) Then
                    txtCommand.LoadLanguageDefinition(AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.Language.Sql2008)
                Else
                    txtCommand.LoadLanguageDefinition(AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.Language.None)
                End If
        End Select

        If DataFactory.IsMsLogParserFormat(logformatType) Then
            grpOutputProperites.Visible = True

            btnCopyCommandToClipboard.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            ' Code completion rows are filtered through their Exclude column. For a selected
            ' format named X, rows typed "x input format fields" and "x input format source" stay,
            ' rows ending in "format fields" or "input format source" for other formats are
            ' excluded, and rows of any other type keep their flag.
            Dim t As DataTable = txtCommand.CodeComletionTable
            For Each r As DataRow In t.Rows
                Dim s As String = r.Item("Type").ToString.ToLower
                If s.EndsWith("format fields") Then
                    If s <> logformatType.ToString.ToLower & " input format fields" Then
                        r.Item("Exclude") = True
                    Else
                        r.Item("Exclude") = False
                    End If
                ElseIf s.EndsWith("input format source") Then
                    If s <> logformatType.ToString.ToLower & " input format source" Then
                        r.Item("Exclude") = True
                    Else
                        r.Item("Exclude") = False
                    End If
                End If
            Next

        Else
            ' For other formats the output-properties group and the copy-command button are
            ' hidden, and the completion table is left as it is.
            grpOutputProperites.Visible = False

            btnCopyCommandToClipboard.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If

        SetAllLabels()
    End Sub
End Class
