Imports System.Windows.Forms
Imports System.IO

''' <summary>
''' Shared entry points for the file-sharing wizard, the email client and the connection-string
''' dialog. Within each family, the short overloads fill in defaults and pass down to one full
''' method.
''' </summary>
Public Class CommonUiDialogs

    ''' <summary>
    ''' Full sharing overload; the other two sharing overloads end here. The Finally block runs
    ''' whether the wizard returns or throws, so requested deletion happens in both cases.
    ''' </summary>
    Public Shared Function ShowFileSharingWizard(filesExportDelegates As List(Of frmFileSharingWizard.FileExportDelegate), Optional bDeleteFilesAfterShareing As Boolean = False) As DialogResult
        Try
            Dim frm = New frmFileSharingWizard
            frm.Files = filesExportDelegates
            ' Assigning to the function name sets the return value before the Finally block
            ' deletes any files.
            ShowFileSharingWizard = HelpersUI.ShowDialog(frm)
        Finally
            ' Each file is deleted in its own Try, so a locked file does not stop the others.
            ' Outside a debugger, a deletion error is ignored. Under a debugger, it is rethrown
            ' wrapped, which ends the loop and replaces any exception already leaving the Try.
            If bDeleteFilesAfterShareing Then
                For Each filheelper In filesExportDelegates
                    Try
                        If IO.File.Exists(filheelper.FilePath) Then IO.File.Delete(filheelper.FilePath)
                    Catch ex As Exception
                        If Debugger.IsAttached Then Throw New Exception("Error while deleting shared files", ex)
                    End Try
                Next
            End If
        End Try
    End Function
    ''' <summary>
    ''' Wraps each path in a FileExportDelegate whose ExportDelegate does nothing, keeping the paths
    ''' in array order. For example, {"a.txt","b.pdf"} becomes two entries with only FilePath set.
    ''' </summary>
    Public Shared Function ShowFileSharingWizard(files As String(), Optional bDeleteFilesAfterShareing As Boolean = False) As DialogResult
        Dim filesExportDelegates = New List(Of frmFileSharingWizard.FileExportDelegate)
        For Each f In files
            filesExportDelegates.Add(New frmFileSharingWizard.FileExportDelegate With {.FilePath = f, .ExportDelegate = Sub(fn As String)
                                                                                                                       End Sub})
        Next
        ShowFileSharingWizard = ShowFileSharingWizard(filesExportDelegates, bDeleteFilesAfterShareing)
    End Function
    ''' <summary>
    ''' A single path becomes a one-element array, then goes through the array overload.
    ''' </summary>
    Public Shared Function ShowFileSharingWizard([file] As String, Optional bDeleteFilesAfterShareing As Boolean = False) As DialogResult
        Return ShowFileSharingWizard(New String() {[file]}, bDeleteFilesAfterShareing)
    End Function


    ''' <summary>
    ''' Full email overload; the other email overloads end here. It builds one Email, skips any
    ''' recipient or attachment array that is Nothing or empty, and only then asks the client to
    ''' show it.
    ''' </summary>
    Public Shared Sub ShowEmailClient(files As String(), subject As String, body As String, toEmails As String(), ccEmails As String(), bccEmails As String(), Optional bDeleteFilesAfterShareing As Boolean = False)
        Dim factory As New AlreLor.WinForms.Mail.EmailClientFactory
        Dim client As AlreLor.WinForms.Mail.IEmailClient = factory.CreateEmailClient()
        ' A null or empty body is replaced by a single space, so Body is never empty.
        Dim email As New AlreLor.WinForms.Mail.Email With {.Subject = subject, .Body = If(String.IsNullOrEmpty(body), " ", body)}

        If toEmails IsNot Nothing AndAlso toEmails.Length > 0 Then
            For Each str As String In toEmails
                email.To.Add(str)
            Next
        End If
        If ccEmails IsNot Nothing AndAlso ccEmails.Length > 0 Then
            For Each str As String In ccEmails
                email.CC.Add(str)
            Next
        End If
        If bccEmails IsNot Nothing AndAlso bccEmails.Length > 0 Then
            For Each str As String In bccEmails
                email.BCC.Add(str)
            Next
        End If
        ' Attachments are added in array order, one AddAttachmet call per path.
        If files IsNot Nothing AndAlso files.Length > 0 Then
            For Each str As String In files
                email.AddAttachmet(str)
            Next
        End If

        ' The missing-client check sits inside the Try, so the Finally still stops the working
        ' indicator and deletes files even when no client was created.
        Try
            If client Is Nothing Then Throw New NullReferenceException("Unable to launch the system’s default email client.")
            client.ShowEmailClient(email)
        Finally
            WorkingIndicator.Current.StopAnimation()
            ' Uses the same per-file deletion rule as the sharing wizard, applied to the
            ' attachment paths.
            If bDeleteFilesAfterShareing Then
                For Each [file] In files
                    Try
                        If IO.File.Exists([file]) Then IO.File.Delete([file])
                    Catch ex As Exception
                        If Debugger.IsAttached Then Throw New Exception("Error while deleting shared files", ex)
                    End Try
                Next
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Signature text built from the application name held in GlobalProperties. The single-file and
    ''' multi-file overloads place it after two line breaks.
    ''' </summary>
    Private Shared ReadOnly Property EmailSignature() As String
        Get
            Return "NOTE: I am using a software named " & GlobalProperties.AppContext.ApplicationName & " to create this document! For more information about this great tool go to https://www.product-home.example"
        End Get
    End Property
    ''' <summary>
    ''' Subject and body only: an empty attachment array and no deletion.
    ''' </summary>
    Public Shared Sub ShowEmailClient(subject As String, body As String)
        ShowEmailClient(New String() {}, subject, body, False)
    End Sub
    Public Shared Sub ShowEmailClient(files As String(), subject As String, body As String, Optional bDeleteFilesAfterShareing As Boolean = False)
        ShowEmailClient(files, subject, body, Nothing, Nothing, Nothing, bDeleteFilesAfterShareing)
    End Sub
    ''' <summary>
    ''' Format "{0}{1}{1}{2}" gives the caller's body, two line breaks, then the signature.
    ''' </summary>
    Public Shared Sub ShowEmailClient([file] As String, subject As String, body As String, Optional bDeleteFilesAfterShareing As Boolean = False)
        ShowEmailClient(New String() {[file]}, subject, String.Format("{0}{1}{1}{2}", body, vbNewLine, EmailSignature), bDeleteFilesAfterShareing)
    End Sub
    ''' <summary>
    ''' Subject and body come from the file name alone. For example, "C:\out\report.pdf" gives the
    ''' subject "Sending: report.pdf", and the body names report.pdf before the signature.
    ''' </summary>
    Public Shared Sub ShowEmailClient([file] As String, Optional bDeleteFilesAfterShareing As Boolean = False)
        ShowEmailClient(New String() {[file]}, "Sending: " & Path.GetFileName([file]), String.Format("Please view the attachment. I'm sending you a copy of {0}{1}{1}{2}", Path.GetFileName([file]), vbNewLine, EmailSignature), Nothing, Nothing, Nothing, bDeleteFilesAfterShareing)
    End Sub
    ''' <summary>
    ''' Names are joined with ", ". For example, {"C:\a.txt","D:\b.csv"} gives "Sending files:
    ''' a.txt, b.csv", and the same list appears in the body.
    ''' </summary>
    Public Shared Sub ShowEmailClient(files As String(), Optional bDeleteFilesAfterShareing As Boolean = False)
        Dim allFiles As String = String.Join(", ", files.Select(Function(f) Path.GetFileName(f)))
        ShowEmailClient(files, "Sending files: " & allFiles, String.Format("Please view attachments. I'm sending you a copy of: {0}{1}{1}{2}", allFiles, vbNewLine, EmailSignature), Nothing, Nothing, Nothing, bDeleteFilesAfterShareing)
    End Sub

#Region " Provider Specific "
    ''' <summary>
    ''' Offers the SQL Server and SQL file sources and pre-fills the dialog with the given string.
    ''' It returns the edited string only on OK and Nothing for any other result. The dialog is
    ''' shown over Form.ActiveForm, which is Nothing when no form of the application is active.
    ''' </summary>
    Public Shared Function ShowConnectionStringDialogMsSql(Optional ConnectionString As String = "") As String
        Dim control As AlreLor.WinForms.ConnectionDialog.DataConnectionDialog = New AlreLor.WinForms.ConnectionDialog.DataConnectionDialog()
        control.DataSources.Add(AlreLor.WinForms.ConnectionDialog.DataSource.SqlDataSource)
        control.DataSources.Add(AlreLor.WinForms.ConnectionDialog.DataSource.SqlFileDataSource)
        control.ConnectionString = ConnectionString
        If (AlreLor.WinForms.ConnectionDialog.DataConnectionDialog.Show(control, Form.ActiveForm()) = DialogResult.OK) Then
            Return control.ConnectionString
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Offers one custom "&lt;other&gt;" source whose only provider is OLE DB. Results follow the
    ''' same OK/Nothing rule as the SQL Server variant.
    ''' </summary>
    Public Shared Function ShowConnectionStringDialogOleDb(Optional ConnectionString As String = "") As String
        Dim control As AlreLor.WinForms.ConnectionDialog.DataConnectionDialog = New AlreLor.WinForms.ConnectionDialog.DataConnectionDialog()
        Dim dataSource1 As AlreLor.WinForms.ConnectionDialog.DataSource = New AlreLor.WinForms.ConnectionDialog.DataSource("<other>", "OLEDB Data Provider")
        dataSource1.Providers.Add(AlreLor.WinForms.ConnectionDialog.DataProvider.OleDBDataProvider)
        control.DataSources.Add(dataSource1)
        control.ConnectionString = ConnectionString
        If (AlreLor.WinForms.ConnectionDialog.DataConnectionDialog.Show(control, Form.ActiveForm()) = DialogResult.OK) Then
            Return control.ConnectionString
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Offers both SQL sources followed by the custom OLE DB source, in the order they are added.
    ''' </summary>
    Public Shared Function ShowConnectionStringDialogMsSqlAndOleDb(Optional ConnectionString As String = "") As String
        Dim control As AlreLor.WinForms.ConnectionDialog.DataConnectionDialog = New AlreLor.WinForms.ConnectionDialog.DataConnectionDialog()
        control.DataSources.Add(AlreLor.WinForms.ConnectionDialog.DataSource.SqlDataSource)
        control.DataSources.Add(AlreLor.WinForms.ConnectionDialog.DataSource.SqlFileDataSource)
        Dim dataSource1 As AlreLor.WinForms.ConnectionDialog.DataSource = New AlreLor.WinForms.ConnectionDialog.DataSource("<other>", "OLEDB Data Provider")
        dataSource1.Providers.Add(AlreLor.WinForms.ConnectionDialog.DataProvider.OleDBDataProvider)
        control.DataSources.Add(dataSource1)
        control.ConnectionString = ConnectionString
        If (AlreLor.WinForms.ConnectionDialog.DataConnectionDialog.Show(control, Form.ActiveForm()) = DialogResult.OK) Then
            Return control.ConnectionString
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Adds SQL, SQL file, Oracle, Access, ODBC and the custom OLE DB source, in that order, to the
    ''' dialog's list.
    ''' </summary>
    Public Shared Function ShowConnectionStringDialogAllAvailbleProviders(Optional ConnectionString As String = "") As String
        Dim control As AlreLor.WinForms.ConnectionDialog.DataConnectionDialog = New AlreLor.WinForms.ConnectionDialog.DataConnectionDialog()
        control.DataSources.Add(AlreLor.WinForms.ConnectionDialog.DataSource.SqlDataSource)
        control.DataSources.Add(AlreLor.WinForms.ConnectionDialog.DataSource.SqlFileDataSource)
        control.DataSources.Add(AlreLor.WinForms.ConnectionDialog.DataSource.OracleDataSource)
        control.DataSources.Add(AlreLor.WinForms.ConnectionDialog.DataSource.AccessDataSource)
        control.DataSources.Add(AlreLor.WinForms.ConnectionDialog.DataSource.OdbcDataSource)
        Dim dataSource1 As AlreLor.WinForms.ConnectionDialog.DataSource = New AlreLor.WinForms.ConnectionDialog.DataSource("<other>", "OLEDB Data Provider")
        dataSource1.Providers.Add(AlreLor.WinForms.ConnectionDialog.DataProvider.OleDBDataProvider)
        control.DataSources.Add(dataSource1)
        control.ConnectionString = ConnectionString
        If (AlreLor.WinForms.ConnectionDialog.DataConnectionDialog.Show(control, Form.ActiveForm()) = DialogResult.OK) Then
            Return control.ConnectionString
        Else
            Return Nothing
        End If
    End Function
#End Region
End Class
