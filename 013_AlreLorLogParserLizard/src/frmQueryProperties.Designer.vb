<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQueryProperties
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQueryProperties))
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.btnHelp = New DevExpress.XtraEditors.SimpleButton()
        Me.propgInputTypeProperties = New DevExpress.XtraVerticalGrid.PropertyGridControl()
        Me.PropertyDescriptionControl1 = New DevExpress.XtraVerticalGrid.PropertyDescriptionControl()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.galInputTypes = New DevExpress.XtraBars.Ribbon.GalleryDropDown(Me.components)
        Me.btnInputType = New DevExpress.XtraEditors.DropDownButton()
        Me.RibbonPage2 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.propgOutputTypeProperties = New DevExpress.XtraVerticalGrid.PropertyGridControl()
        Me.PropertyDescriptionControl2 = New DevExpress.XtraVerticalGrid.PropertyDescriptionControl()
        Me.btnOutputType = New DevExpress.XtraEditors.DropDownButton()
        Me.galOutputTypes = New DevExpress.XtraBars.Ribbon.GalleryDropDown(Me.components)
        Me.SimpleButton3 = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.propgInputTypeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.galInputTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.propgOutputTypeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.galOutputTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Caption = "Check"
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImageOptions.Image = CType(resources.GetObject("btnCancel.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCancel.Location = New System.Drawing.Point(390, 616)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(98, 42)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.ImageOptions.Image = CType(resources.GetObject("btnOk.ImageOptions.Image"), System.Drawing.Image)
        Me.btnOk.Location = New System.Drawing.Point(284, 616)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(97, 42)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.ImageOptions.Image = CType(resources.GetObject("btnHelp.ImageOptions.Image"), System.Drawing.Image)
        Me.btnHelp.Location = New System.Drawing.Point(14, 616)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(99, 42)
        Me.btnHelp.TabIndex = 2
        Me.btnHelp.Text = "Help"
        '
        'propgInputTypeProperties
        '
        Me.propgInputTypeProperties.Cursor = System.Windows.Forms.Cursors.Default
        Me.propgInputTypeProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propgInputTypeProperties.Location = New System.Drawing.Point(0, 29)
        Me.propgInputTypeProperties.Name = "propgInputTypeProperties"
        Me.propgInputTypeProperties.ShowButtonMode = DevExpress.XtraVerticalGrid.ShowButtonModeEnum.ShowAlways
        Me.propgInputTypeProperties.Size = New System.Drawing.Size(473, 429)
        Me.propgInputTypeProperties.TabIndex = 0
        '
        'PropertyDescriptionControl1
        '
        Me.PropertyDescriptionControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PropertyDescriptionControl1.Location = New System.Drawing.Point(0, 458)
        Me.PropertyDescriptionControl1.Name = "PropertyDescriptionControl1"
        Me.PropertyDescriptionControl1.PropertyGrid = Me.propgInputTypeProperties
        Me.PropertyDescriptionControl1.Size = New System.Drawing.Size(473, 106)
        Me.PropertyDescriptionControl1.TabIndex = 1
        Me.PropertyDescriptionControl1.TabStop = False
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton1.ImageOptions.Image = CType(resources.GetObject("SimpleButton1.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SimpleButton1.Location = New System.Drawing.Point(120, 633)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(28, 25)
        Me.SimpleButton1.TabIndex = 3
        Me.SimpleButton1.Text = "Save settings to file"
        Me.SimpleButton1.ToolTip = "Save settings to file"
        '
        'SimpleButton2
        '
        Me.SimpleButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton2.ImageOptions.Image = CType(resources.GetObject("SimpleButton2.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton2.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SimpleButton2.Location = New System.Drawing.Point(155, 633)
        Me.SimpleButton2.Name = "SimpleButton2"
        Me.SimpleButton2.Size = New System.Drawing.Size(26, 25)
        Me.SimpleButton2.TabIndex = 4
        Me.SimpleButton2.Text = "Load settings from file"
        Me.SimpleButton2.ToolTip = "Load settings from file"
        '
        'galInputTypes
        '
        Me.galInputTypes.Manager = Nothing
        Me.galInputTypes.Name = "galInputTypes"
        Me.galInputTypes.OptionsMultiColumn.ShowItemText = DevExpress.Utils.DefaultBoolean.[True]
        '
        'btnInputType
        '
        Me.btnInputType.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnInputType.DropDownControl = Me.galInputTypes
        Me.btnInputType.ImageOptions.Image = CType(resources.GetObject("btnInputType.ImageOptions.Image"), System.Drawing.Image)
        Me.btnInputType.Location = New System.Drawing.Point(0, 0)
        Me.btnInputType.Name = "btnInputType"
        Me.btnInputType.Size = New System.Drawing.Size(473, 29)
        Me.btnInputType.TabIndex = 14
        Me.btnInputType.Text = "Input Type"
        Me.btnInputType.ToolTip = "Click here to reset to default values. Click the arrow to change type."
        '
        'RibbonPage2
        '
        Me.RibbonPage2.Name = "RibbonPage2"
        Me.RibbonPage2.Text = "RibbonPage2"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(14, 11)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(480, 598)
        Me.XtraTabControl1.TabIndex = 15
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.propgInputTypeProperties)
        Me.XtraTabPage1.Controls.Add(Me.btnInputType)
        Me.XtraTabPage1.Controls.Add(Me.PropertyDescriptionControl1)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(473, 564)
        Me.XtraTabPage1.Text = "Input Properties"
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.propgOutputTypeProperties)
        Me.XtraTabPage2.Controls.Add(Me.PropertyDescriptionControl2)
        Me.XtraTabPage2.Controls.Add(Me.btnOutputType)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(574, 659)
        Me.XtraTabPage2.Text = "Output Properties"
        '
        'propgOutputTypeProperties
        '
        Me.propgOutputTypeProperties.Cursor = System.Windows.Forms.Cursors.Default
        Me.propgOutputTypeProperties.DefaultEditors.AddRange(New DevExpress.XtraVerticalGrid.Rows.DefaultEditor() {New DevExpress.XtraVerticalGrid.Rows.DefaultEditor(GetType(Boolean), Me.RepositoryItemCheckEdit1)})
        Me.propgOutputTypeProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propgOutputTypeProperties.Location = New System.Drawing.Point(0, 29)
        Me.propgOutputTypeProperties.Name = "propgOutputTypeProperties"
        Me.propgOutputTypeProperties.ShowButtonMode = DevExpress.XtraVerticalGrid.ShowButtonModeEnum.ShowAlways
        Me.propgOutputTypeProperties.Size = New System.Drawing.Size(574, 537)
        Me.propgOutputTypeProperties.TabIndex = 15
        '
        'PropertyDescriptionControl2
        '
        Me.PropertyDescriptionControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PropertyDescriptionControl2.Location = New System.Drawing.Point(0, 566)
        Me.PropertyDescriptionControl2.Name = "PropertyDescriptionControl2"
        Me.PropertyDescriptionControl2.PropertyGrid = Me.propgOutputTypeProperties
        Me.PropertyDescriptionControl2.Size = New System.Drawing.Size(574, 93)
        Me.PropertyDescriptionControl2.TabIndex = 16
        Me.PropertyDescriptionControl2.TabStop = False
        '
        'btnOutputType
        '
        Me.btnOutputType.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnOutputType.DropDownControl = Me.galOutputTypes
        Me.btnOutputType.ImageOptions.Image = CType(resources.GetObject("btnOutputType.ImageOptions.Image"), System.Drawing.Image)
        Me.btnOutputType.Location = New System.Drawing.Point(0, 0)
        Me.btnOutputType.Name = "btnOutputType"
        Me.btnOutputType.Size = New System.Drawing.Size(574, 29)
        Me.btnOutputType.TabIndex = 17
        Me.btnOutputType.Text = "Output Type"
        '
        'galOutputTypes
        '
        Me.galOutputTypes.Manager = Nothing
        Me.galOutputTypes.Name = "galOutputTypes"
        Me.galOutputTypes.OptionsMultiColumn.ShowItemText = DevExpress.Utils.DefaultBoolean.[True]
        '
        'SimpleButton3
        '
        Me.SimpleButton3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton3.ImageOptions.Image = CType(resources.GetObject("SimpleButton3.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton3.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SimpleButton3.Location = New System.Drawing.Point(188, 633)
        Me.SimpleButton3.Name = "SimpleButton3"
        Me.SimpleButton3.Size = New System.Drawing.Size(27, 25)
        Me.SimpleButton3.TabIndex = 16
        Me.SimpleButton3.Text = "Load settings from file"
        Me.SimpleButton3.ToolTip = resources.GetString("SimpleButton3.ToolTip")
        '
        'frmQueryProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.ClientSize = New System.Drawing.Size(507, 664)
        Me.Controls.Add(Me.SimpleButton3)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.SimpleButton2)
        Me.Controls.Add(Me.SimpleButton1)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmQueryProperties"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Query Properties"
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.propgInputTypeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.galInputTypes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage2.ResumeLayout(False)
        CType(Me.propgOutputTypeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.galOutputTypes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents propgInputTypeProperties As DevExpress.XtraVerticalGrid.PropertyGridControl
    Friend WithEvents PropertyDescriptionControl1 As DevExpress.XtraVerticalGrid.PropertyDescriptionControl
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents galInputTypes As DevExpress.XtraBars.Ribbon.GalleryDropDown
    Friend WithEvents RibbonPage2 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents btnInputType As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents btnOutputType As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents galOutputTypes As DevExpress.XtraBars.Ribbon.GalleryDropDown
    Friend WithEvents PropertyDescriptionControl2 As DevExpress.XtraVerticalGrid.PropertyDescriptionControl
    Friend WithEvents propgOutputTypeProperties As DevExpress.XtraVerticalGrid.PropertyGridControl
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents SimpleButton3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnHelp As DevExpress.XtraEditors.SimpleButton
End Class
