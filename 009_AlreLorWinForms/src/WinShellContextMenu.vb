' Shows the Windows shell context menu for one file or folder path through the DevExpress dialogs
' context-menu manager, and adds or overrides a few of its commands. ShowContextMenu turns the
' path into a shell object, attaches a CustomShellMenuCommandProvider to a menu window provider,
' and passes both to the shared ContextMenuManager. The provider adds two menu entries whose
' command ids are matched again in ProcessCommand, which also intercepts the share and rename
' commands.
Imports System.IO
Imports DevExpress.Dialogs.Core.Base.Helpers
Imports DevExpress.Dialogs.Core.ContextMenu
Imports DevExpress.Dialogs.Core.Items
Imports DevExpress.XtraEditors.Base.ContextMenu

Public Class WinShellContextMenu

    Public Shared Sub ShowContextMenu(file As String)
        ' The path is tried first as a shell item and only then as a shell folder; if neither
        ' resolves, the method returns without showing a menu or reporting anything.
        Dim shellObject As IShellObject = DialogsShellHelper.ConvertPathToShellItem(file)
        If (shellObject Is Nothing) Then
            shellObject = DialogsShellHelper.ConvertPathToShellFolder(file)
            If (shellObject Is Nothing) Then

                Return
            End If
        End If

        ' The menu acts on a one-element selection, and the same object is also passed as the
        ' second argument; the file's parent directory from Path.GetDirectoryName is the third.
        Dim selectedObjects = New IShellObject() {shellObject}
        Dim menuProvider As ContextMenuWindowProviderBase = New ContextMenuWindowProviderBase(DevExpress.LookAndFeel.UserLookAndFeel.Default.ActiveLookAndFeel)

        menuProvider.CommandsProvider = New CustomShellMenuCommandProvider()
        DevExpress.Dialogs.Core.ContextMenu.ContextMenuManager.Default.ShowContextMenu(selectedObjects, shellObject, Path.GetDirectoryName(file), menuProvider)
    End Sub

    Public Class CustomShellMenuCommandProvider
        Implements ICommandsProvider

        Private Function ProcessCommand(ByVal args As ContextMenuCommandEventArgs) As Boolean Implements ICommandsProvider.ProcessCommand
            ' Command names are lower-cased before matching, so the ids given in QueryCustomItems
            ' must stay lower-case to be recognized; handled cases return True and anything else
            ' returns False.
            Select Case args.CommandName.ToLower()
                Case "ll show in folder"
                    AlreLor.WinForms.WinHelpers.ExternalWinPrograms.ShowInWinExplorer(args.FocusedObject.FullPath)
                    Return True
                Case "ll send email"
                    CommonUiDialogs.ShowEmailClient(args.FocusedObject.FullPath, False)
                    Return True

                ' The shell's own "windows.modernshare" command is routed to the same sharing
                ' wizard as the "ll share" id.
                Case "ll share", "windows.modernshare"

                    CommonUiDialogs.ShowFileSharingWizard(args.FocusedObject.FullPath, False)
                    Return True

                Case "rename"
                    ' Rename is handled only when the item allows it, otherwise False is returned;
                    ' the prompt offers the bare file name, and an empty answer, Nothing (VB
                    ' compares it equal to "") or an unchanged name skips the rename.
                    If args.FocusedObject.CanRename Then
                        Dim file As String = args.FocusedObject.FullPath
                        Dim Current As String = Path.GetFileName(args.FocusedObject.FullPath)
                        Dim NewFileName = InputBox.Show("Please enter a new name for " & Current, "Rename Shell Item", Current)
                        If NewFileName <> "" AndAlso Current <> NewFileName Then
                            Try
                                ' RenameFile takes the new name alone, not a path; any exception
                                ' is shown in a message box instead of propagating, and True is
                                ' still returned.
                                My.Computer.FileSystem.RenameFile(file, NewFileName)
                            Catch ex As Exception
                                DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "Rename Shell Item")
                            End Try
                        End If
                        Return True
                    End If

                    Return False

                Case Else
                    Return False
            End Select
        End Function

        Private Function QueryCustomItems(ByVal context As Object) As System.Collections.Generic.IEnumerable(Of QueryMenuItemInfo) Implements ICommandsProvider.QueryCustomItems
            Dim customItems As List(Of QueryMenuItemInfo) = New List(Of QueryMenuItemInfo)()
            ' The last argument of each entry matches a Case label in ProcessCommand.
            customItems.Add(New QueryMenuItemInfo("Open file location in Windows Explorer", 0, False, True, "ll show in folder"))
            customItems.Add(New QueryMenuItemInfo("Send Email attachment...", 4, False, True, "ll send email"))
            Return customItems

        End Function
        Private Function QueryRemovedIndexes(ByVal menuItems As System.Collections.Generic.IEnumerable(Of RemovedMenuItemInfo), ByVal context As Object) As System.Collections.Generic.IEnumerable(Of RemovedMenuItemInfo) Implements ICommandsProvider.QueryRemovedIndexes
            Return Nothing
        End Function
    End Class

End Class
