<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmActivationWizard
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmActivationWizard))
        Me.WizardControl1 = New DevExpress.XtraWizard.WizardControl()
        Me.WelcomeWizardPage1 = New DevExpress.XtraWizard.WelcomeWizardPage()
        Me.wzrdActivationPage = New DevExpress.XtraWizard.WizardPage()
        Me.lblPurchasingInfo = New DevExpress.XtraEditors.LabelControl()
        Me.lblTrialPeriodInfo = New DevExpress.XtraEditors.LabelControl()
        Me.chkLicensed = New DevExpress.XtraEditors.CheckEdit()
        Me.chkFree = New DevExpress.XtraEditors.CheckEdit()
        Me.CompletionWizardPage1 = New DevExpress.XtraWizard.CompletionWizardPage()
        Me.wzrdEnterTrial = New DevExpress.XtraWizard.WizardPage()
        Me.lblEnterTrialKey = New DevExpress.XtraEditors.LabelControl()
        Me.TextEdit1 = New DevExpress.XtraEditors.TextEdit()
        Me.lblActivationInfo = New DevExpress.XtraEditors.LabelControl()
        Me.wzrdPageUsageType = New DevExpress.XtraWizard.WizardPage()
        Me.lblGovEduUse = New DevExpress.XtraEditors.LabelControl()
        Me.lblPersonalUse = New DevExpress.XtraEditors.LabelControl()
        Me.lblCommercialUse = New DevExpress.XtraEditors.LabelControl()
        Me.chkUsePerosnal = New DevExpress.XtraEditors.CheckEdit()
        Me.chkUseGovOrEdu = New DevExpress.XtraEditors.CheckEdit()
        Me.chkUseComercial = New DevExpress.XtraEditors.CheckEdit()
        Me.DxErrorProvider1 = New DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider(Me.components)
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardControl1.SuspendLayout()
        Me.wzrdActivationPage.SuspendLayout()
        CType(Me.chkLicensed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkFree.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wzrdEnterTrial.SuspendLayout()
        CType(Me.TextEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wzrdPageUsageType.SuspendLayout()
        CType(Me.chkUsePerosnal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUseGovOrEdu.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUseComercial.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DxErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WizardControl1
        '
        Me.WizardControl1.Controls.Add(Me.WelcomeWizardPage1)
        Me.WizardControl1.Controls.Add(Me.wzrdActivationPage)
        Me.WizardControl1.Controls.Add(Me.CompletionWizardPage1)
        Me.WizardControl1.Controls.Add(Me.wzrdEnterTrial)
        Me.WizardControl1.Controls.Add(Me.wzrdPageUsageType)
        Me.WizardControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {Me.WelcomeWizardPage1, Me.wzrdPageUsageType, Me.wzrdActivationPage, Me.wzrdEnterTrial, Me.CompletionWizardPage1})
        Me.WizardControl1.Size = New System.Drawing.Size(530, 359)
        Me.WizardControl1.Text = "Product Activation Wizard"
        '
        'WelcomeWizardPage1
        '
        Me.WelcomeWizardPage1.IntroductionText = "You are one step away from getting started with APPNAME. This wizard will guide yo" & _
    "u through a few simple steps to activate APPNAME."
        Me.WelcomeWizardPage1.Name = "WelcomeWizardPage1"
        Me.WelcomeWizardPage1.Size = New System.Drawing.Size(313, 203)
        Me.WelcomeWizardPage1.Text = "Welcome to the Activation Wizard"
        '
        'wzrdActivationPage
        '
        Me.wzrdActivationPage.Controls.Add(Me.lblPurchasingInfo)
        Me.wzrdActivationPage.Controls.Add(Me.lblTrialPeriodInfo)
        Me.wzrdActivationPage.Controls.Add(Me.chkLicensed)
        Me.wzrdActivationPage.Controls.Add(Me.chkFree)
        Me.wzrdActivationPage.DescriptionText = "Select the activation option you want to use."
        Me.wzrdActivationPage.Name = "wzrdActivationPage"
        Me.wzrdActivationPage.Size = New System.Drawing.Size(498, 214)
        Me.wzrdActivationPage.Text = "Choose an activation option"
        '
        'lblPurchasingInfo
        '
        Me.lblPurchasingInfo.AllowHtmlString = True
        Me.lblPurchasingInfo.Appearance.Options.UseTextOptions = True
        Me.lblPurchasingInfo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblPurchasingInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblPurchasingInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPurchasingInfo.Location = New System.Drawing.Point(8, 119)
        Me.lblPurchasingInfo.Name = "lblPurchasingInfo"
        Me.lblPurchasingInfo.Size = New System.Drawing.Size(478, 39)
        Me.lblPurchasingInfo.TabIndex = 3
        Me.lblPurchasingInfo.Text = resources.GetString("lblPurchasingInfo.Text")
        '
        'lblTrialPeriodInfo
        '
        Me.lblTrialPeriodInfo.Appearance.Options.UseTextOptions = True
        Me.lblTrialPeriodInfo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblTrialPeriodInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblTrialPeriodInfo.Location = New System.Drawing.Point(8, 28)
        Me.lblTrialPeriodInfo.Name = "lblTrialPeriodInfo"
        Me.lblTrialPeriodInfo.Size = New System.Drawing.Size(478, 13)
        Me.lblTrialPeriodInfo.TabIndex = 2
        Me.lblTrialPeriodInfo.Text = "Free to try. TRIALDAYS-day trial with full functionality and documentation."
        '
        'chkLicensed
        '
        Me.chkLicensed.Location = New System.Drawing.Point(8, 94)
        Me.chkLicensed.Name = "chkLicensed"
        Me.chkLicensed.Properties.AllowHtmlDraw = DevExpress.Utils.DefaultBoolean.[True]
        Me.chkLicensed.Properties.Appearance.Options.UseTextOptions = True
        Me.chkLicensed.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.chkLicensed.Properties.Caption = "<b>I have purchased a license and want to activate this product now</b>"
        Me.chkLicensed.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.chkLicensed.Properties.RadioGroupIndex = 1
        Me.chkLicensed.Size = New System.Drawing.Size(460, 19)
        Me.chkLicensed.TabIndex = 1
        Me.chkLicensed.TabStop = False
        '
        'chkFree
        '
        Me.chkFree.EditValue = True
        Me.chkFree.Location = New System.Drawing.Point(8, 3)
        Me.chkFree.Name = "chkFree"
        Me.chkFree.Properties.AllowHtmlDraw = DevExpress.Utils.DefaultBoolean.[True]
        Me.chkFree.Properties.Appearance.Options.UseTextOptions = True
        Me.chkFree.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.chkFree.Properties.Caption = "<b>I want to use the trial edition</b>"
        Me.chkFree.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.chkFree.Properties.RadioGroupIndex = 1
        Me.chkFree.Size = New System.Drawing.Size(478, 19)
        Me.chkFree.TabIndex = 0
        '
        'CompletionWizardPage1
        '
        Me.CompletionWizardPage1.AllowBack = False
        Me.CompletionWizardPage1.AllowCancel = False
        Me.CompletionWizardPage1.FinishText = resources.GetString("CompletionWizardPage1.FinishText")
        Me.CompletionWizardPage1.Name = "CompletionWizardPage1"
        Me.CompletionWizardPage1.ProceedText = "To close this wizard, click Finish to start using the application."
        Me.CompletionWizardPage1.Size = New System.Drawing.Size(313, 226)
        '
        'wzrdEnterTrial
        '
        Me.wzrdEnterTrial.Controls.Add(Me.lblEnterTrialKey)
        Me.wzrdEnterTrial.Controls.Add(Me.TextEdit1)
        Me.wzrdEnterTrial.Controls.Add(Me.lblActivationInfo)
        Me.wzrdEnterTrial.DescriptionText = "Request a trial key to evaluate the software. The trial period is limited to DAYS" & _
    "OFTRIAL days."
        Me.wzrdEnterTrial.Name = "wzrdEnterTrial"
        Me.wzrdEnterTrial.Size = New System.Drawing.Size(498, 214)
        Me.wzrdEnterTrial.Text = "Request a trial key"
        '
        'lblEnterTrialKey
        '
        Me.lblEnterTrialKey.Location = New System.Drawing.Point(17, 156)
        Me.lblEnterTrialKey.Name = "lblEnterTrialKey"
        Me.lblEnterTrialKey.Size = New System.Drawing.Size(45, 13)
        Me.lblEnterTrialKey.TabIndex = 10
        Me.lblEnterTrialKey.Text = "Trial key:"
        '
        'TextEdit1
        '
        Me.DxErrorProvider1.SetError(Me.TextEdit1, "TEST")
        Me.DxErrorProvider1.SetErrorType(Me.TextEdit1, DevExpress.XtraEditors.DXErrorProvider.ErrorType.[Default])
        Me.TextEdit1.Location = New System.Drawing.Point(97, 153)
        Me.TextEdit1.Name = "TextEdit1"
        Me.TextEdit1.Size = New System.Drawing.Size(215, 20)
        Me.TextEdit1.TabIndex = 1
        '
        'lblActivationInfo
        '
        Me.lblActivationInfo.AllowHtmlString = True
        Me.lblActivationInfo.Appearance.Options.UseTextOptions = True
        Me.lblActivationInfo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblActivationInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblActivationInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblActivationInfo.Location = New System.Drawing.Point(17, 13)
        Me.lblActivationInfo.Name = "lblActivationInfo"
        Me.lblActivationInfo.Size = New System.Drawing.Size(432, 104)
        Me.lblActivationInfo.TabIndex = 0
        Me.lblActivationInfo.Text = resources.GetString("lblActivationInfo.Text")
        '
        'wzrdPageUsageType
        '
        Me.wzrdPageUsageType.Controls.Add(Me.lblGovEduUse)
        Me.wzrdPageUsageType.Controls.Add(Me.lblPersonalUse)
        Me.wzrdPageUsageType.Controls.Add(Me.lblCommercialUse)
        Me.wzrdPageUsageType.Controls.Add(Me.chkUsePerosnal)
        Me.wzrdPageUsageType.Controls.Add(Me.chkUseGovOrEdu)
        Me.wzrdPageUsageType.Controls.Add(Me.chkUseComercial)
        Me.wzrdPageUsageType.DescriptionText = "Select how you will use this software:"
        Me.wzrdPageUsageType.Name = "wzrdPageUsageType"
        Me.wzrdPageUsageType.Size = New System.Drawing.Size(498, 214)
        Me.wzrdPageUsageType.Text = "I will use this software for:"
        '
        'lblGovEduUse
        '
        Me.lblGovEduUse.AllowHtmlString = True
        Me.lblGovEduUse.Appearance.Options.UseTextOptions = True
        Me.lblGovEduUse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblGovEduUse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblGovEduUse.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGovEduUse.Location = New System.Drawing.Point(16, 180)
        Me.lblGovEduUse.Name = "lblGovEduUse"
        Me.lblGovEduUse.Size = New System.Drawing.Size(460, 26)
        Me.lblGovEduUse.TabIndex = 7
        Me.lblGovEduUse.Text = "APPNAME will be used for educational purposes or within a local, state, federal, o" & _
    "r international government agency. The full version can be used for free."
        '
        'lblPersonalUse
        '
        Me.lblPersonalUse.Appearance.Options.UseTextOptions = True
        Me.lblPersonalUse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblPersonalUse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblPersonalUse.Location = New System.Drawing.Point(16, 110)
        Me.lblPersonalUse.Name = "lblPersonalUse"
        Me.lblPersonalUse.Size = New System.Drawing.Size(460, 39)
        Me.lblPersonalUse.TabIndex = 6
        Me.lblPersonalUse.Text = resources.GetString("lblPersonalUse.Text")
        '
        'lblCommercialUse
        '
        Me.lblCommercialUse.Appearance.Options.UseTextOptions = True
        Me.lblCommercialUse.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblCommercialUse.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblCommercialUse.Location = New System.Drawing.Point(16, 40)
        Me.lblCommercialUse.Name = "lblCommercialUse"
        Me.lblCommercialUse.Size = New System.Drawing.Size(460, 39)
        Me.lblCommercialUse.TabIndex = 6
        Me.lblCommercialUse.Text = resources.GetString("lblCommercialUse.Text")
        '
        'chkUsePerosnal
        '
        Me.chkUsePerosnal.Location = New System.Drawing.Point(16, 85)
        Me.chkUsePerosnal.Name = "chkUsePerosnal"
        Me.chkUsePerosnal.Properties.AllowHtmlDraw = DevExpress.Utils.DefaultBoolean.[True]
        Me.chkUsePerosnal.Properties.Appearance.Options.UseTextOptions = True
        Me.chkUsePerosnal.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.chkUsePerosnal.Properties.Caption = "<b>Personal, non-commercial use</b>"
        Me.chkUsePerosnal.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.chkUsePerosnal.Properties.RadioGroupIndex = 1
        Me.chkUsePerosnal.Size = New System.Drawing.Size(460, 19)
        Me.chkUsePerosnal.TabIndex = 4
        Me.chkUsePerosnal.TabStop = False
        '
        'chkUseGovOrEdu
        '
        Me.chkUseGovOrEdu.Location = New System.Drawing.Point(16, 155)
        Me.chkUseGovOrEdu.Name = "chkUseGovOrEdu"
        Me.chkUseGovOrEdu.Properties.AllowHtmlDraw = DevExpress.Utils.DefaultBoolean.[True]
        Me.chkUseGovOrEdu.Properties.Appearance.Options.UseTextOptions = True
        Me.chkUseGovOrEdu.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.chkUseGovOrEdu.Properties.Caption = "<b>Government or educational use</b>"
        Me.chkUseGovOrEdu.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.chkUseGovOrEdu.Properties.RadioGroupIndex = 1
        Me.chkUseGovOrEdu.Size = New System.Drawing.Size(460, 19)
        Me.chkUseGovOrEdu.TabIndex = 5
        Me.chkUseGovOrEdu.TabStop = False
        '
        'chkUseComercial
        '
        Me.chkUseComercial.EditValue = True
        Me.chkUseComercial.Location = New System.Drawing.Point(16, 15)
        Me.chkUseComercial.Name = "chkUseComercial"
        Me.chkUseComercial.Properties.AllowHtmlDraw = DevExpress.Utils.DefaultBoolean.[True]
        Me.chkUseComercial.Properties.Appearance.Options.UseTextOptions = True
        Me.chkUseComercial.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.chkUseComercial.Properties.Caption = "<b>Commercial or professional use, or any other for-profit purpose</b>"
        Me.chkUseComercial.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
        Me.chkUseComercial.Properties.RadioGroupIndex = 1
        Me.chkUseComercial.Size = New System.Drawing.Size(460, 19)
        Me.chkUseComercial.TabIndex = 4
        '
        'DxErrorProvider1
        '
        Me.DxErrorProvider1.ContainerControl = Me
        '
        'frmActivationWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(530, 359)
        Me.ControlBox = False
        Me.Controls.Add(Me.WizardControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmActivationWizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Application Activation Wizard"
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardControl1.ResumeLayout(False)
        Me.wzrdActivationPage.ResumeLayout(False)
        CType(Me.chkLicensed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkFree.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wzrdEnterTrial.ResumeLayout(False)
        Me.wzrdEnterTrial.PerformLayout()
        CType(Me.TextEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wzrdPageUsageType.ResumeLayout(False)
        CType(Me.chkUsePerosnal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUseGovOrEdu.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUseComercial.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DxErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl1 As DevExpress.XtraWizard.WizardControl
    Friend WithEvents WelcomeWizardPage1 As DevExpress.XtraWizard.WelcomeWizardPage
    Friend WithEvents wzrdActivationPage As DevExpress.XtraWizard.WizardPage
    Friend WithEvents CompletionWizardPage1 As DevExpress.XtraWizard.CompletionWizardPage
    Friend WithEvents wzrdEnterTrial As DevExpress.XtraWizard.WizardPage
    Friend WithEvents TextEdit1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblActivationInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DxErrorProvider1 As DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider
    Friend WithEvents lblEnterTrialKey As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblPurchasingInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblTrialPeriodInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkLicensed As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkFree As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents wzrdPageUsageType As DevExpress.XtraWizard.WizardPage
    Friend WithEvents lblGovEduUse As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCommercialUse As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkUseGovOrEdu As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkUseComercial As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents lblPersonalUse As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkUsePerosnal As DevExpress.XtraEditors.CheckEdit
End Class
