Imports System.IO
Imports System.Windows.Forms
Imports DevExpress.Utils.Menu
Imports AlreLor
Imports AlreLor.Extensions
Imports AlreLor.Utilities
Imports AlreLor.WinForms.WinHelpers
Imports Humanizer

Public Class HelpersUI
    ''' <summary>
    ''' Cache keyed by the connection string exactly as passed in. On a miss, the factory opens the
    ''' SQL Server dialog pre-filled with the key and stores the chosen string as a SecureString. If
    ''' the dialog is cancelled, it shows an error and throws instead of returning. The internal
    ''' dictionary holds Lazy(Of SecureString) values, as the removal method shows.
    ''' </summary>
    Private Shared m_SavedSqlServerConnectionStrings As LockingConcurrentDictionary(Of String, Security.SecureString) = New LockingConcurrentDictionary(Of String, Security.SecureString)(
        Function(constr As String) As Security.SecureString
            Dim cnstr = CommonUiDialogs.ShowConnectionStringDialogMsSql(constr)
            If cnstr Is Nothing Then
                CommonServiceProviders.MessageBox.ShowError("You must set database connection properties. Please set the database connection string in the properties.", "")
                Throw New NullReferenceException("Connection string property is missing. Please set the database connection string in the properties.")
            End If
            Return cnstr.ToSecureString()
        End Function)

    ''' <summary>
    ''' The private constructor prevents instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Dispatches on a lower-cased scheme prefix and passes on everything after the first colon.
    ''' For example, "showinfolder:C:\x\y.txt" yields "C:\x\y.txt", because IndexOf finds the scheme
    ''' colon before the drive colon.
    ''' </summary>
    Public Shared Sub HandleHyperLink(NavigateUri As String)
        ' WinContextMenu - will show windows shell context menu based on the list of file paths comma separated paths included in this uril
        Dim UriWithoutPrefix As String = NavigateUri.Substring(NavigateUri.IndexOf(":") + 1)


        If NavigateUri.ToLower.StartsWith("sendattachment:") Then
            ' Uses the single-file email overload, which derives the subject and body from the
            ' file name and adds the signature.
            CommonUiDialogs.ShowEmailClient(UriWithoutPrefix, False)
        ElseIf NavigateUri.ToLower.StartsWith("wincontextmenu:") Then
            WinShellContextMenu.ShowContextMenu(UriWithoutPrefix)
        ElseIf NavigateUri.ToLower.StartsWith("pathmenu:") Then
            Dim menu As New DXPopupMenu
            ContextMenuHelpers.ImportMenuItemsForFilePath(menu, UriWithoutPrefix)
            ' The menu appears only if the helper added items. It opens at the cursor, owned by
            ' the active form or, when none is active, the main form.
            If menu.Items.Count > 0 Then
                Dim MenuManager As New DevExpress.Utils.Menu.SkinMenuManager(DevExpress.LookAndFeel.UserLookAndFeel.Default)
                MenuManager.ShowPopupMenu(menu, If(Form.ActiveForm, GlobalProperties.AppForms.MainForm), Control.MousePosition)
            End If
        ElseIf NavigateUri.ToLower.StartsWith("share:") Then
            CommonUiDialogs.ShowFileSharingWizard(UriWithoutPrefix, False)
        ElseIf NavigateUri.ToLower.StartsWith("showinfolder:") Then
            WinHelpers.ExternalWinPrograms.ShowInWinExplorer(UriWithoutPrefix)
        ElseIf NavigateUri.ToLower.StartsWith("start:") Then
            System.Diagnostics.Process.Start(UriWithoutPrefix)
        ElseIf NavigateUri.ToLower.StartsWith("builtinedit:") Then
            OpenInTextEditor(UriWithoutPrefix)
        ElseIf NavigateUri.ToLower.StartsWith("opendocument:") Then
            OpenTextDocument(UriWithoutPrefix)
        Else
            ' Other prefix
            Process.Start(NavigateUri)
        End If
    End Sub

    ''' <summary>
    ''' Splits off an optional ":Line n" suffix, then opens the file through the
    ''' ICommonDialogsService provider.
    ''' </summary>
    Public Shared Sub OpenInTextEditor(uriWithoutPrefix As String)
        '
        ' Suppoerted File suffixes:
        '   <file_to_edit>
        '   <file_to_edit>:Line <line_num> - (Colon "Line" space and the line number) sets the line number
        '


        Dim fileToEdit As String = uriWithoutPrefix
        ' Stays 0 when the path has no line suffix.
        Dim lineToEdit As Integer = 0

        If fileToEdit.Substring(fileToEdit.LastIndexOf("\") + 1).Contains(":") And fileToEdit.LastIndexOf(":") > 3 Then
            lineToEdit = Integer.Parse(fileToEdit.Substring(fileToEdit.LastIndexOf(":") + 1).ToLower.Replace("line", "").Trim())
            fileToEdit = fileToEdit.Substring(0, fileToEdit.LastIndexOf(":"))
        End If

        Dim cdiag As Global.AlreLor.Services.UI.ICommonDialogsService = ServiceProviders.Instance.GetProvider(Of Global.AlreLor.Services.UI.ICommonDialogsService)
        cdiag.OpenFileEditor(fileToEdit, lineToEdit)
    End Sub

    ''' <summary>
    ''' The argument is an embedded resource name, not a file path. The stream and the viewer are
    ''' both disposed once the modal window closes.
    ''' </summary>
    Public Shared Sub OpenTextDocument(rtfEmbededResource As String)
        Using fileResourceStream = Helpers.GetEntryOrCallingAssemblyResourceStream(rtfEmbededResource, True)
            Using frm As New frmDocumentViewer
                frm.LoadDocument(fileResourceStream)
                frm.ShowDialog()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Under a debugger, it only displays the updater path instead of starting it. Any failure goes
    ''' to the global exception handler.
    ''' </summary>
    Public Shared Sub CheckForUpdates()
        Try
            If Debugger.IsAttached Then
                MsgBox(Path.Combine(Application.StartupPath, "updater.exe"))
            Else
                Process.Start(Path.Combine(Application.StartupPath, "updater.exe"))
            End If
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleDebugException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Binds a two-column DataTable: "text" holds the EnumDescriptionAttribute description and
    ''' "value" holds the number. When nullable, a blank row with DBNull comes first and is
    ''' selected. Otherwise, the first value from Enum.GetValues is selected.
    ''' </summary>
    Public Shared Sub FillDropDownListWithEnums(ByRef dropDownList As ComboBox, typeEnum As Type, Optional bIsNulable As Boolean = False)

        Dim dt As DataTable = New DataTable
        dt.Columns.Add("text")
        dt.Columns.Add("value")
        If bIsNulable Then
            Dim rnull As DataRow = dt.NewRow
            rnull("text") = ""
            rnull("value") = DBNull.Value
            dt.Rows.Add(rnull)
        End If
        ' Each value is converted to Long. GetName followed by Parse rebuilds the enum object that
        ' the description lookup needs.
        For Each val As Long In System.Enum.GetValues(typeEnum)
            Dim discription As String = EnumDescriptionAttribute.GetEnumDescription(System.Enum.Parse(typeEnum, System.Enum.GetName(typeEnum, val)))
            Dim dr As DataRow = dt.NewRow
            dr("text") = discription
            dr("value") = val
            dt.Rows.Add(dr)
        Next

        With dropDownList
            .DisplayMember = "text"
            .ValueMember = "value"
            .DataSource = dt
            If bIsNulable Then
                .SelectedValue = DBNull.Value
            Else
                .SelectedValue = CInt(System.Enum.GetValues(typeEnum)(0))
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same binding, but values are read as Integer, and any value listed in excludeValues is left
    ''' out. For example, excluding {0} drops the member whose value is 0.
    ''' </summary>
    Public Shared Sub FillDropDownListWithEnums(ByRef dropDownList As ComboBox, typeEnum As Type, bIsNulable As Boolean, excludeValues As Integer())

        Dim dt As DataTable = New DataTable
        dt.Columns.Add("text")
        dt.Columns.Add("value")
        If bIsNulable Then
            Dim rnull As DataRow = dt.NewRow
            rnull("text") = ""
            rnull("value") = DBNull.Value
            dt.Rows.Add(rnull)
        End If
        For Each val As Integer In System.Enum.GetValues(typeEnum)
            If Array.IndexOf(excludeValues, val) >= 0 Then Continue For
            Dim discription As String = EnumDescriptionAttribute.GetEnumDescription(System.Enum.Parse(typeEnum, System.Enum.GetName(typeEnum, val)))
            Dim dr As DataRow = dt.NewRow
            dr("text") = discription
            dr("value") = val
            dt.Rows.Add(dr)
        Next

        With dropDownList
            .DisplayMember = "text"
            .ValueMember = "value"
            .DataSource = dt
            If bIsNulable Then
                .SelectedValue = DBNull.Value
            Else
                .SelectedValue = CInt(System.Enum.GetValues(typeEnum)(0))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first, setting an empty error text on every control.
    ''' </summary>
    Public Shared Sub ClearAllErrors(ctrl As Control, provider As ErrorProvider)
        If ctrl Is Nothing Then Return
        provider.SetError(ctrl, "")
        If ctrl.Controls IsNot Nothing Then
            For Each c As Control In ctrl.Controls
                ClearAllErrors(c, provider)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Closes only a form that exists, is not disposed or being disposed, and is visible.
    ''' </summary>
    Public Shared Sub CloseForm(form As Form)
        If form Is Nothing OrElse form.Disposing OrElse form.IsDisposed OrElse Not form.Visible Then Return
        form.Close()
    End Sub

    ''' <summary>
    ''' Modal display goes through these wrappers; the sharing wizard uses the owner-less one.
    ''' </summary>
    Public Shared Function ShowDialog(frm As Form) As DialogResult
        Return frm.ShowDialog()
    End Function
    Public Shared Function ShowDialog(frm As Form, owner As IWin32Window) As DialogResult
        Return frm.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Notifies the IReportFileSaved provider if one is registered. Errors are ignored unless a
    ''' debugger is attached.
    ''' </summary>
    Public Shared Sub ReportFileSaved(fname As String)
        Try
            Dim reporting As Global.AlreLor.Services.Logging.IReportFileSaved = AlreLor.ServiceProviders.Instance.GetProvider(Of Global.AlreLor.Services.Logging.IReportFileSaved)
            If reporting IsNot Nothing Then reporting.ReportFileSaved(fname)
        Catch ex As Exception
            If Debugger.IsAttached Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fills in what the string lacks. A blank string is replaced through the cache prompt, and an
    ''' SQL login without a password gets the password saved under the same key. If an exception
    ''' occurs outside a debugger, the method returns constr as it stood at that point.
    ''' </summary>
    Public Shared Function GetSqlConnectionString(constr As String) As String
        Dim cnstrBuilder As System.Data.SqlClient.SqlConnectionStringBuilder
        Try
            constr = constr.Trim
            If String.IsNullOrWhiteSpace(constr) Then
                ' The cache factory opens a dialog, so the lookup runs on the main form's UI
                ' thread. After Trim, every whitespace-only input shares one cache key.
                ExtensionsUI.CallOnUIThread(GlobalProperties.AppForms.MainForm,
                           Sub()
                               constr = m_SavedSqlServerConnectionStrings.GetOrAdd(constr).ToPlainString()
                           End Sub)
            End If
            cnstrBuilder = New System.Data.SqlClient.SqlConnectionStringBuilder(constr)
            If Not cnstrBuilder.IntegratedSecurity Then
                If String.IsNullOrWhiteSpace(cnstrBuilder.Password) Then
                    ' The key is the password-less string. Only the Password of the saved string
                    ' is copied; every other setting from constr is kept.
                    Dim secStr = m_SavedSqlServerConnectionStrings.GetOrAdd(constr)
                    Dim savedBuilder As New System.Data.SqlClient.SqlConnectionStringBuilder(secStr.ToPlainString())
                    cnstrBuilder.Password = savedBuilder.Password
                End If
            End If
            Return cnstrBuilder.ToString
        Catch ex As Exception
            If Debugger.IsAttached Then Throw
        End Try
        Return constr
    End Function
    ''' <summary>
    ''' Removes a cached entry, so the next GetSqlConnectionString call with the same trimmed key
    ''' prompts again.
    ''' </summary>
    Public Shared Sub RemoveFromSqlConnectionStringPasswordCache(constr As String)
        Try
            Dim secStr As Lazy(Of Security.SecureString) = Nothing
            m_SavedSqlServerConnectionStrings.InternalDictionary.TryRemove(constr, secStr)
        Catch ex As Exception
            If Debugger.IsAttached Then Throw
        End Try
    End Sub

End Class
