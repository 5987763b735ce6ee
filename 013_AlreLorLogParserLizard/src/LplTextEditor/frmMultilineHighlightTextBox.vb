Imports AlreLor.LplTextEditor.SyntaxEditor

Namespace Global.AlreLor.LplTextEditor
    ''' <summary>
    ''' A text editor window: the form's Text is the edited text, OK returns it. With
    ''' HideFormOnClosing the window hides instead of closing, so it can be shown again.
    ''' </summary>
    Public Class frmMultilineHighlightTextBox
        Inherits DevExpress.XtraEditors.XtraForm

        ''' <summary>
        ''' The editor holds the form's text; the Text and ReadOnly properties below pass straight
        ''' through to it, so the dialog keeps no copy of the text.
        ''' </summary>
        Friend WithEvents txtEditor As New ucLplTextEditor With {.Dock = DockStyle.Fill}
        Private ReadOnly btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
        Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

        Public Property HideFormOnClosing As Boolean = False

        Public Sub New()
            Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 32}
            pnl.Controls.AddRange({btnCancel, btnOk})
            Controls.Add(txtEditor)
            Controls.Add(pnl)
            ' With no AcceptButton, Enter stays in the multiline editor as a line break. Esc
            ' presses Cancel, whose DialogResult ends a modal dialog.
            AcceptButton = Nothing
            CancelButton = btnCancel
            Size = New Drawing.Size(800, 600)
            StartPosition = FormStartPosition.CenterParent
            ' MyBase is used because this class's own Text property is redirected to the editor,
            ' so only this call sets the title bar.
            MyBase.Text = "Text Editor"
        End Sub

        Public Overrides Property Text As String
            Get
                ' The base constructor reads Text before the editor field is set.
                Return If(txtEditor Is Nothing, MyBase.Text, txtEditor.Text)
            End Get
            Set(value As String)
                ' This goes through the editor's Text setter, which suppresses
                ' DocumentModifiedChanged, so loading text this way does not count as an edit.
                txtEditor.Text = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return txtEditor.ReadOnlyMode
            End Get
            Set(value As Boolean)
                txtEditor.ReadOnlyMode = value
                ' In read-only mode OK is disabled, so the dialog can only be left with Cancel or
                ' the close box.
                btnOk.Enabled = Not value
            End Set
        End Property

        Public Sub OpenFile(fileName As String, lineNo As Integer, maxChars As Integer)
            If String.IsNullOrEmpty(fileName) Then Return
            txtEditor.OpenFile(fileName, lineNo, maxChars)
            txtEditor.TryDetectViewAsLanguage()
            ' An empty or null fileName returns before this point and leaves editor and title
            ' unchanged. Otherwise the title shows the bare file name, with " (truncated)" when
            ' the editor stopped at maxChars before the end of the file.
            MyBase.Text = IO.Path.GetFileName(fileName) & If(txtEditor.FileTruncated, " (truncated)", "")
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            ' Only user-started closes become a hide. Closes caused by the application, by Windows
            ' shutdown or by the owner closing still close the form. The base call still runs, so
            ' FormClosing handlers see e.Cancel already set.
            If HideFormOnClosing AndAlso e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                Hide()
            End If
            MyBase.OnFormClosing(e)
        End Sub
    End Class
End Namespace
