' Provides a notes window around a rich-edit output control. On load it names the document, and
' when shown it makes the document editable and turns on save prompting. A close by the user hides
' the form rather than disposing it, so its content lasts between openings. IsDirty and the save
' methods expose the editor's state, and save errors go to the application exception handler.
' AddNotes wraps each addition in a timestamped highlighted header and footer, choosing how to
' render it by the content's runtime type.
Imports DevExpress.XtraRichEdit


Public Class frmNotesWindow

    Private Sub frmNotesWindow_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Gives the editor's document a default file name for later saves.
        UcOutputWindow1.RichEditCtl.Options.DocumentSaveOptions.CurrentFileName = "Notes - Log Parser Lizard"

    End Sub

    Private Sub frmNotesWindow_shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown

        'Enable save prompting on close
        UcOutputWindow1.AskToSaveDocumentOnClose = True

        UcOutputWindow1.ReadOnly = False

        UcOutputWindow1.Ribbon.Minimized = False

    End Sub

    ''' <summary>
    ''' When the user closes it, cancel and hide instead of closing, so unsaved notes survive until
    ''' the application ends; closing the main window or the application is not blocked.
    ''' </summary>
    Private Sub frmNotesWindow_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        If e.CloseReason <> CloseReason.UserClosing Then Return
        e.Cancel = True
        Me.Visible = False

    End Sub

    Public ReadOnly Property IsDirty As Boolean
        Get
            ' Reflects the editor's own Modified flag, so it reports edits made since the document
            ' was last loaded or saved.
            Return UcOutputWindow1.RichEditCtl.Modified
        End Get
    End Property

    Public Sub SaveNotes()

        ' Errors go to the application handler instead of propagating, so callers cannot tell
        ' whether the save succeeded.
        Try
            UcOutputWindow1.RichEditCtl.SaveDocument()
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub

    Public Sub SaveDocument(ByVal fileName As String, ByVal documentFormat As DocumentFormat)
        Try
            ' Writes to the given file in the given format, with errors handled the same way as in
            ' SaveNotes.
            UcOutputWindow1.RichEditCtl.SaveDocument(fileName, documentFormat)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub

    Public Sub SaveDocument(ByVal stream As System.IO.Stream, ByVal documentFormat As DocumentFormat)
        Try
            UcOutputWindow1.RichEditCtl.SaveDocument(stream, documentFormat)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub

  
    Public Sub AddNotes(content As Object)
        ' The header stamps the current local time as year-month-day with a 24-hour clock, written
        ' in the Highlight style.
        UcOutputWindow1.AppendTextInline(vbCrLf & String.Format(">>>> Notes added {0}", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")), "Highlight")

        ' A rich-edit Document is copied in whole with its formatting. A GridView contributes its
        ' selected rows. Anything else is converted with ToString and escaped to HTML.
        If TypeOf content Is DevExpress.XtraRichEdit.API.Native.Document Then

            Dim doc As DevExpress.XtraRichEdit.API.Native.Document = CType(content, DevExpress.XtraRichEdit.API.Native.Document)
            UcOutputWindow1.RichEditCtl.Document.AppendDocumentContent(doc.Range)

        Else
            If TypeOf content Is DevExpress.XtraGrid.Views.Grid.GridView Then

                Dim grid As DevExpress.XtraGrid.Views.Grid.GridView = CType(content, DevExpress.XtraGrid.Views.Grid.GridView)

                ' Only selected rows are written, so with no selection just the header and footer
                ' appear.
                Dim selectedRows() As Integer = grid.GetSelectedRows()
                For Each rowHandle As Integer In selectedRows
                    UcOutputWindow1.AppendTextInline(vbCrLf & WinForms.PreviewWindowHelpers.DumpGridViewRowToHTML(grid, rowHandle), "html")
                Next

            Else

                Dim sContent As String = Utilities.StringHelpers.StringToHtml(vbCrLf & content.ToString())

                UcOutputWindow1.AppendTextInline(sContent, "html")

            End If


        End If

        UcOutputWindow1.AppendTextInline(vbCrLf & "<<< End notes", "Highlight")
        ' Adds an empty line after the footer.
        UcOutputWindow1.AppendLine("", Nothing)

    End Sub

End Class
