' A Windows Forms property grid editor that opens a modal dialog and writes the dialog's result
' back as the property value. The kind of dialog is fixed when the editor is constructed.
' EditValue gets the editor service from the grid's provider and switches on that kind. The
' branches call connection string dialogs in CommonUiDialogs, file and folder dialogs from the
' registered ICommonDialogsService, or the project's own forms. A cancelled dialog or a Nothing
' result leaves the incoming value as it was, and any exception is passed to the global exception
' handler instead of reaching the grid.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO
Imports System.Text
Imports System.Windows.Forms.Design

Namespace PropertyGrid
''' <summary>
''' Provides a drop-down editor for the property grid.  Allowing for drop down sql connection strings, folder and file selectors.
''' </summary>
Public Class PropertyHelper_CommonDialogBoxes
    Inherits UITypeEditor

    ''' <summary>
    ''' MsSqlServer is 1 and the rest count upward from it, so the default value 0 matches no member
    ''' and would fall to Case Else in EditValue.
    ''' </summary>
    Public Enum PropertyExtensionDialogTypeEnum
        MsSqlServer = 1
        OleDB
        AllAvailibleDataSources
        SelectFolder
        SelectFile
        SaveFile
        SelectFiles
        PropertyDialogBox
        MultilineTextBox
        MsSqlServerAndOleDb
    End Enum

    ''' <summary>
    ''' Set only by the constructor; it selects the single branch that EditValue runs on every edit.
    ''' </summary>
    Private m_SourceType As PropertyExtensionDialogTypeEnum

    Public Sub New(ByVal type As PropertyExtensionDialogTypeEnum)
        m_SourceType = type
    End Sub

    ''' <summary>
    ''' Modal makes the property grid show an ellipsis button, and clicking it calls EditValue.
    ''' </summary>
    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object
        ' GetService returns Nothing when the host offers no Windows Forms editor service, and
        ' then no dialog opens and the value is returned unchanged.
        Dim editorService As IWindowsFormsEditorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        If (editorService IsNot Nothing) Then

            Try
                Select Case m_SourceType
                    Case PropertyExtensionDialogTypeEnum.OleDB
                        ' The current value is passed as text so the dialog can start from the
                        ' existing connection string; a Nothing result is treated as a cancel.
                        Dim result As String = CommonUiDialogs.ShowConnectionStringDialogOleDb(If(value Is Nothing, Nothing, value.ToString()))
                        If result IsNot Nothing Then
                            value = result
                        End If
                    Case PropertyExtensionDialogTypeEnum.MsSqlServer
                        Dim result As String = CommonUiDialogs.ShowConnectionStringDialogMsSql(If(value Is Nothing, Nothing, value.ToString()))
                        If result IsNot Nothing Then
                            value = result
                        End If
                    Case PropertyExtensionDialogTypeEnum.MsSqlServerAndOleDb
                        Dim result As String = CommonUiDialogs.ShowConnectionStringDialogMsSqlAndOleDb(If(value Is Nothing, Nothing, value.ToString()))
                        If result IsNot Nothing Then
                            value = result
                        End If
                    Case PropertyExtensionDialogTypeEnum.AllAvailibleDataSources
                        Dim result As String = CommonUiDialogs.ShowConnectionStringDialogAllAvailbleProviders(If(value Is Nothing, Nothing, value.ToString()))
                        If result IsNot Nothing Then
                            value = result
                        End If
                    Case PropertyExtensionDialogTypeEnum.SelectFolder
                        Dim result As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService).ShowChooseFolder(CStr(value), "Please select a folder:", True)
                        If result IsNot Nothing Then
                            value = result
                        End If
                    Case PropertyExtensionDialogTypeEnum.SaveFile
                        ' The current value is passed as the starting path, and the filter lists
                        ' all files.
                        Dim result As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService).ShowSaveFile(CStr(value), "All files (*.*)|*.*", Nothing, 0)
                        If result IsNot Nothing Then
                            value = result
                        End If
                    Case PropertyExtensionDialogTypeEnum.SelectFile
                        Dim result As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService).ShowOpenFile("All files (*.*)|*.*", 0, Nothing)
                        If result IsNot Nothing Then
                            value = result
                        End If
                    Case PropertyExtensionDialogTypeEnum.SelectFiles
                        ' The chosen paths are joined with "|" into one string, for example
                        ' {"a.txt", "b.txt"} gives "a.txt|b.txt". The isFirst flag keeps a
                        ' separator from appearing before the first path. An empty array gives an
                        ' empty string.
                        Dim result As String() = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService).ShowOpenFiles("All files (*.*)|*.*", 0, Nothing)
                        If result IsNot Nothing Then
                            Dim sb As StringBuilder = New StringBuilder()
                            Dim isFirst As Boolean = True
                            For Each file As String In result
                                If Not isFirst Then sb.Append("|")
                                sb.Append(file)
                                isFirst = False
                            Next
                            value = sb.ToString()
                        End If
                    Case PropertyExtensionDialogTypeEnum.PropertyDialogBox
                        Dim frmProperties As New frmProperties
                        ' The dialog edits the object in place and hands it back only when the
                        ' user confirms with OK.
                        frmProperties.SelectedObject = value
                        If (HelpersUI.ShowDialog(frmProperties, Form.ActiveForm) = System.Windows.Forms.DialogResult.OK) Then
                            value = frmProperties.SelectedObject
                        End If
                        frmProperties.Dispose()
                    Case PropertyExtensionDialogTypeEnum.MultilineTextBox
                        Dim frmtext As New frmMultilineTextBox
                        ' The dialog's Text carries the value in and out, and the value is
                        ' replaced only on OK.
                        frmtext.Text = CStr(value)
                        If (HelpersUI.ShowDialog(frmtext, Form.ActiveForm) = System.Windows.Forms.DialogResult.OK) Then
                            value = frmtext.Text
                        End If
                        frmtext.Dispose()
                    Case Else
                        ' The Catch below passes this exception to the global handler, so an
                        ' unknown kind ends with the value unchanged.
                        Throw New NotImplementedException("Property Common Dialog Helper: Not implemented ")
                End Select
            Catch ex As Exception
                ' Assignments to value happen only after a dialog returns successfully, so a
                ' failure returns the value as it stood before that step.
                GlobalProperties.ExceptionHandler.HandleAppException(ex)
            End Try

        End If
        ' The grid takes the returned object as the new property value.
        Return value
    End Function


End Class
End Namespace
