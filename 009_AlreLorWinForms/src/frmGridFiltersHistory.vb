Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Keeps the filters the user applied to the grids and lets them be applied again: double-click in
''' the list, or step back and forward with PreviousFilter and NextFilter.
''' </summary>
Public Class frmGridFiltersHistory
    Inherits DevExpress.XtraEditors.XtraForm
    Private ReadOnly ucHistory As New ucFilterHistory With {.Dock = DockStyle.Fill}
    Private ReadOnly history As New List(Of Tuple(Of GridView, String))
    Private position As Integer = -1
    Private applying As Boolean

    Public Sub New()
        Text = "Filter history"
        Size = New Size(360, 280)
        ShowInTaskbar = False
        Controls.Add(ucHistory)
        AddHandler ucHistory.FilterSelected, Sub(view, filter) Apply(view, filter)
        AddHandler FormClosing, Sub(s, e)
                                    If e.CloseReason = CloseReason.UserClosing Then
                                        e.Cancel = True
                                        Hide()
                                    End If
                                End Sub
    End Sub

    ''' <summary>Records the view's new filter (not while a filter from the history is being applied).</summary>
    Public Sub GridView_ColumnFilterChangedHandler(sender As Object, e As EventArgs)
        Dim view = TryCast(sender, GridView)
        If applying OrElse view Is Nothing OrElse String.IsNullOrEmpty(view.ActiveFilterString) Then Return
        history.Add(Tuple.Create(view, view.ActiveFilterString))
        position = history.Count - 1
        ucHistory.TreeList1.AppendNode(New Object() {view.ActiveFilterString, Date.Now, view.Name}, Nothing).Tag = view
    End Sub

    Public Sub PreviousFilter()
        If position > 0 Then
            position -= 1
            Apply(history(position).Item1, history(position).Item2)
        End If
    End Sub

    Public Sub NextFilter()
        If position < history.Count - 1 Then
            position += 1
            Apply(history(position).Item1, history(position).Item2)
        End If
    End Sub

    Private Sub Apply(view As GridView, filter As String)
        applying = True
        Try
            view.ActiveFilterString = filter
        Finally
            applying = False
        End Try
    End Sub
End Class
