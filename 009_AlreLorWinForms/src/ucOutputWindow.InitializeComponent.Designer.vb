<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucOutputWindow
    'The rich-text log and its ribbon: the only controls the other parts use.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.RichEditCtl = New DevExpress.XtraRichEdit.RichEditControl()
        Me.SuspendLayout()
        Me.RibbonControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RichEditCtl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichEditCtl.Name = "RichEditCtl"
        Me.Controls.Add(Me.RichEditCtl)
        Me.Controls.Add(Me.RibbonControl1)
        Me.Name = "ucOutputWindow"
        Me.Size = New System.Drawing.Size(600, 300)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
