<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRunQueryParameters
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRunQueryParameters))
        Me.flagsCommandFlags = New AlreLor.LogParserLizard.ucFlags()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnCopyCommandLine = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSelectFolder = New DevExpress.XtraEditors.SimpleButton()
        Me.txtFolder = New DevExpress.XtraEditors.TextEdit()
        Me.txtRunCommandAfterEachFile = New DevExpress.XtraEditors.TextEdit()
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController(Me.components)
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.txtOutputFileName = New DevExpress.XtraEditors.TextEdit()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.chkDoubleClickCommand = New DevExpress.XtraEditors.ToggleSwitch()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.chkStopOnError = New DevExpress.XtraEditors.ToggleSwitch()
        Me.chkAutoRun = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.nmbAutoRunStopAfter = New DevExpress.XtraEditors.SpinEdit()
        Me.nmbAutoRunInterval = New DevExpress.XtraEditors.SpinEdit()
        Me.txtGridDoubleClickCommand = New DevExpress.XtraEditors.TextEdit()
        Me.btnScheduleTask = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSaveParameters = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.txtFolder.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRunCommandAfterEachFile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        CType(Me.txtOutputFileName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.chkDoubleClickCommand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.chkStopOnError.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkAutoRun.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nmbAutoRunStopAfter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nmbAutoRunInterval.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGridDoubleClickCommand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'flagsCommandFlags
        '
        Me.flagsCommandFlags.Localize = False
        Me.flagsCommandFlags.Location = New System.Drawing.Point(14, 18)
        Me.flagsCommandFlags.Name = "flagsCommandFlags"
        Me.flagsCommandFlags.Size = New System.Drawing.Size(384, 256)
        Me.flagsCommandFlags.TabIndex = 0
        Me.flagsCommandFlags.Value = CType(0, Long)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 283)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Output folder"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(138, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Output and execution flags"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 342)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(365, 26)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Run this command after each file is created (use {0} for output file path; " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "{1} for output fold" &
    "er and {2} for query name)"
        '
        'btnCopyCommandLine
        '
        Me.btnCopyCommandLine.ImageOptions.Image = CType(resources.GetObject("btnCopyCommandLine.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCopyCommandLine.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnCopyCommandLine.Location = New System.Drawing.Point(16, 449)
        Me.btnCopyCommandLine.Name = "btnCopyCommandLine"
        Me.btnCopyCommandLine.Size = New System.Drawing.Size(37, 34)
        Me.btnCopyCommandLine.TabIndex = 21
        Me.btnCopyCommandLine.ToolTip = "Copy the command line with selected options to the Windows Clipboard."
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(340, 449)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(82, 34)
        Me.btnCancel.TabIndex = 20
        Me.btnCancel.Text = "Cancel"
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(160, 449)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(118, 34)
        Me.btnOk.TabIndex = 19
        Me.btnOk.Text = "Save and Run"
        '
        'btnSelectFolder
        '
        Me.btnSelectFolder.ImageOptions.Image = CType(resources.GetObject("btnSelectFolder.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSelectFolder.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnSelectFolder.Location = New System.Drawing.Point(362, 280)
        Me.btnSelectFolder.Name = "btnSelectFolder"
        Me.btnSelectFolder.Size = New System.Drawing.Size(33, 20)
        Me.btnSelectFolder.TabIndex = 2
        '
        'txtFolder
        '
        Me.txtFolder.Location = New System.Drawing.Point(84, 280)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.Size = New System.Drawing.Size(272, 20)
        Me.txtFolder.TabIndex = 1
        Me.txtFolder.ToolTip = "The default output folder is used when this field is blank. You can change the de" &
    "fault output folder in the application settings dialog box."
        '
        'txtRunCommandAfterEachFile
        '
        Me.txtRunCommandAfterEachFile.Location = New System.Drawing.Point(14, 371)
        Me.txtRunCommandAfterEachFile.Name = "txtRunCommandAfterEachFile"
        Me.txtRunCommandAfterEachFile.Size = New System.Drawing.Size(342, 20)
        Me.txtRunCommandAfterEachFile.TabIndex = 4
        Me.txtRunCommandAfterEachFile.ToolTip = "Run this command after each file is created (use {0} for output file path; {1} fo" &
    "r output folder; {2} for query name)."
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 12)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(410, 431)
        Me.XtraTabControl1.TabIndex = 25
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.txtOutputFileName)
        Me.XtraTabPage1.Controls.Add(Me.Label5)
        Me.XtraTabPage1.Controls.Add(Me.flagsCommandFlags)
        Me.XtraTabPage1.Controls.Add(Me.txtRunCommandAfterEachFile)
        Me.XtraTabPage1.Controls.Add(Me.Label2)
        Me.XtraTabPage1.Controls.Add(Me.txtFolder)
        Me.XtraTabPage1.Controls.Add(Me.Label1)
        Me.XtraTabPage1.Controls.Add(Me.btnSelectFolder)
        Me.XtraTabPage1.Controls.Add(Me.Label3)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(404, 403)
        Me.XtraTabPage1.Text = "Output"
        '
        'txtOutputFileName
        '
        Me.txtOutputFileName.Location = New System.Drawing.Point(104, 310)
        Me.txtOutputFileName.Name = "txtOutputFileName"
        Me.txtOutputFileName.Size = New System.Drawing.Size(252, 20)
        Me.txtOutputFileName.TabIndex = 3
        Me.txtOutputFileName.ToolTip = "If blank, the query name will be used as the output file name(s)." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 313)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Output file name"
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.chkDoubleClickCommand)
        Me.XtraTabPage2.Controls.Add(Me.Label4)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl7)
        Me.XtraTabPage2.Controls.Add(Me.GroupControl1)
        Me.XtraTabPage2.Controls.Add(Me.txtGridDoubleClickCommand)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(404, 403)
        Me.XtraTabPage2.Text = "Other"
        '
        'chkDoubleClickCommand
        '
        Me.chkDoubleClickCommand.Location = New System.Drawing.Point(296, 178)
        Me.chkDoubleClickCommand.Name = "chkDoubleClickCommand"
        Me.chkDoubleClickCommand.Properties.OffText = "Off"
        Me.chkDoubleClickCommand.Properties.OnText = "On"
        Me.chkDoubleClickCommand.Size = New System.Drawing.Size(95, 24)
        Me.chkDoubleClickCommand.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(5, 236)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(386, 110)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = resources.GetString("Label4.Text")
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(8, 184)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(254, 13)
        Me.LabelControl7.TabIndex = 0
        Me.LabelControl7.Text = "Command on mouse double-click in data grid cell/row:"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Controls.Add(Me.chkStopOnError)
        Me.GroupControl1.Controls.Add(Me.chkAutoRun)
        Me.GroupControl1.Controls.Add(Me.LabelControl6)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.nmbAutoRunStopAfter)
        Me.GroupControl1.Controls.Add(Me.nmbAutoRunInterval)
        Me.GroupControl1.Location = New System.Drawing.Point(8, 13)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(383, 150)
        Me.GroupControl1.TabIndex = 5
        Me.GroupControl1.Text = "Auto Run"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(5, 31)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(175, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "Automatically run the query at the selected interval"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(5, 60)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(103, 13)
        Me.LabelControl4.TabIndex = 1
        Me.LabelControl4.Text = "Interval (in seconds):"
        '
        'chkStopOnError
        '
        Me.chkStopOnError.Location = New System.Drawing.Point(203, 111)
        Me.chkStopOnError.Name = "chkStopOnError"
        Me.chkStopOnError.Properties.OffText = "Off"
        Me.chkStopOnError.Properties.OnText = "On"
        Me.chkStopOnError.Size = New System.Drawing.Size(95, 24)
        Me.chkStopOnError.TabIndex = 3
        '
        'chkAutoRun
        '
        Me.chkAutoRun.Location = New System.Drawing.Point(203, 25)
        Me.chkAutoRun.Name = "chkAutoRun"
        Me.chkAutoRun.Properties.OffText = "Off"
        Me.chkAutoRun.Properties.OnText = "On"
        Me.chkAutoRun.Size = New System.Drawing.Size(95, 24)
        Me.chkAutoRun.TabIndex = 0
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(5, 117)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl6.TabIndex = 4
        Me.LabelControl6.Text = "Stop on error"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(5, 88)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(126, 13)
        Me.LabelControl5.TabIndex = 3
        Me.LabelControl5.Text = "Stop after (-1 for infinite):"
        '
        'nmbAutoRunStopAfter
        '
        Me.nmbAutoRunStopAfter.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nmbAutoRunStopAfter.Location = New System.Drawing.Point(169, 85)
        Me.nmbAutoRunStopAfter.Name = "nmbAutoRunStopAfter"
        Me.nmbAutoRunStopAfter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.nmbAutoRunStopAfter.Size = New System.Drawing.Size(100, 20)
        Me.nmbAutoRunStopAfter.TabIndex = 2
        '
        'nmbAutoRunInterval
        '
        Me.nmbAutoRunInterval.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nmbAutoRunInterval.Location = New System.Drawing.Point(169, 57)
        Me.nmbAutoRunInterval.Name = "nmbAutoRunInterval"
        Me.nmbAutoRunInterval.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.nmbAutoRunInterval.Size = New System.Drawing.Size(100, 20)
        Me.nmbAutoRunInterval.TabIndex = 1
        '
        'txtGridDoubleClickCommand
        '
        Me.txtGridDoubleClickCommand.EditValue = "http://www.google.com/search?q={CellText}"
        Me.txtGridDoubleClickCommand.Location = New System.Drawing.Point(8, 203)
        Me.txtGridDoubleClickCommand.Name = "txtGridDoubleClickCommand"
        Me.txtGridDoubleClickCommand.Size = New System.Drawing.Size(383, 20)
        Me.txtGridDoubleClickCommand.TabIndex = 2
        '
        'btnScheduleTask
        '
        Me.btnScheduleTask.ImageOptions.Image = CType(resources.GetObject("btnScheduleTask.ImageOptions.Image"), System.Drawing.Image)
        Me.btnScheduleTask.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnScheduleTask.Location = New System.Drawing.Point(59, 449)
        Me.btnScheduleTask.Name = "btnScheduleTask"
        Me.btnScheduleTask.Size = New System.Drawing.Size(37, 34)
        Me.btnScheduleTask.TabIndex = 21
        Me.btnScheduleTask.ToolTip = "Create a Windows Task Scheduler task to run the command line with selected option" &
    "s. Note: you must manually edit the task settings in Windows Task Scheduler."
        '
        'btnSaveParameters
        '
        Me.btnSaveParameters.ImageOptions.Image = CType(resources.GetObject("btnSaveParameters.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSaveParameters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnSaveParameters.Location = New System.Drawing.Point(284, 449)
        Me.btnSaveParameters.Name = "btnSaveParameters"
        Me.btnSaveParameters.Size = New System.Drawing.Size(37, 34)
        Me.btnSaveParameters.TabIndex = 26
        Me.btnSaveParameters.ToolTip = "Save parameters for future use without running the query."
        '
        'frmRunQueryParameters
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(430, 489)
        Me.Controls.Add(Me.btnSaveParameters)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.btnScheduleTask)
        Me.Controls.Add(Me.btnCopyCommandLine)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRunQueryParameters"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Run Properties"
        CType(Me.txtFolder.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRunCommandAfterEachFile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage1.PerformLayout()
        CType(Me.txtOutputFileName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage2.ResumeLayout(False)
        Me.XtraTabPage2.PerformLayout()
        CType(Me.chkDoubleClickCommand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.chkStopOnError.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkAutoRun.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nmbAutoRunStopAfter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nmbAutoRunInterval.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGridDoubleClickCommand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents flagsCommandFlags As AlreLor.LogParserLizard.ucFlags
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCopyCommandLine As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSelectFolder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtFolder As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtRunCommandAfterEachFile As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ToolTipController1 As DevExpress.Utils.ToolTipController
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents SpinEdit1 As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents CalcEdit1 As DevExpress.XtraEditors.CalcEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToggleSwitch1 As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents nmbAutoRunStopAfter As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents nmbAutoRunInterval As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkAutoRun As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkStopOnError As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents txtGridDoubleClickCommand As DevExpress.XtraEditors.TextEdit
    Friend WithEvents chkDoubleClickCommand As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents btnScheduleTask As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtOutputFileName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Label5 As Label
    Friend WithEvents btnSaveParameters As DevExpress.XtraEditors.SimpleButton
End Class
