Partial Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim BarButtonItem21 As DevExpress.XtraBars.BarButtonItem
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim BarButtonItem24 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem25 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem27 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem9 As DevExpress.XtraBars.BarButtonItem
        Dim btnHelp As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem3 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem4 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem5 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem6 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem7 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem8 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem10 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem11 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem12 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem13 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem15 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem17 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem18 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem20 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem23 As DevExpress.XtraBars.BarButtonItem
        Dim BarDockingMenuItem1 As DevExpress.XtraBars.BarDockingMenuItem
        Dim btnShowHideQueriesWindow As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem14 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem30 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem32 As DevExpress.XtraBars.BarButtonItem
        Dim BarButtonItem35 As DevExpress.XtraBars.BarButtonItem
        Dim RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Me.grpActions = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.btnNew = New DevExpress.XtraBars.BarButtonItem()
        Me.galDataSourceType = New DevExpress.XtraBars.Ribbon.GalleryDropDown(Me.components)
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.ApplicationMenu1 = New DevExpress.XtraBars.Ribbon.ApplicationMenu(Me.components)
        Me.btnTest = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem26 = New DevExpress.XtraBars.BarButtonItem()
        Me.galMenuSkins = New DevExpress.XtraBars.RibbonGalleryBarItem()
        Me.galPalleteSkins = New DevExpress.XtraBars.RibbonGalleryBarItem()
        Me.BarButtonItem28 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem29 = New DevExpress.XtraBars.BarButtonItem()
        Me.lnkStaticBuyUpgrade = New DevExpress.XtraBars.BarStaticItem()
        Me.lblStatusBarText = New DevExpress.XtraBars.BarStaticItem()
        Me.btnBuyNow = New DevExpress.XtraBars.BarButtonItem()
        Me.btnShowHideOutputWindow = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem22 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem34 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem38 = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage3 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.grpTools = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup7 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpHelp = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpOnTheWeb = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RepositoryItemHyperLinkEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.RibbonStatusBar1 = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.grpWindows = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpManage = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpRegistration = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.DockManager1 = New DevExpress.XtraBars.Docking.DockManager(Me.components)
        Me.pnlPreview = New DevExpress.XtraBars.Docking.DockPanel()
        Me.ControlContainer2 = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.ucRowPreview = New AlreLor.WinForms.ucPreviewView()
        Me.pnlProperties = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel1_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.grdProperties = New AlreLor.WinForms.ucPropertyGrid()
        Me.pnlQueries = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel2_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.UcQueriesNavBar1 = New AlreLor.LogParserLizard.ucQueriesNavBar()
        Me.pnlOutputWindow = New DevExpress.XtraBars.Docking.DockPanel()
        Me.ControlContainer1 = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.m_Output = New AlreLor.WinForms.ucOutputWindow()
        Me.DocumentManager1 = New DevExpress.XtraBars.Docking2010.DocumentManager(Me.components)
        Me.TabbedView1 = New DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView(Me.components)
        Me.DefaultBarAndDockingController1 = New DevExpress.XtraBars.DefaultBarAndDockingController(Me.components)
        Me.AccordionControlElement6 = New DevExpress.XtraBars.Navigation.AccordionControlElement()
        Me.imgColDataSources = New DevExpress.Utils.ImageCollection(Me.components)
        Me.btnAllQueries = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem21 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem24 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem25 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem27 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem9 = New DevExpress.XtraBars.BarButtonItem()
        btnHelp = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem4 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem5 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem6 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem7 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem8 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem10 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem11 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem12 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem13 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem15 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem17 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem18 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem20 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem23 = New DevExpress.XtraBars.BarButtonItem()
        BarDockingMenuItem1 = New DevExpress.XtraBars.BarDockingMenuItem()
        btnShowHideQueriesWindow = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem14 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem30 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem32 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem35 = New DevExpress.XtraBars.BarButtonItem()
        RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Dim BarButtonItem36 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim btnAbout As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim btnQueries As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem16 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem19 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem33 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem37 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim btnWYSIWYGReportDesigner As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem39 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem40 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim RibbonPageGroup5 As DevExpress.XtraBars.Ribbon.RibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Dim RibbonPageGroup6 As DevExpress.XtraBars.Ribbon.RibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Dim RibbonPage2 As DevExpress.XtraBars.Ribbon.RibbonPage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Dim RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Dim BarButtonItem31 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem2 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.galDataSourceType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApplicationMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemHyperLinkEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPreview.SuspendLayout()
        Me.ControlContainer2.SuspendLayout()
        Me.pnlProperties.SuspendLayout()
        Me.DockPanel1_Container.SuspendLayout()
        Me.pnlQueries.SuspendLayout()
        Me.DockPanel2_Container.SuspendLayout()
        Me.pnlOutputWindow.SuspendLayout()
        Me.ControlContainer1.SuspendLayout()
        CType(Me.DocumentManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TabbedView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DefaultBarAndDockingController1.Controller, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgColDataSources, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarButtonItem21
        '
        BarButtonItem21.Caption = "Reload Query Set"
        BarButtonItem21.Id = 48
        BarButtonItem21.ImageOptions.Image = CType(resources.GetObject("BarButtonItem21.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem21.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem21.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem21.Name = "BarButtonItem21"
        BarButtonItem21.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        BarButtonItem21.Tag = "Reload Queries"
        '
        'BarButtonItem24
        '
        BarButtonItem24.Caption = "Open Default Query Set"
        BarButtonItem24.Id = 49
        BarButtonItem24.ImageOptions.Image = CType(resources.GetObject("BarButtonItem24.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem24.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem24.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem24.Name = "BarButtonItem24"
        BarButtonItem24.Tag = "LoadFromDefaultFile"
        '
        'BarButtonItem25
        '
        BarButtonItem25.Caption = "Load Query Set from SQL Database"
        BarButtonItem25.Id = 50
        BarButtonItem25.ImageOptions.Image = CType(resources.GetObject("BarButtonItem25.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem25.Name = "BarButtonItem25"
        BarButtonItem25.Tag = "LoadFromSQL"
        '
        'BarButtonItem27
        '
        BarButtonItem27.Caption = "Save Query Set As..."
        BarButtonItem27.Id = 52
        BarButtonItem27.ImageOptions.Image = CType(resources.GetObject("BarButtonItem27.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem27.Name = "BarButtonItem27"
        BarButtonItem27.Tag = "SaveQuerySetAs"
        '
        'BarButtonItem9
        '
        BarButtonItem9.Caption = "Open User Folder"
        BarButtonItem9.Id = 124
        BarButtonItem9.ImageOptions.Image = CType(resources.GetObject("BarButtonItem9.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem9.Name = "BarButtonItem9"
        BarButtonItem9.Tag = "Open User Folder"
        '
        'btnHelp
        '
        btnHelp.Caption = "LogParser Help"
        btnHelp.Id = 6
        btnHelp.ImageOptions.Image = CType(resources.GetObject("btnHelp.ImageOptions.Image"), System.Drawing.Image)
        btnHelp.ImageOptions.LargeImage = CType(resources.GetObject("btnHelp.ImageOptions.LargeImage"), System.Drawing.Image)
        btnHelp.Name = "btnHelp"
        btnHelp.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        '
        'BarButtonItem3
        '
        BarButtonItem3.Caption = "Check for Updates"
        BarButtonItem3.Id = 8
        BarButtonItem3.ImageOptions.Image = CType(resources.GetObject("BarButtonItem3.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem3.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem3.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem3.Name = "BarButtonItem3"
        '
        'BarButtonItem4
        '
        BarButtonItem4.Caption = "AlreLor Software Website"
        BarButtonItem4.Id = 10
        BarButtonItem4.ImageOptions.Image = CType(My.Resources.Resources.LogoIcon, System.Drawing.Image)
        BarButtonItem4.ImageOptions.LargeImage = CType(My.Resources.Resources.LogoIcon, System.Drawing.Image)
        BarButtonItem4.Name = "BarButtonItem4"
        BarButtonItem4.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem4.Tag = "AlreLor Web Site"
        '
        'BarButtonItem5
        '
        BarButtonItem5.Caption = "Support Portal"
        BarButtonItem5.Id = 11
        BarButtonItem5.ImageOptions.Image = CType(resources.GetObject("BarButtonItem5.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem5.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem5.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem5.Name = "BarButtonItem5"
        BarButtonItem5.Visibility = DevExpress.XtraBars.BarItemVisibility.OnlyInCustomizing
        '
        'BarButtonItem6
        '
        BarButtonItem6.Caption = "Share with Friends"
        BarButtonItem6.Id = 12
        BarButtonItem6.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem6.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem6.Name = "BarButtonItem6"
        BarButtonItem6.Tag = "Facebook Share"
        '
        'BarButtonItem7
        '
        BarButtonItem7.Caption = "IIS Log Parser Forum"
        BarButtonItem7.Id = 13
        BarButtonItem7.ImageOptions.Image = CType(resources.GetObject("BarButtonItem7.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem7.Name = "BarButtonItem7"
        '
        'BarButtonItem8
        '
        BarButtonItem8.Caption = "Stack Overflow"
        BarButtonItem8.Id = 14
        BarButtonItem8.ImageOptions.Image = CType(resources.GetObject("BarButtonItem8.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem8.Name = "BarButtonItem8"
        '
        'BarButtonItem10
        '
        BarButtonItem10.Caption = "Post on X"
        BarButtonItem10.Id = 16
        BarButtonItem10.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem10.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem10.Name = "BarButtonItem10"
        '
        'BarButtonItem11
        '
        BarButtonItem11.Caption = "Other Web Resources"
        BarButtonItem11.Id = 17
        BarButtonItem11.ImageOptions.Image = CType(resources.GetObject("BarButtonItem11.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem11.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem11.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem11.Name = "BarButtonItem11"
        BarButtonItem11.Tag = "Other Web Resources"
        '
        'BarButtonItem12
        '
        BarButtonItem12.Caption = "Knowledge Base"
        BarButtonItem12.Id = 18
        BarButtonItem12.ImageOptions.Image = CType(resources.GetObject("BarButtonItem12.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem12.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem12.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem12.Name = "BarButtonItem12"
        '
        'BarButtonItem13
        '
        BarButtonItem13.Caption = "Give Feedback"
        BarButtonItem13.Id = 19
        BarButtonItem13.ImageOptions.Image = CType(resources.GetObject("BarButtonItem13.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem13.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem13.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem13.Name = "BarButtonItem13"
        BarButtonItem13.Visibility = DevExpress.XtraBars.BarItemVisibility.OnlyInCustomizing
        '
        'BarButtonItem15
        '
        BarButtonItem15.Caption = "Open Query File..."
        BarButtonItem15.Id = 28
        BarButtonItem15.ImageOptions.Image = CType(resources.GetObject("BarButtonItem15.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem15.Name = "BarButtonItem15"
        BarButtonItem15.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem15.Tag = "OpenQueryFile"
        '
        'BarButtonItem17
        '
        BarButtonItem17.Caption = "Rename Group"
        BarButtonItem17.Id = 30
        BarButtonItem17.ImageOptions.Image = CType(resources.GetObject("BarButtonItem17.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem17.Name = "BarButtonItem17"
        BarButtonItem17.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem17.Tag = "GroupRename"
        '
        'BarButtonItem18
        '
        BarButtonItem18.Caption = "Manage Constants"
        BarButtonItem18.Id = 34
        BarButtonItem18.ImageOptions.Image = CType(resources.GetObject("BarButtonItem18.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem18.Name = "BarButtonItem18"
        BarButtonItem18.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem18.Tag = "Constants"
        '
        'BarButtonItem20
        '
        BarButtonItem20.Caption = "Manage Code Snippets"
        BarButtonItem20.Id = 35
        BarButtonItem20.ImageOptions.Image = CType(resources.GetObject("BarButtonItem20.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem20.Name = "BarButtonItem20"
        BarButtonItem20.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem20.Tag = "Code Snippets"
        '
        'BarButtonItem1
        '
        BarButtonItem1.Caption = "Share on LinkedIn"
        BarButtonItem1.Id = 41
        BarButtonItem1.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem1.Name = "BarButtonItem1"
        BarButtonItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem1.Tag = "Linkedin Share"
        '
        'BarButtonItem23
        '
        BarButtonItem23.Caption = "Register This Copy"
        BarButtonItem23.Id = 43
        BarButtonItem23.ImageOptions.Image = CType(resources.GetObject("BarButtonItem23.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem23.Name = "BarButtonItem23"
        BarButtonItem23.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        BarButtonItem23.Tag = "Register This Copy"
        '
        'BarDockingMenuItem1
        '
        BarDockingMenuItem1.Caption = "MDI Windows"
        BarDockingMenuItem1.Id = 47
        BarDockingMenuItem1.ImageOptions.Image = CType(resources.GetObject("BarDockingMenuItem1.ImageOptions.Image"), System.Drawing.Image)
        BarDockingMenuItem1.Name = "BarDockingMenuItem1"
        '
        'btnShowHideQueriesWindow
        '
        btnShowHideQueriesWindow.Caption = "Show Queries"
        btnShowHideQueriesWindow.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        btnShowHideQueriesWindow.Id = 68
        btnShowHideQueriesWindow.ImageOptions.Image = CType(resources.GetObject("btnShowHideQueriesWindow.ImageOptions.Image"), System.Drawing.Image)
        btnShowHideQueriesWindow.Name = "btnShowHideQueriesWindow"
        btnShowHideQueriesWindow.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        btnShowHideQueriesWindow.Tag = "ShowQueriesWindow"
        '
        'BarButtonItem14
        '
        BarButtonItem14.Caption = "Dashboard Help"
        BarButtonItem14.Id = 88
        BarButtonItem14.ImageOptions.Image = CType(resources.GetObject("BarButtonItem14.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem14.Name = "BarButtonItem14"
        BarButtonItem14.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        BarButtonItem14.Tag = "Dashboard Help"
        '
        'BarButtonItem30
        '
        BarButtonItem30.Caption = "User Interface Help"
        BarButtonItem30.Id = 89
        BarButtonItem30.ImageOptions.Image = CType(resources.GetObject("BarButtonItem30.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem30.Name = "BarButtonItem30"
        BarButtonItem30.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        BarButtonItem30.Tag = "User Interface Help"
        '
        'BarButtonItem32
        '
        BarButtonItem32.Caption = "Please like our Facebook page"
        BarButtonItem32.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem32.Id = 92
        BarButtonItem32.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem32.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem32.Name = "BarButtonItem32"
        BarButtonItem32.Tag = "Please Like our Facebook page"
        '
        'BarButtonItem35
        '
        BarButtonItem35.Caption = "Step-by-Step Guide"
        BarButtonItem35.Id = 147
        BarButtonItem35.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem35.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem35.Name = "BarButtonItem35"
        BarButtonItem35.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        BarButtonItem35.Tag = "StepByStepGuide"
        '
        'RibbonPage1
        '
        RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.grpActions, Me.grpWindows, Me.grpManage, Me.grpRegistration})
        RibbonPage1.ImageOptions.Image = CType(resources.GetObject("RibbonPage1.ImageOptions.Image"), System.Drawing.Image)
        RibbonPage1.MergeOrder = 0
        RibbonPage1.Name = "RibbonPage1"
        RibbonPage1.Text = "Home"
        '
        'grpActions
        '
        Me.grpActions.ItemLinks.Add(Me.btnNew)
        Me.grpActions.ItemLinks.Add(BarButtonItem15)
        Me.grpActions.ItemLinks.Add(BarButtonItem21, True)
        Me.grpActions.Name = "grpActions"
        Me.grpActions.Text = "Actions"
        '
        'btnNew
        '
        Me.btnNew.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.btnNew.Caption = "New Query"
        Me.btnNew.DropDownControl = Me.galDataSourceType
        Me.btnNew.Id = 27
        Me.btnNew.Name = "btnNew"
        Me.btnNew.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.btnNew.Tag = "New"
        '
        'galDataSourceType
        '
        Me.galDataSourceType.Name = "galDataSourceType"
        Me.galDataSourceType.Ribbon = Me.RibbonControl1
        '
        'RibbonControl1
        '
        Me.RibbonControl1.ApplicationButtonDropDownControl = Me.ApplicationMenu1
        Me.RibbonControl1.ApplicationCaption = "Log Parser Lizard"
        Me.RibbonControl1.CaptionBarItemLinks.Add(Me.lnkStaticBuyUpgrade)
        Me.RibbonControl1.ExpandCollapseItem.Id = 0
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.lnkStaticBuyUpgrade, Me.RibbonControl1.ExpandCollapseItem, Me.RibbonControl1.SearchEditItem, btnHelp, BarButtonItem3, BarButtonItem4, BarButtonItem5, BarButtonItem6, BarButtonItem7, BarButtonItem8, BarButtonItem10, BarButtonItem11, BarButtonItem12, BarButtonItem13, Me.btnNew, BarButtonItem15, BarButtonItem17, BarButtonItem18, BarButtonItem20, Me.lblStatusBarText, Me.btnTest, BarButtonItem1, Me.btnBuyNow, BarButtonItem23, BarDockingMenuItem1, BarButtonItem21, BarButtonItem24, BarButtonItem25, Me.BarButtonItem26, BarButtonItem27, Me.BarButtonItem28, Me.BarButtonItem29, Me.btnShowHideOutputWindow, Me.galMenuSkins, btnShowHideQueriesWindow, BarButtonItem14, BarButtonItem30, BarButtonItem32, Me.BarButtonItem22, BarButtonItem9, Me.BarButtonItem34, BarButtonItem35, BarButtonItem36, btnAbout, btnQueries, BarButtonItem16, BarButtonItem19, BarButtonItem33, BarButtonItem37, btnWYSIWYGReportDesigner, Me.BarButtonItem38, BarButtonItem39, BarButtonItem40, Me.galPalleteSkins})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl1.MaxItemId = 51
        Me.RibbonControl1.MdiMergeStyle = DevExpress.XtraBars.Ribbon.RibbonMdiMergeStyle.Always
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {RibbonPage1, Me.RibbonPage3, RibbonPage2})
        Me.RibbonControl1.QuickToolbarItemLinks.Add(BarDockingMenuItem1, True)
        Me.RibbonControl1.QuickToolbarItemLinks.Add(btnShowHideQueriesWindow, True)
        Me.RibbonControl1.QuickToolbarItemLinks.Add(Me.btnShowHideOutputWindow)
        Me.RibbonControl1.QuickToolbarItemLinks.Add(BarButtonItem36)
        Me.RibbonControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemHyperLinkEdit1})
        Me.RibbonControl1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2013
        Me.RibbonControl1.ShowSearchItem = True
        Me.RibbonControl1.Size = New System.Drawing.Size(1020, 167)
        Me.RibbonControl1.StatusBar = Me.RibbonStatusBar1
        '
        'ApplicationMenu1
        '
        Me.ApplicationMenu1.ItemLinks.Add(Me.btnTest)
        Me.ApplicationMenu1.ItemLinks.Add(BarButtonItem21)
        Me.ApplicationMenu1.ItemLinks.Add(BarButtonItem24, True)
        Me.ApplicationMenu1.ItemLinks.Add(BarButtonItem25)
        Me.ApplicationMenu1.ItemLinks.Add(Me.BarButtonItem26, True)
        Me.ApplicationMenu1.ItemLinks.Add(BarButtonItem27)
        Me.ApplicationMenu1.ItemLinks.Add(BarButtonItem9, True)
        Me.ApplicationMenu1.ItemLinks.Add(Me.galMenuSkins, True)
        Me.ApplicationMenu1.ItemLinks.Add(Me.galPalleteSkins)
        Me.ApplicationMenu1.ItemLinks.Add(Me.BarButtonItem28, True)
        Me.ApplicationMenu1.ItemLinks.Add(Me.BarButtonItem29, True)
        Me.ApplicationMenu1.Name = "ApplicationMenu1"
        Me.ApplicationMenu1.Ribbon = Me.RibbonControl1
        '
        'btnTest
        '
        Me.btnTest.Caption = "TEST"
        Me.btnTest.Id = 40
        Me.btnTest.ImageOptions.Image = CType(My.Resources.Resources.LogoIcon, System.Drawing.Image)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Tag = "Test"
        '
        'BarButtonItem26
        '
        Me.BarButtonItem26.Caption = "Open Query Set"
        Me.BarButtonItem26.Id = 51
        Me.BarButtonItem26.ImageOptions.Image = CType(resources.GetObject("BarButtonItem26.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem26.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem26.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem26.Name = "BarButtonItem26"
        Me.BarButtonItem26.Tag = "OpenQuerySet"
        '
        'galMenuSkins
        '
        Me.galMenuSkins.Caption = "Look & Feel"
        Me.galMenuSkins.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.galMenuSkins.Id = 59
        Me.galMenuSkins.Name = "galMenuSkins"
        '
        'galPalleteSkins
        '
        Me.galPalleteSkins.Caption = "Skin Palette"
        Me.galPalleteSkins.Id = 47
        Me.galPalleteSkins.Name = "galPalleteSkins"
        '
        'BarButtonItem28
        '
        Me.BarButtonItem28.Caption = "Settings..."
        Me.BarButtonItem28.Id = 53
        Me.BarButtonItem28.ImageOptions.Image = CType(resources.GetObject("BarButtonItem28.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem28.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem28.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem28.Name = "BarButtonItem28"
        Me.BarButtonItem28.Tag = "Options"
        '
        'BarButtonItem29
        '
        Me.BarButtonItem29.Caption = "Exit"
        Me.BarButtonItem29.Id = 54
        Me.BarButtonItem29.ImageOptions.Image = CType(resources.GetObject("BarButtonItem29.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem29.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem29.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem29.Name = "BarButtonItem29"
        Me.BarButtonItem29.Tag = "Exit"
        '
        'lnkStaticBuyUpgrade
        '
        Me.lnkStaticBuyUpgrade.AllowHtmlText = DevExpress.Utils.DefaultBoolean.[True]
        Me.lnkStaticBuyUpgrade.Caption = "<href=https://www.vendor.example><color=0, 255, 0>Activate premium features</color></href>"
        Me.lnkStaticBuyUpgrade.Hint = "Open the AlreLor Software website"
        Me.lnkStaticBuyUpgrade.Id = 135
        Me.lnkStaticBuyUpgrade.Name = "lnkStaticBuyUpgrade"
        '
        'lblStatusBarText
        '
        Me.lblStatusBarText.AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring
        Me.lblStatusBarText.Caption = "Copyright (C) AlreLor Software"
        Me.lblStatusBarText.Id = 39
        Me.lblStatusBarText.ImageOptions.Image = CType(resources.GetObject("lblStatusBarText.ImageOptions.Image"), System.Drawing.Image)
        Me.lblStatusBarText.ImageOptions.ImageIndex = 0
        Me.lblStatusBarText.ImageOptions.LargeImage = CType(resources.GetObject("lblStatusBarText.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.lblStatusBarText.Name = "lblStatusBarText"
        Me.lblStatusBarText.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'btnBuyNow
        '
        Me.btnBuyNow.Caption = "Buy Now..."
        Me.btnBuyNow.Id = 42
        Me.btnBuyNow.ImageOptions.Image = CType(resources.GetObject("btnBuyNow.ImageOptions.Image"), System.Drawing.Image)
        Me.btnBuyNow.ImageOptions.LargeImage = CType(resources.GetObject("btnBuyNow.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnBuyNow.Name = "btnBuyNow"
        Me.btnBuyNow.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.btnBuyNow.Tag = "Buy Now"
        '
        'btnShowHideOutputWindow
        '
        Me.btnShowHideOutputWindow.Caption = "Show Output"
        Me.btnShowHideOutputWindow.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnShowHideOutputWindow.Id = 55
        Me.btnShowHideOutputWindow.ImageOptions.Image = CType(resources.GetObject("btnShowHideOutputWindow.ImageOptions.Image"), System.Drawing.Image)
        Me.btnShowHideOutputWindow.ImageOptions.LargeImage = CType(resources.GetObject("btnShowHideOutputWindow.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnShowHideOutputWindow.Name = "btnShowHideOutputWindow"
        Me.btnShowHideOutputWindow.Tag = "ShowOutputWindow"
        '
        'BarButtonItem22
        '
        Me.BarButtonItem22.Caption = "Open LPL Data Folder"
        Me.BarButtonItem22.Id = 116
        Me.BarButtonItem22.ImageOptions.Image = CType(resources.GetObject("BarButtonItem22.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem22.Name = "BarButtonItem22"
        Me.BarButtonItem22.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
        ToolTipItem4.Text = "Folder where LPL data files are stored. By default, it is in Documents or the ins" &
    "tallation folder (depending on your installation)."
        SuperToolTip2.Items.Add(ToolTipItem4)
        Me.BarButtonItem22.SuperTip = SuperToolTip2
        Me.BarButtonItem22.Tag = "Open LPL Data Folder"
        '
        'BarButtonItem34
        '
        Me.BarButtonItem34.Caption = "Open Sample Files"
        Me.BarButtonItem34.Id = 131
        Me.BarButtonItem34.ImageOptions.Image = CType(resources.GetObject("BarButtonItem34.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem34.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem34.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem34.Name = "BarButtonItem34"
        Me.BarButtonItem34.Tag = "OpenSamples"
        '
        'BarButtonItem36
        '
        BarButtonItem36.Caption = "Notes"
        BarButtonItem36.Id = 165
        BarButtonItem36.ImageOptions.Image = CType(resources.GetObject("BarButtonItem36.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem36.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem36.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem36.Name = "BarButtonItem36"
        '
        'btnAbout
        '
        btnAbout.Caption = "About Log Parser Lizard"
        btnAbout.Id = 28
        btnAbout.ImageOptions.Image = CType(resources.GetObject("btnAbout.ImageOptions.Image"), System.Drawing.Image)
        btnAbout.ImageOptions.LargeImage = CType(resources.GetObject("btnAbout.ImageOptions.LargeImage"), System.Drawing.Image)
        btnAbout.Name = "btnAbout"
        btnAbout.Tag = "HelpAbout"
        '
        'btnQueries
        '
        btnQueries.Caption = "All Queries"
        btnQueries.Id = 29
        btnQueries.ImageOptions.Image = CType(resources.GetObject("btnQueries.ImageOptions.Image"), System.Drawing.Image)
        btnQueries.ImageOptions.LargeImage = CType(resources.GetObject("btnQueries.ImageOptions.LargeImage"), System.Drawing.Image)
        btnQueries.Name = "btnQueries"
        btnQueries.Tag = "All Queries"
        '
        'BarButtonItem16
        '
        BarButtonItem16.Caption = "Query External Databases"
        BarButtonItem16.Id = 34
        BarButtonItem16.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem16.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem16.Name = "BarButtonItem16"
        BarButtonItem16.Tag = "QueryDatabases"
        '
        'BarButtonItem19
        '
        BarButtonItem19.Caption = "Open Tools Folder"
        BarButtonItem19.Id = 35
        BarButtonItem19.ImageOptions.Image = CType(resources.GetObject("BarButtonItem19.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem19.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem19.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem19.Name = "BarButtonItem19"
        BarButtonItem19.Tag = "Open Tools Folder"
        '
        'BarButtonItem33
        '
        BarButtonItem33.Caption = "Regular Expressions Builder"
        BarButtonItem33.Id = 37
        BarButtonItem33.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem33.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem33.Name = "BarButtonItem33"
        BarButtonItem33.Tag = "RegEx Builder"
        '
        'BarButtonItem37
        '
        BarButtonItem37.Caption = "Create OLE DB Connection String"
        BarButtonItem37.Id = 44
        BarButtonItem37.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem37.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem37.Name = "BarButtonItem37"
        BarButtonItem37.Tag = "Create OleDB Connection String"
        '
        'btnWYSIWYGReportDesigner
        '
        btnWYSIWYGReportDesigner.Caption = "WYSIWYG Report Designer"
        btnWYSIWYGReportDesigner.Id = 47
        btnWYSIWYGReportDesigner.ImageOptions.SvgImage = CType(resources.GetObject("btnWYSIWYGReportDesigner.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        btnWYSIWYGReportDesigner.Name = "btnWYSIWYGReportDesigner"
        btnWYSIWYGReportDesigner.Tag = "WYSIWYG Report Designer"
        '
        'BarButtonItem38
        '
        Me.BarButtonItem38.Caption = "Dashboard Viewer"
        Me.BarButtonItem38.Id = 51
        Me.BarButtonItem38.ImageOptions.Image = CType(resources.GetObject("BarButtonItem38.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem38.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem38.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem38.Name = "BarButtonItem38"
        Me.BarButtonItem38.Tag = "DashboardViewer"
        '
        'BarButtonItem39
        '
        BarButtonItem39.Caption = "Built-in Text Editor"
        BarButtonItem39.Id = 33
        BarButtonItem39.ImageOptions.Image = CType(resources.GetObject("BarButtonItem39.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem39.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem39.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem39.Name = "BarButtonItem39"
        BarButtonItem39.Tag = "TextEditor"
        '
        'BarButtonItem40
        '
        BarButtonItem40.Caption = "Web API Server"
        BarButtonItem40.Id = 37
        BarButtonItem40.ImageOptions.Image = CType(My.Resources.Resources.viewonweb_16x16, System.Drawing.Image)
        BarButtonItem40.ImageOptions.LargeImage = CType(My.Resources.Resources.viewonweb_32x32, System.Drawing.Image)
        BarButtonItem40.Name = "BarButtonItem40"
        BarButtonItem40.Tag = "Local Web Server"
        '
        'RibbonPage3
        '
        Me.RibbonPage3.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {RibbonPageGroup5, Me.grpTools, RibbonPageGroup6})
        Me.RibbonPage3.ImageOptions.Image = CType(resources.GetObject("RibbonPage3.ImageOptions.Image"), System.Drawing.Image)
        Me.RibbonPage3.Name = "RibbonPage3"
        Me.RibbonPage3.Text = "Tools"
        '
        'RibbonPageGroup5
        '
        RibbonPageGroup5.ItemLinks.Add(BarButtonItem16)
        RibbonPageGroup5.ItemLinks.Add(BarButtonItem37)
        RibbonPageGroup5.Name = "RibbonPageGroup5"
        RibbonPageGroup5.Text = "Database Tools"
        '
        'grpTools
        '
        Me.grpTools.ImageOptions.Image = CType(resources.GetObject("grpTools.ImageOptions.Image"), System.Drawing.Image)
        Me.grpTools.ItemLinks.Add(BarButtonItem40)
        Me.grpTools.ItemLinks.Add(Me.BarButtonItem38)
        Me.grpTools.ItemLinks.Add(btnWYSIWYGReportDesigner)
        Me.grpTools.ItemLinks.Add(BarButtonItem33)
        Me.grpTools.ItemLinks.Add(BarButtonItem39)
        Me.grpTools.Name = "grpTools"
        Me.grpTools.Text = "Other Tools"
        '
        'RibbonPageGroup6
        '
        RibbonPageGroup6.ItemLinks.Add(BarButtonItem19)
        RibbonPageGroup6.ItemLinks.Add(Me.BarButtonItem22)
        RibbonPageGroup6.Name = "RibbonPageGroup6"
        RibbonPageGroup6.Text = "Special Folders"
        '
        'RibbonPage2
        '
        RibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup7, Me.grpHelp, Me.RibbonPageGroup2, Me.grpOnTheWeb, Me.RibbonPageGroup1, RibbonPageGroup3})
        RibbonPage2.ImageOptions.Image = CType(resources.GetObject("RibbonPage2.ImageOptions.Image"), System.Drawing.Image)
        RibbonPage2.Name = "RibbonPage2"
        RibbonPage2.Text = "Help"
        '
        'RibbonPageGroup7
        '
        Me.RibbonPageGroup7.ItemLinks.Add(btnAbout)
        Me.RibbonPageGroup7.ItemLinks.Add(BarButtonItem3)
        Me.RibbonPageGroup7.Name = "RibbonPageGroup7"
        Me.RibbonPageGroup7.Text = "App Info and Updates"
        '
        'grpHelp
        '
        Me.grpHelp.ItemLinks.Add(btnHelp, True)
        Me.grpHelp.ItemLinks.Add(BarButtonItem30)
        Me.grpHelp.ItemLinks.Add(BarButtonItem14)
        Me.grpHelp.Name = "grpHelp"
        Me.grpHelp.Text = "Help"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(BarButtonItem35)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItem34)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Tutorials"
        '
        'grpOnTheWeb
        '
        Me.grpOnTheWeb.ItemLinks.Add(BarButtonItem4, True)
        Me.grpOnTheWeb.ItemLinks.Add(BarButtonItem5, True)
        Me.grpOnTheWeb.ItemLinks.Add(BarButtonItem12)
        Me.grpOnTheWeb.ItemLinks.Add(BarButtonItem13)
        Me.grpOnTheWeb.Name = "grpOnTheWeb"
        Me.grpOnTheWeb.Text = "AlreLor Software on the Web"
        Me.grpOnTheWeb.Visible = False
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(BarButtonItem11)
        Me.RibbonPageGroup1.ItemLinks.Add(BarButtonItem7, True)
        Me.RibbonPageGroup1.ItemLinks.Add(BarButtonItem8)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Web Resources"
        Me.RibbonPageGroup1.Visible = False
        '
        'RibbonPageGroup3
        '
        RibbonPageGroup3.ItemLinks.Add(BarButtonItem10, True)
        RibbonPageGroup3.ItemLinks.Add(BarButtonItem6)
        RibbonPageGroup3.ItemLinks.Add(BarButtonItem1)
        RibbonPageGroup3.ItemLinks.Add(BarButtonItem32, True)
        RibbonPageGroup3.Name = "RibbonPageGroup3"
        RibbonPageGroup3.Text = "Help Spread the Word About LPL"
        RibbonPageGroup3.Visible = False
        '
        'RepositoryItemHyperLinkEdit1
        '
        Me.RepositoryItemHyperLinkEdit1.AutoHeight = False
        Me.RepositoryItemHyperLinkEdit1.Name = "RepositoryItemHyperLinkEdit1"
        '
        'RibbonStatusBar1
        '
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lblStatusBarText)
        Me.RibbonStatusBar1.ItemLinks.Add(BarButtonItem4, True)
        Me.RibbonStatusBar1.Location = New System.Drawing.Point(0, 615)
        Me.RibbonStatusBar1.Name = "RibbonStatusBar1"
        Me.RibbonStatusBar1.Ribbon = Me.RibbonControl1
        Me.RibbonStatusBar1.Size = New System.Drawing.Size(1020, 33)
        '
        'grpWindows
        '
        Me.grpWindows.ItemLinks.Add(btnShowHideQueriesWindow)
        Me.grpWindows.ItemLinks.Add(Me.btnShowHideOutputWindow)
        Me.grpWindows.ItemLinks.Add(BarButtonItem36)
        Me.grpWindows.Name = "grpWindows"
        Me.grpWindows.Text = "Windows"
        '
        'grpManage
        '
        Me.grpManage.ItemLinks.Add(btnQueries, True)
        Me.grpManage.ItemLinks.Add(BarButtonItem18)
        Me.grpManage.ItemLinks.Add(BarButtonItem20)
        Me.grpManage.Name = "grpManage"
        Me.grpManage.Text = "Manage"
        '
        'grpRegistration
        '
        Me.grpRegistration.ItemLinks.Add(Me.btnBuyNow)
        Me.grpRegistration.ItemLinks.Add(BarButtonItem23)
        Me.grpRegistration.Name = "grpRegistration"
        Me.grpRegistration.Text = "Registration"
        '
        'BarButtonItem31
        '
        BarButtonItem31.Caption = "Share With Your Friends"
        BarButtonItem31.Id = 12
        BarButtonItem31.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem31.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem31.Name = "BarButtonItem31"
        BarButtonItem31.Tag = "Facebook Share"
        '
        'BarButtonItem2
        '
        BarButtonItem2.Caption = "About Log Parser Lizard"
        BarButtonItem2.Id = 7
        BarButtonItem2.Name = "BarButtonItem2"
        '
        'DockManager1
        '
        Me.DockManager1.DockingOptions.ShowCaptionImage = True
        Me.DockManager1.Form = Me
        Me.DockManager1.HiddenPanels.AddRange(New DevExpress.XtraBars.Docking.DockPanel() {Me.pnlPreview, Me.pnlProperties, Me.pnlQueries, Me.pnlOutputWindow})
        Me.DockManager1.MenuManager = Me.RibbonControl1
        Me.DockManager1.TopZIndexControls.AddRange(New String() {"DevExpress.XtraBars.BarDockControl", "DevExpress.XtraBars.StandaloneBarDockControl", "System.Windows.Forms.StatusBar", "DevExpress.XtraBars.Ribbon.RibbonStatusBar", "DevExpress.XtraBars.Ribbon.RibbonControl"})
        '
        'pnlPreview
        '
        Me.pnlPreview.Controls.Add(Me.ControlContainer2)
        Me.pnlPreview.Dock = DevExpress.XtraBars.Docking.DockingStyle.Right
        Me.pnlPreview.ID = New System.Guid("299c4e79-0b25-448d-a654-b1f03f49f672")
        Me.pnlPreview.Location = New System.Drawing.Point(583, 167)
        Me.pnlPreview.Name = "pnlPreview"
        Me.pnlPreview.OriginalSize = New System.Drawing.Size(208, 200)
        Me.pnlPreview.SavedDock = DevExpress.XtraBars.Docking.DockingStyle.Right
        Me.pnlPreview.SavedIndex = 2
        Me.pnlPreview.Size = New System.Drawing.Size(208, 426)
        Me.pnlPreview.Text = "Preview"
        Me.pnlPreview.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden
        '
        'ControlContainer2
        '
        Me.ControlContainer2.Controls.Add(Me.ucRowPreview)
        Me.ControlContainer2.Location = New System.Drawing.Point(7, 25)
        Me.ControlContainer2.Name = "ControlContainer2"
        Me.ControlContainer2.Size = New System.Drawing.Size(196, 396)
        Me.ControlContainer2.TabIndex = 0
        '
        'ucRowPreview
        '
        Me.ucRowPreview.AllowCopyInTrial = False
        Me.ucRowPreview.AskToSaveDocumentOnClose = False
        Me.ucRowPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucRowPreview.Location = New System.Drawing.Point(0, 0)
        Me.ucRowPreview.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ucRowPreview.MaskSensitiveInformation = True
        Me.ucRowPreview.Name = "ucRowPreview"
        Me.ucRowPreview.ReadOnly = True
        Me.ucRowPreview.ScrollToCarretOnAppend = True
        Me.ucRowPreview.Size = New System.Drawing.Size(196, 396)
        Me.ucRowPreview.TabIndex = 0
        '
        'pnlProperties
        '
        Me.pnlProperties.Controls.Add(Me.DockPanel1_Container)
        Me.pnlProperties.Dock = DevExpress.XtraBars.Docking.DockingStyle.Right
        Me.pnlProperties.ID = New System.Guid("92c03594-f0d0-4069-b030-c74e831377e9")
        Me.pnlProperties.Location = New System.Drawing.Point(791, 167)
        Me.pnlProperties.Name = "pnlProperties"
        Me.pnlProperties.Options.AllowDockAsTabbedDocument = False
        Me.pnlProperties.OriginalSize = New System.Drawing.Size(229, 200)
        Me.pnlProperties.SavedDock = DevExpress.XtraBars.Docking.DockingStyle.Right
        Me.pnlProperties.SavedIndex = 0
        Me.pnlProperties.Size = New System.Drawing.Size(229, 426)
        Me.pnlProperties.Text = "Properties"
        Me.pnlProperties.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden
        '
        'DockPanel1_Container
        '
        Me.DockPanel1_Container.Controls.Add(Me.grdProperties)
        Me.DockPanel1_Container.Location = New System.Drawing.Point(7, 25)
        Me.DockPanel1_Container.Name = "DockPanel1_Container"
        Me.DockPanel1_Container.Size = New System.Drawing.Size(217, 396)
        Me.DockPanel1_Container.TabIndex = 0
        '
        'grdProperties
        '
        Me.grdProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdProperties.Location = New System.Drawing.Point(0, 0)
        Me.grdProperties.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.grdProperties.Name = "grdProperties"
        Me.grdProperties.SelectedObject = Nothing
        Me.grdProperties.Size = New System.Drawing.Size(217, 396)
        Me.grdProperties.TabIndex = 0
        '
        'pnlQueries
        '
        Me.pnlQueries.Controls.Add(Me.DockPanel2_Container)
        Me.pnlQueries.Dock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.pnlQueries.FloatVertical = True
        Me.pnlQueries.ID = New System.Guid("fc953d75-8c33-4b56-acbd-2538587cd186")
        Me.pnlQueries.ImageOptions.Image = CType(resources.GetObject("pnlQueries.ImageOptions.Image"), System.Drawing.Image)
        Me.pnlQueries.Location = New System.Drawing.Point(0, 167)
        Me.pnlQueries.Name = "pnlQueries"
        Me.pnlQueries.OriginalSize = New System.Drawing.Size(221, 200)
        Me.pnlQueries.SavedDock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.pnlQueries.SavedIndex = 0
        Me.pnlQueries.Size = New System.Drawing.Size(221, 426)
        Me.pnlQueries.Text = "Queries"
        Me.pnlQueries.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden
        '
        'DockPanel2_Container
        '
        Me.DockPanel2_Container.Controls.Add(Me.UcQueriesNavBar1)
        Me.DockPanel2_Container.Location = New System.Drawing.Point(5, 25)
        Me.DockPanel2_Container.Name = "DockPanel2_Container"
        Me.DockPanel2_Container.Size = New System.Drawing.Size(209, 396)
        Me.DockPanel2_Container.TabIndex = 0
        '
        'UcQueriesNavBar1
        '
        Me.UcQueriesNavBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcQueriesNavBar1.Location = New System.Drawing.Point(0, 0)
        Me.UcQueriesNavBar1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.UcQueriesNavBar1.Name = "UcQueriesNavBar1"
        Me.UcQueriesNavBar1.Size = New System.Drawing.Size(209, 396)
        Me.UcQueriesNavBar1.TabIndex = 0
        '
        'pnlOutputWindow
        '
        Me.pnlOutputWindow.Controls.Add(Me.ControlContainer1)
        Me.pnlOutputWindow.Dock = DevExpress.XtraBars.Docking.DockingStyle.Bottom
        Me.pnlOutputWindow.ID = New System.Guid("9172ad01-b727-40e5-995a-eafd833e1c16")
        Me.pnlOutputWindow.ImageOptions.Image = CType(resources.GetObject("pnlOutputWindow.ImageOptions.Image"), System.Drawing.Image)
        Me.pnlOutputWindow.Location = New System.Drawing.Point(0, 0)
        Me.pnlOutputWindow.Name = "pnlOutputWindow"
        Me.pnlOutputWindow.OriginalSize = New System.Drawing.Size(200, 200)
        Me.pnlOutputWindow.SavedDock = DevExpress.XtraBars.Docking.DockingStyle.Bottom
        Me.pnlOutputWindow.SavedIndex = 1
        Me.pnlOutputWindow.Size = New System.Drawing.Size(1020, 200)
        Me.pnlOutputWindow.Text = "Output Window"
        Me.pnlOutputWindow.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden
        '
        'ControlContainer1
        '
        Me.ControlContainer1.Controls.Add(Me.m_Output)
        Me.ControlContainer1.Location = New System.Drawing.Point(5, 27)
        Me.ControlContainer1.Name = "ControlContainer1"
        Me.ControlContainer1.Size = New System.Drawing.Size(1010, 168)
        Me.ControlContainer1.TabIndex = 0
        '
        'm_Output
        '
        Me.m_Output.AllowCopyInTrial = False
        Me.m_Output.AskToSaveDocumentOnClose = False
        Me.m_Output.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Output.Location = New System.Drawing.Point(0, 0)
        Me.m_Output.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.m_Output.MaskSensitiveInformation = True
        Me.m_Output.Name = "m_Output"
        Me.m_Output.ReadOnly = True
        Me.m_Output.ScrollToCarretOnAppend = True
        Me.m_Output.Size = New System.Drawing.Size(1010, 168)
        Me.m_Output.TabIndex = 0
        '
        'DocumentManager1
        '
        Me.DocumentManager1.MdiParent = Me
        Me.DocumentManager1.View = Me.TabbedView1
        Me.DocumentManager1.ViewCollection.AddRange(New DevExpress.XtraBars.Docking2010.Views.BaseView() {Me.TabbedView1})
        '
        'TabbedView1
        '
        Me.TabbedView1.ShowDocumentSelectorMenuOnCtrlAltDownArrow = DevExpress.Utils.DefaultBoolean.[True]
        Me.TabbedView1.UseDocumentSelector = DevExpress.Utils.DefaultBoolean.[True]
        Me.TabbedView1.UseLoadingIndicator = DevExpress.Utils.DefaultBoolean.[True]
        '
        'DefaultBarAndDockingController1
        '
        Me.DefaultBarAndDockingController1.Controller.PropertiesBar.ScaleIcons = False
        Me.DefaultBarAndDockingController1.Controller.PropertiesRibbon.ScaleIcons = False
        '
        'AccordionControlElement6
        '
        Me.AccordionControlElement6.Name = "AccordionControlElement6"
        Me.AccordionControlElement6.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item
        Me.AccordionControlElement6.Text = "Element6"
        '
        'imgColDataSources
        '
        Me.imgColDataSources.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgColDataSources.ImageStream = CType(resources.GetObject("imgColDataSources.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.imgColDataSources.IsDpiAware = DevExpress.Utils.DefaultBoolean.[True]
        Me.imgColDataSources.Images.SetKeyName(0, "viewonweb_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(1, "operatingsystem_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(2, "converttoparagraphs_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(3, "servermode_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(4, "database_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(5, "datasource_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(6, "Google32x32.png")
        Me.imgColDataSources.Images.SetKeyName(7, "facebook.png")
        Me.imgColDataSources.Images.SetKeyName(8, "usergroup_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(9, "iconfinder_Drive_43378.png")
        Me.imgColDataSources.Images.SetKeyName(10, "registry32x32.png")
        Me.imgColDataSources.Images.SetKeyName(11, "calendar_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(12, "exporttoxlsx_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(13, "exporttohtml_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(14, "vb_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(15, "groupfieldcollection_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(16, "csharp_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(17, "powershell.png")
        Me.imgColDataSources.Images.SetKeyName(18, "feature_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(19, "grid_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(20, "exporttotxt_32x32.png")
        Me.imgColDataSources.Images.SetKeyName(21, "number_32x32.png")
        '
        'btnAllQueries
        '
        Me.btnAllQueries.Caption = "All Queries"
        Me.btnAllQueries.Id = 33
        Me.btnAllQueries.Name = "btnAllQueries"
        Me.btnAllQueries.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
        Me.ClientSize = New System.Drawing.Size(1020, 648)
        Me.Controls.Add(Me.RibbonStatusBar1)
        Me.Controls.Add(Me.RibbonControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "frmMain"
        Me.Ribbon = Me.RibbonControl1
        Me.StatusBar = Me.RibbonStatusBar1
        Me.Text = "Log Parser Lizard"
        CType(Me.galDataSourceType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplicationMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemHyperLinkEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPreview.ResumeLayout(False)
        Me.ControlContainer2.ResumeLayout(False)
        Me.pnlProperties.ResumeLayout(False)
        Me.DockPanel1_Container.ResumeLayout(False)
        Me.pnlQueries.ResumeLayout(False)
        Me.DockPanel2_Container.ResumeLayout(False)
        Me.pnlOutputWindow.ResumeLayout(False)
        Me.ControlContainer1.ResumeLayout(False)
        CType(Me.DocumentManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabbedView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DefaultBarAndDockingController1.Controller, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgColDataSources, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
