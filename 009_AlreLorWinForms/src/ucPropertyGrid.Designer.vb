<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPropertyGrid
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
        Me.grdProperties = New DevExpress.XtraVerticalGrid.PropertyGridControl()
        Me.PropertyDescriptionControl1 = New DevExpress.XtraVerticalGrid.PropertyDescriptionControl()
        Me.SearchControl1 = New DevExpress.XtraEditors.SearchControl()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        CType(Me.grdProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchControl1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdProperties
        '
        Me.grdProperties.Cursor = System.Windows.Forms.Cursors.Default
        Me.grdProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdProperties.Location = New System.Drawing.Point(0, 22)
        Me.grdProperties.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.grdProperties.Name = "grdProperties"
        Me.grdProperties.OptionsBehavior.AllowDynamicRowLoading = False
        Me.grdProperties.OptionsBehavior.UseDefaultEditorsCollection = False
        Me.grdProperties.OptionsFind.FindFilterColumns = "Caption;SearchTags"
        Me.grdProperties.OptionsView.MinRowAutoHeight = 12
        Me.grdProperties.Padding = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.grdProperties.Size = New System.Drawing.Size(318, 611)
        Me.grdProperties.TabIndex = 1
        '
        'PropertyDescriptionControl1
        '
        Me.PropertyDescriptionControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyDescriptionControl1.Location = New System.Drawing.Point(0, 0)
        Me.PropertyDescriptionControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PropertyDescriptionControl1.Name = "PropertyDescriptionControl1"
        Me.PropertyDescriptionControl1.PropertyGrid = Me.grdProperties
        Me.PropertyDescriptionControl1.Size = New System.Drawing.Size(318, 123)
        Me.PropertyDescriptionControl1.TabIndex = 2
        Me.PropertyDescriptionControl1.TabStop = False
        '
        'SearchControl1
        '
        Me.SearchControl1.Client = Me.grdProperties
        Me.SearchControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchControl1.Location = New System.Drawing.Point(0, 0)
        Me.SearchControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SearchControl1.Name = "SearchControl1"
        Me.SearchControl1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Repository.ClearButton(), New DevExpress.XtraEditors.Repository.SearchButton()})
        Me.SearchControl1.Properties.Client = Me.grdProperties
        Me.SearchControl1.Size = New System.Drawing.Size(318, 22)
        Me.SearchControl1.TabIndex = 3
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel2
        Me.SplitContainerControl1.Horizontal = False
        Me.SplitContainerControl1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.grdProperties)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.SearchControl1)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.PropertyDescriptionControl1)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(318, 762)
        Me.SplitContainerControl1.SplitterPosition = 123
        Me.SplitContainerControl1.TabIndex = 4
        '
        'ucPropertyGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "ucPropertyGrid"
        Me.Size = New System.Drawing.Size(318, 762)
        CType(Me.grdProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchControl1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grdProperties As DevExpress.XtraVerticalGrid.PropertyGridControl
    Friend WithEvents PropertyDescriptionControl1 As DevExpress.XtraVerticalGrid.PropertyDescriptionControl
    Friend WithEvents SearchControl1 As DevExpress.XtraEditors.SearchControl
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl

End Class
