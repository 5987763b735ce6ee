<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFilterHistory
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TreeListColumn1 = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeListColumn2 = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeList1 = New DevExpress.XtraTreeList.TreeList()
        Dim TreeListColumn3 As DevExpress.XtraTreeList.Columns.TreeListColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        CType(Me.TreeList1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TreeListColumn1
        '
        Me.TreeListColumn1.Caption = "Filter"
        Me.TreeListColumn1.FieldName = "Filter"
        Me.TreeListColumn1.Name = "TreeListColumn1"
        Me.TreeListColumn1.Visible = True
        Me.TreeListColumn1.VisibleIndex = 0
        Me.TreeListColumn1.Width = 166
        '
        'TreeListColumn2
        '
        Me.TreeListColumn2.Caption = "Changed"
        Me.TreeListColumn2.FieldName = "Changed"
        Me.TreeListColumn2.Name = "TreeListColumn2"
        Me.TreeListColumn2.Visible = True
        Me.TreeListColumn2.VisibleIndex = 1
        Me.TreeListColumn2.Width = 112
        '
        'TreeList1
        '
        Me.TreeList1.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.TreeListColumn1, Me.TreeListColumn2, TreeListColumn3})
        Me.TreeList1.Cursor = System.Windows.Forms.Cursors.Default
        Me.TreeList1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeList1.Location = New System.Drawing.Point(0, 0)
        Me.TreeList1.Name = "TreeList1"
        Me.TreeList1.OptionsBehavior.Editable = False
        Me.TreeList1.OptionsBehavior.ReadOnly = True
        Me.TreeList1.OptionsCustomization.AllowBandMoving = False
        Me.TreeList1.OptionsCustomization.AllowBandResizing = False
        Me.TreeList1.OptionsCustomization.AllowColumnMoving = False
        Me.TreeList1.OptionsCustomization.AllowFilter = False
        Me.TreeList1.OptionsCustomization.AllowQuickHideColumns = False
        Me.TreeList1.OptionsCustomization.AllowSort = False
        Me.TreeList1.OptionsMenu.EnableColumnMenu = False
        Me.TreeList1.OptionsMenu.EnableFooterMenu = False
        Me.TreeList1.OptionsNavigation.AutoFocusNewNode = True
        Me.TreeList1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.TreeList1.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.None
        Me.TreeList1.OptionsView.ShowIndicator = False
        Me.TreeList1.Size = New System.Drawing.Size(328, 238)
        Me.TreeList1.TabIndex = 0
        '
        'TreeListColumn3
        '
        TreeListColumn3.Caption = "View"
        TreeListColumn3.FieldName = "GridName"
        TreeListColumn3.Name = "GridName"
        TreeListColumn3.Visible = True
        TreeListColumn3.VisibleIndex = 2
        TreeListColumn3.Width = 48
        '
        'ucFilterHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TreeList1)
        Me.Name = "ucFilterHistory"
        Me.Size = New System.Drawing.Size(328, 238)
        CType(Me.TreeList1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TreeListColumn1 As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeListColumn2 As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeList1 As DevExpress.XtraTreeList.TreeList
End Class
