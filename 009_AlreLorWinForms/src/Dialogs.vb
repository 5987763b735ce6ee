Imports DevExpress.XtraEditors

''' <summary>Asks the user for one line of text.</summary>
Public Class InputBoxDialog
    Inherits XtraForm
    ''' <summary>
    ''' Public so InputBox can set the default text and read the answer.
    ''' </summary>
    Public ReadOnly lblPrompt As New Label With {.Dock = DockStyle.Top, .Height = 48}
    Public ReadOnly txtInput As New TextEdit With {.Dock = DockStyle.Top}

    Public Sub New(prompt As String, title As String)
        Text = title
        lblPrompt.Text = prompt
        Size = New Size(420, 150)
        StartPosition = FormStartPosition.CenterParent
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        buttons.Controls.AddRange({ok, cancel})
        ' Docked controls are laid out from the last added. So the label takes the top edge, the
        ' text box sits under it, and the buttons take the bottom.
        Controls.Add(txtInput)
        Controls.Add(lblPrompt)
        Controls.Add(buttons)
        AcceptButton = ok
        CancelButton = cancel
    End Sub
End Class

''' <summary>Shows an InputBoxDialog; returns the text entered, or "" when cancelled.</summary>
Public NotInheritable Class InputBox
    Public Shared Function Show(prompt As String, title As String, Optional defaultResponse As String = "") As String
        Using dlg As New InputBoxDialog(prompt, title)
            dlg.txtInput.Text = defaultResponse
            ' Any result other than OK returns "", so an empty answer and a cancel look the same
            ' to the caller.
            Return If(HelpersUI.ShowDialog(dlg, Form.ActiveForm) = DialogResult.OK, dlg.txtInput.Text, "")
        End Using
    End Function
End Class

''' <summary>A form with one multi-line text box; Text is the box's text and Caption the form's title.</summary>
Partial Public Class frmMultilineTextBox
    Inherits XtraForm
    ''' <summary>
    ''' The Text property below reads and writes this box rather than the title.
    ''' </summary>
    Public ReadOnly txtText As New MemoEdit With {.Dock = DockStyle.Fill}

    Public Sub New()
        Size = New Size(600, 400)
        Controls.Add(txtText)
    End Sub

    ''' <summary>
    ''' Goes to the base Text, since Text itself is redirected to the memo.
    ''' </summary>
    Public Property Caption As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            MyBase.Text = value
        End Set
    End Property

    Public Overrides Property Text As String
        Get
            ' txtText is Nothing while the base form constructor runs, because field initializers
            ' run after it. So Text falls back to the title until the memo exists.
            Return If(txtText Is Nothing, MyBase.Text, txtText.Text)
        End Get
        Set(value As String)
            If txtText Is Nothing Then MyBase.Text = value Else txtText.Text = value
        End Set
    End Property
End Class

''' <summary>The notes window: text added to it is appended on a new line.</summary>
Public Class frmNotesWindow
    Inherits XtraForm
    Public ReadOnly txtNotes As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Both}

    Public Sub New()
        Text = "Notes"
        Size = New Size(500, 400)
        Controls.Add(txtNotes)
    End Sub

    Public Sub AddNotes(content As Object)
        ' The separator goes only between entries, and a Nothing content still adds an empty line.
        If txtNotes.TextLength > 0 Then txtNotes.AppendText(Environment.NewLine)
        txtNotes.AppendText(Convert.ToString(content))
    End Sub
End Class

''' <summary>A property grid form: edits SelectedObject.</summary>
Public Class frmProperties
    Inherits XtraForm
    Public ReadOnly propGrid As New ucPropertyGrid With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Properties"
        Size = New Size(420, 520)
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        buttons.Controls.Add(ok)
        ' Added before the buttons, so the Fill grid takes the space above the bottom panel.
        Controls.Add(propGrid)
        Controls.Add(buttons)
        ' There is only an OK button, and Enter presses it.
        AcceptButton = ok
    End Sub

    ''' <summary>
    ''' Unlike frmMultilineTextBox, Text here is the form's own title.
    ''' </summary>
    Public Property Caption As String
        Get
            Return Text
        End Get
        Set(value As String)
            Text = value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to the grid.
    ''' </summary>
    Public Property SelectedObject As Object
        Get
            Return propGrid.SelectedObject
        End Get
        Set(value As Object)
            propGrid.SelectedObject = value
        End Set
    End Property
End Class

''' <summary>Asks for a user name and a password.</summary>
Public Class LoginForm
    Inherits XtraForm
    Private ReadOnly txtUserName As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly txtPassword As New TextBox With {.Dock = DockStyle.Top, .UseSystemPasswordChar = True}

    Public Sub New()
        Text = "Login"
        Size = New Size(320, 150)
        StartPosition = FormStartPosition.CenterParent
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        buttons.Controls.AddRange({ok, cancel})
        ' Listed bottom to top for Dock Top. The form shows the user name label, its box, the
        ' password label and its box, with the buttons at the bottom.
        Controls.AddRange({txtPassword, New Label With {.Text = "Password", .Dock = DockStyle.Top}, txtUserName, New Label With {.Text = "User name", .Dock = DockStyle.Top}, buttons})
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Public Property UserName As String
        Get
            Return txtUserName.Text
        End Get
        Set(value As String)
            txtUserName.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, so the password cannot be prefilled.
    ''' </summary>
    Public ReadOnly Property Password As String
        Get
            Return txtPassword.Text
        End Get
    End Property
End Class

''' <summary>A Yes/No question whose text may hold &lt;href=...&gt; links.</summary>
Public Class frmQuestionHtmlForm
    Inherits XtraForm

    ''' <summary>
    ''' Builds the whole form inside this method, and the form is disposed when the method returns.
    ''' </summary>
    Public Shared Function ShowQuestionDialog(owner As IWin32Window, text As String, caption As String) As DialogResult
        Using frm As New frmQuestionHtmlForm
            frm.Text = caption
            frm.Size = New Size(520, 260)
            frm.StartPosition = FormStartPosition.CenterScreen
            frm.Padding = New Padding(8)
            Dim yes As New Button With {.Text = "Yes", .DialogResult = DialogResult.Yes, .Dock = DockStyle.Right}
            Dim no As New Button With {.Text = "No", .DialogResult = DialogResult.No, .Dock = DockStyle.Right}
            Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
            buttons.Controls.AddRange({yes, no})
            Dim message As New LabelControl With {.AllowHtmlString = True, .AutoSize = False, .Text = text, .Dock = DockStyle.Fill}
            ' Link clicks go to HelpersUI.HandleHyperLink.
            AddHandler message.HyperlinkClick, Sub(s, e) HelpersUI.HandleHyperLink(e.Link)
            ' Added before the buttons, so the Fill label takes the space above the bottom panel.
            frm.Controls.Add(message)
            frm.Controls.Add(buttons)
            ' Esc presses No. No AcceptButton is set, so Enter only presses the focused button.
            frm.CancelButton = no
            Return frm.ShowDialog(owner)
        End Using
    End Function
End Class

''' <summary>Shows an RTF (or plain text) document read from a stream.</summary>
Public Class frmDocumentViewer
    Inherits XtraForm
    Private ReadOnly rtbDocument As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}

    Public Sub New()
        Size = New Size(700, 500)
        Controls.Add(rtbDocument)
    End Sub

    Public Sub LoadDocument(stream As IO.Stream)
        ' A Nothing stream leaves the viewer empty.
        If stream Is Nothing Then Return
        Try
            ' RTF is tried first. A stream that is not valid RTF makes LoadFile throw
            ' ArgumentException.
            rtbDocument.LoadFile(stream, RichTextBoxStreamType.RichText)
        Catch ex As ArgumentException
            ' Rewinds before the plain-text retry, so the stream must be seekable.
            stream.Position = 0
            rtbDocument.LoadFile(stream, RichTextBoxStreamType.PlainText)
        End Try
    End Sub
End Class
