Partial Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogReportCommand))
        Dim BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem48 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem5 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem7 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem41 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem8 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem9 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem10 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem11 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem12 As DevExpress.XtraBars.BarButtonItem
        Dim StatusBarItem3 As DevExpress.XtraBars.BarEditItem
        Dim Print As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem15 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem19 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem23 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem25 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem26 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem27 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem14 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem28 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem29 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem16 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem17 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem3 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem22 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem33 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem34 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem32 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem18 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem30 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem31 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem35 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem36 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem37 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem38 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem39 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem40 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem42 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
        Dim btnChartDesigner As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem43 As DevExpress.XtraBars.BarButtonItem
        Dim RibbonPageGroup14 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim RibbonPageGroup9 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim RibbonPageGroup10 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        Dim BackstageViewTabItem1 As DevExpress.XtraBars.Ribbon.BackstageViewTabItem
        Dim BackstageViewButtonItem1 As DevExpress.XtraBars.Ribbon.BackstageViewButtonItem
        Dim BackstageViewButtonItem2 As DevExpress.XtraBars.Ribbon.BackstageViewButtonItem
        Dim BackstageViewTabItem2 As DevExpress.XtraBars.Ribbon.BackstageViewTabItem
        Dim BackstageViewButtonItem3 As DevExpress.XtraBars.Ribbon.BackstageViewButtonItem
        Dim PushTransition1 As DevExpress.Utils.Animation.PushTransition = New DevExpress.Utils.Animation.PushTransition()
        Me.activityIndicator = New DevExpress.XtraEditors.Repository.RepositoryItemMarqueeProgressBar()
        Me.PopupMenu2 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.btnRunQuery = New DevExpress.XtraBars.BarButtonItem()
        Me.btnInputProperties = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSaveQuery = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu3 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.btnQueryType = New DevExpress.XtraBars.BarButtonItem()
        Me.galQueryTypes = New DevExpress.XtraBars.Ribbon.GalleryDropDown(Me.components)
        Me.lblStatusBarText = New DevExpress.XtraBars.BarStaticItem()
        Me.btnStop = New DevExpress.XtraBars.BarButtonItem()
        Me.lblDataSourceType = New DevExpress.XtraBars.BarStaticItem()
        Me.chkCompressNullValues = New DevExpress.XtraBars.BarCheckItem()
        Me.btnQueryOutputType = New DevExpress.XtraBars.BarButtonItem()
        Me.galLogparserOutputTypes = New DevExpress.XtraBars.Ribbon.GalleryDropDown(Me.components)
        Me.btnOutputProperties = New DevExpress.XtraBars.BarButtonItem()
        Me.btnOutputChooseFile = New DevExpress.XtraBars.BarButtonItem()
        Me.btnCopyCommandToClipboard = New DevExpress.XtraBars.BarButtonItem()
        Me.btnRunWithParameters = New DevExpress.XtraBars.BarButtonItem()
        Me.chkGridVisible = New DevExpress.XtraBars.BarCheckItem()
        Me.chkChartVisible = New DevExpress.XtraBars.BarCheckItem()
        Me.chkPivotGridVisible = New DevExpress.XtraBars.BarCheckItem()
        Me.chkPivotChartVisible = New DevExpress.XtraBars.BarCheckItem()
        Me.chkGroupedView = New DevExpress.XtraBars.BarCheckItem()
        Me.lstLayouts = New DevExpress.XtraBars.BarListItem()
        Me.chkEditorVisible = New DevExpress.XtraBars.BarCheckItem()
        Me.chkDashboardVisible = New DevExpress.XtraBars.BarCheckItem()
        Me.btnChartWizard = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.BarButtonItem45 = New DevExpress.XtraBars.BarButtonItem()
        Me.btnTreeMap = New DevExpress.XtraBars.BarButtonItem()
        Me.pageQuery = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.grpRunQuery = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpQueryProperties = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpOutputProperites = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageDataView = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.grpLayout = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpChartAndDashboard = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageReportAndAnalysis = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.grpInteractiveAnalysis = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpReportDesigner = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpPreviewReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pageExport = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.pageTools = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.grpTools = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RepositoryItemGridLookUpEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit()
        Me.RepositoryItemGridLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RepositoryItemSearchLookUpEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit()
        Me.RepositoryItemSearchLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.StatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController(Me.components)
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.chrtResultsChart = New DevExpress.XtraCharts.ChartControl()
        Me.grdReport = New AlreLor.WinForms.ucDatasetGridView()
        Me.ucDashboardViewerEx = New AlreLor.LogParserLizard.DashboardViewerEx(Me.components)
        Me.txtCommand = New AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor()
        Me.LayoutControlGroup6 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup7 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.tabDashboard = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.SvgImageCollection1 = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.item2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.item1 = New DevExpress.XtraLayout.SplitterItem()
        Me.LayoutControlGroup8 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.item6 = New DevExpress.XtraLayout.TabbedControlGroup()
        Me.LayoutControlGroup3 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup12 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup13 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.item3 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.item4 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.BarButtonItem6 = New DevExpress.XtraBars.BarButtonItem()
        Me.BackstageViewItemSeparator1 = New DevExpress.XtraBars.Ribbon.BackstageViewItemSeparator()
        Me.BackstageViewTabItem3 = New DevExpress.XtraBars.Ribbon.BackstageViewTabItem()
        Me.BackstageViewItemSeparator2 = New DevExpress.XtraBars.Ribbon.BackstageViewItemSeparator()
        Me.BackstageViewTabItem4 = New DevExpress.XtraBars.Ribbon.BackstageViewTabItem()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BarCheckItem1 = New DevExpress.XtraBars.BarCheckItem()
        Me.BarCheckItem2 = New DevExpress.XtraBars.BarCheckItem()
        Me.laytTabGroupGrid = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.laytTabGroupChart = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.tmrAutoRun = New System.Windows.Forms.Timer(Me.components)
        Me.WorkspaceManager1 = New DevExpress.Utils.WorkspaceManager(Me.components)
        Me.LayoutControlGroup14 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup15 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup4 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup5 = New DevExpress.XtraLayout.LayoutControlGroup()
        BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem48 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem5 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem7 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem41 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem8 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem9 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem10 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem11 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem12 = New DevExpress.XtraBars.BarButtonItem()
        StatusBarItem3 = New DevExpress.XtraBars.BarEditItem()
        Print = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem15 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem19 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem23 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem25 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem26 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem27 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem14 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem28 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem29 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem16 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem17 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem22 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem33 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem34 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem32 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem18 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem30 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem31 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem35 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem36 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem37 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem38 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem39 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem40 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem42 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        btnChartDesigner = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem43 = New DevExpress.XtraBars.BarButtonItem()
        RibbonPageGroup14 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        RibbonPageGroup9 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        RibbonPageGroup10 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        BackstageViewTabItem1 = New DevExpress.XtraBars.Ribbon.BackstageViewTabItem()
        BackstageViewButtonItem1 = New DevExpress.XtraBars.Ribbon.BackstageViewButtonItem()
        BackstageViewButtonItem2 = New DevExpress.XtraBars.Ribbon.BackstageViewButtonItem()
        BackstageViewTabItem2 = New DevExpress.XtraBars.Ribbon.BackstageViewTabItem()
        BackstageViewButtonItem3 = New DevExpress.XtraBars.Ribbon.BackstageViewButtonItem()
        CType(Me.activityIndicator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.galQueryTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.galLogparserOutputTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemGridLookUpEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemGridLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSearchLookUpEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.chrtResultsChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ucDashboardViewerEx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabDashboard, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SvgImageCollection1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.item2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.item1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.item6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.item3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.item4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.laytTabGroupGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.laytTabGroupChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarButtonItem2
        '
        BarButtonItem2.Caption = "Export Grid to Excel"
        BarButtonItem2.Id = 2
        BarButtonItem2.ImageOptions.Image = CType(resources.GetObject("BarButtonItem2.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem2.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem2.Name = "BarButtonItem2"
        BarButtonItem2.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem2.Tag = "ExportToExcel"
        '
        'BarButtonItem48
        '
        BarButtonItem48.Caption = "Save Changes"
        BarButtonItem48.Id = 202
        BarButtonItem48.ImageOptions.Image = CType(resources.GetObject("BarButtonItem48.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem48.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem48.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem48.Name = "BarButtonItem48"
        BarButtonItem48.Tag = "Save"
        '
        'BarButtonItem5
        '
        BarButtonItem5.Caption = "Save As New Query"
        BarButtonItem5.Id = 7
        BarButtonItem5.ImageOptions.Image = CType(resources.GetObject("BarButtonItem5.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem5.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem5.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem5.Name = "BarButtonItem5"
        BarButtonItem5.Tag = "Save Query As..."
        '
        'BarButtonItem7
        '
        BarButtonItem7.Caption = "Save Query to File"
        BarButtonItem7.Id = 22
        BarButtonItem7.ImageOptions.Image = CType(resources.GetObject("BarButtonItem7.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem7.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem7.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem7.Name = "BarButtonItem7"
        BarButtonItem7.Tag = "Save to File"
        '
        'BarButtonItem41
        '
        BarButtonItem41.Caption = "Rename Saved Query"
        BarButtonItem41.Id = 198
        BarButtonItem41.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem41.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem41.Name = "BarButtonItem41"
        BarButtonItem41.Tag = "Rename"
        '
        'BarButtonItem8
        '
        BarButtonItem8.Caption = "Add Grid View"
        BarButtonItem8.Id = 35
        BarButtonItem8.Name = "BarButtonItem8"
        BarButtonItem8.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem8.Tag = "AddGrid"
        '
        'BarButtonItem9
        '
        BarButtonItem9.Caption = "Add Chart View"
        BarButtonItem9.Id = 36
        BarButtonItem9.Name = "BarButtonItem9"
        BarButtonItem9.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem9.Tag = "AddChart"
        '
        'BarButtonItem10
        '
        BarButtonItem10.Caption = "Add Pivot Grid"
        BarButtonItem10.Id = 42
        BarButtonItem10.Name = "BarButtonItem10"
        BarButtonItem10.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem10.Tag = "AddPivotGrid"
        '
        'BarButtonItem11
        '
        BarButtonItem11.Caption = "Add Pivot Chart"
        BarButtonItem11.Id = 43
        BarButtonItem11.Name = "BarButtonItem11"
        BarButtonItem11.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem11.Tag = "AddPivotChart"
        '
        'BarButtonItem12
        '
        BarButtonItem12.Caption = "Add RTF View"
        BarButtonItem12.Id = 44
        BarButtonItem12.Name = "BarButtonItem12"
        BarButtonItem12.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem12.Tag = "AddTextView"
        '
        'StatusBarItem3
        '
        StatusBarItem3.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        StatusBarItem3.Edit = Me.activityIndicator
        StatusBarItem3.Id = 53
        StatusBarItem3.Name = "StatusBarItem3"
        '
        'activityIndicator
        '
        Me.activityIndicator.Name = "activityIndicator"
        Me.activityIndicator.Stopped = True
        '
        'Print
        '
        Print.Caption = "Print Preview and Email"
        Print.Id = 67
        Print.ImageOptions.Image = CType(resources.GetObject("Print.ImageOptions.Image"), System.Drawing.Image)
        Print.ImageOptions.LargeImage = CType(resources.GetObject("Print.ImageOptions.LargeImage"), System.Drawing.Image)
        Print.Name = "Print"
        Print.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Print.Tag = "PrintGrid"
        '
        'BarButtonItem15
        '
        BarButtonItem15.Caption = "New Report"
        BarButtonItem15.Id = 69
        BarButtonItem15.Name = "BarButtonItem15"
        BarButtonItem15.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'BarButtonItem19
        '
        BarButtonItem19.Caption = "List of Columns"
        BarButtonItem19.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem19.Id = 7
        BarButtonItem19.ImageOptions.Image = CType(resources.GetObject("BarButtonItem19.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem19.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem19.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem19.Name = "BarButtonItem19"
        BarButtonItem19.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem19.Tag = "LIST_OF_COLUMNS"
        '
        'BarButtonItem23
        '
        BarButtonItem23.Caption = "Open Pivot Grid and Chart"
        BarButtonItem23.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem23.Id = 12
        BarButtonItem23.ImageOptions.Image = CType(resources.GetObject("BarButtonItem23.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem23.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem23.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem23.Name = "BarButtonItem23"
        BarButtonItem23.Tag = "Open Pivot Grid"
        '
        'BarButtonItem25
        '
        BarButtonItem25.Caption = "Export View"
        BarButtonItem25.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem25.Id = 15
        BarButtonItem25.ImageOptions.Image = CType(resources.GetObject("BarButtonItem25.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem25.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem25.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem25.Name = "BarButtonItem25"
        BarButtonItem25.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem25.Tag = "ExportToDocument"
        '
        'BarButtonItem26
        '
        BarButtonItem26.Caption = "Save Results to Text File"
        BarButtonItem26.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem26.Id = 16
        BarButtonItem26.ImageOptions.Image = CType(resources.GetObject("BarButtonItem26.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem26.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem26.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem26.Name = "BarButtonItem26"
        BarButtonItem26.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem26.Tag = "Save Results to File"
        '
        'BarButtonItem27
        '
        BarButtonItem27.Caption = "Save Chart Image"
        BarButtonItem27.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem27.Id = 17
        BarButtonItem27.ImageOptions.Image = CType(resources.GetObject("BarButtonItem27.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem27.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem27.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem27.Name = "BarButtonItem27"
        BarButtonItem27.Tag = "SaveChart"
        '
        'BarButtonItem14
        '
        BarButtonItem14.Caption = "Copy Chart Image"
        BarButtonItem14.Id = 38
        BarButtonItem14.ImageOptions.Image = CType(resources.GetObject("BarButtonItem14.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem14.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem14.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem14.Name = "BarButtonItem14"
        BarButtonItem14.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        BarButtonItem14.Tag = "Copy Chart Image To Clipboard"
        BarButtonItem14.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarButtonItem28
        '
        BarButtonItem28.Caption = "Copy Pivot Grid to Clipboard"
        BarButtonItem28.Id = 39
        BarButtonItem28.Name = "BarButtonItem28"
        BarButtonItem28.Tag = "Copy Pivot Grid to Clipboard"
        '
        'BarButtonItem29
        '
        BarButtonItem29.Caption = "Copy Pivot Chart to Clipboard"
        BarButtonItem29.Id = 40
        BarButtonItem29.Name = "BarButtonItem29"
        BarButtonItem29.Tag = "Copy Pivot Chart to Clipboard"
        '
        'BarButtonItem16
        '
        BarButtonItem16.Caption = "Load Chart Layout"
        BarButtonItem16.Id = 98
        BarButtonItem16.ImageOptions.Image = CType(resources.GetObject("BarButtonItem16.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem16.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem16.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem16.Name = "BarButtonItem16"
        BarButtonItem16.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        BarButtonItem16.Tag = "Load chart properties"
        '
        'BarButtonItem17
        '
        BarButtonItem17.Caption = "Save  Chart Layout"
        BarButtonItem17.Id = 99
        BarButtonItem17.ImageOptions.Image = CType(resources.GetObject("BarButtonItem17.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem17.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem17.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem17.Name = "BarButtonItem17"
        BarButtonItem17.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        BarButtonItem17.Tag = "Save chart properties"
        '
        'BarButtonItem3
        '
        BarButtonItem3.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        BarButtonItem3.Caption = "Dashboard Designer"
        BarButtonItem3.DropDownControl = Me.PopupMenu2
        BarButtonItem3.Id = 114
        BarButtonItem3.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem3.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem3.Name = "BarButtonItem3"
        BarButtonItem3.Tag = "Dashboard Designer"
        '
        'PopupMenu2
        '
        Me.PopupMenu2.ItemLinks.Add(BarButtonItem22)
        Me.PopupMenu2.ItemLinks.Add(BarButtonItem33, True)
        Me.PopupMenu2.ItemLinks.Add(BarButtonItem34)
        Me.PopupMenu2.ItemLinks.Add(BarButtonItem32)
        Me.PopupMenu2.Name = "PopupMenu2"
        Me.PopupMenu2.Ribbon = Me.RibbonControl1
        '
        'BarButtonItem22
        '
        BarButtonItem22.Caption = "Dashboard Designer"
        BarButtonItem22.Id = 167
        BarButtonItem22.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem22.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem22.Name = "BarButtonItem22"
        BarButtonItem22.Tag = "Dashboard Designer"
        '
        'BarButtonItem33
        '
        BarButtonItem33.Caption = "Load Dashboard Layout"
        BarButtonItem33.Id = 2
        BarButtonItem33.ImageOptions.Image = CType(resources.GetObject("BarButtonItem33.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem33.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem33.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem33.Name = "BarButtonItem33"
        BarButtonItem33.Tag = "Load Dashboard Layout"
        '
        'BarButtonItem34
        '
        BarButtonItem34.Caption = "Save Dashboard Layout"
        BarButtonItem34.Id = 3
        BarButtonItem34.ImageOptions.Image = CType(resources.GetObject("BarButtonItem34.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem34.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem34.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem34.Name = "BarButtonItem34"
        BarButtonItem34.Tag = "Save Dashboard Layout"
        '
        'BarButtonItem32
        '
        BarButtonItem32.Caption = "Clear Dashboard Layout"
        BarButtonItem32.Id = 1
        BarButtonItem32.ImageOptions.Image = CType(resources.GetObject("BarButtonItem32.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem32.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem32.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem32.Name = "BarButtonItem32"
        BarButtonItem32.Tag = "Clear Dashboard Layout"
        '
        'RibbonControl1
        '
        Me.RibbonControl1.ExpandCollapseItem.Id = 0
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl1.ExpandCollapseItem, Me.RibbonControl1.SearchEditItem, Me.btnRunQuery, BarButtonItem2, Me.btnInputProperties, Me.btnSaveQuery, BarButtonItem5, Me.btnQueryType, BarButtonItem7, BarButtonItem8, BarButtonItem9, BarButtonItem10, BarButtonItem11, BarButtonItem12, Me.lblStatusBarText, Me.btnStop, Me.lblDataSourceType, StatusBarItem3, Print, BarButtonItem15, Me.chkCompressNullValues, Me.btnQueryOutputType, Me.btnOutputProperties, Me.btnOutputChooseFile, Me.btnCopyCommandToClipboard, BarButtonItem19, BarButtonItem23, BarButtonItem25, BarButtonItem26, BarButtonItem27, Me.btnRunWithParameters, Me.chkGridVisible, Me.chkChartVisible, Me.chkPivotGridVisible, Me.chkPivotChartVisible, Me.chkGroupedView, BarButtonItem14, BarButtonItem28, BarButtonItem29, Me.lstLayouts, Me.chkEditorVisible, BarButtonItem16, BarButtonItem17, BarButtonItem3, Me.chkDashboardVisible, BarButtonItem18, BarButtonItem30, BarButtonItem31, BarButtonItem32, BarButtonItem33, BarButtonItem34, BarButtonItem35, BarButtonItem36, BarButtonItem37, BarButtonItem38, BarButtonItem39, BarButtonItem40, BarButtonItem42, BarButtonItem1, btnChartDesigner, BarButtonItem43, Me.btnChartWizard, Me.btnTreeMap, BarButtonItem22, Me.BarButtonItem45, BarButtonItem41, BarButtonItem48})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl1.MaxItemId = 221
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.pageQuery, Me.pageDataView, Me.pageReportAndAnalysis, Me.pageExport, Me.pageTools})
        Me.RibbonControl1.QuickToolbarItemLinks.Add(Me.btnRunQuery, True)
        Me.RibbonControl1.QuickToolbarItemLinks.Add(Me.btnRunWithParameters)
        Me.RibbonControl1.QuickToolbarItemLinks.Add(Me.btnInputProperties, True)
        Me.RibbonControl1.QuickToolbarItemLinks.Add(Me.btnSaveQuery, True)
        Me.RibbonControl1.QuickToolbarItemLinks.Add(BarButtonItem2, True)
        Me.RibbonControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemGridLookUpEdit1, Me.RepositoryItemSearchLookUpEdit1, Me.activityIndicator})
        Me.RibbonControl1.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl1.Size = New System.Drawing.Size(1382, 146)
        Me.RibbonControl1.StatusBar = Me.StatusBar
        Me.RibbonControl1.ToolTipController = Me.ToolTipController1
        '
        'btnRunQuery
        '
        Me.btnRunQuery.Caption = "Run Query"
        Me.btnRunQuery.Id = 1
        Me.btnRunQuery.ImageOptions.Image = CType(resources.GetObject("btnRunQuery.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRunQuery.ImageOptions.LargeImage = CType(resources.GetObject("btnRunQuery.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnRunQuery.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.F5)
        Me.btnRunQuery.Name = "btnRunQuery"
        Me.btnRunQuery.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.btnRunQuery.Tag = "Generate"
        '
        'btnInputProperties
        '
        Me.btnInputProperties.Caption = "Query Properties"
        Me.btnInputProperties.Id = 3
        Me.btnInputProperties.ImageOptions.Image = CType(resources.GetObject("btnInputProperties.ImageOptions.Image"), System.Drawing.Image)
        Me.btnInputProperties.ImageOptions.LargeImage = CType(resources.GetObject("btnInputProperties.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnInputProperties.Name = "btnInputProperties"
        Me.btnInputProperties.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.btnInputProperties.Tag = "LogFormatProperties"
        '
        'btnSaveQuery
        '
        Me.btnSaveQuery.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.btnSaveQuery.Caption = "Save Changes"
        Me.btnSaveQuery.DropDownControl = Me.PopupMenu3
        Me.btnSaveQuery.Id = 6
        Me.btnSaveQuery.ImageOptions.Image = CType(resources.GetObject("btnSaveQuery.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSaveQuery.ImageOptions.LargeImage = CType(resources.GetObject("btnSaveQuery.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnSaveQuery.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys))
        Me.btnSaveQuery.Name = "btnSaveQuery"
        Me.btnSaveQuery.Tag = "Save"
        '
        'PopupMenu3
        '
        Me.PopupMenu3.ItemLinks.Add(BarButtonItem48, True)
        Me.PopupMenu3.ItemLinks.Add(BarButtonItem5, True)
        Me.PopupMenu3.ItemLinks.Add(BarButtonItem7)
        Me.PopupMenu3.ItemLinks.Add(BarButtonItem41, True)
        Me.PopupMenu3.Name = "PopupMenu3"
        Me.PopupMenu3.Ribbon = Me.RibbonControl1
        '
        'btnQueryType
        '
        Me.btnQueryType.ActAsDropDown = True
        Me.btnQueryType.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.btnQueryType.Caption = "Query Type"
        Me.btnQueryType.DropDownControl = Me.galQueryTypes
        Me.btnQueryType.Id = 16
        Me.btnQueryType.Name = "btnQueryType"
        Me.btnQueryType.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'galQueryTypes
        '
        Me.galQueryTypes.Name = "galQueryTypes"
        Me.galQueryTypes.Ribbon = Me.RibbonControl1
        '
        'lblStatusBarText
        '
        Me.lblStatusBarText.AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring
        Me.lblStatusBarText.Caption = "Ready"
        Me.lblStatusBarText.Id = 50
        Me.lblStatusBarText.Name = "lblStatusBarText"
        '
        'btnStop
        '
        Me.btnStop.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.btnStop.Caption = "Stop"
        Me.btnStop.Enabled = False
        Me.btnStop.Id = 51
        Me.btnStop.ImageOptions.Image = CType(resources.GetObject("btnStop.ImageOptions.Image"), System.Drawing.Image)
        Me.btnStop.ImageOptions.LargeImage = CType(resources.GetObject("btnStop.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnStop.Name = "btnStop"
        '
        'lblDataSourceType
        '
        Me.lblDataSourceType.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.lblDataSourceType.Caption = "Data Source"
        Me.lblDataSourceType.Id = 52
        Me.lblDataSourceType.Name = "lblDataSourceType"
        '
        'chkCompressNullValues
        '
        Me.chkCompressNullValues.Caption = "Compress null values"
        Me.chkCompressNullValues.Id = 74
        Me.chkCompressNullValues.Name = "chkCompressNullValues"
        '
        'btnQueryOutputType
        '
        Me.btnQueryOutputType.ActAsDropDown = True
        Me.btnQueryOutputType.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.btnQueryOutputType.Caption = "Output Type"
        Me.btnQueryOutputType.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnQueryOutputType.DropDownControl = Me.galLogparserOutputTypes
        Me.btnQueryOutputType.Id = 1
        Me.btnQueryOutputType.ImageOptions.Image = CType(resources.GetObject("btnQueryOutputType.ImageOptions.Image"), System.Drawing.Image)
        Me.btnQueryOutputType.ImageOptions.LargeImage = CType(resources.GetObject("btnQueryOutputType.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnQueryOutputType.Name = "btnQueryOutputType"
        '
        'galLogparserOutputTypes
        '
        Me.galLogparserOutputTypes.Name = "galLogparserOutputTypes"
        Me.galLogparserOutputTypes.Ribbon = Me.RibbonControl1
        '
        'btnOutputProperties
        '
        Me.btnOutputProperties.Caption = "Output Properties"
        Me.btnOutputProperties.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnOutputProperties.Id = 3
        Me.btnOutputProperties.ImageOptions.Image = CType(resources.GetObject("btnOutputProperties.ImageOptions.Image"), System.Drawing.Image)
        Me.btnOutputProperties.ImageOptions.LargeImage = CType(resources.GetObject("btnOutputProperties.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnOutputProperties.Name = "btnOutputProperties"
        Me.btnOutputProperties.Tag = "Logparser Export Properties"
        Me.btnOutputProperties.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'btnOutputChooseFile
        '
        Me.btnOutputChooseFile.Caption = "Choose Output File"
        Me.btnOutputChooseFile.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnOutputChooseFile.Id = 4
        Me.btnOutputChooseFile.ImageOptions.Image = CType(resources.GetObject("btnOutputChooseFile.ImageOptions.Image"), System.Drawing.Image)
        Me.btnOutputChooseFile.ImageOptions.LargeImage = CType(resources.GetObject("btnOutputChooseFile.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnOutputChooseFile.Name = "btnOutputChooseFile"
        Me.btnOutputChooseFile.Tag = "Output File"
        '
        'btnCopyCommandToClipboard
        '
        Me.btnCopyCommandToClipboard.Caption = "Copy MS Logparser command line to the Clipboard"
        Me.btnCopyCommandToClipboard.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnCopyCommandToClipboard.Description = "Use this command line in Windows Task Scheduler."
        Me.btnCopyCommandToClipboard.Id = 6
        Me.btnCopyCommandToClipboard.ImageOptions.Image = CType(resources.GetObject("btnCopyCommandToClipboard.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCopyCommandToClipboard.ImageOptions.LargeImage = CType(resources.GetObject("btnCopyCommandToClipboard.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnCopyCommandToClipboard.Name = "btnCopyCommandToClipboard"
        Me.btnCopyCommandToClipboard.Tag = "Copy command line to Clipboard"
        '
        'btnRunWithParameters
        '
        Me.btnRunWithParameters.Caption = "Run With Parameters"
        Me.btnRunWithParameters.Id = 28
        Me.btnRunWithParameters.ImageOptions.Image = CType(resources.GetObject("btnRunWithParameters.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRunWithParameters.ImageOptions.LargeImage = CType(resources.GetObject("btnRunWithParameters.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnRunWithParameters.Name = "btnRunWithParameters"
        Me.btnRunWithParameters.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        Me.btnRunWithParameters.Tag = "Run With Parameters"
        '
        'chkGridVisible
        '
        Me.chkGridVisible.Caption = "Show grid"
        Me.chkGridVisible.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.chkGridVisible.Id = 30
        Me.chkGridVisible.ImageOptions.Image = CType(resources.GetObject("chkGridVisible.ImageOptions.Image"), System.Drawing.Image)
        Me.chkGridVisible.ImageOptions.LargeImage = CType(resources.GetObject("chkGridVisible.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.chkGridVisible.Name = "chkGridVisible"
        Me.chkGridVisible.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        '
        'chkChartVisible
        '
        Me.chkChartVisible.Caption = "Show chart"
        Me.chkChartVisible.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.chkChartVisible.Id = 31
        Me.chkChartVisible.ImageOptions.Image = CType(resources.GetObject("chkChartVisible.ImageOptions.Image"), System.Drawing.Image)
        Me.chkChartVisible.ImageOptions.LargeImage = CType(resources.GetObject("chkChartVisible.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.chkChartVisible.Name = "chkChartVisible"
        Me.chkChartVisible.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        '
        'chkPivotGridVisible
        '
        Me.chkPivotGridVisible.Caption = "Show pivot grid"
        Me.chkPivotGridVisible.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.chkPivotGridVisible.Id = 32
        Me.chkPivotGridVisible.Name = "chkPivotGridVisible"
        '
        'chkPivotChartVisible
        '
        Me.chkPivotChartVisible.Caption = "Show pivot chart"
        Me.chkPivotChartVisible.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.chkPivotChartVisible.Id = 33
        Me.chkPivotChartVisible.Name = "chkPivotChartVisible"
        '
        'chkGroupedView
        '
        Me.chkGroupedView.Caption = "Grouped view"
        Me.chkGroupedView.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.chkGroupedView.Id = 36
        Me.chkGroupedView.Name = "chkGroupedView"
        '
        'lstLayouts
        '
        Me.lstLayouts.Caption = "Layouts"
        Me.lstLayouts.Id = 54
        Me.lstLayouts.ImageOptions.Image = CType(resources.GetObject("lstLayouts.ImageOptions.Image"), System.Drawing.Image)
        Me.lstLayouts.ImageOptions.LargeImage = CType(resources.GetObject("lstLayouts.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.lstLayouts.Name = "lstLayouts"
        '
        'chkEditorVisible
        '
        Me.chkEditorVisible.Caption = "Show query editor"
        Me.chkEditorVisible.Id = 96
        Me.chkEditorVisible.ImageOptions.Image = CType(resources.GetObject("chkEditorVisible.ImageOptions.Image"), System.Drawing.Image)
        Me.chkEditorVisible.ImageOptions.LargeImage = CType(resources.GetObject("chkEditorVisible.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.chkEditorVisible.Name = "chkEditorVisible"
        '
        'chkDashboardVisible
        '
        Me.chkDashboardVisible.Caption = "Show dashboard"
        Me.chkDashboardVisible.Id = 119
        Me.chkDashboardVisible.ImageOptions.Image = CType(resources.GetObject("chkDashboardVisible.ImageOptions.Image"), System.Drawing.Image)
        Me.chkDashboardVisible.ImageOptions.LargeImage = CType(resources.GetObject("chkDashboardVisible.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.chkDashboardVisible.Name = "chkDashboardVisible"
        '
        'BarButtonItem18
        '
        BarButtonItem18.Caption = "Open Default Report"
        BarButtonItem18.Id = 134
        BarButtonItem18.ImageOptions.Image = CType(resources.GetObject("BarButtonItem18.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem18.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem18.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem18.Name = "BarButtonItem18"
        BarButtonItem18.Tag = "Open Report"
        '
        'BarButtonItem30
        '
        BarButtonItem30.Caption = "Open WYSIWYG Report Designer"
        BarButtonItem30.Id = 135
        BarButtonItem30.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem30.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem30.Name = "BarButtonItem30"
        BarButtonItem30.Tag = "WYSIWYG Report Designer"
        '
        'BarButtonItem31
        '
        BarButtonItem31.Caption = "Clear Chart Layout"
        BarButtonItem31.Id = 30
        BarButtonItem31.ImageOptions.Image = CType(resources.GetObject("BarButtonItem31.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem31.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem31.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem31.Name = "BarButtonItem31"
        BarButtonItem31.Tag = "Clear Chart Layout"
        '
        'BarButtonItem35
        '
        BarButtonItem35.Caption = "Copy Dashboard Image"
        BarButtonItem35.Id = 4
        BarButtonItem35.ImageOptions.Image = CType(resources.GetObject("BarButtonItem35.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem35.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem35.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem35.Name = "BarButtonItem35"
        BarButtonItem35.Tag = "Copy Dashboard Image To Clipboard"
        '
        'BarButtonItem36
        '
        BarButtonItem36.Caption = "Clear Grid Layout"
        BarButtonItem36.Id = 5
        BarButtonItem36.ImageOptions.Image = CType(resources.GetObject("BarButtonItem36.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem36.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem36.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem36.Name = "BarButtonItem36"
        BarButtonItem36.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        BarButtonItem36.Tag = "Clear Grid Layout"
        '
        'BarButtonItem37
        '
        BarButtonItem37.Caption = "Insert ""QUERY PROPERTIES"" in the Query Editor"
        BarButtonItem37.Id = 18
        BarButtonItem37.ImageOptions.Image = CType(resources.GetObject("BarButtonItem37.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem37.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem37.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem37.Name = "BarButtonItem37"
        BarButtonItem37.Tag = "Insert Current Query Properties in the Query Editor"
        BarButtonItem37.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarButtonItem38
        '
        BarButtonItem38.Caption = "Save Dashboard Image"
        BarButtonItem38.Id = 23
        BarButtonItem38.ImageOptions.Image = CType(resources.GetObject("BarButtonItem38.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem38.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem38.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem38.Name = "BarButtonItem38"
        BarButtonItem38.Tag = "Save Dashboard Image"
        '
        'BarButtonItem39
        '
        BarButtonItem39.Caption = "Export Dashboard"
        BarButtonItem39.Id = 25
        BarButtonItem39.ImageOptions.Image = CType(resources.GetObject("BarButtonItem39.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem39.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem39.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem39.Name = "BarButtonItem39"
        BarButtonItem39.Tag = "Save Dashboard Document"
        '
        'BarButtonItem40
        '
        BarButtonItem40.Caption = "Export Default Report"
        BarButtonItem40.Id = 26
        BarButtonItem40.ImageOptions.Image = CType(resources.GetObject("BarButtonItem40.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem40.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem40.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem40.Name = "BarButtonItem40"
        BarButtonItem40.Tag = "Export Default Report"
        '
        'BarButtonItem42
        '
        BarButtonItem42.Caption = "Open Report File..."
        BarButtonItem42.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem42.Id = 39
        BarButtonItem42.ImageOptions.Image = CType(resources.GetObject("BarButtonItem42.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem42.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem42.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem42.Name = "BarButtonItem42"
        BarButtonItem42.Tag = "Open Report File"
        '
        'BarButtonItem1
        '
        BarButtonItem1.Caption = "Save grid layout to query (grid and column settings). Remember to save the query " &
    "to reuse this layout."
        BarButtonItem1.Id = 150
        BarButtonItem1.ImageOptions.Image = CType(resources.GetObject("BarButtonItem1.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem1.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem1.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem1.Name = "BarButtonItem1"
        BarButtonItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        BarButtonItem1.Tag = "Save Grid Layout"
        '
        'btnChartDesigner
        '
        btnChartDesigner.Caption = "Chart Designer"
        btnChartDesigner.Id = 154
        btnChartDesigner.ImageOptions.SvgImage = CType(resources.GetObject("btnChartDesigner.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        btnChartDesigner.Name = "btnChartDesigner"
        btnChartDesigner.Tag = "Chart Designer"
        btnChartDesigner.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarButtonItem43
        '
        BarButtonItem43.Caption = "Share Results"
        BarButtonItem43.Id = 156
        BarButtonItem43.ImageOptions.Image = CType(resources.GetObject("BarButtonItem43.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem43.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem43.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem43.Name = "BarButtonItem43"
        BarButtonItem43.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        BarButtonItem43.Tag = "Share"
        '
        'btnChartWizard
        '
        Me.btnChartWizard.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.btnChartWizard.Caption = "Chart Wizard"
        Me.btnChartWizard.DropDownControl = Me.PopupMenu1
        Me.btnChartWizard.Id = 117
        Me.btnChartWizard.ImageOptions.SvgImage = CType(resources.GetObject("btnChartWizard.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnChartWizard.Name = "btnChartWizard"
        Me.btnChartWizard.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        Me.btnChartWizard.Tag = "Chart Wizard"
        '
        'PopupMenu1
        '
        Me.PopupMenu1.ItemLinks.Add(btnChartDesigner)
        Me.PopupMenu1.ItemLinks.Add(Me.BarButtonItem45)
        Me.PopupMenu1.ItemLinks.Add(BarButtonItem16, True)
        Me.PopupMenu1.ItemLinks.Add(BarButtonItem17)
        Me.PopupMenu1.ItemLinks.Add(BarButtonItem31)
        Me.PopupMenu1.Name = "PopupMenu1"
        Me.PopupMenu1.Ribbon = Me.RibbonControl1
        '
        'BarButtonItem45
        '
        Me.BarButtonItem45.Caption = "Chart Wizard"
        Me.BarButtonItem45.Id = 168
        Me.BarButtonItem45.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem45.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarButtonItem45.Name = "BarButtonItem45"
        Me.BarButtonItem45.Tag = "Chart Wizard"
        '
        'btnTreeMap
        '
        Me.btnTreeMap.Caption = "Open TreeMap Viewer"
        Me.btnTreeMap.Id = 154
        Me.btnTreeMap.ImageOptions.SvgImage = CType(resources.GetObject("btnTreeMap.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnTreeMap.Name = "btnTreeMap"
        Me.btnTreeMap.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        Me.btnTreeMap.Tag = "TreeMap"
        '
        'pageQuery
        '
        Me.pageQuery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.grpRunQuery, Me.grpQueryProperties, Me.grpOutputProperites})
        Me.pageQuery.ImageOptions.Image = CType(resources.GetObject("pageQuery.ImageOptions.Image"), System.Drawing.Image)
        Me.pageQuery.MergeOrder = 1
        Me.pageQuery.Name = "pageQuery"
        Me.pageQuery.Text = "Query"
        '
        'grpRunQuery
        '
        Me.grpRunQuery.ItemLinks.Add(Me.btnRunQuery)
        Me.grpRunQuery.ItemLinks.Add(Me.btnRunWithParameters)
        Me.grpRunQuery.ItemLinks.Add(Me.btnSaveQuery, True)
        Me.grpRunQuery.ItemLinks.Add(BarButtonItem1, True)
        Me.grpRunQuery.ItemLinks.Add(BarButtonItem36)
        Me.grpRunQuery.Name = "grpRunQuery"
        Me.grpRunQuery.Text = "Query"
        '
        'grpQueryProperties
        '
        Me.grpQueryProperties.ItemLinks.Add(Me.btnQueryType)
        Me.grpQueryProperties.ItemLinks.Add(Me.btnInputProperties)
        Me.grpQueryProperties.Name = "grpQueryProperties"
        Me.grpQueryProperties.Text = "Query Properties"
        '
        'grpOutputProperites
        '
        Me.grpOutputProperites.ItemLinks.Add(Me.btnQueryOutputType)
        Me.grpOutputProperites.ItemLinks.Add(Me.btnOutputProperties)
        Me.grpOutputProperites.ItemLinks.Add(Me.btnOutputChooseFile)
        Me.grpOutputProperites.Name = "grpOutputProperites"
        Me.grpOutputProperites.Text = "Output Properties (only for MS Logparser queries)"
        '
        'pageDataView
        '
        Me.pageDataView.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.grpLayout, Me.grpChartAndDashboard})
        Me.pageDataView.ImageOptions.Image = CType(resources.GetObject("pageDataView.ImageOptions.Image"), System.Drawing.Image)
        Me.pageDataView.MergeOrder = 2
        Me.pageDataView.Name = "pageDataView"
        Me.pageDataView.Text = "Data View"
        '
        'grpLayout
        '
        Me.grpLayout.ItemLinks.Add(Me.lstLayouts)
        Me.grpLayout.ItemLinks.Add(Me.chkEditorVisible, True)
        Me.grpLayout.ItemLinks.Add(Me.chkGridVisible)
        Me.grpLayout.ItemLinks.Add(Me.chkChartVisible)
        Me.grpLayout.ItemLinks.Add(Me.chkDashboardVisible)
        Me.grpLayout.Name = "grpLayout"
        Me.grpLayout.Text = "Layout"
        '
        'grpChartAndDashboard
        '
        Me.grpChartAndDashboard.ItemLinks.Add(Me.btnChartWizard)
        Me.grpChartAndDashboard.ItemLinks.Add(BarButtonItem3)
        Me.grpChartAndDashboard.Name = "grpChartAndDashboard"
        Me.grpChartAndDashboard.Text = "Chart and Dashboard Properties"
        '
        'pageReportAndAnalysis
        '
        Me.pageReportAndAnalysis.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.grpInteractiveAnalysis, Me.grpReportDesigner, Me.grpPreviewReports})
        Me.pageReportAndAnalysis.ImageOptions.Image = CType(resources.GetObject("pageReportAndAnalysis.ImageOptions.Image"), System.Drawing.Image)
        Me.pageReportAndAnalysis.MergeOrder = 3
        Me.pageReportAndAnalysis.Name = "pageReportAndAnalysis"
        Me.pageReportAndAnalysis.Text = "Reports and Analysis"
        '
        'grpInteractiveAnalysis
        '
        Me.grpInteractiveAnalysis.ItemLinks.Add(BarButtonItem23)
        Me.grpInteractiveAnalysis.ItemLinks.Add(Me.btnTreeMap)
        Me.grpInteractiveAnalysis.Name = "grpInteractiveAnalysis"
        Me.grpInteractiveAnalysis.Text = "Interactive Analysis"
        '
        'grpReportDesigner
        '
        Me.grpReportDesigner.ItemLinks.Add(BarButtonItem30)
        Me.grpReportDesigner.ItemLinks.Add(BarButtonItem42)
        Me.grpReportDesigner.Name = "grpReportDesigner"
        Me.grpReportDesigner.Text = "Report Designers"
        '
        'grpPreviewReports
        '
        Me.grpPreviewReports.ItemLinks.Add(BarButtonItem18, True)
        Me.grpPreviewReports.ItemLinks.Add(BarButtonItem40)
        Me.grpPreviewReports.Name = "grpPreviewReports"
        Me.grpPreviewReports.Text = "Preview Reports"
        '
        'pageExport
        '
        Me.pageExport.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {RibbonPageGroup14, RibbonPageGroup2, RibbonPageGroup9, RibbonPageGroup10})
        Me.pageExport.ImageOptions.Image = CType(resources.GetObject("pageExport.ImageOptions.Image"), System.Drawing.Image)
        Me.pageExport.MergeOrder = 4
        Me.pageExport.Name = "pageExport"
        Me.pageExport.Text = "Export"
        '
        'RibbonPageGroup14
        '
        RibbonPageGroup14.ItemLinks.Add(Print)
        RibbonPageGroup14.ItemLinks.Add(BarButtonItem43)
        RibbonPageGroup14.Name = "RibbonPageGroup14"
        RibbonPageGroup14.Text = "Printing and Sharing"
        '
        'RibbonPageGroup2
        '
        RibbonPageGroup2.ItemLinks.Add(BarButtonItem2)
        RibbonPageGroup2.ItemLinks.Add(BarButtonItem26)
        RibbonPageGroup2.Name = "Export"
        RibbonPageGroup2.Text = "Export Grid Results"
        '
        'RibbonPageGroup9
        '
        RibbonPageGroup9.ItemLinks.Add(BarButtonItem35)
        RibbonPageGroup9.ItemLinks.Add(BarButtonItem38)
        RibbonPageGroup9.Name = "RibbonPageGroup9"
        RibbonPageGroup9.Text = "Save Images"
        '
        'RibbonPageGroup10
        '
        RibbonPageGroup10.ItemLinks.Add(BarButtonItem25)
        RibbonPageGroup10.ItemLinks.Add(BarButtonItem39)
        RibbonPageGroup10.Name = "RibbonPageGroup10"
        RibbonPageGroup10.Text = "Document Export (PDF, Html, Rtf, Mht, etc.)"
        '
        'pageTools
        '
        Me.pageTools.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {RibbonPageGroup3, Me.grpTools})
        Me.pageTools.ImageOptions.Image = CType(resources.GetObject("pageTools.ImageOptions.Image"), System.Drawing.Image)
        Me.pageTools.MergeOrder = 5
        Me.pageTools.Name = "pageTools"
        Me.pageTools.Text = "Tools"
        '
        'RibbonPageGroup3
        '
        RibbonPageGroup3.ItemLinks.Add(BarButtonItem19)
        RibbonPageGroup3.ItemLinks.Add(BarButtonItem37)
        RibbonPageGroup3.Name = "RibbonPageGroup3"
        RibbonPageGroup3.Text = "Insert Text in Editor"
        '
        'grpTools
        '
        Me.grpTools.ItemLinks.Add(Me.btnCopyCommandToClipboard, True)
        Me.grpTools.Name = "grpTools"
        Me.grpTools.Text = "Various Tools"
        '
        'RepositoryItemGridLookUpEdit1
        '
        Me.RepositoryItemGridLookUpEdit1.AutoHeight = False
        Me.RepositoryItemGridLookUpEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemGridLookUpEdit1.Name = "RepositoryItemGridLookUpEdit1"
        Me.RepositoryItemGridLookUpEdit1.PopupView = Me.RepositoryItemGridLookUpEdit1View
        '
        'RepositoryItemGridLookUpEdit1View
        '
        Me.RepositoryItemGridLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.RepositoryItemGridLookUpEdit1View.Name = "RepositoryItemGridLookUpEdit1View"
        Me.RepositoryItemGridLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.RepositoryItemGridLookUpEdit1View.OptionsView.ShowGroupPanel = False
        '
        'RepositoryItemSearchLookUpEdit1
        '
        Me.RepositoryItemSearchLookUpEdit1.AutoHeight = False
        Me.RepositoryItemSearchLookUpEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemSearchLookUpEdit1.Name = "RepositoryItemSearchLookUpEdit1"
        Me.RepositoryItemSearchLookUpEdit1.PopupView = Me.RepositoryItemSearchLookUpEdit1View
        '
        'RepositoryItemSearchLookUpEdit1View
        '
        Me.RepositoryItemSearchLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.RepositoryItemSearchLookUpEdit1View.Name = "RepositoryItemSearchLookUpEdit1View"
        Me.RepositoryItemSearchLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.RepositoryItemSearchLookUpEdit1View.OptionsView.ShowGroupPanel = False
        '
        'StatusBar
        '
        Me.StatusBar.HideWhenMerging = DevExpress.Utils.DefaultBoolean.[False]
        Me.StatusBar.ItemLinks.Add(Me.lblStatusBarText)
        Me.StatusBar.ItemLinks.Add(Me.lblDataSourceType, True)
        Me.StatusBar.ItemLinks.Add(Me.btnStop, True)
        Me.StatusBar.ItemLinks.Add(StatusBarItem3)
        Me.StatusBar.Location = New System.Drawing.Point(0, 646)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Ribbon = Me.RibbonControl1
        Me.StatusBar.Size = New System.Drawing.Size(1382, 31)
        '
        'BackstageViewTabItem1
        '
        BackstageViewTabItem1.Caption = "BackstageViewTabItem1"
        BackstageViewTabItem1.Name = "BackstageViewTabItem1"
        '
        'BackstageViewButtonItem1
        '
        BackstageViewButtonItem1.Caption = "BackstageViewButtonItem1"
        BackstageViewButtonItem1.Name = "BackstageViewButtonItem1"
        '
        'BackstageViewButtonItem2
        '
        BackstageViewButtonItem2.Caption = "BackstageViewButtonItem2"
        BackstageViewButtonItem2.Name = "BackstageViewButtonItem2"
        '
        'BackstageViewTabItem2
        '
        BackstageViewTabItem2.Caption = "BackstageViewTabItem2"
        BackstageViewTabItem2.Name = "BackstageViewTabItem2"
        '
        'BackstageViewButtonItem3
        '
        BackstageViewButtonItem3.Caption = "BackstageViewButtonItem3"
        BackstageViewButtonItem3.Name = "BackstageViewButtonItem3"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.AllowDrop = True
        Me.LayoutControl1.Controls.Add(Me.chrtResultsChart)
        Me.LayoutControl1.Controls.Add(Me.grdReport)
        Me.LayoutControl1.Controls.Add(Me.ucDashboardViewerEx)
        Me.LayoutControl1.Controls.Add(Me.txtCommand)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.HiddenItems.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup6, Me.LayoutControlGroup7, Me.tabDashboard})
        Me.LayoutControl1.Images = Me.SvgImageCollection1
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 146)
        Me.LayoutControl1.MenuManager = Me.RibbonControl1
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(962, 440, 626, 486))
        Me.LayoutControl1.OptionsCustomizationForm.ShowPropertyGrid = True
        Me.LayoutControl1.OptionsFocus.AllowFocusControlOnLabelClick = True
        Me.LayoutControl1.OptionsFocus.MoveFocusRightToLeft = False
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(1382, 500)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LPL Layout"
        '
        'chrtResultsChart
        '
        Me.chrtResultsChart.AnimationStartMode = DevExpress.XtraCharts.ChartAnimationMode.OnLoad
        Me.chrtResultsChart.CrosshairOptions.ShowArgumentLabels = True
        Me.chrtResultsChart.CrosshairOptions.ShowArgumentLine = False
        Me.chrtResultsChart.CrosshairOptions.ShowCrosshairLabels = False
        Me.chrtResultsChart.CrosshairOptions.ShowValueLabels = True
        Me.chrtResultsChart.Legend.Name = "Default Legend"
        Me.chrtResultsChart.Location = New System.Drawing.Point(1, 290)
        Me.chrtResultsChart.Name = "chrtResultsChart"
        Me.chrtResultsChart.OptionsPrint.ImageFormat = DevExpress.XtraCharts.Printing.PrintImageFormat.Metafile
        Me.chrtResultsChart.SeriesSerializable = New DevExpress.XtraCharts.Series(-1) {}
        Me.chrtResultsChart.Size = New System.Drawing.Size(1376, 205)
        Me.chrtResultsChart.TabIndex = 1
        '
        'grdReport
        '
        Me.grdReport.ActiveGridControl = Nothing
        Me.grdReport.ActiveGridView = Nothing
        Me.grdReport.Caption = "Data Grid"
        Me.grdReport.DataSource = Nothing
        Me.grdReport.DoubleClickCommandString = Nothing
        Me.grdReport.ExportCurrentViewOnly = False
        Me.grdReport.GridLayout = Nothing
        Me.grdReport.Location = New System.Drawing.Point(1, 290)
        Me.grdReport.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.grdReport.Name = "grdReport"
        Me.grdReport.ShowFindPanelOnView = True
        Me.grdReport.ShowRelationshipChildTables = True
        Me.grdReport.Size = New System.Drawing.Size(1376, 205)
        Me.grdReport.TabIndex = 4
        Me.grdReport.UsePrintingSystem = True
        '
        'ucDashboardViewerEx
        '
        Me.ucDashboardViewerEx.AllowPrintDashboardItems = True
        Me.ucDashboardViewerEx.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.ucDashboardViewerEx.Appearance.Options.UseBackColor = True
        Me.ucDashboardViewerEx.Location = New System.Drawing.Point(1, 290)
        Me.ucDashboardViewerEx.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ucDashboardViewerEx.Name = "ucDashboardViewerEx"
        Me.ucDashboardViewerEx.Size = New System.Drawing.Size(1376, 205)
        Me.ucDashboardViewerEx.TabIndex = 5
        '
        'txtCommand
        '
        Me.txtCommand.AllowDrop = True
        Me.txtCommand.EnableEditMode = True
        Me.txtCommand.FileTruncated = False
        Me.txtCommand.Location = New System.Drawing.Point(0, 0)
        Me.txtCommand.LplMode = True
        Me.txtCommand.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtCommand.Name = "txtCommand"
        Me.txtCommand.ReadOnlyMode = False
        Me.txtCommand.Size = New System.Drawing.Size(1382, 259)
        Me.txtCommand.TabIndex = 0
        '
        'LayoutControlGroup6
        '
        Me.LayoutControlGroup6.CustomizationFormText = "Result Grid"
        Me.LayoutControlGroup6.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup6.Name = "LayoutControlGroup6"
        Me.LayoutControlGroup6.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup6.Size = New System.Drawing.Size(1029, 661)
        Me.LayoutControlGroup6.Text = "Result Grid"
        '
        'LayoutControlGroup7
        '
        Me.LayoutControlGroup7.CustomizationFormText = "Chart"
        Me.LayoutControlGroup7.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup7.Name = "LayoutControlGroup7"
        Me.LayoutControlGroup7.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup7.Size = New System.Drawing.Size(1029, 661)
        Me.LayoutControlGroup7.Text = "Chart"
        '
        'tabDashboard
        '
        Me.tabDashboard.CaptionImageOptions.ImageIndex = 6
        Me.tabDashboard.CustomizationFormText = "Dashboard"
        Me.tabDashboard.ExpandButtonVisible = True
        Me.tabDashboard.Location = New System.Drawing.Point(263, 5)
        Me.tabDashboard.Name = "tabDashboard"
        Me.tabDashboard.OptionsItemText.TextToControlDistance = 2
        Me.tabDashboard.Size = New System.Drawing.Size(263, 702)
        Me.tabDashboard.Text = "Dashboard"
        Me.tabDashboard.TextLocation = DevExpress.Utils.Locations.Top
        '
        'SvgImageCollection1
        '
        Me.SvgImageCollection1.Add("datasource", "image://svgimages/snap/datasource.svg")
        Me.SvgImageCollection1.Add("actions_table", "image://svgimages/icon builder/actions_table.svg")
        Me.SvgImageCollection1.Add("chart", "image://svgimages/chart/chart.svg")
        Me.SvgImageCollection1.Add("dashboarddesigner", "image://svgimages/dashboards/dashboarddesigner.svg")
        '
        'Root
        '
        Me.Root.AppearanceGroup.Options.UseFont = True
        Me.Root.AppearanceItemCaption.Options.UseFont = True
        Me.Root.AppearanceTabPage.Header.Options.UseFont = True
        Me.Root.AppearanceTabPage.HeaderActive.Options.UseFont = True
        Me.Root.AppearanceTabPage.HeaderDisabled.Options.UseFont = True
        Me.Root.AppearanceTabPage.HeaderHotTracked.Options.UseFont = True
        Me.Root.AppearanceTabPage.PageClient.Options.UseFont = True
        Me.Root.CustomizationFormText = "Root"
        Me.Root.DefaultLayoutType = DevExpress.XtraLayout.Utils.LayoutType.Horizontal
        Me.Root.ExpandButtonVisible = True
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.item2, Me.item1, Me.LayoutControlGroup8})
        Me.Root.Name = "Root"
        Me.Root.OptionsItemText.TextToControlDistance = 2
        Me.Root.OptionsPrint.AppearanceGroupCaption.Options.UseFont = True
        Me.Root.OptionsPrint.AppearanceItemCaption.Options.UseFont = True
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(1382, 500)
        '
        'item2
        '
        Me.item2.CaptionImageOptions.ImageIndex = 0
        Me.item2.CustomizationFormText = "Query"
        Me.item2.ExpandButtonVisible = True
        Me.item2.GroupBordersVisible = False
        Me.item2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem2})
        Me.item2.Location = New System.Drawing.Point(0, 0)
        Me.item2.Name = "item2"
        Me.item2.OptionsItemText.TextToControlDistance = 2
        Me.item2.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.item2.Size = New System.Drawing.Size(1382, 259)
        Me.item2.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.item2.Text = "Query"
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.txtCommand
        Me.LayoutControlItem2.CustomizationFormText = "Query"
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlItem2.Size = New System.Drawing.Size(1382, 259)
        Me.LayoutControlItem2.Text = "Query"
        Me.LayoutControlItem2.TextLocation = DevExpress.Utils.Locations.Left
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'item1
        '
        Me.item1.AllowHotTrack = True
        Me.item1.CustomizationFormText = "item1"
        Me.item1.Location = New System.Drawing.Point(0, 259)
        Me.item1.Name = "item1"
        Me.item1.Size = New System.Drawing.Size(1382, 5)
        '
        'LayoutControlGroup8
        '
        Me.LayoutControlGroup8.CaptionImageOptions.ImageIndex = 2
        Me.LayoutControlGroup8.CustomizationFormText = "Data"
        Me.LayoutControlGroup8.ExpandButtonVisible = True
        Me.LayoutControlGroup8.GroupBordersVisible = False
        Me.LayoutControlGroup8.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.item6})
        Me.LayoutControlGroup8.Location = New System.Drawing.Point(0, 264)
        Me.LayoutControlGroup8.Name = "LayoutControlGroup8"
        Me.LayoutControlGroup8.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup8.Size = New System.Drawing.Size(1382, 236)
        Me.LayoutControlGroup8.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup8.Text = "Data"
        '
        'item6
        '
        Me.item6.CustomizationFormText = "Tab"
        Me.item6.Location = New System.Drawing.Point(0, 0)
        Me.item6.Name = "item6"
        Me.item6.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.item6.SelectedTabPage = Me.LayoutControlGroup3
        Me.item6.Size = New System.Drawing.Size(1382, 236)
        Me.item6.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.item6.TabPages.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup3, Me.LayoutControlGroup2, Me.LayoutControlGroup1})
        '
        'LayoutControlGroup3
        '
        Me.LayoutControlGroup3.CaptionImageOptions.ImageIndex = 1
        Me.LayoutControlGroup3.CustomizationFormText = "Grid"
        Me.LayoutControlGroup3.ExpandButtonVisible = True
        Me.LayoutControlGroup3.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem4})
        Me.LayoutControlGroup3.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup3.Name = "LayoutControlGroup3"
        Me.LayoutControlGroup3.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup3.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup3.Size = New System.Drawing.Size(1376, 205)
        Me.LayoutControlGroup3.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup3.Text = "Grid"
        Me.LayoutControlGroup3.TextLocation = DevExpress.Utils.Locations.Top
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.grdReport
        Me.LayoutControlItem4.CustomizationFormText = "LayoutControlItem4"
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlItem4.Size = New System.Drawing.Size(1376, 205)
        Me.LayoutControlItem4.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = False
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.CaptionImageOptions.ImageIndex = 2
        Me.LayoutControlGroup2.CustomizationFormText = "Chart"
        Me.LayoutControlGroup2.ExpandButtonVisible = True
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem3})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup2.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(1376, 205)
        Me.LayoutControlGroup2.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup2.Text = "Chart"
        Me.LayoutControlGroup2.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlGroup2.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.OnlyInCustomization
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.chrtResultsChart
        Me.LayoutControlItem3.CustomizationFormText = "LayoutControlItem3"
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlItem3.Size = New System.Drawing.Size(1376, 205)
        Me.LayoutControlItem3.TextLocation = DevExpress.Utils.Locations.Left
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.CaptionImageOptions.ImageIndex = 3
        Me.LayoutControlGroup1.CustomizationFormText = "Dashboard"
        Me.LayoutControlGroup1.ExpandButtonVisible = True
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem5})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(1376, 205)
        Me.LayoutControlGroup1.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup1.Text = "Dashboard"
        Me.LayoutControlGroup1.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlGroup1.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.OnlyInCustomization
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.ucDashboardViewerEx
        Me.LayoutControlItem5.CustomizationFormText = "LayoutControlItem5"
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlItem5.Size = New System.Drawing.Size(1376, 205)
        Me.LayoutControlItem5.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem5.TextVisible = False
        '
        'LayoutControlGroup12
        '
        Me.LayoutControlGroup12.AppearanceGroup.Options.UseFont = True
        Me.LayoutControlGroup12.AppearanceItemCaption.Options.UseFont = True
        Me.LayoutControlGroup12.AppearanceTabPage.Header.Options.UseFont = True
        Me.LayoutControlGroup12.AppearanceTabPage.HeaderActive.Options.UseFont = True
        Me.LayoutControlGroup12.AppearanceTabPage.HeaderDisabled.Options.UseFont = True
        Me.LayoutControlGroup12.AppearanceTabPage.HeaderHotTracked.Options.UseFont = True
        Me.LayoutControlGroup12.AppearanceTabPage.PageClient.Options.UseFont = True
        Me.LayoutControlGroup12.CustomizationFormText = "Result Grid"
        Me.LayoutControlGroup12.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup12.Name = "LayoutControlGroup12"
        Me.LayoutControlGroup12.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup12.Size = New System.Drawing.Size(1029, 661)
        Me.LayoutControlGroup12.Text = "Result Grid"
        '
        'LayoutControlGroup13
        '
        Me.LayoutControlGroup13.AppearanceGroup.Options.UseFont = True
        Me.LayoutControlGroup13.AppearanceItemCaption.Options.UseFont = True
        Me.LayoutControlGroup13.AppearanceTabPage.Header.Options.UseFont = True
        Me.LayoutControlGroup13.AppearanceTabPage.HeaderActive.Options.UseFont = True
        Me.LayoutControlGroup13.AppearanceTabPage.HeaderDisabled.Options.UseFont = True
        Me.LayoutControlGroup13.AppearanceTabPage.HeaderHotTracked.Options.UseFont = True
        Me.LayoutControlGroup13.AppearanceTabPage.PageClient.Options.UseFont = True
        Me.LayoutControlGroup13.CustomizationFormText = "Chart"
        Me.LayoutControlGroup13.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup13.Name = "LayoutControlGroup13"
        Me.LayoutControlGroup13.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup13.Size = New System.Drawing.Size(1029, 661)
        Me.LayoutControlGroup13.Text = "Chart"
        '
        'item3
        '
        Me.item3.CustomizationFormText = "Chart"
        Me.item3.ExpandButtonVisible = True
        Me.item3.Location = New System.Drawing.Point(526, 0)
        Me.item3.Name = "item3"
        Me.item3.OptionsItemText.TextToControlDistance = 2
        Me.item3.Size = New System.Drawing.Size(527, 252)
        Me.item3.Text = "Chart"
        '
        'item4
        '
        Me.item4.CustomizationFormText = "Grid"
        Me.item4.ExpandButtonVisible = True
        Me.item4.Location = New System.Drawing.Point(526, 257)
        Me.item4.Name = "item4"
        Me.item4.OptionsItemText.TextToControlDistance = 2
        Me.item4.Size = New System.Drawing.Size(527, 195)
        Me.item4.Text = "Grid"
        '
        'BarButtonItem6
        '
        Me.BarButtonItem6.Caption = "Save to File"
        Me.BarButtonItem6.Id = 8
        Me.BarButtonItem6.Name = "BarButtonItem6"
        '
        'BackstageViewItemSeparator1
        '
        Me.BackstageViewItemSeparator1.Name = "BackstageViewItemSeparator1"
        '
        'BackstageViewTabItem3
        '
        Me.BackstageViewTabItem3.Caption = "BackstageViewTabItem3"
        Me.BackstageViewTabItem3.Name = "BackstageViewTabItem3"
        '
        'BackstageViewItemSeparator2
        '
        Me.BackstageViewItemSeparator2.Name = "BackstageViewItemSeparator2"
        '
        'BackstageViewTabItem4
        '
        Me.BackstageViewTabItem4.Caption = "BackstageViewTabItem4"
        Me.BackstageViewTabItem4.Name = "BackstageViewTabItem4"
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'BarCheckItem1
        '
        Me.BarCheckItem1.Caption = "Show chart"
        Me.BarCheckItem1.Id = 73
        Me.BarCheckItem1.Name = "BarCheckItem1"
        '
        'BarCheckItem2
        '
        Me.BarCheckItem2.Caption = "Show chart"
        Me.BarCheckItem2.Id = 73
        Me.BarCheckItem2.Name = "BarCheckItem2"
        '
        'laytTabGroupGrid
        '
        Me.laytTabGroupGrid.CaptionImageOptions.Image = CType(resources.GetObject("laytTabGroupGrid.CaptionImageOptions.Image"), System.Drawing.Image)
        Me.laytTabGroupGrid.CustomizationFormText = "Result Grid"
        Me.laytTabGroupGrid.Location = New System.Drawing.Point(0, 0)
        Me.laytTabGroupGrid.Name = "item4"
        Me.laytTabGroupGrid.OptionsItemText.TextToControlDistance = 2
        Me.laytTabGroupGrid.Size = New System.Drawing.Size(1029, 661)
        Me.laytTabGroupGrid.Text = "Result Grid"
        '
        'laytTabGroupChart
        '
        Me.laytTabGroupChart.CaptionImageOptions.Image = CType(resources.GetObject("laytTabGroupChart.CaptionImageOptions.Image"), System.Drawing.Image)
        Me.laytTabGroupChart.CustomizationFormText = "Chart"
        Me.laytTabGroupChart.Location = New System.Drawing.Point(0, 0)
        Me.laytTabGroupChart.Name = "laytTabGroupChart"
        Me.laytTabGroupChart.OptionsItemText.TextToControlDistance = 2
        Me.laytTabGroupChart.Size = New System.Drawing.Size(1029, 661)
        Me.laytTabGroupChart.Text = "Chart"
        '
        'WorkspaceManager1
        '
        Me.WorkspaceManager1.TargetControl = Me.RibbonControl1
        Me.WorkspaceManager1.TransitionType = PushTransition1
        '
        'LayoutControlGroup14
        '
        Me.LayoutControlGroup14.CustomizationFormText = "Chart"
        Me.LayoutControlGroup14.ExpandButtonVisible = True
        Me.LayoutControlGroup14.Location = New System.Drawing.Point(526, 0)
        Me.LayoutControlGroup14.Name = "LayoutControlGroup14"
        Me.LayoutControlGroup14.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup14.Size = New System.Drawing.Size(527, 252)
        Me.LayoutControlGroup14.Text = "Chart"
        '
        'LayoutControlGroup15
        '
        Me.LayoutControlGroup15.CustomizationFormText = "Grid"
        Me.LayoutControlGroup15.ExpandButtonVisible = True
        Me.LayoutControlGroup15.Location = New System.Drawing.Point(526, 257)
        Me.LayoutControlGroup15.Name = "LayoutControlGroup15"
        Me.LayoutControlGroup15.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup15.Size = New System.Drawing.Size(527, 195)
        Me.LayoutControlGroup15.Text = "Grid"
        '
        'LayoutControlGroup4
        '
        Me.LayoutControlGroup4.CustomizationFormText = "Result Grid"
        Me.LayoutControlGroup4.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup4.Name = "LayoutControlGroup4"
        Me.LayoutControlGroup4.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup4.Size = New System.Drawing.Size(1029, 661)
        Me.LayoutControlGroup4.Text = "Result Grid"
        '
        'LayoutControlGroup5
        '
        Me.LayoutControlGroup5.CustomizationFormText = "Chart"
        Me.LayoutControlGroup5.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup5.Name = "LayoutControlGroup5"
        Me.LayoutControlGroup5.OptionsItemText.TextToControlDistance = 2
        Me.LayoutControlGroup5.Size = New System.Drawing.Size(1029, 661)
        Me.LayoutControlGroup5.Text = "Chart"
        '
        'frmLogReportCommand
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(1382, 677)
        Me.Controls.Add(Me.LayoutControl1)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.RibbonControl1)
        Me.Name = "frmLogReportCommand"
        Me.Ribbon = Me.RibbonControl1
        Me.ShowIcon = False
        Me.StatusBar = Me.StatusBar
        Me.Text = "Query"
        CType(Me.activityIndicator, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.galQueryTypes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.galLogparserOutputTypes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemGridLookUpEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemGridLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSearchLookUpEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.chrtResultsChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ucDashboardViewerEx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabDashboard, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SvgImageCollection1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.item2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.item1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.item6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.item3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.item4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.laytTabGroupGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.laytTabGroupChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
