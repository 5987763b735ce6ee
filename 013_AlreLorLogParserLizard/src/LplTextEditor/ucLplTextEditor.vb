Imports System.Drawing
Imports DevExpress.XtraBars

Namespace Global.AlreLor.LplTextEditor.SyntaxEditor
    ''' <summary>
    ''' The query text editor: a plain text box with the editor's context menu (Insert sub-menu),
    ''' F5 to run and F4 for input properties. No syntax colouring is drawn.
    ''' </summary>
    Public Class ucLplTextEditor
        Inherits UserControl

        ''' <summary>
        ''' LoadLanguageDefinition stores these values in CurrentLanguage. TryDetectViewAsLanguage
        ''' only ever picks vbnet, CSharp, SQL or None.
        ''' </summary>
        Public Enum Language
            None
            SQL
            Sql2008
            TSQL
            Oracle11
            SQLite
            vbnet
            CSharp
            Powershell
        End Enum

        Public Shared Property EnableCodeCompletion As Boolean = True
        ''' <summary>
        ''' Shared by all editors and read only when an editor's font field is created, so a change
        ''' affects editors created afterwards. For example, 120 gives 10 × 120 / 100 = 12-point
        ''' text.
        ''' </summary>
        Public Shared Property ChangeTextSizeInPercents As Integer = 100

        ''' <summary>
        ''' Raised from TextChanged for typing, Insert and InsertOrReplaceSelectedText, but not
        ''' while the Text property is being set.
        ''' </summary>
        Public Event DocumentModifiedChanged(sender As Object, e As EventArgs)
        ''' <summary>
        ''' RunCommand and InputProperties are raised from Editor_KeyDown, for F5 and F4.
        ''' </summary>
        Public Event RunCommand(sender As Object)
        Public Event InputProperties(sender As Object)

        Private ReadOnly m_Editor As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .AcceptsTab = True, .AcceptsReturn = True, .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 10.0F * ChangeTextSizeInPercents / 100)}
        Private ReadOnly m_BarManager As New BarManager()
        Private ReadOnly m_Menu As New PopupMenu()
        Private ReadOnly m_InsertMenu As BarSubItem
        ''' <summary>
        ''' Left as Nothing until CodeComletionTable first builds it.
        ''' </summary>
        Private m_CodeCompletionTable As DataTable = Nothing

        Public Sub New()
            Controls.Add(m_Editor)
            ' The bar manager shows m_Menu as the text box's right-click menu.
            m_BarManager.SetPopupContextMenu(m_Editor, m_Menu)
            ' The name "Insert" is what GetMenuItem matches callers against.
            m_InsertMenu = New BarSubItem(m_BarManager, "Insert") With {.Name = "Insert"}
            m_Menu.AddItem(m_InsertMenu)
            ' The handler checks m_SettingText when the event fires. TextChanged is raised
            ' synchronously during the assignment in the Text setter, so that setter's flag is
            ' seen here.
            AddHandler m_Editor.TextChanged, Sub(s, e) If Not m_SettingText Then RaiseEvent DocumentModifiedChanged(Me, e)
            AddHandler m_Editor.KeyDown, AddressOf Editor_KeyDown
        End Sub

        Private Sub Editor_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.F5 Then
                RaiseEvent RunCommand(Me)
                ' Marking the key handled stops the text box from processing F5 or F4 any further.
                e.Handled = True
            ElseIf e.KeyCode = Keys.F4 Then
                RaiseEvent InputProperties(Me)
                e.Handled = True
            End If
        End Sub

        ' Text the window itself sets (a loaded query or file) is no edit of the document.
        Private m_SettingText As Boolean

        Public Overrides Property Text As String
            Get
                Return m_Editor.Text
            End Get
            Set(value As String)
                ' The flag stays set only for the duration of the assignment, so the TextChanged
                ' handler skips just this one change.
                m_SettingText = True
                m_Editor.Text = value
                m_SettingText = False
            End Set
        End Property

        Public ReadOnly Property SelectedText As String
            Get
                Return m_Editor.SelectedText
            End Get
        End Property

        Public Property ReadOnlyMode As Boolean
            Get
                Return m_Editor.ReadOnly
            End Get
            Set(value As Boolean)
                m_Editor.ReadOnly = value
            End Set
        End Property

        Public Property EnableEditMode As Boolean = True
        Public Property LplMode As Boolean = False
        Public Property FileTruncated As Boolean = False
        Public Property CurrentLanguage As Language = Language.None

        ''' <summary>
        ''' The completion list: one row per word, with its Type and an Exclude flag.
        ''' </summary>
        Public ReadOnly Property CodeComletionTable As DataTable
            Get
                ' The table is built empty with three columns on first read. The same instance is
                ' returned afterwards, so rows that callers add stay in it.
                If m_CodeCompletionTable Is Nothing Then
                    m_CodeCompletionTable = New DataTable("CodeCompletion")
                    m_CodeCompletionTable.Columns.Add("Name", GetType(String))
                    m_CodeCompletionTable.Columns.Add("Type", GetType(String))
                    m_CodeCompletionTable.Columns.Add("Exclude", GetType(Boolean))
                End If
                Return m_CodeCompletionTable
            End Get
        End Property

        Public Sub LoadLanguageDefinition(lang As Language)
            ' The value is only recorded; nothing else in this class reads CurrentLanguage.
            CurrentLanguage = lang
        End Sub

        ''' <summary>
        ''' Picks the language from the text: T-SQL, VB.NET or C# markers, else SQL.
        ''' </summary>
        Public Sub TryDetectViewAsLanguage()
            ' A null Text counts as empty. Tests run in order: VB markers, then C# markers (both
            ' case-sensitive), then "SELECT" in any case. So "select ... End Sub" gives vbnet, and
            ' text with none of them gives None.
            Dim t = If(Text, "")
            If t.Contains("Imports ") OrElse t.Contains("End Sub") Then
                LoadLanguageDefinition(Language.vbnet)
            ElseIf t.Contains("using System") OrElse t.Contains("namespace ") Then
                LoadLanguageDefinition(Language.CSharp)
            ElseIf t.IndexOf("SELECT", StringComparison.OrdinalIgnoreCase) >= 0 Then
                LoadLanguageDefinition(Language.SQL)
            Else
                LoadLanguageDefinition(Language.None)
            End If
        End Sub

        Public Sub InsertOrReplaceSelectedText(text As String)
            ' Replaces the current selection, or inserts at the caret when nothing is selected.
            ' Because it bypasses the Text setter, DocumentModifiedChanged is raised.
            m_Editor.SelectedText = text
        End Sub

        Public Sub Insert(text As String, position As Integer)
            ' The position is clamped to 0..TextLength. For example, −3 inserts at the start, and
            ' 500 in a 10-character text appends at the end.
            m_Editor.Text = m_Editor.Text.Insert(Math.Min(Math.Max(position, 0), m_Editor.TextLength), text)
        End Sub

        Public Function GetMenuItem(name As String) As BarItem
            ' The match ignores case and is made only against the Insert sub-menu. Any other name
            ' yields Nothing.
            Return If(String.Equals(name, m_InsertMenu.Name, StringComparison.OrdinalIgnoreCase), m_InsertMenu, Nothing)
        End Function

        ''' <summary>
        ''' Loads a text file, reading at most maxChars characters, and puts the caret on the line.
        ''' </summary>
        Public Sub OpenFile(fileName As String, lineNo As Integer, maxChars As Integer)
            ' True makes the reader detect the encoding from a byte-order mark.
            Using sr As New IO.StreamReader(fileName, True)
                ' The buffer holds exactly maxChars characters, so at most that many are read. A
                ' maxChars of 0 gives an empty buffer and empty text.
                Dim buf(maxChars - 1) As Char
                Dim n = sr.ReadBlock(buf, 0, maxChars)
                ' If the stream has not reached its end, characters remain unread. For example, a
                ' 150-character file with maxChars 100 shows 100 characters with FileTruncated
                ' True, while a file of exactly 100 characters gives False.
                FileTruncated = Not sr.EndOfStream
                ' Set through the Text property, so loading a file is not reported as a document
                ' change.
                Text = New String(buf, 0, n)
            End Using
            ' lineNo is 1-based and is clamped to the existing lines. For example, lineNo 0 goes
            ' to the first line, and lineNo 50 in a 10-line text goes to line index 9.
            Dim ln = Math.Max(0, Math.Min(lineNo - 1, m_Editor.Lines.Length - 1))
            ' Empty text has no lines, so the caret is left where it is.
            If m_Editor.Lines.Length > 0 Then m_Editor.SelectionStart = m_Editor.GetFirstCharIndexFromLine(ln)
        End Sub
    End Class
End Namespace
