' Shows a DataTable as a DevExpress tree map and lets the user choose label, value and group
' columns from ribbon editors, then export, print, share or save and load the layout. LoadData
' installs a flat data adapter and fills the column pickers, and the edit-value handlers then
' write the chosen column names onto that adapter. Ribbon button clicks run inside a working
' indicator and reach ExecuteCommand by tag or caption text. Export, print preview and clipboard
' copy all render the control into a bitmap, and the shared Img property is what the print link
' draws, so it must be set before GetPrintSystem builds a document.
Imports DevExpress.XtraEditors
Imports AlreLor.Extensions
Imports AlreLor.Services.GlobalExcStackReportingException
Imports AlreLor.Services.UI
Imports AlreLor.WinForms

Public Class frmTreeMapView

    Private Sub frmTreeMapView_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Selects the main form's ribbon page whose text matches this form's tree map page. It looks
    ''' in the main ribbon's own pages first and falls back to its merged pages. Nothing happens
    ''' when the app forms or the main form are not available.
    ''' </summary>
    Private Sub frmTreeMapView_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim textRibbonPage = Me.pageTreeMap.Text
        Dim m = GlobalAppProperties.AppForms
        If m Is Nothing Then
            Return
        End If
        Dim form = m.AppMainForm
        If form Is Nothing Then
            Return
        End If
        form.RibbonControl1.SelectPage(If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(textRibbonPage),
                                             GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(textRibbonPage)))
    End Sub
    ''' <summary>
    ''' The value must be a DataTable or Nothing, or the casts throw. The adapter is created only
    ''' once, so later calls keep the label, value and group members already set on it while the
    ''' pickers are refilled.
    ''' </summary>
    Public Sub LoadData(value As Object)
        If TreeMapControl1.DataAdapter Is Nothing Then
            TreeMapControl1.DataAdapter = New DevExpress.XtraTreeMap.TreeMapFlatDataAdapter
        End If

        Me.FillColumns(Me.ddlLabelDataMember, CType(value, DataTable))
        Me.FillColumns(ddlValueDataMember, CType(value, DataTable))
        Me.FillColumns(chkddlGroupDataMember, CType(value, DataTable))
        CType(TreeMapControl1.DataAdapter, DevExpress.XtraTreeMap.TreeMapFlatDataAdapter).DataSource = value
    End Sub
    ''' <summary>
    ''' Only BarButtonItem clicks run a command. The Tag wins over the Caption, so a button
    ''' captioned "Copy" with Tag "CopyImageToClipboard" copies the image. A
    ''' TargetInvocationException is unwrapped so the handler reports the real error.
    ''' </summary>
    Private Async Sub RibbonControl1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RibbonControl1.ItemClick
        Try
            Await WorkingIndicator.Current.Execute(
                Me,
                True,
                Sub()
                    If Not TypeOf (e.Item) Is DevExpress.XtraBars.BarButtonItem Then
                        Return
                    End If
                    Dim cmd As String
                    If String.IsNullOrEmpty(e.Item.Tag?.ToString) Then
                        cmd = e.Item.Caption
                    Else
                        cmd = e.Item.Tag.ToString
                    End If
                    Me.ExecuteCommand(cmd)
                End Sub,
                True)
        Catch ex As Reflection.TargetInvocationException
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex.InnerException)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The global exception stack is cleared before every command. Strings that match no case do
    ''' nothing, and "Export" and "ExportView" both open the same save dialog.
    ''' </summary>
    Private Sub ExecuteCommand(cmd As String)
        GlobalExceptionStackService?.Exceptions.Clear()
        Select Case cmd
            Case "Export"
                Export()
            Case "Save Layout"
                SaveLayout()
            Case "Load Layout"
                LoadLayout("")
            Case "Properties"
                WinForms.GlobalProperties.AppForms.PropertiesObject = Me.TreeMapControl1
            Case "ExportView"
                Export()
            Case "CopyImageToClipboard"
                ' The bitmap is disposed as soon as it has been handed to the clipboard.
                Using bmp As Bitmap = GetImage()
                    Clipboard.SetImage(bmp)
                End Using
            Case "PrintPreview"
                PrintPreview()
            Case "Share"
                OpenShareDialogBox()
        End Select
    End Sub
    Private Sub PrintPreview()
        Dim view As New frmPrintPreview()
        ' Img must hold a fresh capture before GetPrintSystem runs, because building the document
        ' draws Img.
        Me.Img = Me.GetImage()
        view.Text = "Preview - " & Me.Text
        view.DocumentViewer1.DocumentSource = Me.GetPrintSystem()
        view.WindowState = FormWindowState.Maximized
        view.Show()
    End Sub
    Private Property Img As Bitmap
    ''' <summary>
    ''' Draws at the control's current size rather than the bitmap's, so a capture taken before a
    ''' resize is scaled to fit.
    ''' </summary>
    Private Sub Link_CreateDetailArea(ByVal sender As Object, ByVal e As DevExpress.XtraPrinting.CreateAreaEventArgs)
        e.Graph.DrawImage(Img, New Rectangle(0, 0, Me.TreeMapControl1.Width, Me.TreeMapControl1.Height))
    End Sub
    ''' <summary>
    ''' The caller owns the returned bitmap. A control with zero width or height makes the Bitmap
    ''' constructor throw ArgumentException.
    ''' </summary>
    Private Function GetImage() As Bitmap
        Dim bt As New Bitmap(Me.TreeMapControl1.Width, Me.TreeMapControl1.Height)
        Me.TreeMapControl1.DrawToBitmap(bt, New Rectangle(0, 0, Me.TreeMapControl1.Width, Me.TreeMapControl1.Height))
        Return bt
    End Function
    ''' <summary>
    ''' CreateDocument raises CreateDetailArea, which draws Img. The link is disposed together with
    ''' the printing system, so disposing the returned object frees both.
    ''' </summary>
    Private Function GetPrintSystem() As DevExpress.XtraPrinting.PrintingSystem
        Dim ps As DevExpress.XtraPrinting.PrintingSystem = New DevExpress.XtraPrinting.PrintingSystem()
        Dim link As DevExpress.XtraPrinting.Link = New DevExpress.XtraPrinting.Link()
        AddHandler link.CreateDetailArea, AddressOf Me.Link_CreateDetailArea
        AddHandler ps.Disposed, Sub(s, a) link.Dispose()
        link.PrintingSystem = ps
        link.CreateDocument()
        Return ps
    End Function
    ''' <summary>
    ''' An empty name opens a save dialog, and cancelling it returns before anything is written. An
    ''' expired trial also returns silently, but only after the dialog.
    ''' </summary>
    Private Sub Export(Optional fname As String = "")
        If fname = "" Then
            Dim savefile = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)().ShowSaveFile(Me.Text, "JPEG Image (*.jpg)|*.jpg|PDF document (*.pdf)|*.pdf", Nothing, 0)
            If savefile Is Nothing Then
                Return
            Else
                fname = savefile
            End If
        End If
        If MyAppSettings.IsTrialExpired Then
            Return
        End If
        GlobalProperties.AppForms.StatusBarText = "Saving file..."
        ' Keeps the bitmap an open preview may still be using, so a fresh capture can be exported
        ' without losing it.
        Dim previewImg As Bitmap = Me.Img
        Me.Img = Me.GetImage()
        ' The extension check ignores case, so "Report.PDF" goes to the PDF export. Any other name
        ' is written through Img.Save.
        If (fname.ToLower.EndsWith(".pdf")) Then
            Using ps = Me.GetPrintSystem()

                ps.ExportToPdf(fname)
            End Using
        Else
            Me.Img.Save(fname)
        End If
        Me.Img.Dispose()
        ' An open preview may build its document again from its own bitmap.
        Me.Img = previewImg
        HelpersUI.ReportFileSaved(fname)
    End Sub

    ''' <summary>
    ''' Raised only after the layout file has been written, never when the dialog is cancelled.
    ''' </summary>
    Event LayoutSaved(sender As frmTreeMapView, fileName As String)
    Private Sub SaveLayout()
        Dim file As String
        file = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)().ShowSaveFile(Me.Text, "TreeMap layout file (*.lpltmlf)|*.lpltmlf", Nothing, 0)
        If file Is Nothing Then Exit Sub
        Me.TreeMapControl1.SaveToFile(file)
        RaiseEvent LayoutSaved(Me, file)
    End Sub
    ''' <summary>
    ''' Returns the path that was used, or an empty string when the open dialog is cancelled. Load
    ''' errors are reported as warnings, and the path is still returned.
    ''' </summary>
    Public Function LoadLayout(fname As String) As String
        Try
            If fname = "" Then
                Dim file = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)().ShowOpenFile("TreeMap layout file (*.lpltmlf)|*.lpltmlf", 0, Nothing)
                If file IsNot Nothing Then
                    fname = file
                Else
                    fname = ""
                End If
            End If
            If fname <> "" Then
                Me.TreeMapControl1.LoadFromFile(fname)
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleWarningException(ex)
        End Try
        Return fname
    End Function
    Private Sub OpenShareDialogBox()
        ' Invalid file-name characters in the form title are replaced with spaces, so the title
        ' can serve as a temp file name.
        Dim fname = Me.Text.Trim.ReplaceAll(IO.Path.GetInvalidFileNameChars, " ")
        Dim exportOptions As New List(Of frmFileSharingWizard.FileExportDelegate)
        Dim jpgPath = IO.Path.Combine(IO.Path.GetTempPath, fname & ".jpg")
        Dim pdfPath = IO.Path.Combine(IO.Path.GetTempPath, fname & ".pdf")
        ' Both options call Export with a ready path, which skips the save dialog and lets the
        ' extension pick JPEG or PDF.
        exportOptions.Add(New frmFileSharingWizard.FileExportDelegate With {.FilePath = jpgPath, .ExportDelegate = Sub(p) Me.Export(p)})
        exportOptions.Add(New frmFileSharingWizard.FileExportDelegate With {.FilePath = pdfPath, .ExportDelegate = Sub(p) Me.Export(p)})
        CommonUiDialogs.ShowFileSharingWizard(exportOptions, True)
    End Sub

    ''' <summary>
    ''' Clearing first stops repeated LoadData calls from duplicating entries. A Nothing table
    ''' leaves the picker empty.
    ''' </summary>
    Private Sub FillColumns(ddl As DevExpress.XtraEditors.Repository.RepositoryItemComboBox, dt As DataTable)
        ddl.Items.Clear()
        If dt Is Nothing Then
            Return
        End If
        For Each col As DataColumn In dt.Columns
            ddl.Items.Add(col.ColumnName)
        Next
    End Sub
    Private Sub FillColumns(ddl As DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit, dt As DataTable)
        ddl.Items.Clear()
        If dt Is Nothing Then
            Return
        End If
        For Each col As DataColumn In dt.Columns
            ddl.Items.Add(col.ColumnName)
        Next
    End Sub

    ''' <summary>
    ''' Before LoadData the adapter is Nothing, so setting the member throws NullReferenceException,
    ''' and the handler reports it.
    ''' </summary>
    Private Sub ddlLabelDataMemberBarItem_EditValueChanged(sender As Object, e As EventArgs) Handles ddlLabelDataMemberBarItem.EditValueChanged
        Try
            CType(Me.TreeMapControl1.DataAdapter, DevExpress.XtraTreeMap.TreeMapFlatDataAdapter).LabelDataMember = CStr(ddlLabelDataMemberBarItem.EditValue)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub ValueDataMemberBarEditItem_EditValueChanged(sender As Object, e As EventArgs) Handles ValueDataMemberBarEditItem.EditValueChanged
        Try
            CType(Me.TreeMapControl1.DataAdapter, DevExpress.XtraTreeMap.TreeMapFlatDataAdapter).ValueDataMember = CStr(ValueDataMemberBarEditItem.EditValue)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub BarEditItem1_EditValueChanged(sender As Object, e As EventArgs) Handles BarEditItem1.EditValueChanged
        Try
            ' The group list is rebuilt from scratch on every change. It follows the order of the
            ' checked list, not the order of checking, so checking "Level" and then "Source" gives
            ' groups in list order.
            CType(Me.TreeMapControl1.DataAdapter, DevExpress.XtraTreeMap.TreeMapFlatDataAdapter).GroupDataMembers.Clear()
            Dim l As DevExpress.XtraEditors.Controls.CheckedListBoxItemCollection
            l = chkddlGroupDataMember.GetItems
            For i As Integer = 0 To l.Count - 1
                If l(i).CheckState = CheckState.Checked Then
                    CType(Me.TreeMapControl1.DataAdapter, DevExpress.XtraTreeMap.TreeMapFlatDataAdapter).GroupDataMembers.Add(CStr(CType(l(i), DevExpress.XtraEditors.Controls.ListBoxItem).Value))
                End If
            Next
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
End Class
