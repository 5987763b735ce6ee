<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConditionsEditor
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (components IsNot Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConditionsEditor))
        Me.panelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.ddlColumns = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.btnLoad = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.sbRemove = New DevExpress.XtraEditors.SimpleButton()
        Me.sbAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.panelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.conditionsItem1 = New AlreLor.WinForms.ConditionsItem()
        Me.FormatItemList = New DevExpress.XtraEditors.ListBoxControl()
        Me.splitter1 = New DevExpress.XtraEditors.SplitterControl()
        CType(Me.panelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelControl1.SuspendLayout()
        CType(Me.ddlColumns.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.panelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelControl2.SuspendLayout()
        CType(Me.FormatItemList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panelControl1
        '
        Me.panelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.panelControl1.Controls.Add(Me.ddlColumns)
        Me.panelControl1.Controls.Add(Me.btnLoad)
        Me.panelControl1.Controls.Add(Me.btnSave)
        Me.panelControl1.Controls.Add(Me.sbRemove)
        Me.panelControl1.Controls.Add(Me.sbAdd)
        Me.panelControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelControl1.Location = New System.Drawing.Point(4, 4)
        Me.panelControl1.Name = "panelControl1"
        Me.panelControl1.Padding = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.panelControl1.Size = New System.Drawing.Size(587, 33)
        Me.panelControl1.TabIndex = 0
        '
        'ddlColumns
        '
        Me.ddlColumns.Location = New System.Drawing.Point(3, 3)
        Me.ddlColumns.Name = "ddlColumns"
        Me.ddlColumns.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddlColumns.Properties.PopupSizeable = True
        Me.ddlColumns.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddlColumns.Size = New System.Drawing.Size(164, 20)
        Me.ddlColumns.TabIndex = 0
        '
        'btnLoad
        '
        Me.btnLoad.CausesValidation = False
        Me.btnLoad.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnLoad.Image = CType(resources.GetObject("btnLoad.Image"), System.Drawing.Image)
        Me.btnLoad.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnLoad.Location = New System.Drawing.Point(535, 0)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(26, 29)
        Me.btnLoad.TabIndex = 3
        Me.btnLoad.Text = "Load settings"
        Me.btnLoad.ToolTip = "Load settings"
        Me.btnLoad.Visible = False
        '
        'btnSave
        '
        Me.btnSave.CausesValidation = False
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnSave.Location = New System.Drawing.Point(561, 0)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(26, 29)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Save settings"
        Me.btnSave.ToolTip = "Save settings"
        Me.btnSave.Visible = False
        '
        'sbRemove
        '
        Me.sbRemove.Enabled = False
        Me.sbRemove.Image = CType(resources.GetObject("sbRemove.Image"), System.Drawing.Image)
        Me.sbRemove.Location = New System.Drawing.Point(335, 3)
        Me.sbRemove.Name = "sbRemove"
        Me.sbRemove.Size = New System.Drawing.Size(85, 24)
        Me.sbRemove.TabIndex = 2
        Me.sbRemove.Text = "Remove"
        '
        'sbAdd
        '
        Me.sbAdd.Image = CType(resources.GetObject("sbAdd.Image"), System.Drawing.Image)
        Me.sbAdd.Location = New System.Drawing.Point(173, 3)
        Me.sbAdd.Name = "sbAdd"
        Me.sbAdd.Size = New System.Drawing.Size(156, 24)
        Me.sbAdd.TabIndex = 1
        Me.sbAdd.Text = "Add new format condition"
        '
        'panelControl2
        '
        Me.panelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.panelControl2.Controls.Add(Me.conditionsItem1)
        Me.panelControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelControl2.Location = New System.Drawing.Point(244, 37)
        Me.panelControl2.Name = "panelControl2"
        Me.panelControl2.Padding = New System.Windows.Forms.Padding(4)
        Me.panelControl2.Size = New System.Drawing.Size(347, 483)
        Me.panelControl2.TabIndex = 2
        '
        'conditionsItem1
        '
        Me.conditionsItem1.BackColor = System.Drawing.Color.Transparent
        Me.conditionsItem1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.conditionsItem1.Location = New System.Drawing.Point(4, 4)
        Me.conditionsItem1.Name = "conditionsItem1"
        Me.conditionsItem1.Padding = New System.Windows.Forms.Padding(4)
        Me.conditionsItem1.Size = New System.Drawing.Size(339, 475)
        Me.conditionsItem1.TabIndex = 0
        '
        'FormatItemList
        '
        Me.FormatItemList.Dock = System.Windows.Forms.DockStyle.Left
        Me.FormatItemList.ItemHeight = 16
        Me.FormatItemList.Location = New System.Drawing.Point(4, 37)
        Me.FormatItemList.Name = "FormatItemList"
        Me.FormatItemList.Size = New System.Drawing.Size(235, 483)
        Me.FormatItemList.TabIndex = 1
        Me.FormatItemList.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Information
        '
        'splitter1
        '
        Me.splitter1.Location = New System.Drawing.Point(239, 37)
        Me.splitter1.Name = "splitter1"
        Me.splitter1.Size = New System.Drawing.Size(5, 483)
        Me.splitter1.TabIndex = 2
        Me.splitter1.TabStop = False
        '
        'frmConditionsEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(595, 524)
        Me.Controls.Add(Me.panelControl2)
        Me.Controls.Add(Me.splitter1)
        Me.Controls.Add(Me.FormatItemList)
        Me.Controls.Add(Me.panelControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConditionsEditor"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Style Format Conditions Editor"
        CType(Me.panelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelControl1.ResumeLayout(False)
        CType(Me.ddlColumns.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.panelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelControl2.ResumeLayout(False)
        CType(Me.FormatItemList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private panelControl1 As DevExpress.XtraEditors.PanelControl
    Private panelControl2 As DevExpress.XtraEditors.PanelControl
    Private WithEvents sbAdd As DevExpress.XtraEditors.SimpleButton
    Private WithEvents sbRemove As DevExpress.XtraEditors.SimpleButton
    Private splitter1 As DevExpress.XtraEditors.SplitterControl
    Private WithEvents FormatItemList As DevExpress.XtraEditors.ListBoxControl
    Private WithEvents conditionsItem1 As ConditionsItem
    Friend WithEvents ddlColumns As DevExpress.XtraEditors.ComboBoxEdit
    Private WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Private WithEvents btnLoad As DevExpress.XtraEditors.SimpleButton
End Class
