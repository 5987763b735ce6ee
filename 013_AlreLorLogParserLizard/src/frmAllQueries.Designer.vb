<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAllQueries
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAllQueries))
        Dim BarButtonItem2 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Dim BarButtonItem3 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.pageAllQueries = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.btnOpenSelectedQueries = New DevExpress.XtraBars.BarButtonItem()
        Me.btnRunSelectedQueries = New DevExpress.XtraBars.BarButtonItem()
        Me.btnRunWithParameters = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem4 = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem5 = New DevExpress.XtraBars.BarButtonItem()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarButtonItem2
        '
        BarButtonItem2.Caption = "Reload Query Set"
        BarButtonItem2.Id = 2
        BarButtonItem2.ImageOptions.Image = CType(resources.GetObject("BarButtonItem2.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem2.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem2.Name = "BarButtonItem2"
        BarButtonItem2.Tag = "Reload Query Set"
        '
        'pageAllQueries
        '
        Me.pageAllQueries.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {RibbonPageGroup1, Me.RibbonPageGroup2})
        Me.pageAllQueries.ImageOptions.Image = CType(resources.GetObject("RibbonPage1.ImageOptions.Image"), System.Drawing.Image)
        Me.pageAllQueries.MergeOrder = 1
        Me.pageAllQueries.Name = "pageAllQueries"
        Me.pageAllQueries.Text = "All Queries"
        '
        'RibbonPageGroup1
        '
        RibbonPageGroup1.ItemLinks.Add(Me.btnOpenSelectedQueries)
        RibbonPageGroup1.ItemLinks.Add(Me.btnRunSelectedQueries, True)
        RibbonPageGroup1.ItemLinks.Add(Me.btnRunWithParameters)
        RibbonPageGroup1.ItemLinks.Add(Me.BarButtonItem4, True)
        RibbonPageGroup1.Name = "RibbonPageGroup1"
        RibbonPageGroup1.Text = "Actions"
        '
        'btnOpenSelectedQueries
        '
        Me.btnOpenSelectedQueries.Caption = "Open Selected Queries"
        Me.btnOpenSelectedQueries.Id = 52
        Me.btnOpenSelectedQueries.ImageOptions.Image = CType(resources.GetObject("btnOpenSelectedQueries.ImageOptions.Image"), System.Drawing.Image)
        Me.btnOpenSelectedQueries.ImageOptions.LargeImage = CType(resources.GetObject("btnOpenSelectedQueries.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnOpenSelectedQueries.Name = "btnOpenSelectedQueries"
        Me.btnOpenSelectedQueries.Tag = "Open Selected Queries"
        '
        'btnRunSelectedQueries
        '
        Me.btnRunSelectedQueries.Caption = "Open and Run Selected Queries"
        Me.btnRunSelectedQueries.Id = 1
        Me.btnRunSelectedQueries.ImageOptions.Image = CType(resources.GetObject("btnRunSelectedQueries.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRunSelectedQueries.ImageOptions.LargeImage = CType(resources.GetObject("btnRunSelectedQueries.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnRunSelectedQueries.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.F5)
        Me.btnRunSelectedQueries.Name = "btnRunSelectedQueries"
        Me.btnRunSelectedQueries.Tag = "Run Selected Queries"
        '
        'btnRunWithParameters
        '
        Me.btnRunWithParameters.Caption = "Set Parameters and Run Queries"
        Me.btnRunWithParameters.Id = 48
        Me.btnRunWithParameters.ImageOptions.Image = CType(resources.GetObject("btnRunWithParameters.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRunWithParameters.ImageOptions.LargeImage = CType(resources.GetObject("btnRunWithParameters.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnRunWithParameters.Name = "btnRunWithParameters"
        Me.btnRunWithParameters.Tag = "Run With Parameters"
        '
        'BarButtonItem4
        '
        Me.BarButtonItem4.Caption = "Save Selection to Batch File"
        Me.BarButtonItem4.Id = 49
        Me.BarButtonItem4.ImageOptions.Image = CType(resources.GetObject("BarButtonItem4.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem4.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem4.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem4.Name = "BarButtonItem4"
        Me.BarButtonItem4.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.BarButtonItem4.Tag = "Save Batch"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(BarButtonItem2)
        Me.RibbonPageGroup2.ItemLinks.Add(BarButtonItem3, True)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItem5)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Manage Query Set"
        '
        'BarButtonItem3
        '
        BarButtonItem3.Caption = "Move Selected Queries"
        BarButtonItem3.Id = 51
        BarButtonItem3.ImageOptions.Image = CType(resources.GetObject("BarButtonItem6.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem3.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem6.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem3.Name = "BarButtonItem6"
        BarButtonItem3.Tag = "MoveToGroup"
        '
        'BarButtonItem5
        '
        Me.BarButtonItem5.Caption = "Delete Selected Queries"
        Me.BarButtonItem5.Id = 50
        Me.BarButtonItem5.ImageOptions.Image = CType(resources.GetObject("BarButtonItem5.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem5.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem5.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem5.Name = "BarButtonItem5"
        Me.BarButtonItem5.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.BarButtonItem5.Tag = "Delete Selected Queries"
        '
        'GridControl1
        '
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GridControl1.Location = New System.Drawing.Point(69, 247)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(467, 192)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.DetailHeight = 431
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'RibbonControl1
        '
        Me.RibbonControl1.ExpandCollapseItem.Id = 0
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl1.ExpandCollapseItem, Me.RibbonControl1.SearchEditItem, Me.btnRunSelectedQueries, BarButtonItem2, Me.btnRunWithParameters, Me.BarButtonItem4, Me.BarButtonItem5, BarButtonItem3, Me.btnOpenSelectedQueries})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RibbonControl1.MaxItemId = 53
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.pageAllQueries})
        Me.RibbonControl1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2010
        Me.RibbonControl1.Size = New System.Drawing.Size(1204, 176)
        '
        'frmAllQueries
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1204, 573)
        Me.Controls.Add(Me.RibbonControl1)
        Me.Controls.Add(Me.GridControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmAllQueries"
        Me.ShowIcon = False
        Me.Text = "All Queries"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents btnRunWithParameters As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem4 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem5 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnRunSelectedQueries As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnOpenSelectedQueries As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pageAllQueries As DevExpress.XtraBars.Ribbon.RibbonPage
End Class
