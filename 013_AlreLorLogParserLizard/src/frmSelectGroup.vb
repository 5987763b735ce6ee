''' <summary>
''' Asks for one query group of the open query set. SelectedGroupId preselects a group and returns
''' the chosen one.
''' </summary>
Public Class frmSelectGroup
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Protected so that frmRenameGroup can handle its selection changes; DropDownList lets the
    ''' user pick only groups that are in the bound list.
    ''' </summary>
    Protected ReadOnly cmbGroups As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top}
    Protected ReadOnly pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
    ''' <summary>
    ''' Holds the requested group until OnLoad binds the list; Guid.Empty means no preselection.
    ''' </summary>
    Private m_SelectedGroupId As Guid = Guid.Empty

    Public Sub New()
        Text = "Select Query Group"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Drawing.Size(360, 90)
        Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Dim btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        pnlButtons.Controls.AddRange({btnCancel, btnOk})
        Controls.Add(pnlButtons)
        Controls.Add(cmbGroups)
        AcceptButton = btnOk
        CancelButton = btnCancel
    End Sub

    Public Property SelectedGroupId As Guid
        Get
            ' Once the list is bound and a row is selected, the combo's value wins; before OnLoad,
            ' or when no data was bound, the stored value is returned unchanged.
            If cmbGroups.SelectedValue IsNot Nothing Then Return CType(cmbGroups.SelectedValue, Guid)
            Return m_SelectedGroupId
        End Get
        Set(value As Guid)
            m_SelectedGroupId = value
            ' Set before OnLoad, the value is only stored, and OnLoad applies it after binding.
            If cmbGroups.DataSource IsNot Nothing Then cmbGroups.SelectedValue = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' If the forms or the main form are not available, groups is Nothing and the combo stays
        ' empty.
        Dim groups = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Groups
        If groups?.DataTable IsNot Nothing Then
            cmbGroups.DisplayMember = DataLayer.AbstractClasses._LplQueryGroups.ColumnNames.QueryGroupName
            cmbGroups.ValueMember = DataLayer.AbstractClasses._LplQueryGroups.ColumnNames.QueryGroupGUID
            ' DisplayMember and ValueMember are set before DataSource, so the first binding
            ' already shows names and yields GUID values.
            cmbGroups.DataSource = groups.DataTable.DefaultView
            ' With Guid.Empty the combo keeps the row the binding selected by default.
            If m_SelectedGroupId <> Guid.Empty Then cmbGroups.SelectedValue = m_SelectedGroupId
        End If
        ' The base OnLoad runs after binding, so Load handlers see the filled list.
        MyBase.OnLoad(e)
    End Sub
End Class

''' <summary>
''' Asks for a query group and its new name.
''' </summary>
Public Class frmRenameGroup
    Inherits frmSelectGroup

    Private ReadOnly txtNewName As New TextBox With {.Dock = DockStyle.Top}

    Public Sub New()
        Text = "Rename Query Group"
        ClientSize = New Drawing.Size(360, 120)
        Controls.Add(txtNewName)
        ' Changes the box's z-order, which decides where it docks relative to the group list.
        txtNewName.BringToFront()
        ' Each change of group copies that group's current name into the box, so the user edits
        ' the existing name.
        AddHandler cmbGroups.SelectedIndexChanged, Sub() txtNewName.Text = cmbGroups.Text
    End Sub

    Public ReadOnly Property NewName As String
        Get
            ' Whitespace-only input gives an empty string, which the caller has to reject.
            Return txtNewName.Text.Trim()
        End Get
    End Property
End Class
