<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.chkExecuteInlineVBScriptSeparately = New DevExpress.XtraEditors.CheckEdit()
        Me.chkUseVbNetScript = New DevExpress.XtraEditors.CheckEdit()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkRunQueryOnOpen = New DevExpress.XtraEditors.CheckEdit()
        Me.UltraGroupBox1 = New DevExpress.XtraEditors.GroupControl()
        Me.UltraLabel4 = New System.Windows.Forms.Label()
        Me.btnSetCurrentAsDefaultQuerySet = New DevExpress.XtraEditors.SimpleButton()
        Me.btnChooseQuerySet = New DevExpress.XtraEditors.SimpleButton()
        Me.txtCurrentQuerySet = New DevExpress.XtraEditors.TextEdit()
        Me.txtDefaultQuerySet = New DevExpress.XtraEditors.TextEdit()
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.pnlSqlSettings = New DevExpress.XtraEditors.GroupControl()
        Me.UltraButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.UltraLabel1 = New System.Windows.Forms.Label()
        Me.txtConnectionString = New DevExpress.XtraEditors.TextEdit()
        Me.chkUseSQLServerStorageAsDefault = New DevExpress.XtraEditors.CheckEdit()
        Me.btnBuildSqlConnecionString = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.SimpleButton3 = New DevExpress.XtraEditors.SimpleButton()
        Me.ddlQueryWindowLayout = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.chkAutoBackupFiles = New DevExpress.XtraEditors.CheckEdit()
        Me.txtCustomComPluginClassId = New DevExpress.XtraEditors.TextEdit()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.nmbFontSize = New DevExpress.XtraEditors.SpinEdit()
        Me.btnMoreOptions = New DevExpress.XtraEditors.SimpleButton()
        Me.chkTabletMode = New DevExpress.XtraEditors.CheckEdit()
        Me.chkLoadSampleQuery = New DevExpress.XtraEditors.CheckEdit()
        Me.chkHideQueryEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDisableQueryEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.chkUseHolidaySkin = New DevExpress.XtraEditors.CheckEdit()
        Me.chkWriteOutputWindowToLogFile = New DevExpress.XtraEditors.CheckEdit()
        Me.chkFastStart = New DevExpress.XtraEditors.CheckEdit()
        Me.chkRunSelectedText = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDebugMode = New DevExpress.XtraEditors.CheckEdit()
        Me.tabSqlServer = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.chkExecuteInlineVBScriptSeparately.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUseVbNetScript.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkRunQueryOnOpen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraGroupBox1.SuspendLayout()
        CType(Me.txtCurrentQuerySet.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDefaultQuerySet.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlSqlSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSqlSettings.SuspendLayout()
        CType(Me.txtConnectionString.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUseSQLServerStorageAsDefault.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        CType(Me.ddlQueryWindowLayout.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkAutoBackupFiles.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustomComPluginClassId.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.nmbFontSize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTabletMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkLoadSampleQuery.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkHideQueryEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDisableQueryEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUseHolidaySkin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkWriteOutputWindowToLogFile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkFastStart.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkRunSelectedText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDebugMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSqlServer.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkExecuteInlineVBScriptSeparately
        '
        Me.chkExecuteInlineVBScriptSeparately.Location = New System.Drawing.Point(6, 50)
        Me.chkExecuteInlineVBScriptSeparately.Name = "chkExecuteInlineVBScriptSeparately"
        Me.chkExecuteInlineVBScriptSeparately.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkExecuteInlineVBScriptSeparately.Properties.Appearance.Options.UseBackColor = True
        Me.chkExecuteInlineVBScriptSeparately.Properties.Caption = "Execute inline VB .Net scripts separately"
        Me.chkExecuteInlineVBScriptSeparately.Size = New System.Drawing.Size(468, 20)
        Me.chkExecuteInlineVBScriptSeparately.TabIndex = 2
        '
        'chkUseVbNetScript
        '
        Me.chkUseVbNetScript.Location = New System.Drawing.Point(6, 29)
        Me.chkUseVbNetScript.Name = "chkUseVbNetScript"
        Me.chkUseVbNetScript.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkUseVbNetScript.Properties.Appearance.Options.UseBackColor = True
        Me.chkUseVbNetScript.Properties.Caption = "Enable Visual Basic .Net inline scripts"
        Me.chkUseVbNetScript.Size = New System.Drawing.Size(300, 20)
        Me.chkUseVbNetScript.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(4, 250)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(325, 34)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Custom Logparser COM Input Format Plugin CLSID " & vbCrLf & "(default is TEXTLINE input for test purpose)"
        Me.Label1.Visible = False
        '
        'chkRunQueryOnOpen
        '
        Me.chkRunQueryOnOpen.Location = New System.Drawing.Point(6, 7)
        Me.chkRunQueryOnOpen.Name = "chkRunQueryOnOpen"
        Me.chkRunQueryOnOpen.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkRunQueryOnOpen.Properties.Appearance.Options.UseBackColor = True
        Me.chkRunQueryOnOpen.Properties.Caption = "Run query on open"
        Me.chkRunQueryOnOpen.Size = New System.Drawing.Size(240, 20)
        Me.chkRunQueryOnOpen.TabIndex = 0
        '
        'UltraGroupBox1
        '
        Me.UltraGroupBox1.Controls.Add(Me.UltraLabel4)
        Me.UltraGroupBox1.Controls.Add(Me.btnSetCurrentAsDefaultQuerySet)
        Me.UltraGroupBox1.Controls.Add(Me.btnChooseQuerySet)
        Me.UltraGroupBox1.Controls.Add(Me.txtCurrentQuerySet)
        Me.UltraGroupBox1.Controls.Add(Me.txtDefaultQuerySet)
        Me.UltraGroupBox1.Location = New System.Drawing.Point(4, 16)
        Me.UltraGroupBox1.Name = "UltraGroupBox1"
        Me.UltraGroupBox1.Size = New System.Drawing.Size(469, 128)
        Me.UltraGroupBox1.TabIndex = 0
        Me.UltraGroupBox1.Text = "Default Query Set"
        '
        'UltraLabel4
        '
        Me.UltraLabel4.Location = New System.Drawing.Point(8, 62)
        Me.UltraLabel4.Name = "UltraLabel4"
        Me.UltraLabel4.Size = New System.Drawing.Size(322, 16)
        Me.UltraLabel4.TabIndex = 2
        Me.UltraLabel4.Text = "Current Query Set:"
        '
        'btnSetCurrentAsDefaultQuerySet
        '
        Me.btnSetCurrentAsDefaultQuerySet.ImageOptions.Image = CType(resources.GetObject("btnSetCurrentAsDefaultQuerySet.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSetCurrentAsDefaultQuerySet.Location = New System.Drawing.Point(337, 79)
        Me.btnSetCurrentAsDefaultQuerySet.Name = "btnSetCurrentAsDefaultQuerySet"
        Me.btnSetCurrentAsDefaultQuerySet.Size = New System.Drawing.Size(117, 28)
        Me.btnSetCurrentAsDefaultQuerySet.TabIndex = 3
        Me.btnSetCurrentAsDefaultQuerySet.Text = "Set as default"
        '
        'btnChooseQuerySet
        '
        Me.btnChooseQuerySet.ImageOptions.Image = CType(resources.GetObject("btnChooseQuerySet.ImageOptions.Image"), System.Drawing.Image)
        Me.btnChooseQuerySet.Location = New System.Drawing.Point(367, 27)
        Me.btnChooseQuerySet.Name = "btnChooseQuerySet"
        Me.btnChooseQuerySet.Size = New System.Drawing.Size(87, 29)
        Me.btnChooseQuerySet.TabIndex = 1
        Me.btnChooseQuerySet.Text = "Choose"
        '
        'txtCurrentQuerySet
        '
        Me.txtCurrentQuerySet.EditValue = "UltraTextEditor1"
        Me.txtCurrentQuerySet.Location = New System.Drawing.Point(7, 85)
        Me.txtCurrentQuerySet.Name = "txtCurrentQuerySet"
        Me.txtCurrentQuerySet.Properties.ReadOnly = True
        Me.txtCurrentQuerySet.Size = New System.Drawing.Size(323, 22)
        Me.txtCurrentQuerySet.TabIndex = 2
        '
        'txtDefaultQuerySet
        '
        Me.txtDefaultQuerySet.EditValue = "UltraTextEditor1"
        Me.txtDefaultQuerySet.Location = New System.Drawing.Point(8, 32)
        Me.txtDefaultQuerySet.Name = "txtDefaultQuerySet"
        Me.txtDefaultQuerySet.Properties.ReadOnly = True
        Me.txtDefaultQuerySet.Size = New System.Drawing.Size(352, 22)
        Me.txtDefaultQuerySet.TabIndex = 0
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImageOptions.Image = CType(resources.GetObject("btnCancel.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCancel.Location = New System.Drawing.Point(419, 431)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(98, 39)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'btnOk
        '
        Me.btnOk.ImageOptions.Image = CType(resources.GetObject("btnOk.ImageOptions.Image"), System.Drawing.Image)
        Me.btnOk.Location = New System.Drawing.Point(313, 431)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(99, 39)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        '
        'LabelControl1
        '
        Me.LabelControl1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl1.Location = New System.Drawing.Point(4, 3)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(480, 128)
        Me.LabelControl1.TabIndex = 3
        Me.LabelControl1.Text = resources.GetString("LabelControl1.Text")
        '
        'pnlSqlSettings
        '
        Me.pnlSqlSettings.Controls.Add(Me.UltraButton1)
        Me.pnlSqlSettings.Controls.Add(Me.UltraLabel1)
        Me.pnlSqlSettings.Controls.Add(Me.txtConnectionString)
        Me.pnlSqlSettings.Controls.Add(Me.chkUseSQLServerStorageAsDefault)
        Me.pnlSqlSettings.Controls.Add(Me.btnBuildSqlConnecionString)
        Me.pnlSqlSettings.Location = New System.Drawing.Point(4, 150)
        Me.pnlSqlSettings.Name = "pnlSqlSettings"
        Me.pnlSqlSettings.Size = New System.Drawing.Size(480, 225)
        Me.pnlSqlSettings.TabIndex = 21
        Me.pnlSqlSettings.Text = "SQL Server connection settings"
        '
        'UltraButton1
        '
        Me.UltraButton1.ImageOptions.Image = CType(resources.GetObject("UltraButton1.ImageOptions.Image"), System.Drawing.Image)
        Me.UltraButton1.Location = New System.Drawing.Point(8, 86)
        Me.UltraButton1.Name = "UltraButton1"
        Me.UltraButton1.Size = New System.Drawing.Size(345, 50)
        Me.UltraButton1.TabIndex = 3
        Me.UltraButton1.Text = "Copy database creation script to the clipboard "
        '
        'UltraLabel1
        '
        Me.UltraLabel1.Location = New System.Drawing.Point(8, 30)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(251, 16)
        Me.UltraLabel1.TabIndex = 2
        Me.UltraLabel1.Text = "Connection string"
        '
        'txtConnectionString
        '
        Me.txtConnectionString.Location = New System.Drawing.Point(8, 53)
        Me.txtConnectionString.Name = "txtConnectionString"
        Me.txtConnectionString.Size = New System.Drawing.Size(383, 22)
        Me.txtConnectionString.TabIndex = 0
        '
        'chkUseSQLServerStorageAsDefault
        '
        Me.chkUseSQLServerStorageAsDefault.Location = New System.Drawing.Point(10, 150)
        Me.chkUseSQLServerStorageAsDefault.Name = "chkUseSQLServerStorageAsDefault"
        Me.chkUseSQLServerStorageAsDefault.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkUseSQLServerStorageAsDefault.Properties.Appearance.Options.UseBackColor = True
        Me.chkUseSQLServerStorageAsDefault.Properties.Caption = "Use SQL Server storage as default"
        Me.chkUseSQLServerStorageAsDefault.Size = New System.Drawing.Size(259, 20)
        Me.chkUseSQLServerStorageAsDefault.TabIndex = 1
        '
        'btnBuildSqlConnecionString
        '
        Me.btnBuildSqlConnecionString.ImageOptions.Image = CType(resources.GetObject("btnBuildSqlConnecionString.ImageOptions.Image"), System.Drawing.Image)
        Me.btnBuildSqlConnecionString.Location = New System.Drawing.Point(398, 49)
        Me.btnBuildSqlConnecionString.Name = "btnBuildSqlConnecionString"
        Me.btnBuildSqlConnecionString.Size = New System.Drawing.Size(76, 26)
        Me.btnBuildSqlConnecionString.TabIndex = 1
        Me.btnBuildSqlConnecionString.Text = "Build"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Location = New System.Drawing.Point(14, 14)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(503, 410)
        Me.XtraTabControl1.TabIndex = 0
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2, Me.tabSqlServer})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.LabelControl2)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton3)
        Me.XtraTabPage1.Controls.Add(Me.ddlQueryWindowLayout)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton1)
        Me.XtraTabPage1.Controls.Add(Me.UltraGroupBox1)
        Me.XtraTabPage1.Controls.Add(Me.Label1)
        Me.XtraTabPage1.Controls.Add(Me.chkAutoBackupFiles)
        Me.XtraTabPage1.Controls.Add(Me.txtCustomComPluginClassId)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(496, 376)
        Me.XtraTabPage1.Text = "Defaults"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(7, 339)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(166, 16)
        Me.LabelControl2.TabIndex = 22
        Me.LabelControl2.Text = "Default Query Window layout"
        '
        'SimpleButton3
        '
        Me.SimpleButton3.ImageOptions.Image = CType(resources.GetObject("SimpleButton3.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton3.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.SimpleButton3.Location = New System.Drawing.Point(215, 187)
        Me.SimpleButton3.Name = "SimpleButton3"
        Me.SimpleButton3.Size = New System.Drawing.Size(201, 27)
        Me.SimpleButton3.TabIndex = 3
        Me.SimpleButton3.Text = "Backup Important Files Now"
        '
        'ddlQueryWindowLayout
        '
        Me.ddlQueryWindowLayout.Location = New System.Drawing.Point(197, 336)
        Me.ddlQueryWindowLayout.Name = "ddlQueryWindowLayout"
        Me.ddlQueryWindowLayout.Properties.AutoComplete = False
        Me.ddlQueryWindowLayout.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddlQueryWindowLayout.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ddlQueryWindowLayout.Size = New System.Drawing.Size(235, 22)
        Me.ddlQueryWindowLayout.TabIndex = 5
        '
        'SimpleButton1
        '
        Me.SimpleButton1.ImageOptions.Image = CType(resources.GetObject("SimpleButton1.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton1.Location = New System.Drawing.Point(5, 163)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(173, 51)
        Me.SimpleButton1.TabIndex = 1
        Me.SimpleButton1.Text = "Other Options..."
        '
        'chkAutoBackupFiles
        '
        Me.chkAutoBackupFiles.Location = New System.Drawing.Point(215, 160)
        Me.chkAutoBackupFiles.Name = "chkAutoBackupFiles"
        Me.chkAutoBackupFiles.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkAutoBackupFiles.Properties.Appearance.Options.UseBackColor = True
        Me.chkAutoBackupFiles.Properties.Caption = "Backup important files every 10 days"
        Me.chkAutoBackupFiles.Size = New System.Drawing.Size(258, 20)
        Me.chkAutoBackupFiles.TabIndex = 2
        '
        'txtCustomComPluginClassId
        '
        Me.txtCustomComPluginClassId.Location = New System.Drawing.Point(7, 294)
        Me.txtCustomComPluginClassId.Name = "txtCustomComPluginClassId"
        Me.txtCustomComPluginClassId.Size = New System.Drawing.Size(389, 22)
        Me.txtCustomComPluginClassId.TabIndex = 4
        Me.txtCustomComPluginClassId.Visible = False
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.LabelControl3)
        Me.XtraTabPage2.Controls.Add(Me.nmbFontSize)
        Me.XtraTabPage2.Controls.Add(Me.btnMoreOptions)
        Me.XtraTabPage2.Controls.Add(Me.chkTabletMode)
        Me.XtraTabPage2.Controls.Add(Me.chkLoadSampleQuery)
        Me.XtraTabPage2.Controls.Add(Me.chkHideQueryEditor)
        Me.XtraTabPage2.Controls.Add(Me.chkDisableQueryEditor)
        Me.XtraTabPage2.Controls.Add(Me.chkUseHolidaySkin)
        Me.XtraTabPage2.Controls.Add(Me.chkWriteOutputWindowToLogFile)
        Me.XtraTabPage2.Controls.Add(Me.chkFastStart)
        Me.XtraTabPage2.Controls.Add(Me.chkRunSelectedText)
        Me.XtraTabPage2.Controls.Add(Me.chkDebugMode)
        Me.XtraTabPage2.Controls.Add(Me.chkExecuteInlineVBScriptSeparately)
        Me.XtraTabPage2.Controls.Add(Me.chkUseVbNetScript)
        Me.XtraTabPage2.Controls.Add(Me.chkRunQueryOnOpen)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(496, 376)
        Me.XtraTabPage2.Text = "Preferences"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(6, 272)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(225, 16)
        Me.LabelControl3.TabIndex = 16
        Me.LabelControl3.Text = "Change the size of text and other items"
        '
        'nmbFontSize
        '
        Me.nmbFontSize.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nmbFontSize.Location = New System.Drawing.Point(237, 269)
        Me.nmbFontSize.Name = "nmbFontSize"
        Me.nmbFontSize.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.nmbFontSize.Properties.Mask.EditMask = "P0"
        Me.nmbFontSize.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.nmbFontSize.Size = New System.Drawing.Size(86, 22)
        Me.nmbFontSize.TabIndex = 12
        '
        'btnMoreOptions
        '
        Me.btnMoreOptions.ImageOptions.Image = CType(resources.GetObject("btnMoreOptions.ImageOptions.Image"), System.Drawing.Image)
        Me.btnMoreOptions.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btnMoreOptions.Location = New System.Drawing.Point(3, 327)
        Me.btnMoreOptions.Name = "btnMoreOptions"
        Me.btnMoreOptions.Size = New System.Drawing.Size(168, 37)
        Me.btnMoreOptions.TabIndex = 14
        Me.btnMoreOptions.Text = "More Preferences..."
        '
        'chkTabletMode
        '
        Me.chkTabletMode.Location = New System.Drawing.Point(6, 137)
        Me.chkTabletMode.Name = "chkTabletMode"
        Me.chkTabletMode.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkTabletMode.Properties.Appearance.Options.UseBackColor = True
        Me.chkTabletMode.Properties.Caption = "Tablet User Interface"
        Me.chkTabletMode.Size = New System.Drawing.Size(468, 20)
        Me.chkTabletMode.TabIndex = 6
        '
        'chkLoadSampleQuery
        '
        Me.chkLoadSampleQuery.Location = New System.Drawing.Point(6, 115)
        Me.chkLoadSampleQuery.Name = "chkLoadSampleQuery"
        Me.chkLoadSampleQuery.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkLoadSampleQuery.Properties.Appearance.Options.UseBackColor = True
        Me.chkLoadSampleQuery.Properties.Caption = "I am not power user. I need additional help and samples on queries."
        Me.chkLoadSampleQuery.Size = New System.Drawing.Size(468, 20)
        Me.chkLoadSampleQuery.TabIndex = 5
        '
        'chkHideQueryEditor
        '
        Me.chkHideQueryEditor.Location = New System.Drawing.Point(6, 72)
        Me.chkHideQueryEditor.Name = "chkHideQueryEditor"
        Me.chkHideQueryEditor.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkHideQueryEditor.Properties.Appearance.Options.UseBackColor = True
        Me.chkHideQueryEditor.Properties.Caption = "Hide Query Editor"
        Me.chkHideQueryEditor.Size = New System.Drawing.Size(300, 20)
        Me.chkHideQueryEditor.TabIndex = 3
        '
        'chkDisableQueryEditor
        '
        Me.chkDisableQueryEditor.Location = New System.Drawing.Point(6, 94)
        Me.chkDisableQueryEditor.Name = "chkDisableQueryEditor"
        Me.chkDisableQueryEditor.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkDisableQueryEditor.Properties.Appearance.Options.UseBackColor = True
        Me.chkDisableQueryEditor.Properties.Caption = "Disable Query Editor"
        Me.chkDisableQueryEditor.Size = New System.Drawing.Size(300, 20)
        Me.chkDisableQueryEditor.TabIndex = 4
        '
        'chkUseHolidaySkin
        '
        Me.chkUseHolidaySkin.Location = New System.Drawing.Point(6, 246)
        Me.chkUseHolidaySkin.Name = "chkUseHolidaySkin"
        Me.chkUseHolidaySkin.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkUseHolidaySkin.Properties.Appearance.Options.UseBackColor = True
        Me.chkUseHolidaySkin.Properties.Caption = "Use holidays UI skins"
        Me.chkUseHolidaySkin.Size = New System.Drawing.Size(216, 20)
        Me.chkUseHolidaySkin.TabIndex = 11
        '
        'chkWriteOutputWindowToLogFile
        '
        Me.chkWriteOutputWindowToLogFile.Location = New System.Drawing.Point(6, 224)
        Me.chkWriteOutputWindowToLogFile.Name = "chkWriteOutputWindowToLogFile"
        Me.chkWriteOutputWindowToLogFile.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkWriteOutputWindowToLogFile.Properties.Appearance.Options.UseBackColor = True
        Me.chkWriteOutputWindowToLogFile.Properties.Caption = "Write LPL output window text on application exit in the application data folder"
        Me.chkWriteOutputWindowToLogFile.Size = New System.Drawing.Size(468, 20)
        Me.chkWriteOutputWindowToLogFile.TabIndex = 10
        '
        'chkFastStart
        '
        Me.chkFastStart.Location = New System.Drawing.Point(6, 202)
        Me.chkFastStart.Name = "chkFastStart"
        Me.chkFastStart.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkFastStart.Properties.Appearance.Options.UseBackColor = True
        Me.chkFastStart.Properties.Caption = "Fast start (don't load queries, default forms, etc...)"
        Me.chkFastStart.Size = New System.Drawing.Size(468, 20)
        Me.chkFastStart.TabIndex = 9
        '
        'chkRunSelectedText
        '
        Me.chkRunSelectedText.Location = New System.Drawing.Point(6, 181)
        Me.chkRunSelectedText.Name = "chkRunSelectedText"
        Me.chkRunSelectedText.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkRunSelectedText.Properties.Appearance.Options.UseBackColor = True
        Me.chkRunSelectedText.Properties.Caption = "If there is a selected text in the editor, run selection only"
        Me.chkRunSelectedText.Size = New System.Drawing.Size(468, 20)
        Me.chkRunSelectedText.TabIndex = 8
        '
        'chkDebugMode
        '
        Me.chkDebugMode.Location = New System.Drawing.Point(6, 159)
        Me.chkDebugMode.Name = "chkDebugMode"
        Me.chkDebugMode.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.chkDebugMode.Properties.Appearance.Options.UseBackColor = True
        Me.chkDebugMode.Properties.Caption = "Debug Mode (extended error messages in Output Window)"
        Me.chkDebugMode.Size = New System.Drawing.Size(468, 20)
        Me.chkDebugMode.TabIndex = 7
        '
        'tabSqlServer
        '
        Me.tabSqlServer.Controls.Add(Me.pnlSqlSettings)
        Me.tabSqlServer.Controls.Add(Me.LabelControl1)
        Me.tabSqlServer.Name = "tabSqlServer"
        Me.tabSqlServer.Size = New System.Drawing.Size(496, 376)
        Me.tabSqlServer.Text = "SQL Server Query Set"
        '
        'SimpleButton2
        '
        Me.SimpleButton2.ImageOptions.Image = CType(resources.GetObject("SimpleButton2.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton2.Location = New System.Drawing.Point(14, 431)
        Me.SimpleButton2.Name = "SimpleButton2"
        Me.SimpleButton2.Size = New System.Drawing.Size(207, 39)
        Me.SimpleButton2.TabIndex = 10
        Me.SimpleButton2.Text = "Startup Password..."
        '
        'frmOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.ClientSize = New System.Drawing.Size(529, 487)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.SimpleButton2)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        CType(Me.chkExecuteInlineVBScriptSeparately.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUseVbNetScript.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkRunQueryOnOpen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraGroupBox1.ResumeLayout(False)
        CType(Me.txtCurrentQuerySet.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDefaultQuerySet.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlSqlSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSqlSettings.ResumeLayout(False)
        CType(Me.txtConnectionString.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUseSQLServerStorageAsDefault.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage1.PerformLayout()
        CType(Me.ddlQueryWindowLayout.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkAutoBackupFiles.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustomComPluginClassId.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage2.ResumeLayout(False)
        Me.XtraTabPage2.PerformLayout()
        CType(Me.nmbFontSize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTabletMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkLoadSampleQuery.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkHideQueryEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDisableQueryEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUseHolidaySkin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkWriteOutputWindowToLogFile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkFastStart.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkRunSelectedText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDebugMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSqlServer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents UltraGroupBox1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UltraLabel4 As System.Windows.Forms.Label
    Friend WithEvents btnSetCurrentAsDefaultQuerySet As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnChooseQuerySet As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtCurrentQuerySet As DevExpress.XtraEditors.TextEdit
    Friend WithEvents chkUseVbNetScript As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkExecuteInlineVBScriptSeparately As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkRunQueryOnOpen As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tabSqlServer As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pnlSqlSettings As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UltraButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents UltraLabel1 As System.Windows.Forms.Label
    Friend WithEvents txtConnectionString As DevExpress.XtraEditors.TextEdit
    Friend WithEvents chkUseSQLServerStorageAsDefault As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents btnBuildSqlConnecionString As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtCustomComPluginClassId As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents chkDisableQueryEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents chkHideQueryEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkDebugMode As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkLoadSampleQuery As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkTabletMode As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkRunSelectedText As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkFastStart As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ddlQueryWindowLayout As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents chkAutoBackupFiles As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SimpleButton3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents chkWriteOutputWindowToLogFile As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents btnMoreOptions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents chkUseHolidaySkin As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents nmbFontSize As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtDefaultQuerySet As DevExpress.XtraEditors.TextEdit
End Class
