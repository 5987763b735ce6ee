<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQueriesNavBar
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
        Me.nbarQueries = New DevExpress.XtraBars.Navigation.AccordionControl()
        Me.SearchControl1 = New DevExpress.XtraEditors.SearchControl()
        CType(Me.nbarQueries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchControl1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'nbarQueries
        '
        Me.nbarQueries.AllowElementDragging = True
        Me.nbarQueries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nbarQueries.Location = New System.Drawing.Point(0, 22)
        Me.nbarQueries.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.nbarQueries.Name = "nbarQueries"
        Me.nbarQueries.OptionsMinimizing.AllowMinimizeMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.nbarQueries.Size = New System.Drawing.Size(370, 624)
        Me.nbarQueries.TabIndex = 1
        Me.nbarQueries.Text = "AccordionControl1"
        '
        'SearchControl1
        '
        Me.SearchControl1.Client = Me.nbarQueries
        Me.SearchControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchControl1.Location = New System.Drawing.Point(0, 0)
        Me.SearchControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SearchControl1.Name = "SearchControl1"
        Me.SearchControl1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Repository.ClearButton(), New DevExpress.XtraEditors.Repository.SearchButton()})
        Me.SearchControl1.Properties.Client = Me.nbarQueries
        Me.SearchControl1.Size = New System.Drawing.Size(370, 22)
        Me.SearchControl1.TabIndex = 4
        '
        'ucQueriesNavBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nbarQueries)
        Me.Controls.Add(Me.SearchControl1)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "ucQueriesNavBar"
        Me.Size = New System.Drawing.Size(370, 646)
        CType(Me.nbarQueries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchControl1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents nbarQueries As DevExpress.XtraBars.Navigation.AccordionControl
    Friend WithEvents SearchControl1 As DevExpress.XtraEditors.SearchControl
End Class
