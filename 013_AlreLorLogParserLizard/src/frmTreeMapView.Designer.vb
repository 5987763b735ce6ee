<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTreeMapView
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
        Dim BarButtonItem4 As DevExpress.XtraBars.BarButtonItem
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTreeMapView))
        Dim BarButtonItem5 As DevExpress.XtraBars.BarButtonItem
        Dim Print As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem24 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem22 As DevExpress.XtraBars.BarButtonItem
        Dim RibbonPageGroup5 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
        Dim RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim BarButtonItem3 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem7 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem14 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
        Me.pageTreeMap = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ddlLabelDataMemberBarItem = New DevExpress.XtraBars.BarEditItem()
        Me.ddlLabelDataMember = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.ValueDataMemberBarEditItem = New DevExpress.XtraBars.BarEditItem()
        Me.ddlValueDataMember = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.BarEditItem1 = New DevExpress.XtraBars.BarEditItem()
        Me.chkddlGroupDataMember = New DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit()
        Me.lstLayouts = New DevExpress.XtraBars.BarListItem()
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.TreeMapControl1 = New DevExpress.XtraTreeMap.TreeMapControl()
        BarButtonItem4 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem5 = New DevExpress.XtraBars.BarButtonItem()
        Print = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem24 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem22 = New DevExpress.XtraBars.BarButtonItem()
        RibbonPageGroup5 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem7 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem14 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.ddlLabelDataMember, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddlValueDataMember, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkddlGroupDataMember, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeMapControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarButtonItem4
        '
        BarButtonItem4.Caption = "Load layout"
        BarButtonItem4.Id = 6
        BarButtonItem4.ImageOptions.Image = CType(resources.GetObject("BarButtonItem4.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem4.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem4.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem4.Name = "BarButtonItem4"
        BarButtonItem4.Tag = "Load Layout"
        BarButtonItem4.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarButtonItem5
        '
        BarButtonItem5.Caption = "Save layout"
        BarButtonItem5.Id = 7
        BarButtonItem5.ImageOptions.Image = CType(resources.GetObject("BarButtonItem5.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem5.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem5.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem5.Name = "BarButtonItem5"
        BarButtonItem5.Tag = "Save Layout"
        BarButtonItem5.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'Print
        '
        Print.Caption = "Print preview and send mail"
        Print.Id = 67
        Print.ImageOptions.Image = CType(resources.GetObject("Print.ImageOptions.Image"), System.Drawing.Image)
        Print.ImageOptions.LargeImage = CType(resources.GetObject("Print.ImageOptions.LargeImage"), System.Drawing.Image)
        Print.Name = "Print"
        Print.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Print.Tag = "PrintPreview"
        '
        'BarButtonItem24
        '
        BarButtonItem24.Caption = "Chart Wizard"
        BarButtonItem24.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem24.Id = 14
        BarButtonItem24.ImageOptions.Image = CType(resources.GetObject("BarButtonItem24.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem24.Name = "BarButtonItem24"
        BarButtonItem24.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem24.Tag = "Chart Wizard"
        '
        'BarButtonItem22
        '
        BarButtonItem22.Caption = "Run With Parameters"
        BarButtonItem22.Id = 28
        BarButtonItem22.ImageOptions.Image = CType(resources.GetObject("BarButtonItem22.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem22.Name = "BarButtonItem22"
        BarButtonItem22.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem22.Tag = "Run With Parameters"
        '
        'pageTreeMap
        '
        Me.pageTreeMap.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, RibbonPageGroup5, RibbonPageGroup3})
        Me.pageTreeMap.ImageOptions.SvgImage = CType(resources.GetObject("RibbonPage2.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageTreeMap.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.pageTreeMap.MergeOrder = 2
        Me.pageTreeMap.Name = "pageTreeMap"
        Me.pageTreeMap.Text = "TreeMap"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.ddlLabelDataMemberBarItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.ValueDataMemberBarEditItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarEditItem1)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Data"
        '
        'ddlLabelDataMemberBarItem
        '
        Me.ddlLabelDataMemberBarItem.Caption = "Label Data Member"
        Me.ddlLabelDataMemberBarItem.Edit = Me.ddlLabelDataMember
        Me.ddlLabelDataMemberBarItem.EditWidth = 120
        Me.ddlLabelDataMemberBarItem.Id = 61
        Me.ddlLabelDataMemberBarItem.Name = "ddlLabelDataMemberBarItem"
        '
        'ddlLabelDataMember
        '
        Me.ddlLabelDataMember.AutoHeight = False
        Me.ddlLabelDataMember.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddlLabelDataMember.Name = "ddlLabelDataMember"
        Me.ddlLabelDataMember.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'ValueDataMemberBarEditItem
        '
        Me.ValueDataMemberBarEditItem.Caption = "Value Data Member"
        Me.ValueDataMemberBarEditItem.Edit = Me.ddlValueDataMember
        Me.ValueDataMemberBarEditItem.EditWidth = 120
        Me.ValueDataMemberBarEditItem.Id = 62
        Me.ValueDataMemberBarEditItem.Name = "ValueDataMemberBarEditItem"
        '
        'ddlValueDataMember
        '
        Me.ddlValueDataMember.AutoHeight = False
        Me.ddlValueDataMember.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddlValueDataMember.Name = "ddlValueDataMember"
        Me.ddlValueDataMember.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'BarEditItem1
        '
        Me.BarEditItem1.Caption = "Group Data Members"
        Me.BarEditItem1.Edit = Me.chkddlGroupDataMember
        Me.BarEditItem1.EditWidth = 112
        Me.BarEditItem1.Id = 64
        Me.BarEditItem1.Name = "BarEditItem1"
        '
        'chkddlGroupDataMember
        '
        Me.chkddlGroupDataMember.AutoHeight = False
        Me.chkddlGroupDataMember.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.chkddlGroupDataMember.Name = "chkddlGroupDataMember"
        '
        'RibbonPageGroup5
        '
        RibbonPageGroup5.ItemLinks.Add(BarButtonItem2, True)
        RibbonPageGroup5.ItemLinks.Add(BarButtonItem5, True)
        RibbonPageGroup5.ItemLinks.Add(BarButtonItem4)
        RibbonPageGroup5.Name = "RibbonPageGroup5"
        RibbonPageGroup5.Text = "Layout and properties"
        RibbonPageGroup5.Visible = False
        '
        'BarButtonItem2
        '
        BarButtonItem2.Caption = "Properties"
        BarButtonItem2.Id = 55
        BarButtonItem2.ImageOptions.Image = CType(resources.GetObject("BarButtonItem2.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem2.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem2.Name = "BarButtonItem2"
        BarButtonItem2.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem2.Tag = "Properties"
        BarButtonItem2.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'RibbonPageGroup3
        '
        RibbonPageGroup3.ItemLinks.Add(BarButtonItem3)
        RibbonPageGroup3.ItemLinks.Add(Print, True)
        RibbonPageGroup3.ItemLinks.Add(BarButtonItem7)
        RibbonPageGroup3.ItemLinks.Add(BarButtonItem14, True)
        RibbonPageGroup3.Name = "RibbonPageGroup3"
        RibbonPageGroup3.Text = "Save and Export"
        '
        'BarButtonItem3
        '
        BarButtonItem3.Caption = "Export view"
        BarButtonItem3.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem3.Id = 52
        BarButtonItem3.ImageOptions.Image = CType(resources.GetObject("BarButtonItem3.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem3.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem3.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem3.Name = "BarButtonItem3"
        BarButtonItem3.Tag = "ExportView"
        '
        'BarButtonItem7
        '
        BarButtonItem7.Caption = "Share Results"
        BarButtonItem7.Id = 56
        BarButtonItem7.ImageOptions.Image = CType(resources.GetObject("BarButtonItem7.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem7.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem7.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem7.Name = "BarButtonItem7"
        BarButtonItem7.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem7.Tag = "Share"
        '
        'BarButtonItem14
        '
        BarButtonItem14.Caption = "Copy TreeMap image to clipboard"
        BarButtonItem14.Id = 38
        BarButtonItem14.ImageOptions.Image = CType(resources.GetObject("BarButtonItem14.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem14.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem14.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem14.Name = "BarButtonItem14"
        BarButtonItem14.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem14.Tag = "CopyImageToClipboard"
        '
        'BarButtonItem1
        '
        BarButtonItem1.Caption = "Export pivot grid"
        BarButtonItem1.Id = 2
        BarButtonItem1.ImageOptions.Image = CType(resources.GetObject("BarButtonItem1.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem1.Name = "BarButtonItem1"
        BarButtonItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem1.Tag = "Export"
        '
        'lstLayouts
        '
        Me.lstLayouts.Caption = "BarListItem1"
        Me.lstLayouts.Id = 51
        Me.lstLayouts.ImageOptions.Image = My.Resources.Resources.DashboardViewer
        Me.lstLayouts.ImageOptions.LargeImage = My.Resources.Resources.DashboardViewer
        Me.lstLayouts.Name = "lstLayouts"
        '
        'RibbonControl1
        '
        '
        '
        '
        Me.RibbonControl1.ExpandCollapseItem.Id = 0
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl1.ExpandCollapseItem, Me.RibbonControl1.SearchEditItem, BarButtonItem4, BarButtonItem5, Print, BarButtonItem24, BarButtonItem22, BarButtonItem14, Me.lstLayouts, BarButtonItem3, BarButtonItem2, BarButtonItem7, Me.ddlLabelDataMemberBarItem, Me.ValueDataMemberBarEditItem, Me.BarEditItem1})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RibbonControl1.MaxItemId = 65
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.pageTreeMap})
        Me.RibbonControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ddlLabelDataMember, Me.ddlValueDataMember, Me.chkddlGroupDataMember})
        Me.RibbonControl1.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl1.Size = New System.Drawing.Size(1231, 165)
        '
        'TreeMapControl1
        '
        Me.TreeMapControl1.BorderOptions.Color = System.Drawing.Color.FromArgb(CType(CType(157, Byte), Integer), CType(CType(160, Byte), Integer), CType(CType(170, Byte), Integer))
        Me.TreeMapControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeMapControl1.Location = New System.Drawing.Point(0, 165)
        Me.TreeMapControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TreeMapControl1.Name = "TreeMapControl1"
        Me.TreeMapControl1.Size = New System.Drawing.Size(1231, 468)
        Me.TreeMapControl1.TabIndex = 5
        '
        'frmTreeMapView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1231, 633)
        Me.Controls.Add(Me.TreeMapControl1)
        Me.Controls.Add(Me.RibbonControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmTreeMapView"
        Me.Text = "Tree Map"
        CType(Me.ddlLabelDataMember, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddlValueDataMember, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkddlGroupDataMember, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeMapControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents lstLayouts As DevExpress.XtraBars.BarListItem
    Friend WithEvents TreeMapControl1 As DevExpress.XtraTreeMap.TreeMapControl
    Friend WithEvents ddlLabelDataMemberBarItem As DevExpress.XtraBars.BarEditItem
    Friend WithEvents ddlLabelDataMember As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents ValueDataMemberBarEditItem As DevExpress.XtraBars.BarEditItem
    Friend WithEvents ddlValueDataMember As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents BarEditItem1 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents chkddlGroupDataMember As DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageTreeMap As DevExpress.XtraBars.Ribbon.RibbonPage
End Class
