' Options dialog that copies application settings into its controls, lets the user edit them or
' open helper dialogs, and writes them back only when OK is confirmed. On load it sets the Enter
' and Escape buttons, hides the SQL Server tab unless legacy features are enabled, enables the SQL
' panel only for a registered product, then fills the controls through LoadData. OK runs
' ValidateData, asks for confirmation, then SaveData assigns every setting and persists them
' before the form closes and the main form reapplies tablet mode. Preference flags live in
' m_Preferences from load through the flags dialog to save, so flag edits are committed only on a
' confirmed OK. The password, backup and clipboard buttons act at once, independent of OK.
Imports System.IO
Imports AlreLor.ApplicationBuildingBlocksVB
Imports AlreLor.Services.UI
Public Class frmOptions

#Region "Private vars"
    Private m_OldOffice2007UIValue As Boolean = False
    ''' <summary>
    ''' Working copy of the preference bit flags. LoadData reads it, btnMoreOptions_Click edits it
    ''' and SaveData writes it back, so closing without saving leaves the stored flags untouched.
    ''' </summary>
    Private m_Preferences As Long = 0
#End Region

    Private Sub frmOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The SQL Server tab is hidden unless the EnableLegacyFeatures flag is set in the stored
        ' preferences.
        If Not MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.EnableLegacyFeatures) Then
            tabSqlServer.PageVisible = False
        End If
        Me.AcceptButton = btnOk
        Me.CancelButton = btnCancel
        ' SQL settings can be edited only in a registered product; otherwise the panel still shows
        ' but is disabled.
        If GlobalAppProperties.LicenseHelpers.IsRegisteredProduct Then
            Me.pnlSqlSettings.Enabled = True
        Else
            Me.pnlSqlSettings.Enabled = False
        End If
        ' Runs last, after visibility and enabled state are settled, so every control is filled
        ' before the user sees the form.
        LoadData()
    End Sub

    Private Sub btnOk_Click_1(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            ' On failed validation a warning is shown and the dialog stays open with the user's
            ' edits kept.
            If Not ValidateData() Then
                GlobalAppProperties.MessageBoxes.ShowWarning("Options cannot be saved due to invalid data. Please correct the data and try again.", "")
                Exit Sub
            End If
            ' Declining this confirmation leaves the dialog open and saves nothing.
            Dim doSave As Boolean = GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to save the current changes?", "")
            If doSave Then
                SaveData()
                Me.DialogResult = DialogResult.OK
                Me.Close()
                ' Called after Close so the main form applies the tablet mode just saved; the
                ' null-conditional calls skip this when there is no main form.
                GlobalAppProperties.AppForms?.AppMainForm?.SetTabletMode()
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub


    Private Sub btnChooseQuerySet_Click(sender As Object, e As EventArgs) Handles btnChooseQuerySet.Click
        Try
            Dim fileToOpen As String = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowOpenFile("Log Parser Lizard Query Set XML (*.xml)|*.xml|Log Parser Lizard Query Set (*.lplset)|*.lplset|All files (*.*)|*.*", 0, Nothing)
            ' Nothing means the user cancelled the file dialog, so the current default path is
            ' kept.
            If fileToOpen Is Nothing Then Exit Sub
            txtDefaultQuerySet.Text = fileToOpen
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnSetCurrentAsDefaultQuerySet_Click(sender As Object, e As EventArgs) Handles btnSetCurrentAsDefaultQuerySet.Click
        Try
            Dim result As Boolean =
                    GlobalAppProperties.MessageBoxes.ShowConfirm(
                        "Are you sure?", "")
            ' Copies the path of the query set currently open in the main form, trimmed, but only
            ' after the user confirms.
            If result Then txtDefaultQuerySet.Text = txtCurrentQuerySet.Text.Trim
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnBuildSqlConnecionString_Click(sender As Object, e As EventArgs) Handles btnBuildSqlConnecionString.Click
        Try
            ' The dialog starts from the current connection string and returns Nothing on cancel,
            ' which leaves the text box unchanged.
            Dim connStr As String = AlreLor.WinForms.CommonUiDialogs.ShowConnectionStringDialogAllAvailbleProviders(
                    txtConnectionString.Text)
            If connStr Is Nothing Then Exit Sub
            txtConnectionString.Text = connStr
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnCopyDbScriptToClipboard_Click(sender As Object, e As EventArgs) Handles UltraButton1.Click
        Try

            ' The script is read from a file beside the executable; a missing or unreadable file
            ' raises an exception that the Catch below reports.
            Dim dbCreationScript As String = File.ReadAllText(Application.StartupPath & "\LplDatabaseCreate.txt")
            AlreLor.WinForms.WinHelpers.ClipboardThreadSafe.SetText(dbCreationScript)
            GlobalAppProperties.MessageBoxes.ShowInfo("Database creation script is copied on the clipboard.", "")
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub setDefaults_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        Try
            Dim frmProp = New AlreLor.WinForms.frmProperties
            frmProp.SelectedObject = MyAppSettings.OtherOptions
            frmProp.Owner = Me
            AlreLor.WinForms.HelpersUI.ShowDialog(frmProp)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The same input dialog is shown twice, first for the password and then, with a new prompt and
    ''' a cleared box, for confirmation. Cancelling either step or a mismatch stores nothing. A
    ''' match is stored at once, without waiting for OK.
    ''' </summary>
    Private Sub SetPasswordButton_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Try
            Dim frm = New AlreLor.WinForms.InputBoxDialog("Settings dialog box can have sensitive information. Protect the settings dialog box with the following password.",
                                                             "Password to access LPL settings")
            frm.txtInput.Properties.UseSystemPasswordChar = True
            If AlreLor.WinForms.HelpersUI.ShowDialog(frm, Me) <> DialogResult.OK Then Exit Sub
            Dim firstPassword As String = frm.txtInput.Text
            frm.lblPrompt.Text = "Confirm Password"
            frm.txtInput.Text = ""
            If AlreLor.WinForms.HelpersUI.ShowDialog(frm, Me) <> DialogResult.OK Then Exit Sub
            If firstPassword <> frm.txtInput.Text Then
                GlobalAppProperties.MessageBoxes.ShowError(
                    "Your password and confirmation password do not match. New password is not set.", "")
                Exit Sub
            End If
            MyAppSettings.SetStartupPassword(firstPassword)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

#Region "Validate and load and save data"
    Private Function ValidateData() As Boolean
        Dim success As Boolean = True
        LplHelpers.ClearAllErrors(Me, Me.errProvider)

        Return success
    End Function

    Sub LoadData()
        LoadLayouts()
        Me.chkUseVbNetScript.Checked = MyAppSettings.UseVbNetScript
        Me.chkExecuteInlineVBScriptSeparately.Checked = MyAppSettings.ExecuteInlineVBScriptSeparately
        Me.chkDebugMode.Checked = MyAppSettings.DebugMode
        Me.chkDisableQueryEditor.Checked = MyAppSettings.DisableQueryEditor
        Me.chkHideQueryEditor.Checked = MyAppSettings.HideQueryEditor
        Me.chkLoadSampleQuery.Checked = MyAppSettings.IsNotPowerUser
        Me.chkTabletMode.Checked = MyAppSettings.TabletMode
        Me.chkRunSelectedText.Checked = MyAppSettings.RunSelectedText
        Me.chkFastStart.Checked = MyAppSettings.FastStart
        Me.chkWriteOutputWindowToLogFile.Checked = MyAppSettings.WriteOutputWindowToLogFile
        Me.chkUseHolidaySkin.Checked = MyAppSettings.HolidaySkins
        m_Preferences = MyAppSettings.Preferences
        ' DateTime.MaxValue marks automatic backup as disabled, so any other stored date means the
        ' checkbox starts checked.
        Me.chkAutoBackupFiles.Checked = (MyAppSettings.LastTimeFileBackupWasMade <> DateTime.MaxValue)
        Me.txtDefaultQuerySet.Text = MyAppSettings.DefaultQuerySet
        ' Read-only display of the open query set's file name; it is Nothing when there is no main
        ' form.
        Me.txtCurrentQuerySet.Text = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.FileName
        Me.txtCustomComPluginClassId.Text = MyAppSettings.ComInputPluginClassID
        Me.chkRunQueryOnOpen.Checked = MyAppSettings.RunQueryOnOpen
        Me.txtConnectionString.Text = MyAppSettings.SqlDbConnectionString
        Me.chkUseSQLServerStorageAsDefault.Checked = MyAppSettings.UseSqlRepositoryByDefault
        Me.nmbFontSize.Value = MyAppSettings.ChangeTextSizeInPercents
    End Sub

    Private Sub SaveData()
        MyAppSettings.UseVbNetScript = Me.chkUseVbNetScript.Checked
        MyAppSettings.ExecuteInlineVBScriptSeparately = Me.chkExecuteInlineVBScriptSeparately.Checked
        MyAppSettings.DebugMode = Me.chkDebugMode.Checked
        MyAppSettings.DisableQueryEditor = Me.chkDisableQueryEditor.Checked
        MyAppSettings.HideQueryEditor = Me.chkHideQueryEditor.Checked
        MyAppSettings.IsNotPowerUser = Me.chkLoadSampleQuery.Checked
        MyAppSettings.TabletMode = Me.chkTabletMode.Checked
        MyAppSettings.RunSelectedText = Me.chkRunSelectedText.Checked
        MyAppSettings.FastStart = Me.chkFastStart.Checked
        MyAppSettings.WriteOutputWindowToLogFile = Me.chkWriteOutputWindowToLogFile.Checked
        MyAppSettings.HolidaySkins = Me.chkUseHolidaySkin.Checked
        MyAppSettings.Preferences = m_Preferences
        ' Example: checked while the stored value is MaxValue sets today's date, which turns
        ' backups on; checked while a real date is stored keeps that date; unchecked always writes
        ' MaxValue.
        If Me.chkAutoBackupFiles.Checked Then
            If MyAppSettings.LastTimeFileBackupWasMade = DateTime.MaxValue Then
                MyAppSettings.LastTimeFileBackupWasMade = DateTime.Today
            End If
        Else
            MyAppSettings.LastTimeFileBackupWasMade = DateTime.MaxValue
        End If
        MyAppSettings.DefaultQuerySet = Me.txtDefaultQuerySet.Text.Trim
        MyAppSettings.RunQueryOnOpen = Me.chkRunQueryOnOpen.Checked
        MyAppSettings.ComInputPluginClassID = Me.txtCustomComPluginClassId.Text
        ' Stores the display name built by LoadLayouts, not the raw layout file name, and
        ' LoadLayouts selects by that same name. An empty selection stores Nothing.
        MyAppSettings.QueryWindowLayout = CType(Me.ddlQueryWindowLayout.SelectedItem, String)
        MyAppSettings.SqlDbConnectionString = Me.txtConnectionString.Text
        MyAppSettings.UseSqlRepositoryByDefault = Me.chkUseSQLServerStorageAsDefault.Checked
        MyAppSettings.ChangeTextSizeInPercents = Convert.ToInt32(Me.nmbFontSize.Value)
        ' Persists only after every assignment above, so all the options are saved together.
        MyAppSettings.SaveApplicationOptions()
    End Sub

    Private Sub LoadLayouts()
        ' Cleared first so that calling this again does not add the layouts twice.
        Me.ddlQueryWindowLayout.Properties.Items.Clear()
        For Each layout As String In MyAppSettings.AvailibleQueryWindowLayouts
            ' Turns a layout file name into a display name. Example:
            ' "Query.Form.Layout.Grouped.Two.Panes.xml" loses the prefix and the ".xml", then its
            ' remaining dots become spaces, giving "Two Panes".
            Me.ddlQueryWindowLayout.Properties.Items.Add(layout.Replace("Query.Form.Layout.Grouped.", "").Replace("Query.Form.Layout.", "").Replace(".xml", "").Replace(".", " "))
        Next
        Try
            ' If selecting the stored layout throws, the error is reported only under a debugger
            ' and the first layout is selected instead.
            Me.ddlQueryWindowLayout.SelectedItem = MyAppSettings.QueryWindowLayout
        Catch ex As Exception
            If Debugger.IsAttached Then
                GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
            End If
            Me.ddlQueryWindowLayout.SelectedIndex = 0
        End Try
    End Sub

    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click
        ' Creates the backup without the main form's confirmation path (argument False). The
        ' message naming the AppData folder is shown even when there is no main form to do the
        ' backup.
        GlobalAppProperties.AppForms?.AppMainForm?.BackupImportantData(False)
        GlobalAppProperties.MessageBoxes.ShowInfo("Backup file is created in: " &
                                   Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "AppData\"), "")
    End Sub

#End Region

    Private Sub btnMoreOptions_Click(sender As Object, e As EventArgs) Handles btnMoreOptions.Click
        Try
            ' The flags dialog is built from PreferencesEnum and seeded with the working copy. Its
            ' result replaces m_Preferences only on OK and is saved later by SaveData.
            Dim dlg = New AlreLor.WinForms.frmFlagsForm(GetType(MyAppSettings.PreferencesEnum))
            dlg.Owner = Me
            dlg.Value = Me.m_Preferences
            If AlreLor.WinForms.HelpersUI.ShowDialog(dlg) <> DialogResult.OK Then Exit Sub
            Me.m_Preferences = dlg.Value
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
End Class
