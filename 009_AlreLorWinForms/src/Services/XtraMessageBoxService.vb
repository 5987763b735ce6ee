' Shows application message boxes through DevExpress XtraMessageBox and adapts their look. Show
' casts the application's MessageBoxButtonsEx and MessageBoxIconEx values to the WinForms enums,
' gets the icon and button set through reflection on XtraMessageBox helpers, and invokes on the
' owner form's thread when needed. The Showing handler hooks the box form's Shown event, where the
' caption, icon, button images, sizes and anchors are adjusted and a context menu is added. The
' message text reaches those menu items through the form's Tag.
Imports AlreLor.Services.Logging
Imports AlreLor.Services.UI
Imports AlreLor.WinForms.WinHelpers
Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Namespace Services
Public Class XtraMessageBoxService
    Inherits MessageBoxesBase

    ''' <summary>
    ''' The name is parsed into a MessageBoxIcon, e.g. "Warning", and converted by XtraMessageBox's
    ''' MessageBoxIconToIcon, found by reflection whether public or not. An unknown name makes
    ''' Enum.Parse throw, and a missing method leaves m as Nothing, so Invoke fails.
    ''' </summary>
    Public Shared Function GetIcon(iconInfo As String) As Icon
        Dim icon = [Enum].Parse(GetType(MessageBoxIcon), iconInfo)
        Dim x = GetType(XtraMessageBox)
        Dim m = x.GetMethod("MessageBoxIconToIcon", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
        icon = m.Invoke(Nothing, New Object() {icon})
        Return icon
    End Function

    ''' <summary>
    ''' Uses the same reflection lookup to turn a MessageBoxButtons value into the DialogResult
    ''' array that XtraMessageBoxArgs.Buttons expects.
    ''' </summary>
    Public Shared Function GetMessageBoxButtonsToDialogResults(buttons As MessageBoxButtons) As DialogResult()
        Dim x = GetType(XtraMessageBox)
        Dim m = x.GetMethod("MessageBoxButtonsToDialogResults", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
        Return m.Invoke(Nothing, New Object() {buttons})
    End Function

    Public Overrides Function Show(Message As String, Caption As String, Buttons As MessageBoxButtonsEx, Icon As MessageBoxIconEx) As DialogResultEx

        ' SmartTextWrap is a shared XtraMessageBox setting, so this assignment also affects every
        ' later XtraMessageBox in the process.
        DevExpress.XtraEditors.XtraMessageBox.SmartTextWrap = True
        ' The buttons are cast by numeric value, while the icon goes by name via ToString in
        ' GetIcon.
        Dim btns As MessageBoxButtons = Buttons
        Dim iconinfo As MessageBoxIcon = Icon
        Dim x As New XtraMessageBoxArgs
        x.Possibilities.IgnoreAutoTextWrap = True
        AddHandler x.Showing, AddressOf MsgBoxShowing

        x.Caption = Caption
        ' HTML is off, so tags in the message are shown literally.
        x.AllowHtmlText = DevExpress.Utils.DefaultBoolean.False


        x.Text = Message
        x.Icon = GetIcon(iconinfo.ToString)

        Dim f As Form = Form.ActiveForm
        ' A splash screen is never used as owner; the box is then shown without one, and the
        ' Showing handler still puts it in the taskbar.
        If TypeOf Form.ActiveForm Is DevExpress.XtraSplashScreen.SplashScreen Then f = Nothing

        x.Buttons = GetMessageBoxButtonsToDialogResults(btns)
        x.Owner = f

        ' When called from another thread, the box is shown and its result read on the owner's
        ' thread. Without an owner it is shown on the calling thread.
        If f IsNot Nothing AndAlso f.InvokeRequired Then
            Return f.Invoke(Function()
                                Return XtraMessageBox.Show(x)
                            End Function)
        Else
            Return XtraMessageBox.Show(x)
        End If
    End Function

    Private Sub MsgBoxShowing(sender As Object, e As XtraMessageShowingArgs)
        Dim x = TryCast(sender, XtraMessageBoxArgs)
        e.Form.ShowInTaskbar = True
        AddHandler e.Form.Shown, AddressOf XtraMessageBoxFormShown
        ' The Tag keeps the plain message text for the context menu items added when the form is
        ' shown.
        e.Form.Tag = x.Text

    End Sub

    ''' <summary>
    ''' Read each time a box form is shown, so changing it affects only boxes shown afterwards.
    ''' </summary>
    Public Property UseLargeButtons As Boolean = False

    Private Sub XtraMessageBoxFormShown(sender As Object, e As EventArgs)
        WorkingIndicator.Current?.StopAnimation()
        Dim f = TryCast(sender, XtraBaseForm)
        ' With an owner the caption becomes "Caption - OwnerTitle" and the owner's icon is copied;
        ' otherwise a resource icon is used.
        If f.Owner IsNot Nothing Then
            f.Text &= " - " & f.Owner.Text
            f.Icon = f.Owner.Icon
        Else
            f.Icon = My.Resources.Resources.BusinessObject
        End If
        For Each ctrl As Object In f.Controls
            If TypeOf ctrl Is SimpleButton Then
                Dim btn As SimpleButton = ctrl
                btn.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
                ' Images are chosen by DialogResult; buttons with other results, such as Retry or
                ' Ignore, get none.
                If btn.DialogResult = DialogResult.OK OrElse btn.DialogResult = DialogResult.Yes Then
                    btn.ImageOptions.Image = SkinHelpers.Instance.GetCommonImage16x16(SkinHelpers.CommonImages.Ok)
                ElseIf btn.DialogResult = DialogResult.No Then
                    btn.ImageOptions.Image = SkinHelpers.Instance.GetCommonImage16x16(SkinHelpers.CommonImages.No)
                ElseIf btn.DialogResult = DialogResult.Cancel Then
                    btn.ImageOptions.Image = SkinHelpers.Instance.GetCommonImage16x16(SkinHelpers.CommonImages.Cancel)
                End If
                ' Normal buttons grow by 5 pixels. Large ones get a fixed 37-pixel height and move
                ' up 10 pixels to stay inside the form.
                If UseLargeButtons = False Then
                    btn.Height += 5
                Else
                    btn.Height = 37
                    btn.Location = New Point(btn.Location.X, btn.Location.Y - 10)
                End If


            ElseIf TypeOf ctrl Is Label Then
                CType(ctrl, Control).Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
            End If
        Next
        ' An existing context menu is reused. Each box adds two items, and both carry the message
        ' text from the form's Tag.
        If f.ContextMenu Is Nothing Then f.ContextMenu = New ContextMenu
        Dim mi = f.ContextMenu.MenuItems.Add("Copy message to clipboard")
        mi.Tag = f.Tag
        AddHandler mi.Click, AddressOf OnMenuClick
        mi = f.ContextMenu.MenuItems.Add("Append to log info")
        mi.Tag = f.Tag
        AddHandler mi.Click, AddressOf OnMenuClick
    End Sub
    Private Sub OnMenuClick(sender As Object, e As EventArgs)
        Try
            Dim i = TryCast(sender, MenuItem)
            ' Items are told apart by their caption, so these strings must match the captions
            ' added in XtraMessageBoxFormShown.
            If i.Text = "Copy message to clipboard" Then
                ClipboardThreadSafe.SetText(i.Tag?.ToString)
            ElseIf i.Text = "Append to log info" Then
                CommonServiceProviders.Logger?.Info(i.Tag?.ToString, Nothing)
            End If
        Catch ex As Exception
            ' Copy or logging errors are swallowed, except under an attached debugger, where they
            ' are rethrown.
            If Debugger.IsAttached Then Throw
        End Try
    End Sub

End Class
End Namespace
