<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPivotGrid
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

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
        Dim BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPivotGrid))
        Me.BarButtonItem12 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem15 = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem9 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem10 = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup4 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarButtonItem6 = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup6 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.chkShowColumnTotals = New DevExpress.XtraBars.BarCheckItem()
        Me.btnShowColumnGrandTotals = New DevExpress.XtraBars.BarCheckItem()
        Me.RibbonPageGroup7 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.chkShowRowTotals = New DevExpress.XtraBars.BarCheckItem()
        Me.chkShowRowGrandTotals = New DevExpress.XtraBars.BarCheckItem()
        Me.RibbonPageGroup9 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.chkCompact = New DevExpress.XtraBars.BarCheckItem()
        Me.btnRowTotalsTop = New DevExpress.XtraBars.BarCheckItem()
        Me.chkColumnTotalsPositionLeft = New DevExpress.XtraBars.BarCheckItem()
        Me.RibbonPageGroup10 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.chkCaseSensitive = New DevExpress.XtraBars.BarCheckItem()
        Me.chkHrizonatalLines = New DevExpress.XtraBars.BarCheckItem()
        Me.btnVerticalLines = New DevExpress.XtraBars.BarCheckItem()
        Me.BarButtonItem7 = New DevExpress.XtraBars.BarButtonItem()
        Me.pagePivotGrid = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.lstLayouts = New DevExpress.XtraBars.BarListItem()
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.BrowserPivot2 = New AlreLor.WinForms.PivotGridOlapBrowser.BrowserPivot()
        BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem4 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem5 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim Print As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem24 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem27 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem22 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem13 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim RibbonPageGroup5 As DevExpress.XtraBars.Ribbon.RibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Dim BarButtonItem3 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem8 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem14 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim BarButtonItem1 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Dim BarButtonItem11 As DevExpress.XtraBars.BarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Dim RibbonPage2 As DevExpress.XtraBars.Ribbon.RibbonPage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Dim RibbonPage3 As DevExpress.XtraBars.Ribbon.RibbonPage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Dim RibbonPage4 As DevExpress.XtraBars.Ribbon.RibbonPage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarButtonItem2
        '
        BarButtonItem2.Caption = "Export pivot grid"
        BarButtonItem2.Id = 2
        BarButtonItem2.ImageOptions.Image = CType(resources.GetObject("BarButtonItem2.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem2.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem2.Name = "BarButtonItem2"
        BarButtonItem2.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem2.Tag = "Export"
        '
        'BarButtonItem4
        '
        BarButtonItem4.Caption = "Load layout"
        BarButtonItem4.Id = 6
        BarButtonItem4.ImageOptions.Image = CType(resources.GetObject("BarButtonItem4.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem4.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem4.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem4.Name = "BarButtonItem4"
        BarButtonItem4.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem4.Tag = "Load Layout"
        '
        'BarButtonItem5
        '
        BarButtonItem5.Caption = "Save layout"
        BarButtonItem5.Id = 7
        BarButtonItem5.ImageOptions.Image = CType(resources.GetObject("BarButtonItem5.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem5.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem5.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem5.Name = "BarButtonItem5"
        BarButtonItem5.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem5.Tag = "Save Layout"
        '
        'Print
        '
        Print.Caption = "Print preview & send mail"
        Print.Id = 67
        Print.ImageOptions.Image = CType(resources.GetObject("Print.ImageOptions.Image"), System.Drawing.Image)
        Print.ImageOptions.LargeImage = CType(resources.GetObject("Print.ImageOptions.LargeImage"), System.Drawing.Image)
        Print.Name = "Print"
        Print.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        Print.Tag = "PrintGrid"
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
        'BarButtonItem27
        '
        BarButtonItem27.Caption = "Save chart image"
        BarButtonItem27.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem27.Id = 17
        BarButtonItem27.ImageOptions.Image = CType(resources.GetObject("BarButtonItem27.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem27.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem27.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem27.Name = "BarButtonItem27"
        BarButtonItem27.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem27.Tag = "SaveChart"
        '
        'BarButtonItem22
        '
        BarButtonItem22.Caption = "Run With Parameters"
        BarButtonItem22.Id = 28
        BarButtonItem22.ImageOptions.Image = CType(resources.GetObject("BarButtonItem22.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem22.Name = "BarButtonItem22"
        BarButtonItem22.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem22.Tag = "Run With Parameters"
        '
        'BarButtonItem13
        '
        BarButtonItem13.Caption = "Copy grid to clipboard"
        BarButtonItem13.Id = 37
        BarButtonItem13.ImageOptions.Image = CType(resources.GetObject("BarButtonItem13.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem13.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem13.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem13.Name = "BarButtonItem13"
        BarButtonItem13.Tag = "Copy grid to clipboard"
        '
        'RibbonPageGroup5
        '
        RibbonPageGroup5.ItemLinks.Add(Me.BarButtonItem12)
        RibbonPageGroup5.ItemLinks.Add(Me.BarButtonItem15)
        RibbonPageGroup5.Name = "RibbonPageGroup5"
        RibbonPageGroup5.Text = "Layout"
        '
        'BarButtonItem12
        '
        Me.BarButtonItem12.Caption = "Fields panel show/hide"
        Me.BarButtonItem12.Id = 73
        Me.BarButtonItem12.ImageOptions.Image = Global.AlreLor.WinForms.My.Resources.Resources.groupfieldcollection_16x161
        Me.BarButtonItem12.ImageOptions.LargeImage = Global.AlreLor.WinForms.My.Resources.Resources.groupfieldcollection_32x321
        Me.BarButtonItem12.Name = "BarButtonItem12"
        Me.BarButtonItem12.Tag = "togleFields"
        '
        'BarButtonItem15
        '
        Me.BarButtonItem15.Caption = "Chart show/hide"
        Me.BarButtonItem15.Id = 74
        Me.BarButtonItem15.ImageOptions.Image = Global.AlreLor.WinForms.My.Resources.Resources.chart_16x16
        Me.BarButtonItem15.ImageOptions.LargeImage = Global.AlreLor.WinForms.My.Resources.Resources.chart_32x32
        Me.BarButtonItem15.Name = "BarButtonItem15"
        Me.BarButtonItem15.Tag = "togleChart"
        '
        'BarButtonItem3
        '
        BarButtonItem3.Caption = "Export view"
        BarButtonItem3.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        BarButtonItem3.Id = 52
        BarButtonItem3.ImageOptions.Image = CType(resources.GetObject("BarButtonItem3.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem3.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem3.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem3.Name = "BarButtonItem3"
        BarButtonItem3.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem3.Tag = "Export view"
        '
        'BarButtonItem8
        '
        BarButtonItem8.Caption = "Share Results"
        BarButtonItem8.Id = 55
        BarButtonItem8.ImageOptions.Image = CType(resources.GetObject("BarButtonItem8.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem8.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem8.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem8.Name = "BarButtonItem8"
        BarButtonItem8.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        BarButtonItem8.Tag = "Share"
        '
        'BarButtonItem14
        '
        BarButtonItem14.Caption = "Copy chart image to clipboard"
        BarButtonItem14.Id = 38
        BarButtonItem14.ImageOptions.Image = CType(resources.GetObject("BarButtonItem14.ImageOptions.Image"), System.Drawing.Image)
        BarButtonItem14.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem14.ImageOptions.LargeImage"), System.Drawing.Image)
        BarButtonItem14.Name = "BarButtonItem14"
        BarButtonItem14.Tag = "Copy Chart Image To Clipboard"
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
        'RibbonPage1
        '
        RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        RibbonPage1.Name = "RibbonPage1"
        RibbonPage1.Text = "Export"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(BarButtonItem2)
        Me.RibbonPageGroup1.ItemLinks.Add(BarButtonItem27)
        Me.RibbonPageGroup1.ItemLinks.Add(BarButtonItem8, True)
        Me.RibbonPageGroup1.ItemLinks.Add(BarButtonItem11)
        Me.RibbonPageGroup1.ItemLinks.Add(Print, True)
        Me.RibbonPageGroup1.ItemLinks.Add(BarButtonItem3)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "RibbonPageGroup1"
        '
        'BarButtonItem11
        '
        BarButtonItem11.Caption = "Send by email"
        BarButtonItem11.Id = 65
        BarButtonItem11.ImageOptions.Image = Global.AlreLor.WinForms.My.Resources.Resources.send_16x16
        BarButtonItem11.ImageOptions.LargeImage = Global.AlreLor.WinForms.My.Resources.Resources.send_32x32
        BarButtonItem11.Name = "BarButtonItem11"
        '
        'RibbonPage2
        '
        RibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup2})
        RibbonPage2.Name = "RibbonPage2"
        RibbonPage2.Text = "Selection"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItem9)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarButtonItem10)
        Me.RibbonPageGroup2.ItemLinks.Add(BarButtonItem13)
        Me.RibbonPageGroup2.ItemLinks.Add(BarButtonItem14)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "RibbonPageGroup2"
        '
        'BarButtonItem9
        '
        Me.BarButtonItem9.Caption = "Copy selection w/ headers"
        Me.BarButtonItem9.Id = 56
        Me.BarButtonItem9.ImageOptions.Image = Global.AlreLor.WinForms.My.Resources.Resources.copy_16x16
        Me.BarButtonItem9.ImageOptions.LargeImage = Global.AlreLor.WinForms.My.Resources.Resources.copy_32x32
        Me.BarButtonItem9.Name = "BarButtonItem9"
        '
        'BarButtonItem10
        '
        Me.BarButtonItem10.Caption = "Copy selection w/o headers"
        Me.BarButtonItem10.Id = 57
        Me.BarButtonItem10.ImageOptions.Image = Global.AlreLor.WinForms.My.Resources.Resources.copy_16x161
        Me.BarButtonItem10.ImageOptions.LargeImage = Global.AlreLor.WinForms.My.Resources.Resources.copy_32x321
        Me.BarButtonItem10.Name = "BarButtonItem10"
        '
        'RibbonPage3
        '
        RibbonPage3.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup4})
        RibbonPage3.Name = "RibbonPage3"
        RibbonPage3.Text = "Layout"
        '
        'RibbonPageGroup4
        '
        Me.RibbonPageGroup4.ItemLinks.Add(BarButtonItem5)
        Me.RibbonPageGroup4.ItemLinks.Add(BarButtonItem4)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.BarButtonItem6)
        Me.RibbonPageGroup4.Name = "RibbonPageGroup4"
        Me.RibbonPageGroup4.Text = "RibbonPageGroup4"
        '
        'BarButtonItem6
        '
        Me.BarButtonItem6.Caption = "Clear layout"
        Me.BarButtonItem6.Id = 53
        Me.BarButtonItem6.ImageOptions.Image = CType(resources.GetObject("BarButtonItem6.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem6.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem6.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem6.Name = "BarButtonItem6"
        Me.BarButtonItem6.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        Me.BarButtonItem6.Tag = "Clear layout"
        '
        'RibbonPage4
        '
        RibbonPage4.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup6, Me.RibbonPageGroup7, Me.RibbonPageGroup9, Me.RibbonPageGroup10})
        RibbonPage4.Name = "RibbonPage4"
        RibbonPage4.Text = "View"
        '
        'RibbonPageGroup6
        '
        Me.RibbonPageGroup6.ItemLinks.Add(Me.chkShowColumnTotals)
        Me.RibbonPageGroup6.ItemLinks.Add(Me.btnShowColumnGrandTotals)
        Me.RibbonPageGroup6.Name = "RibbonPageGroup6"
        Me.RibbonPageGroup6.Text = "RibbonPageGroup6"
        '
        'chkShowColumnTotals
        '
        Me.chkShowColumnTotals.Caption = "Show column totals"
        Me.chkShowColumnTotals.Id = 61
        Me.chkShowColumnTotals.ImageOptions.Image = Global.AlreLor.WinForms.My.Resources.Resources.freezefirstcolumn_16x16
        Me.chkShowColumnTotals.ImageOptions.LargeImage = Global.AlreLor.WinForms.My.Resources.Resources.freezefirstcolumn_32x32
        Me.chkShowColumnTotals.Name = "chkShowColumnTotals"
        '
        'btnShowColumnGrandTotals
        '
        Me.btnShowColumnGrandTotals.Caption = "Show column grand totals"
        Me.btnShowColumnGrandTotals.Id = 66
        Me.btnShowColumnGrandTotals.Name = "btnShowColumnGrandTotals"
        '
        'RibbonPageGroup7
        '
        Me.RibbonPageGroup7.ItemLinks.Add(Me.chkShowRowTotals, True)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.chkShowRowGrandTotals)
        Me.RibbonPageGroup7.Name = "RibbonPageGroup7"
        Me.RibbonPageGroup7.Text = "RibbonPageGroup7"
        '
        'chkShowRowTotals
        '
        Me.chkShowRowTotals.Caption = "Show row totals"
        Me.chkShowRowTotals.Id = 62
        Me.chkShowRowTotals.ImageOptions.Image = Global.AlreLor.WinForms.My.Resources.Resources.freezetoprow_16x16
        Me.chkShowRowTotals.ImageOptions.LargeImage = Global.AlreLor.WinForms.My.Resources.Resources.freezetoprow_32x32
        Me.chkShowRowTotals.Name = "chkShowRowTotals"
        '
        'chkShowRowGrandTotals
        '
        Me.chkShowRowGrandTotals.Caption = "Show row grand totals"
        Me.chkShowRowGrandTotals.Id = 67
        Me.chkShowRowGrandTotals.Name = "chkShowRowGrandTotals"
        '
        'RibbonPageGroup9
        '
        Me.RibbonPageGroup9.ItemLinks.Add(Me.chkCompact)
        Me.RibbonPageGroup9.ItemLinks.Add(Me.btnRowTotalsTop)
        Me.RibbonPageGroup9.ItemLinks.Add(Me.chkColumnTotalsPositionLeft)
        Me.RibbonPageGroup9.Name = "RibbonPageGroup9"
        Me.RibbonPageGroup9.Text = "RibbonPageGroup9"
        '
        'chkCompact
        '
        Me.chkCompact.Caption = "Compact tree layout"
        Me.chkCompact.Id = 63
        Me.chkCompact.ImageOptions.Image = Global.AlreLor.WinForms.My.Resources.Resources.autoexpand_16x16
        Me.chkCompact.ImageOptions.LargeImage = Global.AlreLor.WinForms.My.Resources.Resources.autoexpand_32x32
        Me.chkCompact.Name = "chkCompact"
        '
        'btnRowTotalsTop
        '
        Me.btnRowTotalsTop.Caption = "Row totals positioned on top"
        Me.btnRowTotalsTop.Id = 68
        Me.btnRowTotalsTop.Name = "btnRowTotalsTop"
        '
        'chkColumnTotalsPositionLeft
        '
        Me.chkColumnTotalsPositionLeft.Caption = "Column totals positioned on left"
        Me.chkColumnTotalsPositionLeft.Id = 69
        Me.chkColumnTotalsPositionLeft.Name = "chkColumnTotalsPositionLeft"
        '
        'RibbonPageGroup10
        '
        Me.RibbonPageGroup10.ItemLinks.Add(Me.chkCaseSensitive)
        Me.RibbonPageGroup10.ItemLinks.Add(Me.chkHrizonatalLines)
        Me.RibbonPageGroup10.ItemLinks.Add(Me.btnVerticalLines)
        Me.RibbonPageGroup10.Name = "RibbonPageGroup10"
        Me.RibbonPageGroup10.Text = "RibbonPageGroup10"
        '
        'chkCaseSensitive
        '
        Me.chkCaseSensitive.Caption = "Case sensitive"
        Me.chkCaseSensitive.Id = 70
        Me.chkCaseSensitive.ImageOptions.SvgImage = Global.AlreLor.WinForms.My.Resources.Resources.changetextcase
        Me.chkCaseSensitive.Name = "chkCaseSensitive"
        '
        'chkHrizonatalLines
        '
        Me.chkHrizonatalLines.Caption = "Horizonatal lines"
        Me.chkHrizonatalLines.Id = 71
        Me.chkHrizonatalLines.ImageOptions.SvgImage = Global.AlreLor.WinForms.My.Resources.Resources.chartgridlineshorizontal_major
        Me.chkHrizonatalLines.Name = "chkHrizonatalLines"
        '
        'btnVerticalLines
        '
        Me.btnVerticalLines.Caption = "Vertical lines"
        Me.btnVerticalLines.Id = 72
        Me.btnVerticalLines.ImageOptions.SvgImage = Global.AlreLor.WinForms.My.Resources.Resources.chartgridlinesvertical_major
        Me.btnVerticalLines.Name = "btnVerticalLines"
        '
        'BarButtonItem7
        '
        Me.BarButtonItem7.Caption = "Add Formula Field"
        Me.BarButtonItem7.Id = 54
        Me.BarButtonItem7.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem7.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarButtonItem7.Name = "BarButtonItem7"
        Me.BarButtonItem7.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        Me.BarButtonItem7.Tag = "Add Filed"
        '
        'pagePivotGrid
        '
        Me.pagePivotGrid.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {RibbonPageGroup5, Me.RibbonPageGroup3})
        Me.pagePivotGrid.MergeOrder = 2
        Me.pagePivotGrid.Name = "pagePivotGrid"
        Me.pagePivotGrid.Text = "Pivot Grid"
        '
        'RibbonPageGroup3
        '
        Me.RibbonPageGroup3.ItemLinks.Add(Me.BarButtonItem7)
        Me.RibbonPageGroup3.Name = "RibbonPageGroup3"
        Me.RibbonPageGroup3.Text = "RibbonPageGroup3"
        '
        'lstLayouts
        '
        Me.lstLayouts.Caption = "BarListItem1"
        Me.lstLayouts.Id = 51
        Me.lstLayouts.Name = "lstLayouts"
        '
        'RibbonControl1
        '
        Me.RibbonControl1.ExpandCollapseItem.Id = 0
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl1.ExpandCollapseItem, Me.RibbonControl1.SearchEditItem, BarButtonItem2, BarButtonItem4, BarButtonItem5, Print, BarButtonItem24, BarButtonItem27, BarButtonItem22, BarButtonItem13, BarButtonItem14, Me.lstLayouts, BarButtonItem3, Me.BarButtonItem6, Me.BarButtonItem7, BarButtonItem8, Me.BarButtonItem9, Me.BarButtonItem10, Me.chkShowColumnTotals, Me.chkShowRowTotals, Me.chkCompact, BarButtonItem11, Me.btnShowColumnGrandTotals, Me.chkShowRowGrandTotals, Me.btnRowTotalsTop, Me.chkColumnTotalsPositionLeft, Me.chkCaseSensitive, Me.chkHrizonatalLines, Me.btnVerticalLines, Me.BarButtonItem12, Me.BarButtonItem15})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RibbonControl1.MaxItemId = 75
        Me.RibbonControl1.MdiMergeStyle = DevExpress.XtraBars.Ribbon.RibbonMdiMergeStyle.Always
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.pagePivotGrid, RibbonPage2, RibbonPage1, RibbonPage4, RibbonPage3})
        Me.RibbonControl1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2019
        Me.RibbonControl1.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl1.Size = New System.Drawing.Size(1068, 98)
        '
        'BrowserPivot2
        '
        Me.BrowserPivot2.DataSource = Nothing
        Me.BrowserPivot2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BrowserPivot2.Location = New System.Drawing.Point(0, 98)
        Me.BrowserPivot2.Margin = New System.Windows.Forms.Padding(5)
        Me.BrowserPivot2.Name = "BrowserPivot2"
        Me.BrowserPivot2.Size = New System.Drawing.Size(1068, 646)
        Me.BrowserPivot2.TabIndex = 1
        '
        'frmPivotGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1068, 744)
        Me.Controls.Add(Me.BrowserPivot2)
        Me.Controls.Add(Me.RibbonControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmPivotGrid"
        Me.Ribbon = Me.RibbonControl1
        Me.Text = "Pivot Grid"
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents lstLayouts As DevExpress.XtraBars.BarListItem
    Friend WithEvents BarButtonItem6 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BrowserPivot2 As PivotGridOlapBrowser.BrowserPivot
    Friend WithEvents BarButtonItem7 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pagePivotGrid As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents BarButtonItem9 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem10 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup4 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents chkShowColumnTotals As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents chkShowRowTotals As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents RibbonPageGroup6 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents chkCompact As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents btnShowColumnGrandTotals As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents chkShowRowGrandTotals As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents RibbonPageGroup7 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup9 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents btnRowTotalsTop As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents chkColumnTotalsPositionLeft As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents chkCaseSensitive As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents RibbonPageGroup10 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents chkHrizonatalLines As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents btnVerticalLines As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents BarButtonItem12 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem15 As DevExpress.XtraBars.BarButtonItem
End Class
