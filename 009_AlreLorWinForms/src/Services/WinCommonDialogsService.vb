' Provides the application's common-dialogs service for WinForms: open one or several files, save
' a file, choose a folder, and edit text in a multi-line editor form. The shared
' UseSkinnableCommonDialogs switch decides, on every call, whether the standard WinForms dialog or
' the DevExpress Xtra dialog is built; its setter also re-registers the matching MVVMContext
' dialog services. Each file and folder method first stops the WorkingIndicator animation, then
' configures the dialog and returns Nothing when the user does not confirm with OK. Filters are
' built from the "description|pattern" constants, which CreateDialogFilter joins into one Filter
' string.
Imports AlreLor.Services.UI
Imports DevExpress.Utils.MVVM
Imports DevExpress.XtraEditors

Namespace Services
Public Class WinCommonDialogsService
    Implements AlreLor.Services.UI.ICommonDialogsService
    ''' <summary>
    ''' Each constant is exactly one description/pattern pair, so any set of them joined with "|" is
    ''' a valid dialog Filter string.
    ''' </summary>
    Public Const FilterAll = "All files (*.*)|*.*"
    Public Const FilterTXT = "Text File (*.txt)|*.txt"
    Public Const FilterPDF = "Portable Document Format (*.pdf)|*.pdf"
    Public Const FilterHTML = "HTML file (*.html)|*.html"
    Public Const FilterXML = "XML Document (*.xml)|*.xml"
    Public Const FilterPNG = "PNG Image (*.png)|*.png"
    Public Const FilterJPG = "JPEG Image (*.jpg)|*.jpg"
    Public Const FilterBMP = "BMP Image (*.bmp)|*.bmp"
    Public Const FilterTIFF = "TIFF Image (*.tif)|*.tif"
    Public Const FilterExcel = "Excel files (*.xlsx)|*.xlsx"
    Public Const FilterExcel2003 = "Excel 2003 files (*.xls)|*.xls"
    Public Const FilterDOCX = "Word file (*.docx)|*.docx"
    Public Const FilterDOC = "Word file (*.doc)|*.doc"
    Public Const FilterMHT = "Web Archive, single file (*.mht)|*.mht"
    Public Const FilterRTF = "Rich Text Format (*.rtf)|*.rtf"
    Public Const FilterTSV = "Tab Separated File (*.tsv)|*.tsv"
    Public Const FilterCSV = "Comma Separated File (*.csv)|*.csv"
    Public Const FilterZIP = "ZIP Archive (*.zip)|*.zip"
    Public Const FilterRAR = "RAR Archive (*.rar)|*.rar"
    Public Const Filter7Z = "7zip Archive (*.7z)|*.7z"
    Public Const FilterEXE = "Executable file (*.exe)|*.exe"
    Public Const FilterPFX = "Certificate with private key (*.pfx)|*.pfx"
    Public Const FilterCER = "Certificate with public key (*.cer)|*.cer"


    ''' <summary>
    ''' FilterAll comes first, so in the combined filter "All files" is the first entry and the
    ''' specific types follow.
    ''' </summary>
    Public Shared Function GetAllKnownDialogFilter() As String
        Dim filters() = {FilterAll, FilterTXT, FilterPDF, FilterHTML, FilterXML, FilterPNG, FilterJPG, FilterBMP, FilterTIFF, FilterExcel, FilterExcel2003, FilterDOCX, FilterDOC, FilterMHT, FilterRTF, FilterTSV, FilterCSV, FilterZIP, FilterRAR, Filter7Z, FilterEXE, FilterPFX, FilterCER}
        Return CreateDialogFilter(filters)
    End Function

    ''' <summary>
    ''' For example, CreateDialogFilter(FilterTXT, FilterCSV) gives "Text File (*.txt)|*.txt|Comma
    ''' Separated File (*.csv)|*.csv"; an empty array gives an empty string.
    ''' </summary>
    Public Shared Function CreateDialogFilter(ParamArray filters As String()) As String
        Return String.Join("|", filters)
    End Function

    ''' <summary>
    ''' Defaults to False, and no MVVMContext registration happens until the property is set at
    ''' least once.
    ''' </summary>
    Private Shared m_UseSkinnableCommonDialogs As Boolean = False
    Public Shared Property UseSkinnableCommonDialogs As Boolean
        Get
            Return m_UseSkinnableCommonDialogs
        End Get
        Set(value As Boolean)
            ' The value is stored before the services are registered, and setting the same value
            ' again registers the services again.
            m_UseSkinnableCommonDialogs = value
            If value Then
                MVVMContext.RegisterCompactSkinnableFolderBrowserDialogService()
                MVVMContext.RegisterSkinnableOpenFileDialogService()
                MVVMContext.RegisterSkinnableSaveFileDialogService()
            Else
                MVVMContext.RegisterFolderBrowserDialogService()
                MVVMContext.RegisterOpenFileDialogService()
                MVVMContext.RegisterSaveFileDialogService()
            End If
        End Set
    End Property

    Public Overridable Function ShowOpenFile(Optional Filter As String = Nothing, Optional FilerIndex As Integer = 0, Optional InitialDirectory As String = Nothing) As String Implements ICommonDialogsService.ShowOpenFile
        ' The busy animation is stopped before the modal dialog opens, so it does not keep running
        ' behind the dialog.
        WorkingIndicator.Current.StopAnimation()
        If Not UseSkinnableCommonDialogs Then
            With New OpenFileDialog
                .Multiselect = False
                ' A null filter falls back to FilterAll. Any filter without "|*.*" gets an All
                ' files entry appended, e.g. FilterPDF becomes "Portable Document Format
                ' (*.pdf)|*.pdf|All files (*.*)|*.*".
                .Filter = If(Filter, FilterAll)
                If Not .Filter.Contains("|*.*") Then .Filter &= "|All files (*.*)|*.*"
                .FilterIndex = FilerIndex
                .InitialDirectory = InitialDirectory
                ' RestoreDirectory puts the process's current directory back after the dialog
                ' closes, so browsing does not change relative path resolution.
                .RestoreDirectory = True
                ' The dialog is owned by Form.ActiveForm, which is Nothing when no form of the
                ' application is active. Cancel yields Nothing, not an empty string.
                If .ShowDialog(Form.ActiveForm) <> DialogResult.OK Then Return Nothing
                Return .FileName
            End With
        Else
            With New XtraOpenFileDialog
                .Multiselect = False
                .Filter = If(Filter, FilterAll)
                If Not .Filter.Contains("|*.*") Then .Filter &= "|All files (*.*)|*.*"
                .FilterIndex = FilerIndex
                .InitialDirectory = InitialDirectory
                .RestoreDirectory = True
                ' Apart from the thumbnail view, the Xtra branch applies the same settings as the
                ' standard branch, so callers see the same behaviour from both.
                .DefaultViewMode = DevExpress.Dialogs.Core.View.ViewMode.Thumbnail
                If Not .ShowDialog(Form.ActiveForm) = DialogResult.OK Then Return Nothing
                Return .FileName
            End With
        End If

    End Function

    ''' <summary>
    ''' Same as ShowOpenFile, but with multi-select on; it returns the whole FileNames array, or
    ''' Nothing on cancel.
    ''' </summary>
    Public Overridable Function ShowOpenFiles(Optional Filter As String = Nothing, Optional FilerIndex As Integer = 0, Optional InitialDirectory As String = Nothing) As String() Implements ICommonDialogsService.ShowOpenFiles
        WorkingIndicator.Current.StopAnimation()
        If Not UseSkinnableCommonDialogs Then
            With New OpenFileDialog
                .Multiselect = True
                .Filter = If(Filter, FilterAll)
                If Not .Filter.Contains("|*.*") Then .Filter &= "|All files (*.*)|*.*"
                .FilterIndex = FilerIndex
                .InitialDirectory = InitialDirectory
                .RestoreDirectory = True
                If .ShowDialog(Form.ActiveForm) <> DialogResult.OK Then Return Nothing
                Return .FileNames
            End With
        Else
            With New XtraOpenFileDialog
                .Multiselect = True
                .Filter = If(Filter, FilterAll)
                If Not .Filter.Contains("|*.*") Then .Filter &= "|All files (*.*)|*.*"
                .FilterIndex = FilerIndex
                .InitialDirectory = InitialDirectory
                .RestoreDirectory = True
                .DefaultViewMode = DevExpress.Dialogs.Core.View.ViewMode.Thumbnail
                If Not .ShowDialog(Form.ActiveForm) = DialogResult.OK Then Return Nothing
                Return .FileNames
            End With
        End If
    End Function

    Public Overridable Function ShowSaveFile(FileName As String, Optional Filter As String = Nothing, Optional InitialDirectory As String = Nothing, Optional FilerIndex As Integer = 0) As String Implements ICommonDialogsService.ShowSaveFile
        WorkingIndicator.Current.StopAnimation()
        ' A rooted FileName with no InitialDirectory is split: "C:\out\report.pdf" opens in
        ' "C:\out" with "report.pdf" prefilled. A relative name, or an explicit InitialDirectory,
        ' is passed through as given.
        If (InitialDirectory Is Nothing) AndAlso System.IO.Path.IsPathRooted(FileName) Then
            InitialDirectory = IO.Path.GetDirectoryName(FileName)
            FileName = IO.Path.GetFileName(FileName)
        End If
        If Not UseSkinnableCommonDialogs Then
            With New SaveFileDialog
                .Filter = If(Filter, FilterAll)
                If Not .Filter.Contains("|*.*") Then .Filter &= "|All files (*.*)|*.*"
                .FilterIndex = FilerIndex
                .InitialDirectory = InitialDirectory
                .FileName = FileName
                .RestoreDirectory = True
                ' CheckFileExists is off so the user can type the name of a file that does not
                ' exist yet.
                .CheckFileExists = False
                ' This standard save dialog is owned by the main form from
                ' GlobalProperties.AppForms (no owner if AppForms is Nothing), while the Xtra
                ' branch uses the active form.
                If .ShowDialog(GlobalProperties.AppForms?.MainForm) <> DialogResult.OK Then Return Nothing
                Return .FileName
            End With
        Else
            With New XtraSaveFileDialog
                .Filter = If(Filter, FilterAll)
                If Not .Filter.Contains("|*.*") Then .Filter &= "|All files (*.*)|*.*"
                .FilterIndex = FilerIndex
                .InitialDirectory = InitialDirectory
                .FileName = FileName
                .CheckFileExists = False
                .RestoreDirectory = True
                .DefaultViewMode = DevExpress.Dialogs.Core.View.ViewMode.Thumbnail
                If Not .ShowDialog(Form.ActiveForm) = DialogResult.OK Then Return Nothing
                Return .FileName
            End With
        End If
    End Function

    Public Overridable Function ShowChooseFolder(Optional SelectedPath As String = Nothing, Optional Description As String = Nothing, Optional ShowNewFolderButton As Boolean = True) As String Implements ICommonDialogsService.ShowChooseFolder
        WorkingIndicator.Current.StopAnimation()
        If Not UseSkinnableCommonDialogs Then
            With New FolderBrowserDialog
                .ShowNewFolderButton = True
                If Not String.IsNullOrEmpty(SelectedPath) Then .SelectedPath = SelectedPath
                If Not String.IsNullOrEmpty(Description) Then .Description = Description
                ' The parameter assigned here decides the final visibility of the New Folder
                ' button. Empty SelectedPath or Description leave the dialog's defaults.
                .ShowNewFolderButton = ShowNewFolderButton
                If .ShowDialog(Form.ActiveForm) <> DialogResult.OK Then Return Nothing
                Return .SelectedPath
            End With
        Else
            With New XtraFolderBrowserDialog
                .ShowNewFolderButton = True
                ' The Skinning style makes the Xtra folder browser use the DevExpress skinned look
                ' instead of the system dialog.
                .DialogStyle = DevExpress.Utils.CommonDialogs.FolderBrowserDialogStyle.Skinning
                If Not String.IsNullOrEmpty(SelectedPath) Then .SelectedPath = SelectedPath
                If Not String.IsNullOrEmpty(Description) Then .Description = Description
                .ShowNewFolderButton = ShowNewFolderButton
                If .ShowDialog(Form.ActiveForm) <> DialogResult.OK Then Return Nothing
                Return .SelectedPath
            End With
        End If
    End Function

    ''' <summary>
    ''' Modal use returns the edited text only when the form closes with OK, otherwise Nothing.
    ''' Non-modal use shows the form and returns Nothing at once, so the caller never receives its
    ''' text.
    ''' </summary>
    Public Overridable Function ShowMultiLineTextEditor(text As String, Optional [ReadOnly] As Boolean = True, Optional ShowModal As Boolean = True) As String Implements ICommonDialogsService.ShowMultiLineTextEditor
        Dim f As New frmMultilineTextBox
        f.Text = text
        f.ReadOnly = [ReadOnly]
        If ShowModal Then
            If HelpersUI.ShowDialog(f) = DialogResult.OK Then Return f.Text
        Else
            f.Show()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the whole file into a maximized, editable modal editor. After OK and a confirmation it
    ''' overwrites the entire file with the edited text, and read or write errors propagate to the
    ''' caller.
    ''' </summary>
    Public Overridable Sub OpenFileEditor(fname As String, lineNo As Integer) Implements ICommonDialogsService.OpenFileEditor
        Using f As New frmMultilineTextBox
            f.Text = System.IO.File.ReadAllText(fname)
            f.ReadOnly = False
            f.WindowState = FormWindowState.Maximized
            If f.ShowDialog = DialogResult.OK Then
                If GlobalProperties.MessageBoxes.ShowConfirm($"Do you wan't to save this content to file {IO.Path.GetFileName(fname)}", "") Then
                    System.IO.File.WriteAllText(fname, f.Text)
                End If
            End If
        End Using


    End Sub
End Class
End Namespace
