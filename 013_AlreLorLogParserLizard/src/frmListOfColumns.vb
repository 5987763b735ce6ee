''' <summary>
''' Lists the columns of a result set; SelectedColumns gives the checked ones, comma separated.
''' </summary>
Public Class frmListOfColumns
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Offers a checkable list of the column names found across every table of an assigned DataSet,
    ''' and joins the checked names into one string for insertion. Assigning DataSet rebuilds the
    ''' list, so checks made before a new assignment are lost.
    ''' </summary>
    Private ReadOnly lstColumns As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private m_DataSet As DataSet = Nothing

    Public Sub New()
        Text = "List of Columns"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(360, 420)
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
        Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Dim btnOk As New Button With {.Text = "Insert", .DialogResult = DialogResult.OK}
        pnl.Controls.AddRange({btnCancel, btnOk})
        Controls.Add(lstColumns)
        Controls.Add(pnl)
        AcceptButton = btnOk
        CancelButton = btnCancel
    End Sub

    Public Property DataSet As DataSet
        Get
            Return m_DataSet
        End Get
        Set(value As DataSet)
            m_DataSet = value
            lstColumns.Items.Clear()
            ' Assigning Nothing leaves the list empty.
            If value Is Nothing Then Return
            For Each t As DataTable In value.Tables
                For Each c As DataColumn In t.Columns
                    ' A name shared by several tables is listed once.
                    If Not lstColumns.Items.Contains(c.ColumnName) Then lstColumns.Items.Add(c.ColumnName)
                Next
            Next
        End Set
    End Property

    Public ReadOnly Property SelectedColumns As String
        Get
            ' Names containing a space are bracketed, so checking "Time Taken" and "Date" gives
            ' "[Time Taken], Date". With nothing checked the result is empty.
            Return String.Join(", ", lstColumns.CheckedItems.Cast(Of String)().Select(Function(c) If(c.Contains(" "), "[" & c & "]", c)))
        End Get
    End Property
End Class
