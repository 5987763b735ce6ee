' Lists grid filters in a tree; double-clicking a node raises FilterSelected with the GridView
' kept in the node's Tag and the text of its first cell, while loading sets the filter icon and a
' descending value sort.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid

Public Class ucFilterHistory
    Event FilterSelected(sender As GridView, Filter As String)

    Private Sub TreeList1_Click(sender As Object, e As EventArgs) Handles TreeList1.DoubleClick
        Try
            If TreeList1.Selection.Count > 0 Then
                ' Only the first selected node is used, even when several are selected.
                Dim Node = TreeList1.Selection.Item(0)
                Dim GridView = TryCast(Node.Tag, GridView)
                ' A node whose grid is missing or being disposed is removed instead of raising the
                ' event.
                If GridView Is Nothing OrElse GridView.IsDisposing Then
                    TreeList1.Nodes.Remove(Node)
                Else
                    RaiseEvent FilterSelected(GridView, Node.Item(0).ToString)
                    Node.Selected = True
                End If
            End If
        Catch ex As Exception
            ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub ucFilterHistory_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Images As New ImageCollection(False)
        Images.AddImage(GlobalImages.GetImage16x16("filter"))
        Me.TreeList1.SelectImageList = Images

        TreeList1.Columns.Item(1).SortMode = DevExpress.XtraGrid.ColumnSortMode.Value
        TreeList1.Columns.Item(1).SortOrder = SortOrder.Descending
    End Sub
End Class
