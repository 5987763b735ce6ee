''' <summary>
''' A combo box that lists the column names of whatever DataTable is assigned to DataSource. Each
''' assignment replaces the list, and Nothing leaves it empty. The text editor is disabled while the
''' drop-down still opens when read-only, so only listed names can be picked.
''' </summary>
Public Class ListOfColumns_CombBoxEdit
    Inherits DevExpress.XtraEditors.ComboBoxEdit

    Public Sub New()
        Me.Properties.AllowDropDownWhenReadOnly = DevExpress.Utils.DefaultBoolean.True
        Me.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
    End Sub

    Public WriteOnly Property DataSource As DataTable
        Set(value As DataTable)
            FillColumns(value)
        End Set
    End Property

    Private Sub FillColumns(value As DataTable)
        Me.Properties.Items.Clear()
        If value Is Nothing Then Return

        For Each col As DataColumn In value.Columns
            Me.Properties.Items.Add(col.ColumnName)
        Next
    End Sub
End Class
