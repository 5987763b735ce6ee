''' <summary>
''' A dialog that edits how a query is run: output folder and file name, flags, auto-run timing and
''' a grid double-click command. Load copies Parameters into the controls. OK and Save rebuild
''' Parameters from the controls and close the dialog only if validation produced a new object. The
''' same control values can also be turned into a command line for the executable, which is either
''' copied to the clipboard or registered as a disabled monthly Windows Task Scheduler task. The
''' last saved output folder is kept in a shared field, so later instances in the same process start
''' from it.
''' </summary>
Public Class frmRunQueryParameters

    Public Property QueryName As String = ""
    Public Property Parameters As RunQueryParameters
    Public Property SelectedIDs As List(Of Guid)
    Public Property SelectedFile As String
    Private Property m_SelectedFile As String
    ''' <summary>
    ''' Shared across instances: starts as the settings default, is replaced after each successful
    ''' save, and fills the folder box whenever the incoming parameters have no folder.
    ''' </summary>
    Private Shared m_shrdOutputFolder As String = MyAppSettings.OtherOptions.DefaultOutputFolder

    Private Sub frmRunFileProperties_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        XtraTabControl1.SelectedTabPageIndex = 0
        AcceptButton = btnOk
        CancelButton = btnCancel

        btnOk.Image = AlreLor.WinForms.SkinHelpers.Instance.GetCommonImage16x16(AlreLor.WinForms.SkinHelpers.CommonImages.AcceptChanges)
        btnCancel.Image = AlreLor.WinForms.SkinHelpers.Instance.GetCommonImage16x16(AlreLor.WinForms.SkinHelpers.CommonImages.Cancel)
        chkDoubleClickCommand.IsOn = False

        ' After this Parameters is never Nothing, which the reference checks in the OK and Save
        ' handlers rely on.
        If Me.Parameters Is Nothing Then Me.Parameters = New RunQueryParameters

        flagsCommandFlags.FlagsEnum = GetType(RunQueryParameters.RunQueryParametersFlags)
        flagsCommandFlags.Value = Me.Parameters.Flags
        txtFolder.Text = Parameters.OutputFolder
        ' An empty stored folder falls back to the last folder saved by any instance, or else the
        ' settings default.
        If txtFolder.Text = "" Then txtFolder.Text = m_shrdOutputFolder
        txtOutputFileName.Text = Parameters.OutputFileName
        txtRunCommandAfterEachFile.Text = Parameters.RunThisCommandAfterEachFileIsCreated

        chkAutoRun.IsOn = Parameters.AutoRun
        chkStopOnError.IsOn = Parameters.AutoRunStopOnError
        nmbAutoRunInterval.Value = Parameters.AutoRunIntervalInSec
        nmbAutoRunStopAfter.Value = Parameters.AutoRunStopAfter


        txtGridDoubleClickCommand.Text = Parameters.GridDoubleClickCommand
        ' The toggle is derived from whether a command is stored; SaveParameters writes an empty
        ' command when the toggle is off, even if the box still has text.
        If txtGridDoubleClickCommand.Text <> "" Then
            chkDoubleClickCommand.IsOn = True
        End If
    End Sub


    ''' <summary>
    ''' Builds a fresh object instead of changing Parameters, so a validation failure leaves
    ''' Parameters as the same reference; the button handlers use that to decide whether to close.
    ''' </summary>
    Private Sub SaveParameters()

        Dim params As New RunQueryParameters
        Dim validateError As String

        params.Flags = flagsCommandFlags.Value
        params.OutputFolder = txtFolder.Text.Trim
        params.OutputFileName = txtOutputFileName.Text
        params.RunThisCommandAfterEachFileIsCreated = txtRunCommandAfterEachFile.Text
        params.AutoRun = chkAutoRun.IsOn
        params.AutoRunIntervalInSec = Convert.ToInt32(nmbAutoRunInterval.Value)
        params.AutoRunStopAfter = Convert.ToInt32(nmbAutoRunStopAfter.Value)
        params.AutoRunStopOnError = chkStopOnError.IsOn

        If chkDoubleClickCommand.IsOn = True Then
            params.GridDoubleClickCommand = txtGridDoubleClickCommand.Text
        Else
            params.GridDoubleClickCommand = ""
        End If

        ' An empty string from Validate means success; any other text is shown as the error and
        ' nothing is saved.
        validateError = params.Validate
        If validateError <> "" Then
            GlobalAppProperties.MessageBoxes.ShowError(validateError, "")
            Exit Sub
        End If

        ' Updated only after validation passes, so a failed save does not change the folder
        ' offered to later instances.
        m_shrdOutputFolder = txtFolder.Text
        Me.Parameters = params

    End Sub

    Private Sub btnSaveParameters_Click(sender As Object, e As EventArgs) Handles btnSaveParameters.Click

        Dim previousParameters As RunQueryParameters = Me.Parameters
        SaveParameters()
        ' Same reference means SaveParameters stopped on a validation error, so the dialog stays
        ' open for correction.
        If Me.Parameters Is previousParameters Then Exit Sub
        ' Yes, rather than OK, lets the caller tell the Save button from the OK button.
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click

        Dim previousParameters As RunQueryParameters = Me.Parameters
        SaveParameters()
        If Me.Parameters Is previousParameters Then Exit Sub
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnSelectFolder.Click

        Dim folderPath As String

        Try
            folderPath = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService)().ShowChooseFolder(Nothing, Nothing, True)
            ' A Nothing result is treated as a cancelled dialog and keeps the current folder.
            If folderPath IsNot Nothing Then
                Me.txtFolder.Text = folderPath
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Assembles the arguments from the current control values, not from saved Parameters: quoted
    ''' executable path, one -qid per selected ID, then optional file, folder, file name, auto-run
    ''' and command options, each followed by a space, then every set flag as --Name and finally
    ''' --run. For example, one ID, no options and no flags give "exe path" -qid=&lt;32 hex
    ''' digits&gt; and then " --run".
    ''' </summary>
    Private Function GetCommandLine() As String

        Dim commandArgs As New Text.StringBuilder

        commandArgs.Append("""")
        commandArgs.Append(Application.ExecutablePath)
        commandArgs.Append(""" ")

        If SelectedIDs IsNot Nothing Then
            For Each nextActionID As Guid In SelectedIDs
                commandArgs.Append("-qid=")
                ' Format "N" writes the 32 hex digits with no hyphens or braces, upper-cased here.
                commandArgs.Append(nextActionID.ToString("N").ToUpper)
                commandArgs.Append(" ")
            Next
        End If

        ' The file comes from the SelectedFile property set by the caller, not from a control on
        ' this form.
        If Me.SelectedFile <> "" Then
            commandArgs.Append("-file=")
            commandArgs.Append(RunningApplication.CommandLineArguments.EncodeParameterArgument(Me.SelectedFile))
            commandArgs.Append(" ")
        End If

        If Me.txtFolder.Text.Trim <> "" Then
            commandArgs.Append("-outdir=")
            commandArgs.Append(RunningApplication.CommandLineArguments.EncodeParameterArgument(Me.txtFolder.Text.Trim))
            commandArgs.Append(" ")
        End If

        If Me.txtOutputFileName.Text.Trim <> "" Then
            commandArgs.Append("-outfname=")
            commandArgs.Append(RunningApplication.CommandLineArguments.EncodeParameterArgument(Me.txtOutputFileName.Text))
            commandArgs.Append(" ")
        End If

        If chkAutoRun.IsOn Then
            ' All four auto-run values are written together only when auto-run is on; the Boolean
            ' is appended as True or False.
            commandArgs.Append("-AutoRun=TRUE")
            commandArgs.Append(" -AutoRunIntervalInSec=")
            commandArgs.Append(nmbAutoRunInterval.Value)
            commandArgs.Append(" -AutoRunStopAfter=")
            commandArgs.Append(nmbAutoRunStopAfter.Value)
            commandArgs.Append(" -AutoRunStopOnError=")
            commandArgs.Append(chkStopOnError.IsOn)
            commandArgs.Append(" ")
        End If

        If Me.txtRunCommandAfterEachFile.Text.Trim <> "" Then
            commandArgs.Append("-runcmd=")
            commandArgs.Append(RunningApplication.CommandLineArguments.EncodeParameterArgument(Me.txtRunCommandAfterEachFile.Text))
            commandArgs.Append(" ")
        End If

        Dim nextFlags As Long = flagsCommandFlags.Value
        Dim flagsType As Type = GetType(RunQueryParameters.RunQueryParametersFlags)
        Dim isFirstFlagWritten As Boolean = True

        ' Each enum member whose bits are all set in the value is written, including combined
        ' members; a member whose value is 0 passes this test for any value and is written too.
        For Each nextFlag As Long In [Enum].GetValues(flagsType)
            Dim nextFlagDesc As String = Utilities.EnumDescriptionAttribute.GetEnumDescription(flagsType, nextFlag)
            If (nextFlags And nextFlag) = nextFlag Then
                ' The space goes only between flags, because the first flag follows the trailing
                ' space of the previous argument.
                If Not isFirstFlagWritten Then commandArgs.Append(" ")
                commandArgs.Append("--")
                ' The member name is written, not its description attribute text.
                commandArgs.Append(flagsType.GetField([Enum].GetName(flagsType, nextFlag)).Name)
                isFirstFlagWritten = False
            End If
        Next

        commandArgs.Append(" --run")

        Return commandArgs.ToString

    End Function

    Private Sub btnCopyCommandLine_Click(sender As Object, e As EventArgs) Handles btnCopyCommandLine.Click

        Dim commandLine As String

        Try

            commandLine = GetCommandLine()
            WinForms.WinHelpers.ClipboardThreadSafe.SetText(commandLine)
            GlobalAppProperties.MessageBoxes.ShowInfo(commandLine, "This command has been copied to the clipboard.")

        Catch ex As Exception

            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)

        End Try

    End Sub

    Private Sub btnScheduleTask_Click(sender As Object, e As EventArgs) Handles btnScheduleTask.Click

        Try

            If GlobalAppProperties.MessageBoxes.ShowConfirm("Are you sure you want to create a new task in Windows Task Scheduler?", "") Then

                Dim commandLine As String = GetCommandLine()
                ' Drops the opening quote, the path, the closing quote and the space (length plus
                ' 3), because ExecAction takes the executable path separately; a 20-character path
                ' removes the first 23 characters.
                commandLine = commandLine.Substring(Application.ExecutablePath.Length + 3)

                ' Characters not allowed in file names are replaced with spaces so the query name
                ' can be used in the task name.
                Dim taskName As String = "LPL Task " & Utilities.StringHelpers.ReplaceInvalidFileNameChars(Me.QueryName, " ")
                Using taskService As New Microsoft.Win32.TaskScheduler.TaskService
                    Using task = taskService.NewTask()
                        task.RegistrationInfo.Description = "Log Parser Lizard task created with default properties on " & DateTime.Now.ToString & ". Please change the name and Task Scheduler settings as needed. Query name: " & Me.QueryName & "."
                        ' A default monthly trigger is added, but the task is registered disabled,
                        ' so nothing runs until the user edits and enables it.
                        task.Triggers.Add(New Microsoft.Win32.TaskScheduler.MonthlyTrigger)
                        task.Actions.Add(New Microsoft.Win32.TaskScheduler.ExecAction(Application.ExecutablePath, commandLine))
                        task.Settings.Enabled = False
                        taskService.RootFolder.RegisterTaskDefinition(taskName, task)
                    End Using
                End Using

                GlobalAppProperties.MessageBoxes.ShowInfo("New task created: " & taskName & vbCrLf & vbCrLf & "IMPORTANT: This task is created in Windows Task Scheduler with the name """ & taskName & """. It is DISABLED by default. You should manually edit its properties and enable the task in Windows Task Scheduler.", "")
                ' Opens the Scheduled Tasks control panel so the user can adjust and enable the
                ' new task.
                Process.Start("control", "schedtasks")

            End If

        Catch ex As Exception

            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)

        End Try

    End Sub

End Class
