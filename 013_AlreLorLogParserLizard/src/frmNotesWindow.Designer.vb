<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNotesWindow
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNotesWindow))
        Me.UcOutputWindow1 = New AlreLor.WinForms.ucOutputWindow()
        Me.SuspendLayout()
        '
        'UcOutputWindow1
        '
        Me.UcOutputWindow1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcOutputWindow1.Location = New System.Drawing.Point(0, 0)
        Me.UcOutputWindow1.Name = "UcOutputWindow1"
        Me.UcOutputWindow1.Size = New System.Drawing.Size(976, 469)
        Me.UcOutputWindow1.TabIndex = 0
        Me.UcOutputWindow1.ReadOnly = False
        '
        'frmNotesWindow
        '
        Me.Appearance.Image = CType(resources.GetObject("frmNotesWindow.Appearance.Image"), System.Drawing.Image)
        Me.Appearance.Options.UseImage = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(976, 469)
        Me.Controls.Add(Me.UcOutputWindow1)
        Me.Name = "frmNotesWindow"
        Me.Text = "Notes"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcOutputWindow1 As WinForms.ucOutputWindow
End Class
