' Event handlers for a query window: they guard closing against a running job or unsaved edits,
' toggle layout panels, repeat runs on a timer, and execute the query script on a background
' worker. DoWork splits the script into batches and runs each through one DataFactory. It merges
' result tables into a single DataSet using the batch separators as set operations, and turns each
' failed batch into an error table instead of stopping. Other handlers report progress and save
' layout file names into the query metadata. IsDirty, BackgroundWorker1 and Query.MetaData are
' shared across these handlers.
Imports System.ComponentModel
Imports System.Threading

Imports DevExpress.Office.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports DevExpress.XtraVerticalGrid

Imports AlreLor.ApplicationBuildingBlocks
Imports AlreLor.ApplicationBuildingBlocks.AppUIHelpers
Imports AlreLor.Logging
Imports AlreLor.WinForms
Imports AlreLor.WinFormsCEBB
Imports AlreLor.DataSourceClasses.QueryHelpers
Imports AlreLor.LogParserLizard.DataLayer
Imports AlreLor.Utilities
Imports AlreLor.Utilities.FileSystem

Imports LplInputFormats

Partial Public Class frmLogReportCommand
	Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Private variables"

#End Region

#Region "Public properties"


#End Region

#Region "Event handlers"

#Region "Job stuff"

	''' <summary>
	''' Closing first offers to stop a busy worker and then offers to save. Either prompt can cancel
	''' the close. Only when both pass are the grid's data cleared and disposed.
	''' </summary>
	Private Sub frmLogReportCommand_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
		Try
			' A close cancelled earlier in the chain needs no prompts.
			If e.Cancel Then Exit Sub
			If BackgroundWorker1.IsBusy Then
				If GlobalAppProperties.MessageBoxes.ShowConfirm("Still working... Do you want to cancel the running job?", "") Then
					' CancelAsync only requests a stop, so the close goes on without waiting for
					' the worker to end.
					BackgroundWorker1.CancelAsync()
				Else
					e.Cancel = True
				End If
			End If
			If IsDirty Then
				' Yes saves and closes, No closes without saving, and Cancel keeps the form open.
				Dim ret As DialogResult = GlobalAppProperties.MessageBoxes.ShowConfirmYesNoCancel("Do you want to save the current changes?", "Closing: " & Me.Text)
				If ret = DialogResult.Cancel Then
					e.Cancel = True
				ElseIf ret = DialogResult.Yes Then
					If FileName <> "" Then
						SaveQueryToFile(False)
					Else
						' Query?.IsNewQuery passes Nothing when there is no query object.
						SaveQuery(False, Query?.IsNewQuery)
					End If
				End If
			End If
			' Checked again because either prompt above may have set Cancel.
			If e.Cancel Then Exit Sub
			Try
				' Clearing rows before disposing releases the result data even if something else
				' still holds the DataSet or DataTable.
				If grdReport?.DataSource IsNot Nothing AndAlso TypeOf grdReport.DataSource Is DataSet Then
					CType(grdReport.DataSource, DataSet).Clear()
				ElseIf grdReport?.DataSource IsNot Nothing AndAlso TypeOf grdReport.DataSource Is DataTable Then
					CType(grdReport.DataSource, DataTable).Clear()
				End If
				If grdReport?.DataSource IsNot Nothing AndAlso TypeOf grdReport.DataSource Is IDisposable Then
					CType(grdReport.DataSource, IDisposable).Dispose()
				End If
				' Failures in this cleanup are swallowed by the inner Catch, so they never block
				' the close.
				grdReport.Dispose()
				' The second collection reclaims the objects whose finalizers ran in between,
				' which frees large result sets sooner. An application exit frees them anyway, and
				' there the wait would never end: Mono's Application.Exit holds its list of forms,
				' which the finalizer of a form needs.
				If e.CloseReason <> CloseReason.ApplicationExitCall Then
					GC.Collect()
					GC.WaitForPendingFinalizers()
					GC.Collect()
				End If
			Catch ex As Exception

			End Try
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

	Private Sub frmLogReportCommand_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
		Select Case e.KeyCode
			Case Keys.F5
				' Nothing as the parameter asks for an ordinary manual run. Handled keeps F5 from
				' being processed further.
				RunQuery(Nothing)
				e.Handled = True
		End Select
	End Sub

	Private Sub txtCommand_TextChanged(sender As Object, e As EventArgs) Handles txtCommand.DocumentModifiedChanged
		' Sets the flag once; later edits find it already True.
		If Not IsDirty Then IsDirty = True
	End Sub

	Private Sub btnStop_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnStop.ItemClick
		Try
			' Stop only requests cancellation; an idle worker is left alone.
			If BackgroundWorker1.IsBusy Then
				BackgroundWorker1.CancelAsync()
			End If

		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

#End Region

#Region "UI"

	Private Sub galQueryTypes_GalleryItemClick(sender As Object, e As GalleryItemClickEventArgs) Handles galQueryTypes.GalleryItemClick
		Try
			' The gallery item's Tag holds the type number as text. A missing or non-numeric Tag
			' throws here and is reported, not ignored.
			SetInputLogFormatType(Integer.Parse(CStr(e.Item.Tag)))
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

	Private Sub galLogparserOutputTypes_GalleryItemClick(sender As Object, e As GalleryItemClickEventArgs) Handles galLogparserOutputTypes.GalleryItemClick
		Try
			SetOutputFormatType(Integer.Parse(CStr(e.Item.Tag)))
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

	Private Sub lblDataSourceType_ItemClick(sender As Object, e As ItemClickEventArgs) Handles lblDataSourceType.ItemClick
		ToolTipController1.ShowHint(lblDataSourceType.Description)
	End Sub

	Private Sub lstLayouts_ListItemClick(sender As Object, e As ListItemClickEventArgs) Handles lstLayouts.ListItemClick
		Try
			' The clicked index picks a layout name from the settings list, which is embedded in
			' the resource name.
			LayoutControl1.RestoreLayoutFromStream(LplHelpers.GetResourceStream($"Query.Form.Layout.{MyAppSettings.AvailibleQueryWindowLayouts(e.Index)}.xml"))
			' Visibility is re-applied after the restore so the panels follow the check boxes
			' rather than whatever the stored layout carried.
			IsQueryVisible = chkEditorVisible.Checked
			IsGridVisible = chkGridVisible.Checked
			IsChartVisible = chkChartVisible.Checked
			IsDashboardVisible = chkDashboardVisible.Checked
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

	Private Sub chkGridVisible_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkGridVisible.CheckedChanged
		Try
			' Each of these check box handlers maps one check box onto one panel visibility
			' property.
			IsGridVisible = chkGridVisible.Checked
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

	Private Sub chkChartVisible_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkChartVisible.CheckedChanged
		Try
			IsChartVisible = chkChartVisible.Checked
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

	Private Sub chkEditorVisible_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkEditorVisible.CheckedChanged
		Try
			IsQueryVisible = chkEditorVisible.Checked
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

	Private Sub chkDashboardVisible_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles chkDashboardVisible.CheckedChanged
		Try
			IsDashboardVisible = chkDashboardVisible.Checked
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

	Private Sub txtCommand_RunCommand(sender As Object) Handles txtCommand.RunCommand
		Try
			' Run failures are reported. Focus returns to the editor either way because the call
			' sits outside the Try.
			RunQuery(Nothing)
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
		txtCommand?.Focus()
	End Sub


	Private Sub txtCommand_InputProperties(sender As Object) Handles txtCommand.InputProperties
		Try
			ShowQueryProperties(0)
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub

	Private Sub tmrAutoRun_Tick(sender As Object, e As EventArgs) Handles tmrAutoRun.Tick
		' A tick that arrives during a running job is skipped, so auto runs never overlap.
		If BackgroundWorker1.IsBusy Then
			Exit Sub
		End If
		' Empty run parameters switch auto run off until the timer is enabled again.
		If Query.MetaData.RunParameters = "" Then
			tmrAutoRun.Enabled = False
			Exit Sub
		End If
		Dim RQP As RunQueryParameters = New RunQueryParameters()
		' Parameters are rebuilt from the metadata on every tick, so edited settings apply from
		' the next run.
		LplHelpers.SetObject(RQP, Query.MetaData.RunParameters)
		Try
			' The counter rises before the run, so a failing run still counts toward the limit.
			m_AutoRunCounter += 1
			RunQuery(RQP)
			' With AutoRunStopAfter = 3, ticks 1 and 2 log the next run and tick 3 stops the
			' timer. A value of 0 means no limit.
			If RQP.AutoRunStopAfter > 0 AndAlso m_AutoRunCounter >= RQP.AutoRunStopAfter Then
				tmrAutoRun.Enabled = False
				GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendLine($"Auto Run count: {m_AutoRunCounter}. Finished", Nothing)
			Else
				' Interval is in milliseconds and / gives a Double: 30000 shows as 30 seconds,
				' 1500 as 1.5.
				GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendLine($"Auto Run count: {m_AutoRunCounter}. Next run in {tmrAutoRun.Interval / 1000} seconds.", Nothing)
			End If
		Catch ex As Exception
			' AutoRunStopOnError ends the series and reports the error. Otherwise only a warning
			' is logged and the timer keeps going.
			If RQP.AutoRunStopOnError Then
				tmrAutoRun.Enabled = False
				GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
			Else
				GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendWarningLine(ex.Message)
			End If
		End Try

	End Sub

	Private Sub grdReport_GridLayoutChanged(sender As Object) Handles grdReport.GridLayoutChanged
		' A grid layout change counts as unsaved, so closing will offer to save it.
		IsDirty = True
	End Sub


	Private Sub PivotGridLayoutSaved(sender As frmPivotGrid, fileName As String)
		Try
			If Query IsNot Nothing Then
				' Locking MetaData keeps the field update and the save together against other code
				' locking the same object.
				SyncLock Query.MetaData
					Query.MetaData.PivotGridLayoutFile = fileName
					Query.SaveMetaData()
				End SyncLock

			End If
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try

	End Sub

	Private Sub TreeMapLayoutSaved(sender As frmTreeMapView, fileName As String)
		Try
			If Query IsNot Nothing Then
				SyncLock Query.MetaData
					Query.MetaData.TreeMapLayoutFile = fileName
					Query.SaveMetaData()
				End SyncLock

			End If
		Catch ex As Exception

			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try
	End Sub


#End Region

	Private Sub frm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
		' The ribbon page with this form's query page text is looked for among the main pages
		' first, then among the merged pages.
		Dim pageName As String = pageQuery.Text
		Dim ribbon As Object = GlobalAppProperties.MainForm?.RibbonControl1
		' ribbon is typed Object, so these calls bind late. With no main form, ?. skips the whole
		' call, arguments included.
		ribbon?.SelectPage(If(ribbon.Pages.GetPageByText(pageName), ribbon.MergedPages.GetPageByText(pageName)))
	End Sub

	Private Sub LayoutControl1_PopupMenuShowing(sender As Object, e As DevExpress.XtraLayout.PopupMenuShowingEventArgs) Handles LayoutControl1.PopupMenuShowing
		Try
			' The layout control's default menu is replaced by the items of the grpLayout ribbon
			' group. Errors are ignored unless a debugger is attached.
			e.Menu.Items.Clear()
			ContextMenuHelpers.ImportMenuItmesFromRibonPageGroup(e.Menu, grpLayout)
		Catch ex As Exception
			If System.Diagnostics.Debugger.IsAttached Then
				Throw
			End If
		End Try
	End Sub

	Private Sub LayoutControl1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles LayoutControl1.MouseDoubleClick
		Dim hit As DevExpress.XtraLayout.HitInfo.BaseLayoutItemHitInfo

		Try
			hit = LayoutControl1.CalcHitInfo(e.Location)
			If hit Is Nothing Then Exit Sub
			' Double-clicking a splitter toggles the query editor. And evaluates both sides, but
			' TypeOf on Nothing is simply False.
			If hit.Item IsNot Nothing And TypeOf (hit.Item) Is DevExpress.XtraLayout.SplitterItem Then
				IsQueryVisible = Not IsQueryVisible
			End If
		Catch ex As Exception
			If System.Diagnostics.Debugger.IsAttached Then
				GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
			End If
		End Try
	End Sub


#Region "Command execution"

	''' <summary>
	''' Runs off the UI thread, so it touches controls only through BeginInvoke. On success e.Result
	''' is an LplExecutionResults holding the merged DataSet, the run log and summed counts. On a
	''' fatal error e.Cancel is set and Result is Nothing, so the completed event reports a
	''' cancellation.
	''' </summary>
	Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
		Dim Output As New System.Text.StringBuilder
		Dim errorsOutput As System.Text.StringBuilder

		Try
			Interlocked.Increment(m_RunningQueries)
			Me.BeginInvoke(New MethodInvoker(Sub() btnStop.Enabled = True))
			e.Result = Nothing
			' e.Argument must be an Object array: query text, input properties, output properties,
			' input type and output type, in that order.
			Dim params() As Object = DirectCast(e.Argument, Object())
			Dim queryText As String = CStr(params(0))
			Dim InputFormat As DataFactory.InputTypes = CType(params(3), DataFactory.InputTypes)
			Dim OutputFormat As DataFactory.OutputTypes = CType(params(4), DataFactory.OutputTypes)
			Dim ds As DataSet = New DataSet("QueryResults")
			Dim r As New LplExecutionResults
			errorsOutput = New System.Text.StringBuilder

			' One DataFactory serves every batch; the Finally below disposes it even when
			' splitting or a batch escapes the handling.
			Dim df As DataFactory = New DataFactory(Query.sfld_QueryGUID)
			Try
				df.InputFomratType = InputFormat
				df.OutputFomratType = OutputFormat
				df.BackgroundWorker = sender
				' Each split carries its query text, extra properties, separator operation, table
				' name and end line.
				Dim QuerySlitters As List(Of QuerySplits) = SplitQuery(queryText)
				If QuerySlitters.Count > 1 Then
					Output.AppendLine("Executing multiple queries in a single command.")
				Else
				End If
				Dim batchNo As Integer = 1
				For Each qs As QuerySplits In QuerySlitters
					Dim StartTime As Date = Now
					Try
						If QuerySlitters.Count > 1 Then
							Output.AppendLine($"----- COMMAND {batchNo} EXECUTION STARTED: {StartTime:d} {StartTime:T}. -----")
							Output.AppendLine(qs.Query.Trim)
						End If
						' Types and properties are reset each batch, so properties parsed for one
						' batch do not carry into the next.
						df.InputFomratType = InputFormat
						df.OutputFomratType = OutputFormat
						df.InputFormatProperties = CStr(params(1))
						df.OutputFormatProperties = CStr(params(2))
						If Not String.IsNullOrWhiteSpace(qs.LplProps) Then
							df.ParseLplPropertiesString(qs.LplProps, InputFormat)
						End If

						df.RunQuery(qs.Query)
						' Results are collected into ds only for output type None. For other types
						' the batch adds only log lines and counts.
						If df.OutputFomratType = DataFactory.OutputTypes.None Then
							' A nonzero operation type is logged by its enum name; zero is logged
							' as GO.
							If qs.OperationType > 0 Then
								Output.AppendLine($"{qs.OperationType.ToString("G")}")
							Else
								Output.AppendLine($"GO")
							End If
							If df.Output.Length > 0 Then
								Output.AppendLine("OUTPUT:")
								Output.AppendLine(df.Output.ToString.Trim)
							End If
							' Batches without a result set are skipped, for example a single table
							' that has no columns.
							If df?.Data?.Tables?.Count = 0 OrElse (df?.Data?.Tables?.Count = 1 AndAlso df?.Data?.Tables(0).Columns.Count = 0) Then
								Continue For
							End If
							Dim destDt As DataTable = Nothing
							' The merge target is always the last table in ds. The first batch
							' that produces data just moves its tables in, leaving destDt Nothing,
							' so no set operation runs.
							If ds?.Tables.Count > 0 Then
								destDt = ds.Tables(ds.Tables.Count - 1)
							Else
								DataSetHelpers.MoveTablesToDataSet(ds, (df.Data), qs.TableName)
							End If
							If destDt IsNot Nothing Then
								' Set-operation separators combine the batch with destDt. Any
								' other separator appends its tables as new ones.
								Select Case qs.OperationType
									Case QuerySplittersEnum.Union, QuerySplittersEnum.UnionAll, QuerySplittersEnum.Intersect, QuerySplittersEnum.IntersectAll, QuerySplittersEnum.Except, QuerySplittersEnum.ExceptAll, QuerySplittersEnum.Minus, QuerySplittersEnum.MinusAll
										' Tables are first copied to a list, so moving one into ds
										' cannot disturb this loop even if that removes it from
										' df.Data.
										Dim dts As New List(Of DataTable)
										For Each dt As DataTable In df.Data.Tables
											dts.Add(dt)
										Next
										For Each srcDt As DataTable In dts
											If qs.OperationType = QuerySplittersEnum.Intersect OrElse qs.OperationType = QuerySplittersEnum.IntersectAll Then
												'If the tables are exactly the same then InterSect will DISTINCT them into one,
												'	but we want to preserve the structure in case they are different,
												'	In theory if the data were different we would get no records back as the result of an InterSect:
												DataSetHelpers.MoveTablesToDataSet(ds, srcDt, qs.TableName)
												ProcessTableOperation(destDt, srcDt, qs.OperationType)
											ElseIf qs.OperationType = QuerySplittersEnum.Union OrElse qs.OperationType = QuerySplittersEnum.UnionAll Then
												' For Union the combined table replaces destDt (Union
												' All merges into destDt itself, which stays), so
												' ds ends with the merged table, and a following
												' Union batch builds on it.
												Dim tmpDt As DataTable = ProcessTableOperation(destDt, srcDt, qs.OperationType)
												DataSetHelpers.MoveTablesToDataSet(ds, tmpDt, qs.TableName)
												If tmpDt IsNot destDt Then ds.Tables.Remove(destDt)
												destDt = ds.Tables(ds.Tables.Count - 1)
											Else
												' Except and Minus add their result after destDt,
												' which stays. The result is then the last table and
												' becomes the next batch's target.
												Dim tmpDt As DataTable = ProcessTableOperation(destDt, srcDt, qs.OperationType)
												DataSetHelpers.MoveTablesToDataSet(ds, tmpDt, qs.TableName)
											End If
										Next
									Case Else
										DataSetHelpers.MoveTablesToDataSet(ds, (df.Data), qs.TableName)
								End Select
							End If
						End If
					Catch ex As Exception
						' A failing batch does not stop the script. Its details become a table
						' named after the batch number, and later batches still run.
						errorsOutput.AppendLine($"Error in batch {batchNo}: {ex.Message}")
						Output.AppendLine($"COMMAND EXECUTION ERROR: {ex.Message}")
						Dim exDt As DataTable = New DataTable($"COMMAND EXECUTION ERROR ON BATCH {batchNo.ToString} {qs.TableName}")
						exDt.Columns.Add("Message")
						exDt.Columns.Add("Query")
						exDt.Columns.Add("QueryIndex", GetType(Integer))
						exDt.Columns.Add("ScriptLineNo", GetType(Integer))
						exDt.Columns.Add("BatchSeparator")
						exDt.Columns.Add("TableName")
						exDt.Columns.Add("CommandProperties")
						exDt.Columns.Add("ExceptionTime", GetType(Date))
						exDt.Columns.Add("Exception")
						Dim exRow As DataRow = exDt.NewRow
						exRow.Item("Message") = GetErrorMessage(ex) & vbCrLf & "For more details, check the output window (debug log)."
						exRow.Item("Query") = qs.Query
						' The string is converted to the column's Integer type when stored.
						exRow.Item("QueryIndex") = batchNo.ToString
						exRow.Item("ScriptLineNo") = qs.SplitEndLineNo - 1
						exRow.Item("BatchSeparator") = If(qs.OperationType > 0, qs.OperationType.ToString("G"), Nothing)
						exRow.Item("TableName") = qs.TableName
						exRow.Item("CommandProperties") = qs.LplProps
						exRow.Item("ExceptionTime") = Date.Now
						' The full exception text with stack trace is kept only in debug mode.
						' Otherwise only the type name and the trimmed message are stored.
						exRow.Item("Exception") = If(MyAppSettings.CheckPreferencesFlags(MyAppSettings.DebugMode), ex.ToString, $"{ex.GetType.FullName}: {GetErrorMessage(ex)}")
						exDt.Rows.Add(exRow)
						DataSetHelpers.MoveTablesToDataSet(ds, exDt, Nothing)
					End Try

					' Per-batch summary. The elapsed TimeSpan is cut to its first 8 characters:
					' 00:01:05.1234567 becomes 00:01:05.
					If QuerySlitters.Count > 1 Then
						Dim tmpTotal As String = "Total: Input records processed: {0}, Output records: {1}, Output columns: {2}, Time: {3}"
						Dim tmpTotalRes As String = String.Format(tmpTotal, df.InputUnitsProcessed.ToString("#,##0"), df.OutputUnitsProcessed.ToString("#,##0"), df.OutputColumns.ToString, (Date.Now.Subtract(StartTime)).ToString.Substring(0, 8))
						Output.AppendLine(String.Format("----- COMMAND {0} EXECUTION FINISHED: {1:d} {1:T}. {2} -----", batchNo, Date.Now, tmpTotalRes))
					End If
					batchNo += 1
					' The totals in r add the DataFactory's counters once per batch.
					r.InputUnitsProcessed += df.InputUnitsProcessed
					r.OutputUnitsProcessed += df.OutputUnitsProcessed
					r.OutputColumns += df.OutputColumns
				Next
			Finally
				If df IsNot Nothing Then
					DirectCast(df, IDisposable).Dispose()
				End If
			End Try
			Dim processCount As Integer = 0

			Const NL As String = vbCr & vbLf
			r.Data = ds
			r.OutputLog = Output.ToString.Trim
			e.Result = r
			' Failed batches are listed together in one message box, and the partial results are
			' still returned.
			If errorsOutput.Length > 0 Then
				CommonServiceProviders.MessageBox.ShowError($"There were errors while executing the script. Check the results and the output window (debug log) for more details: {NL}{errorsOutput.ToString}", "")
			End If
		Catch ex As ArgumentException When ex.Message = "Cannot specify an INTO-entity when calling Execute() [The parameter is incorrect.]"
			e.Cancel = True
			e.Result = Nothing
			If Output.Length > 0 Then
				GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendDebugLine(Output.ToString.Trim)
			End If
			GlobalAppProperties.MessageBoxes.ShowError("You must choose an output type when using an INTO entity in an SQL query.", "")
		Catch ex As System.Runtime.InteropServices.COMException When ex.Message.Contains("Exception has been thrown by the target of an invocation. [Exception occurred.]")
			e.Cancel = True
			e.Result = Nothing
			Dim exc As Exception = New Exception(ex.Message.Replace("Exception has been thrown by the target of an invocation. [Exception occurred.]", ""), ex)
			If Output.Length > 0 Then
				GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendDebugLine(Output.ToString.Trim)
			End If
			GlobalAppProperties.ExceptionHandler.HandleAppException(exc)
		Catch ex As Exception
			e.Cancel = True
			e.Result = Nothing
			If Output.Length > 0 Then
				GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendDebugLine(Output.ToString.Trim)
			End If
			GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
		End Try

	End Sub


	''' <summary>
	''' For SQLite exceptions, the message is cut before the first "---&gt;" and the plugin
	''' exception's type name is removed, so "X" + CRLF + that name + " ---&gt; Y" becomes "X".
	''' Other types return Message unchanged. Comparing the type name as a string needs no reference
	''' to the SQLite assembly.
	''' </summary>
	Private Function GetErrorMessage(exc As Exception) As String
		Dim ret As String = exc.Message
		If exc.GetType.FullName = "System.Data.SQLite.SQLiteException" Then
			If ret.IndexOf("--->") >= 0 Then
				ret = ret.Substring(0, ret.IndexOf("--->")).Replace(vbCrLf & "AlreLor.LogParser.InputFormats.LogparserCustomPluginException", "")
			End If
		End If
		Return ret
	End Function

#End Region

#Region "Background Worker Events"

	''' <summary>
	''' If the status bar is gone, the form is closing, so the job is asked to stop instead of
	''' updating disposed controls.
	''' </summary>
	Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
		If StatusBar Is Nothing OrElse StatusBar.IsDisposed Then
			BackgroundWorker1.CancelAsync()
			Exit Sub
		End If

		' UserState -1 marks the start of work and shows the grid's loading panel. Any other value
		' is the number of records loaded so far.
		If e.UserState = -1 Then
			lblStatusBarText.Caption = "Working..."
			grdReport.ActiveGridView?.ShowLoadingPanel()
		Else
			' The elapsed time since _startTime is shown as hh:mm:ss, using the same 8-character
			' cut as the batch summary.
			lblStatusBarText.Caption = $"Loading records... Number of loaded records: {e.UserState}, Time: {(DateTime.Now.Subtract(_startTime)).ToString.Substring(0, 8)}"
		End If
		If StatusBar Is Nothing OrElse StatusBar.IsDisposed Then
			BackgroundWorker1.CancelAsync()
			Exit Sub
		Else
		End If
	End Sub


#End Region

#End Region

#Region "Private methods"

#End Region
End Class
