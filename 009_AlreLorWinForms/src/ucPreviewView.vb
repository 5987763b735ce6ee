''' <summary>
''' Shows either arbitrary content or the selected rows of a grid view as HTML in a rich edit
''' control. SetPreviewContent sends grid views to the incremental row preview and replaces the text
''' with the string form of anything else. m_cachedSelection holds the row handles already rendered.
''' When the selection only grows, only new rows are appended. When any row is deselected, the
''' preview is rebuilt, and an identical selection is skipped. A Nothing cache makes the next grid
''' preview start from empty text.
''' </summary>
Public Class ucPreviewView

    Public Sub New()
        InitializeComponent()
    End Sub

    Private m_cachedSelection As Integer() = {}

    Sub SetPreviewContent(content As Object)

        ' Returns when this control is hidden and its parent exists and is hidden. When there is
        ' no parent, the comparison yields Nothing and the content is still shown.
        If If(Visible, True, Parent?.Visible) <> True Then
            Return
        End If

        If TypeOf content Is DevExpress.XtraGrid.Views.Grid.GridView Then
            PreviewSelectedGridViewRowsInternal(CType(content, DevExpress.XtraGrid.Views.Grid.GridView))

        Else
            ClearText()
            ' Clearing the cache to Nothing makes the next grid preview wipe this text before
            ' rendering rows.
            m_cachedSelection = Nothing
            AppendHtmlLine(content.ToString())


        End If

    End Sub


    Private Sub ucGridDataPreview_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        RichEditCtl.Views.SimpleView.WordWrap = True
        EnableSyntaxHyghlighter = False
        ScrollToCarretOnAppend = False
        MaskSensitiveInformation = False
    End Sub

    ''' <summary>
    ''' Previews selected rows in a gridview.
    ''' </summary>
    ''' <param name="gridview">gridview with selected rows</param>
    Private Sub PreviewSelectedGridViewRowsInternal(gridview As DevExpress.XtraGrid.Views.Grid.GridView)
        Try
            ' Grid updates stay suspended while rows are read. The Finally block ends every Begin
            ' call, even after the early Returns.
            gridview.BeginUpdate()
            gridview.BeginSelection()
            gridview.BeginSort()
            gridview.BeginDataUpdate()

            ExtensionsUI.CallOnUIThread(RichEditCtl, Sub() RichEditCtl.BeginUpdate())

            ' With no selection, the current preview text and cache are left untouched.
            If gridview.SelectedRowsCount <= 0 Then
                Return
            End If


            Dim newSelection = gridview.GetSelectedRows()
            Dim rowsToShow As IEnumerable(Of Integer)


            If m_cachedSelection Is Nothing Then
                ClearText()
                m_cachedSelection = {}
                rowsToShow = newSelection.Take(15)


            Else


                Dim unchanged As Boolean? = newSelection.Length = m_cachedSelection?.Length
                ' Example: cached {2,5} and new {5,2} have equal lengths and full overlap, so
                ' nothing is redrawn.
                unchanged = If(unchanged IsNot Nothing AndAlso unchanged.Value, newSelection.Intersect(m_cachedSelection).Count() = newSelection.Length, False)
                If unchanged.Value Then
                    Return
                End If

                ' Example: cached {2,5} and new {2,5,7} appends only row 7. New {2,7} drops 5, so
                ' everything is rebuilt.
                Dim onlyGrew As Boolean = Not m_cachedSelection.Except(newSelection).Any()
                If onlyGrew Then

                    rowsToShow = newSelection.Except(m_cachedSelection).Take(15)

                Else

                    ClearText()
                    m_cachedSelection = {}
                    rowsToShow = newSelection.Take(15)
                End If

            End If

            Dim counter = 0


            For Each selectedRow As Integer In rowsToShow
                AppendHtmlLine(PreviewWindowHelpers.DumpGridViewRowToHTML(gridview, selectedRow))
                ' Only rendered rows enter the cache. Rows past the first 15 stay out, so a later
                ' call with the same or a larger selection appends them.
                m_cachedSelection = m_cachedSelection.Concat(New Integer() {selectedRow}).ToArray()
                counter += 1
            Next

            ' The note appears whenever a batch hit the cap of 15.
            If counter >= 15 Then
                AppendDebugLine("Max. 15 records can be previewed in one selection (you can add more later)")
            End If
        Catch ex As Exception
            ' Outside the debugger the error message is shown in the preview, and whatever was
            ' already appended stays.
            If Debugger.IsAttached Then
                GlobalProperties.ExceptionHandler.HandleDebugException(ex)
            Else
                AppendDebugLine(ex.Message)
            End If

        Finally

            gridview.EndUpdate()
            gridview.EndSelection()
            gridview.EndSort()
            gridview.EndDataUpdate()

            ExtensionsUI.CallOnUIThread(RichEditCtl, Sub() RichEditCtl.EndUpdate())

            RichEditCtl.UseWaitCursor = False
        End Try

    End Sub
End Class
