Namespace Services.UI 'In interface projects, the pattern is to have all services, structures, enums etc in the same Namespace

''' <summary>
''' Every function here returns Nothing when the user cancels, so callers must check for Nothing
''' before using the path, paths or text. In ShowSaveFile the first argument is the proposed file
''' name and FilerIndex comes last, after InitialDirectory. The open dialogs instead take Filter,
''' FilerIndex, InitialDirectory in that order, so pass these by name when switching between them. A
''' well-formed filter pairs each label with a pattern using "|", so it always holds an odd number
''' of "|" characters. ShowMultiLineTextEditor opens read-only unless ReadOnly is False.
''' </summary>
Public Interface ICommonDialogsService

    ''' <summary>
    ''' Show open file dialog and return file name or null
    ''' </summary>
    ''' <param name="Filter">Filter for the type of files allowed, for multiple tipes use | ex: "XML Files (*.xml)|*.xml|Text Files (*.txt)|*.txt|All Files (*.*)|*.*"</param>
    ''' <param name="FilerIndex">Default filer index - 0 for first item</param>
    ''' <param name="InitialDirectory">Initial directory</param>
    ''' <returns>choosen file name or null if file scan was cancelled</returns>
    Function ShowOpenFile(Optional Filter As String = Nothing, Optional FilerIndex As Integer = 0, Optional InitialDirectory As String = Nothing) As String
    ''' <summary>
    ''' Show open files dialog and return files names or null
    ''' </summary>
    ''' <param name="Filter">File filter (null means all files will be allowed). Use _ex: "xml files|*.xml"_</param>
    ''' <param name="FilerIndex">filer index - 0 for first item</param>
    ''' <param name="InitialDirectory">initial directory</param>
    ''' <returns>Array of file names or null if cancelled</returns>
    Function ShowOpenFiles(Optional Filter As String = Nothing, Optional FilerIndex As Integer = 0, Optional InitialDirectory As String = Nothing) As String()
    ''' <summary>
    ''' Show save file dialog
    ''' </summary>
    ''' <param name="FileName">Proposed file name</param>
    ''' <param name="Filter">Filter for the type of files allowed, for multiple tipes use | ex: "XML Files (*.xml)|*.xml|Text Files (*.txt)|*.txt|All Files (*.*)|*.*"</param>
    ''' <param name="InitialDirectory">Initial directory</param>
    ''' <returns>choosen file name or null if file scan was cancelled</returns>
    Function ShowSaveFile(FileName As String, Optional Filter As String = Nothing, Optional InitialDirectory As String = Nothing, Optional FilerIndex As Integer = 0) As String
    ''' <summary>
    ''' Show "Choose Folder" dialog
    ''' </summary>
    ''' <param name="SelectedPath">Proposed selected path</param>
    ''' <param name="Description">Explanation label</param>
    ''' <param name="ShowNewFolderButton">Show "New Folder button" in the dialog</param>
    ''' <returns>choosen folder name or null if choose was cancelled</returns>
    Function ShowChooseFolder(Optional SelectedPath As String = Nothing, Optional Description As String = Nothing, Optional ShowNewFolderButton As Boolean = True) As String

    ''' <summary>
    ''' Displays a modal multi-line text edit dialog.
    ''' </summary>
    ''' <param name="text">Text to display/edit.</param>
    ''' <param name="ReadOnly">If true (default) this text is read only</param>
    ''' <param name="ShowModal">show modal dialog</param>
    ''' <returns>The new text or null if user clicked cancel.</returns>
    Function ShowMultiLineTextEditor(text As String, Optional [ReadOnly] As Boolean = True, Optional ShowModal As Boolean = True) As String

    ''' <summary>
    ''' Opens a file at a sepecific line in the OS default txt file editor.
    ''' </summary>
    ''' <param name="fname">File Name</param>
    ''' <param name="lineNo">Line Number</param>
    Sub OpenFileEditor(fname As String, lineNo As Integer)

End Interface
End Namespace
