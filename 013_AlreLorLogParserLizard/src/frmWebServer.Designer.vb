<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWebServer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWebServer))
        Me.UcPropertyGrid1 = New AlreLor.WinForms.ucPropertyGrid()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.btnStop = New DevExpress.XtraEditors.SimpleButton()
        Me.btnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.lnkHTTPS = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.lnkHTTP = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.btnStart = New DevExpress.XtraEditors.SimpleButton()
        Me.lblStatus = New DevExpress.XtraEditors.LabelControl()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UcPropertyGrid1
        '
        Me.UcPropertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcPropertyGrid1.Location = New System.Drawing.Point(0, 0)
        Me.UcPropertyGrid1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.UcPropertyGrid1.Name = "UcPropertyGrid1"
        Me.UcPropertyGrid1.SelectedObject = Nothing
        Me.UcPropertyGrid1.Size = New System.Drawing.Size(402, 636)
        Me.UcPropertyGrid1.TabIndex = 0
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.btnStop)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.btnClose)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.lnkHTTPS)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.lnkHTTP)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.btnStart)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.lblStatus)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.UcPropertyGrid1)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(864, 636)
        Me.SplitContainerControl1.SplitterPosition = 456
        Me.SplitContainerControl1.TabIndex = 1
        '
        'btnStop
        '
        Me.btnStop.ImageOptions.Image = My.Resources.Resources.stop_16x16
        Me.btnStop.Location = New System.Drawing.Point(27, 302)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(111, 55)
        Me.btnStop.TabIndex = 8
        Me.btnStop.Text = "Stop"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(28, 574)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(94, 29)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "Close"
        '
        'lnkHTTPS
        '
        Me.lnkHTTPS.Location = New System.Drawing.Point(27, 250)
        Me.lnkHTTPS.Name = "lnkHTTPS"
        Me.lnkHTTPS.Size = New System.Drawing.Size(130, 16)
        Me.lnkHTTPS.TabIndex = 4
        Me.lnkHTTPS.Text = "HyperlinkLabelControl2"
        '
        'lnkHTTP
        '
        Me.lnkHTTP.Location = New System.Drawing.Point(28, 205)
        Me.lnkHTTP.Name = "lnkHTTP"
        Me.lnkHTTP.Size = New System.Drawing.Size(130, 16)
        Me.lnkHTTP.TabIndex = 3
        Me.lnkHTTP.Text = "HyperlinkLabelControl1"
        '
        'btnStart
        '
        Me.btnStart.ImageOptions.Image = My.Resources.Resources.next_16x16
        Me.btnStart.Location = New System.Drawing.Point(28, 106)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(111, 55)
        Me.btnStart.TabIndex = 1
        Me.btnStart.Text = "Start"
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.Appearance.Options.UseTextOptions = True
        Me.lblStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblStatus.Location = New System.Drawing.Point(28, 12)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(404, 88)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "Internal Web Server properties"
        '
        'frmWebServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(864, 636)
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmWebServer"
        Me.Text = "Local Web Server"
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcPropertyGrid1 As WinForms.ucPropertyGrid
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lnkHTTPS As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents lnkHTTP As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents btnStart As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnStop As DevExpress.XtraEditors.SimpleButton
End Class
