Partial Public Class frmDashboardEdit
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()>
   Private Sub InitializeComponentPart5()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDashboardEdit))
      Dim ChartInsideHorizontalLegendGalleryGroup1 As DevExpress.DashboardWin.Bars.ChartInsideHorizontalLegendGalleryGroup = New DevExpress.DashboardWin.Bars.ChartInsideHorizontalLegendGalleryGroup()
      Dim ChartLegendInsideTopLeftHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideTopLeftHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideTopLeftHorizontalGalleryItem()
      Dim ChartLegendInsideTopCenterHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideTopCenterHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideTopCenterHorizontalGalleryItem()
      Dim ChartLegendInsideTopRightHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideTopRightHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideTopRightHorizontalGalleryItem()
      Dim ChartLegendInsideBottomLeftHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideBottomLeftHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideBottomLeftHorizontalGalleryItem()
      Dim ChartLegendInsideBottomCenterHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideBottomCenterHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideBottomCenterHorizontalGalleryItem()
      Dim ChartLegendInsideBottomRightHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideBottomRightHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideBottomRightHorizontalGalleryItem()
      Dim ChartInsideVerticalLegendGalleryGroup1 As DevExpress.DashboardWin.Bars.ChartInsideVerticalLegendGalleryGroup = New DevExpress.DashboardWin.Bars.ChartInsideVerticalLegendGalleryGroup()
      Dim ChartLegendInsideTopLeftVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideTopLeftVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideTopLeftVerticalGalleryItem()
      Dim ChartLegendInsideTopCenterVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideTopCenterVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideTopCenterVerticalGalleryItem()
      Dim ChartLegendInsideTopRightVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideTopRightVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideTopRightVerticalGalleryItem()
      Dim ChartLegendInsideBottomLeftVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideBottomLeftVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideBottomLeftVerticalGalleryItem()
      Dim ChartLegendInsideBottomCenterVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideBottomCenterVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideBottomCenterVerticalGalleryItem()
      Dim ChartLegendInsideBottomRightVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendInsideBottomRightVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendInsideBottomRightVerticalGalleryItem()
      Dim ChartOutsideHorizontalLegendGalleryGroup1 As DevExpress.DashboardWin.Bars.ChartOutsideHorizontalLegendGalleryGroup = New DevExpress.DashboardWin.Bars.ChartOutsideHorizontalLegendGalleryGroup()
      Dim ChartLegendOutsideTopLeftHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideTopLeftHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideTopLeftHorizontalGalleryItem()
      Dim ChartLegendOutsideTopCenterHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideTopCenterHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideTopCenterHorizontalGalleryItem()
      Dim ChartLegendOutsideTopRightHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideTopRightHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideTopRightHorizontalGalleryItem()
      Dim ChartLegendOutsideBottomLeftHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomLeftHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomLeftHorizontalGalleryItem()
      Dim ChartLegendOutsideBottomCenterHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomCenterHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomCenterHorizontalGalleryItem()
      Dim ChartLegendOutsideBottomRightHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomRightHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomRightHorizontalGalleryItem()
      Dim ChartOutsideVerticalLegendGalleryGroup1 As DevExpress.DashboardWin.Bars.ChartOutsideVerticalLegendGalleryGroup = New DevExpress.DashboardWin.Bars.ChartOutsideVerticalLegendGalleryGroup()
      Dim ChartLegendOutsideTopLeftVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideTopLeftVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideTopLeftVerticalGalleryItem()
      Dim ChartLegendOutsideTopRightVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideTopRightVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideTopRightVerticalGalleryItem()
      Dim ChartLegendOutsideBottomLeftVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomLeftVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomLeftVerticalGalleryItem()
      Dim ChartLegendOutsideBottomRightVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomRightVerticalGalleryItem = New DevExpress.DashboardWin.Bars.ChartLegendOutsideBottomRightVerticalGalleryItem()
      Dim RangePointLineSeriesGalleryGroup1 As DevExpress.DashboardWin.Bars.RangePointLineSeriesGalleryGroup = New DevExpress.DashboardWin.Bars.RangePointLineSeriesGalleryGroup()
      Dim RangeLineSeriesGalleryItem1 As DevExpress.DashboardWin.Bars.RangeLineSeriesGalleryItem = New DevExpress.DashboardWin.Bars.RangeLineSeriesGalleryItem()
      Dim RangeStackedLineSeriesGalleryItem1 As DevExpress.DashboardWin.Bars.RangeStackedLineSeriesGalleryItem = New DevExpress.DashboardWin.Bars.RangeStackedLineSeriesGalleryItem()
      Dim RangeFullStackedLineSeriesGalleryItem1 As DevExpress.DashboardWin.Bars.RangeFullStackedLineSeriesGalleryItem = New DevExpress.DashboardWin.Bars.RangeFullStackedLineSeriesGalleryItem()
      Dim RangeAreaSeriesGalleryGroup1 As DevExpress.DashboardWin.Bars.RangeAreaSeriesGalleryGroup = New DevExpress.DashboardWin.Bars.RangeAreaSeriesGalleryGroup()
      Dim RangeAreaSeriesGalleryItem1 As DevExpress.DashboardWin.Bars.RangeAreaSeriesGalleryItem = New DevExpress.DashboardWin.Bars.RangeAreaSeriesGalleryItem()
      Dim RangeStackedAreaSeriesGalleryItem1 As DevExpress.DashboardWin.Bars.RangeStackedAreaSeriesGalleryItem = New DevExpress.DashboardWin.Bars.RangeStackedAreaSeriesGalleryItem()
      Dim RangeFullStackedAreaSeriesGalleryItem1 As DevExpress.DashboardWin.Bars.RangeFullStackedAreaSeriesGalleryItem = New DevExpress.DashboardWin.Bars.RangeFullStackedAreaSeriesGalleryItem()
      Dim RangeBarSeriesGalleryGroup1 As DevExpress.DashboardWin.Bars.RangeBarSeriesGalleryGroup = New DevExpress.DashboardWin.Bars.RangeBarSeriesGalleryGroup()
      Dim RangeBarSeriesGalleryItem1 As DevExpress.DashboardWin.Bars.RangeBarSeriesGalleryItem = New DevExpress.DashboardWin.Bars.RangeBarSeriesGalleryItem()
      Dim RangeStackedBarSeriesGalleryItem1 As DevExpress.DashboardWin.Bars.RangeStackedBarSeriesGalleryItem = New DevExpress.DashboardWin.Bars.RangeStackedBarSeriesGalleryItem()
      Dim RangeFullStackedBarSeriesGalleryItem1 As DevExpress.DashboardWin.Bars.RangeFullStackedBarSeriesGalleryItem = New DevExpress.DashboardWin.Bars.RangeFullStackedBarSeriesGalleryItem()
      Dim MapVerticalLegendGalleryGroup1 As DevExpress.DashboardWin.Bars.MapVerticalLegendGalleryGroup = New DevExpress.DashboardWin.Bars.MapVerticalLegendGalleryGroup()
      Dim MapLegendTopLeftVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendTopLeftVerticalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendTopLeftVerticalGalleryItem()
      Dim MapLegendTopCenterVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendTopCenterVerticalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendTopCenterVerticalGalleryItem()
      Dim MapLegendTopRightVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendTopRightVerticalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendTopRightVerticalGalleryItem()
      Dim MapLegendBottomLeftVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendBottomLeftVerticalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendBottomLeftVerticalGalleryItem()
      Dim MapLegendBottomCenterVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendBottomCenterVerticalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendBottomCenterVerticalGalleryItem()
      Dim MapLegendBottomRightVerticalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendBottomRightVerticalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendBottomRightVerticalGalleryItem()
      Dim MapHorizontalLegendGalleryGroup1 As DevExpress.DashboardWin.Bars.MapHorizontalLegendGalleryGroup = New DevExpress.DashboardWin.Bars.MapHorizontalLegendGalleryGroup()
      Dim MapLegendTopLeftHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendTopLeftHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendTopLeftHorizontalGalleryItem()
      Dim MapLegendTopCenterHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendTopCenterHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendTopCenterHorizontalGalleryItem()
      Dim MapLegendTopRightHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendTopRightHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendTopRightHorizontalGalleryItem()
      Dim MapLegendBottomLeftHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendBottomLeftHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendBottomLeftHorizontalGalleryItem()
      Dim MapLegendBottomCenterHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendBottomCenterHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendBottomCenterHorizontalGalleryItem()
      Dim MapLegendBottomRightHorizontalGalleryItem1 As DevExpress.DashboardWin.Bars.MapLegendBottomRightHorizontalGalleryItem = New DevExpress.DashboardWin.Bars.MapLegendBottomRightHorizontalGalleryItem()
      Dim MapWeightedLegendGalleryGroup1 As DevExpress.DashboardWin.Bars.MapWeightedLegendGalleryGroup = New DevExpress.DashboardWin.Bars.MapWeightedLegendGalleryGroup()
      Dim MapWeightedLegendTopLeftGalleryItem1 As DevExpress.DashboardWin.Bars.MapWeightedLegendTopLeftGalleryItem = New DevExpress.DashboardWin.Bars.MapWeightedLegendTopLeftGalleryItem()
      Dim MapWeightedLegendTopCenterGalleryItem1 As DevExpress.DashboardWin.Bars.MapWeightedLegendTopCenterGalleryItem = New DevExpress.DashboardWin.Bars.MapWeightedLegendTopCenterGalleryItem()
      Dim MapWeightedLegendTopRightGalleryItem1 As DevExpress.DashboardWin.Bars.MapWeightedLegendTopRightGalleryItem = New DevExpress.DashboardWin.Bars.MapWeightedLegendTopRightGalleryItem()
      Dim MapWeightedLegendBottomLeftGalleryItem1 As DevExpress.DashboardWin.Bars.MapWeightedLegendBottomLeftGalleryItem = New DevExpress.DashboardWin.Bars.MapWeightedLegendBottomLeftGalleryItem()
      Dim MapWeightedLegendBottomCenterGalleryItem1 As DevExpress.DashboardWin.Bars.MapWeightedLegendBottomCenterGalleryItem = New DevExpress.DashboardWin.Bars.MapWeightedLegendBottomCenterGalleryItem()
      Dim MapWeightedLegendBottomRightGalleryItem1 As DevExpress.DashboardWin.Bars.MapWeightedLegendBottomRightGalleryItem = New DevExpress.DashboardWin.Bars.MapWeightedLegendBottomRightGalleryItem()
        '
        'ScatterChartShowLegendBarItem1
        '
        Me.ScatterChartShowLegendBarItem1.Name = "ScatterChartShowLegendBarItem1"
        '
        'GalleryScatterChartLegendPositionItem1
        '
        Me.GalleryScatterChartLegendPositionItem1.Gallery.ColumnCount = 3
        ChartLegendInsideTopLeftHorizontalGalleryItem1.Caption = ""
        ChartLegendInsideTopLeftHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage80"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideTopCenterHorizontalGalleryItem1.Caption = ""
        ChartLegendInsideTopCenterHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage81"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideTopRightHorizontalGalleryItem1.Caption = ""
        ChartLegendInsideTopRightHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage82"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideBottomLeftHorizontalGalleryItem1.Caption = ""
        ChartLegendInsideBottomLeftHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage83"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideBottomCenterHorizontalGalleryItem1.Caption = ""
        ChartLegendInsideBottomCenterHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage84"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideBottomRightHorizontalGalleryItem1.Caption = ""
        ChartLegendInsideBottomRightHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage85"), DevExpress.Utils.Svg.SvgImage)
        ChartInsideHorizontalLegendGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartLegendInsideTopLeftHorizontalGalleryItem1, ChartLegendInsideTopCenterHorizontalGalleryItem1, ChartLegendInsideTopRightHorizontalGalleryItem1, ChartLegendInsideBottomLeftHorizontalGalleryItem1, ChartLegendInsideBottomCenterHorizontalGalleryItem1, ChartLegendInsideBottomRightHorizontalGalleryItem1})
        ChartLegendInsideTopLeftVerticalGalleryItem1.Caption = ""
        ChartLegendInsideTopLeftVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage86"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideTopCenterVerticalGalleryItem1.Caption = ""
        ChartLegendInsideTopCenterVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage87"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideTopRightVerticalGalleryItem1.Caption = ""
        ChartLegendInsideTopRightVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage88"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideBottomLeftVerticalGalleryItem1.Caption = ""
        ChartLegendInsideBottomLeftVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage89"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideBottomCenterVerticalGalleryItem1.Caption = ""
        ChartLegendInsideBottomCenterVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage90"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendInsideBottomRightVerticalGalleryItem1.Caption = ""
        ChartLegendInsideBottomRightVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage91"), DevExpress.Utils.Svg.SvgImage)
        ChartInsideVerticalLegendGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartLegendInsideTopLeftVerticalGalleryItem1, ChartLegendInsideTopCenterVerticalGalleryItem1, ChartLegendInsideTopRightVerticalGalleryItem1, ChartLegendInsideBottomLeftVerticalGalleryItem1, ChartLegendInsideBottomCenterVerticalGalleryItem1, ChartLegendInsideBottomRightVerticalGalleryItem1})
        ChartLegendOutsideTopLeftHorizontalGalleryItem1.Caption = ""
        ChartLegendOutsideTopLeftHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage92"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendOutsideTopCenterHorizontalGalleryItem1.Caption = ""
        ChartLegendOutsideTopCenterHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage93"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendOutsideTopRightHorizontalGalleryItem1.Caption = ""
        ChartLegendOutsideTopRightHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage94"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendOutsideBottomLeftHorizontalGalleryItem1.Caption = ""
        ChartLegendOutsideBottomLeftHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage95"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendOutsideBottomCenterHorizontalGalleryItem1.Caption = ""
        ChartLegendOutsideBottomCenterHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage96"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendOutsideBottomRightHorizontalGalleryItem1.Caption = ""
        ChartLegendOutsideBottomRightHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage97"), DevExpress.Utils.Svg.SvgImage)
        ChartOutsideHorizontalLegendGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartLegendOutsideTopLeftHorizontalGalleryItem1, ChartLegendOutsideTopCenterHorizontalGalleryItem1, ChartLegendOutsideTopRightHorizontalGalleryItem1, ChartLegendOutsideBottomLeftHorizontalGalleryItem1, ChartLegendOutsideBottomCenterHorizontalGalleryItem1, ChartLegendOutsideBottomRightHorizontalGalleryItem1})
        ChartLegendOutsideTopLeftVerticalGalleryItem1.Caption = ""
        ChartLegendOutsideTopLeftVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage98"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendOutsideTopRightVerticalGalleryItem1.Caption = ""
        ChartLegendOutsideTopRightVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage99"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendOutsideBottomLeftVerticalGalleryItem1.Caption = ""
        ChartLegendOutsideBottomLeftVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage100"), DevExpress.Utils.Svg.SvgImage)
        ChartLegendOutsideBottomRightVerticalGalleryItem1.Caption = ""
        ChartLegendOutsideBottomRightVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage101"), DevExpress.Utils.Svg.SvgImage)
        ChartOutsideVerticalLegendGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartLegendOutsideTopLeftVerticalGalleryItem1, ChartLegendOutsideTopRightVerticalGalleryItem1, ChartLegendOutsideBottomLeftVerticalGalleryItem1, ChartLegendOutsideBottomRightVerticalGalleryItem1})
        Me.GalleryScatterChartLegendPositionItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {ChartInsideHorizontalLegendGalleryGroup1, ChartInsideVerticalLegendGalleryGroup1, ChartOutsideHorizontalLegendGalleryGroup1, ChartOutsideVerticalLegendGalleryGroup1})
        Me.GalleryScatterChartLegendPositionItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryScatterChartLegendPositionItem1.Gallery.RowCount = 8
        Me.GalleryScatterChartLegendPositionItem1.Id = 101
        Me.GalleryScatterChartLegendPositionItem1.Name = "GalleryScatterChartLegendPositionItem1"
        '
        'PieTargetDimensionsPointsBarItem1
        '
        Me.PieTargetDimensionsPointsBarItem1.Id = 102
        Me.PieTargetDimensionsPointsBarItem1.Name = "PieTargetDimensionsPointsBarItem1"
        '
        'PieLabelPositionBarItem1
        '
        Me.PieLabelPositionBarItem1.Id = 103
        Me.PieLabelPositionBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelPositionOutsideBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelPositionInsideBarItem1)})
        Me.PieLabelPositionBarItem1.Name = "PieLabelPositionBarItem1"
        Me.PieLabelPositionBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'PieLabelPositionOutsideBarItem1
        '
        Me.PieLabelPositionOutsideBarItem1.Id = 104
        Me.PieLabelPositionOutsideBarItem1.Name = "PieLabelPositionOutsideBarItem1"
        '
        'PieLabelPositionInsideBarItem1
        '
        Me.PieLabelPositionInsideBarItem1.Id = 105
        Me.PieLabelPositionInsideBarItem1.Name = "PieLabelPositionInsideBarItem1"
        '
        'GalleryRangeFilterSeriesTypeItem1
        '
        Me.GalleryRangeFilterSeriesTypeItem1.Gallery.ColumnCount = 3
        RangeLineSeriesGalleryItem1.Caption = ""
        RangeLineSeriesGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage102"), DevExpress.Utils.Svg.SvgImage)
        RangeStackedLineSeriesGalleryItem1.Caption = ""
        RangeStackedLineSeriesGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage103"), DevExpress.Utils.Svg.SvgImage)
        RangeFullStackedLineSeriesGalleryItem1.Caption = ""
        RangeFullStackedLineSeriesGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage104"), DevExpress.Utils.Svg.SvgImage)
        RangePointLineSeriesGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {RangeLineSeriesGalleryItem1, RangeStackedLineSeriesGalleryItem1, RangeFullStackedLineSeriesGalleryItem1})
        RangeAreaSeriesGalleryItem1.Caption = ""
        RangeAreaSeriesGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage105"), DevExpress.Utils.Svg.SvgImage)
        RangeStackedAreaSeriesGalleryItem1.Caption = ""
        RangeStackedAreaSeriesGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage106"), DevExpress.Utils.Svg.SvgImage)
        RangeFullStackedAreaSeriesGalleryItem1.Caption = ""
        RangeFullStackedAreaSeriesGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage107"), DevExpress.Utils.Svg.SvgImage)
        RangeAreaSeriesGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {RangeAreaSeriesGalleryItem1, RangeStackedAreaSeriesGalleryItem1, RangeFullStackedAreaSeriesGalleryItem1})
        RangeBarSeriesGalleryItem1.Caption = ""
        RangeBarSeriesGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage108"), DevExpress.Utils.Svg.SvgImage)
        RangeStackedBarSeriesGalleryItem1.Caption = ""
        RangeStackedBarSeriesGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage109"), DevExpress.Utils.Svg.SvgImage)
        RangeFullStackedBarSeriesGalleryItem1.Caption = ""
        RangeFullStackedBarSeriesGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage110"), DevExpress.Utils.Svg.SvgImage)
        RangeBarSeriesGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {RangeBarSeriesGalleryItem1, RangeStackedBarSeriesGalleryItem1, RangeFullStackedBarSeriesGalleryItem1})
        Me.GalleryRangeFilterSeriesTypeItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {RangePointLineSeriesGalleryGroup1, RangeAreaSeriesGalleryGroup1, RangeBarSeriesGalleryGroup1})
        Me.GalleryRangeFilterSeriesTypeItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryRangeFilterSeriesTypeItem1.Id = 106
        Me.GalleryRangeFilterSeriesTypeItem1.Name = "GalleryRangeFilterSeriesTypeItem1"
        '
        'RangeFilterEditDateTimePeriodsBarItem1
        '
        Me.RangeFilterEditDateTimePeriodsBarItem1.Id = 107
        Me.RangeFilterEditDateTimePeriodsBarItem1.Name = "RangeFilterEditDateTimePeriodsBarItem1"
        '
        'GalleryMapLegendPositionItem1
        '
        Me.GalleryMapLegendPositionItem1.Gallery.ColumnCount = 3
        MapLegendTopLeftVerticalGalleryItem1.Caption = ""
        MapLegendTopLeftVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage111"), DevExpress.Utils.Svg.SvgImage)
        MapLegendTopCenterVerticalGalleryItem1.Caption = ""
        MapLegendTopCenterVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage112"), DevExpress.Utils.Svg.SvgImage)
        MapLegendTopRightVerticalGalleryItem1.Caption = ""
        MapLegendTopRightVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage113"), DevExpress.Utils.Svg.SvgImage)
        MapLegendBottomLeftVerticalGalleryItem1.Caption = ""
        MapLegendBottomLeftVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage114"), DevExpress.Utils.Svg.SvgImage)
        MapLegendBottomCenterVerticalGalleryItem1.Caption = ""
        MapLegendBottomCenterVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage115"), DevExpress.Utils.Svg.SvgImage)
        MapLegendBottomRightVerticalGalleryItem1.Caption = ""
        MapLegendBottomRightVerticalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage116"), DevExpress.Utils.Svg.SvgImage)
        MapVerticalLegendGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {MapLegendTopLeftVerticalGalleryItem1, MapLegendTopCenterVerticalGalleryItem1, MapLegendTopRightVerticalGalleryItem1, MapLegendBottomLeftVerticalGalleryItem1, MapLegendBottomCenterVerticalGalleryItem1, MapLegendBottomRightVerticalGalleryItem1})
        MapLegendTopLeftHorizontalGalleryItem1.Caption = ""
        MapLegendTopLeftHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage117"), DevExpress.Utils.Svg.SvgImage)
        MapLegendTopCenterHorizontalGalleryItem1.Caption = ""
        MapLegendTopCenterHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage118"), DevExpress.Utils.Svg.SvgImage)
        MapLegendTopRightHorizontalGalleryItem1.Caption = ""
        MapLegendTopRightHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage119"), DevExpress.Utils.Svg.SvgImage)
        MapLegendBottomLeftHorizontalGalleryItem1.Caption = ""
        MapLegendBottomLeftHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage120"), DevExpress.Utils.Svg.SvgImage)
        MapLegendBottomCenterHorizontalGalleryItem1.Caption = ""
        MapLegendBottomCenterHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage121"), DevExpress.Utils.Svg.SvgImage)
        MapLegendBottomRightHorizontalGalleryItem1.Caption = ""
        MapLegendBottomRightHorizontalGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage122"), DevExpress.Utils.Svg.SvgImage)
        MapHorizontalLegendGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {MapLegendTopLeftHorizontalGalleryItem1, MapLegendTopCenterHorizontalGalleryItem1, MapLegendTopRightHorizontalGalleryItem1, MapLegendBottomLeftHorizontalGalleryItem1, MapLegendBottomCenterHorizontalGalleryItem1, MapLegendBottomRightHorizontalGalleryItem1})
        Me.GalleryMapLegendPositionItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {MapVerticalLegendGalleryGroup1, MapHorizontalLegendGalleryGroup1})
        Me.GalleryMapLegendPositionItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryMapLegendPositionItem1.Gallery.RowCount = 4
        Me.GalleryMapLegendPositionItem1.Id = 108
        Me.GalleryMapLegendPositionItem1.Name = "GalleryMapLegendPositionItem1"
        '
        'GalleryWeightedLegendPositionItem1
        '
        Me.GalleryWeightedLegendPositionItem1.Gallery.ColumnCount = 3
        MapWeightedLegendTopLeftGalleryItem1.Caption = ""
        MapWeightedLegendTopLeftGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage123"), DevExpress.Utils.Svg.SvgImage)
        MapWeightedLegendTopCenterGalleryItem1.Caption = ""
        MapWeightedLegendTopCenterGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage124"), DevExpress.Utils.Svg.SvgImage)
        MapWeightedLegendTopRightGalleryItem1.Caption = ""
        MapWeightedLegendTopRightGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage125"), DevExpress.Utils.Svg.SvgImage)
        MapWeightedLegendBottomLeftGalleryItem1.Caption = ""
        MapWeightedLegendBottomLeftGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage126"), DevExpress.Utils.Svg.SvgImage)
        MapWeightedLegendBottomCenterGalleryItem1.Caption = ""
        MapWeightedLegendBottomCenterGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage127"), DevExpress.Utils.Svg.SvgImage)
        MapWeightedLegendBottomRightGalleryItem1.Caption = ""
        MapWeightedLegendBottomRightGalleryItem1.ImageOptions.SvgImage = CType(resources.GetObject("resource.SvgImage128"), DevExpress.Utils.Svg.SvgImage)
        MapWeightedLegendGalleryGroup1.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {MapWeightedLegendTopLeftGalleryItem1, MapWeightedLegendTopCenterGalleryItem1, MapWeightedLegendTopRightGalleryItem1, MapWeightedLegendBottomLeftGalleryItem1, MapWeightedLegendBottomCenterGalleryItem1, MapWeightedLegendBottomRightGalleryItem1})
        Me.GalleryWeightedLegendPositionItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {MapWeightedLegendGalleryGroup1})
        Me.GalleryWeightedLegendPositionItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryWeightedLegendPositionItem1.Gallery.RowCount = 2
        Me.GalleryWeightedLegendPositionItem1.Id = 109
        Me.GalleryWeightedLegendPositionItem1.Name = "GalleryWeightedLegendPositionItem1"
        '
        'FilterElementEnableSearchBarItem1
        '
        Me.FilterElementEnableSearchBarItem1.Id = 110
        Me.FilterElementEnableSearchBarItem1.Name = "FilterElementEnableSearchBarItem1"
        '
        'DateFilterTypeBarItem1
        '
        Me.DateFilterTypeBarItem1.Id = 111
        Me.DateFilterTypeBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterExactTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterFromTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterToTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterRangeTypeBarItem1)})
        Me.DateFilterTypeBarItem1.Name = "DateFilterTypeBarItem1"
        Me.DateFilterTypeBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'DateFilterExactTypeBarItem1
        '
        Me.DateFilterExactTypeBarItem1.Id = 112
        Me.DateFilterExactTypeBarItem1.Name = "DateFilterExactTypeBarItem1"
        '
        'DateFilterFromTypeBarItem1
        '
        Me.DateFilterFromTypeBarItem1.Id = 113
        Me.DateFilterFromTypeBarItem1.Name = "DateFilterFromTypeBarItem1"
        '
        'DateFilterToTypeBarItem1
        '
        Me.DateFilterToTypeBarItem1.Id = 114
        Me.DateFilterToTypeBarItem1.Name = "DateFilterToTypeBarItem1"
        '
        'DateFilterRangeTypeBarItem1
        '
        Me.DateFilterRangeTypeBarItem1.Id = 115
        Me.DateFilterRangeTypeBarItem1.Name = "DateFilterRangeTypeBarItem1"
        '
        'DateFilterArrangementModeBarItem1
        '
        Me.DateFilterArrangementModeBarItem1.Id = 116
        Me.DateFilterArrangementModeBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterAutoHeightArrangementModeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterHorizontalArrangementModeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterVerticalArrangementModeBarItem1)})
        Me.DateFilterArrangementModeBarItem1.Name = "DateFilterArrangementModeBarItem1"
        Me.DateFilterArrangementModeBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'DateFilterAutoHeightArrangementModeBarItem1
        '
        Me.DateFilterAutoHeightArrangementModeBarItem1.Id = 117
        Me.DateFilterAutoHeightArrangementModeBarItem1.Name = "DateFilterAutoHeightArrangementModeBarItem1"
        '
        'DateFilterHorizontalArrangementModeBarItem1
        '
        Me.DateFilterHorizontalArrangementModeBarItem1.Id = 118
        Me.DateFilterHorizontalArrangementModeBarItem1.Name = "DateFilterHorizontalArrangementModeBarItem1"
        '
        'DateFilterVerticalArrangementModeBarItem1
        '
        Me.DateFilterVerticalArrangementModeBarItem1.Id = 119
        Me.DateFilterVerticalArrangementModeBarItem1.Name = "DateFilterVerticalArrangementModeBarItem1"
        '
        'DateFilterDatePickerLocationBarItem1
        '
        Me.DateFilterDatePickerLocationBarItem1.Id = 120
        Me.DateFilterDatePickerLocationBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterFarDatePickerLocationBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterNearDatePickerLocationBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DateFilterHiddenDatePickerLocationBarItem1)})
        Me.DateFilterDatePickerLocationBarItem1.Name = "DateFilterDatePickerLocationBarItem1"
        Me.DateFilterDatePickerLocationBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'DateFilterFarDatePickerLocationBarItem1
        '
        Me.DateFilterFarDatePickerLocationBarItem1.Id = 121
        Me.DateFilterFarDatePickerLocationBarItem1.Name = "DateFilterFarDatePickerLocationBarItem1"
        '
        'DateFilterNearDatePickerLocationBarItem1
        '
        Me.DateFilterNearDatePickerLocationBarItem1.Id = 122
        Me.DateFilterNearDatePickerLocationBarItem1.Name = "DateFilterNearDatePickerLocationBarItem1"
        '
        'DateFilterHiddenDatePickerLocationBarItem1
        '
        Me.DateFilterHiddenDatePickerLocationBarItem1.Id = 123
        Me.DateFilterHiddenDatePickerLocationBarItem1.Name = "DateFilterHiddenDatePickerLocationBarItem1"
        '
        'DateFilterEditDateTimePeriodsBarItem1
        '
        Me.DateFilterEditDateTimePeriodsBarItem1.Id = 124
        Me.DateFilterEditDateTimePeriodsBarItem1.Name = "DateFilterEditDateTimePeriodsBarItem1"
        '
        'TextBoxEditTextBarItem1
        '
        Me.TextBoxEditTextBarItem1.Id = 125
        Me.TextBoxEditTextBarItem1.Name = "TextBoxEditTextBarItem1"
        '
        'TextBoxInsertFieldBarItem1
        '
        Me.TextBoxInsertFieldBarItem1.Id = 126
        Me.TextBoxInsertFieldBarItem1.Name = "TextBoxInsertFieldBarItem1"
        '
        'TreemapSliceAndDiceLayoutAlgorithmBarItem1
        '
        Me.TreemapSliceAndDiceLayoutAlgorithmBarItem1.Id = 127
        Me.TreemapSliceAndDiceLayoutAlgorithmBarItem1.Name = "TreemapSliceAndDiceLayoutAlgorithmBarItem1"
        '
        'TreemapSquarifiedLayoutAlgorithmBarItem1
        '
        Me.TreemapSquarifiedLayoutAlgorithmBarItem1.Id = 128
        Me.TreemapSquarifiedLayoutAlgorithmBarItem1.Name = "TreemapSquarifiedLayoutAlgorithmBarItem1"
        '
        'TreemapStripedLayoutAlgorithmBarItem1
        '
        Me.TreemapStripedLayoutAlgorithmBarItem1.Id = 129
        Me.TreemapStripedLayoutAlgorithmBarItem1.Name = "TreemapStripedLayoutAlgorithmBarItem1"
        '
        'TreemapLayoutDirectionBarItem1
        '
        Me.TreemapLayoutDirectionBarItem1.Id = 130
        Me.TreemapLayoutDirectionBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapBottomLeftToTopRightLayoutDirectionBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapBottomRightToTopLeftLayoutDirectionBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTopLeftToBottomRightLayoutDirectionBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTopRightToBottomLeftLayoutDirectionBarItem1)})
        Me.TreemapLayoutDirectionBarItem1.Name = "TreemapLayoutDirectionBarItem1"
        Me.TreemapLayoutDirectionBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'TreemapBottomLeftToTopRightLayoutDirectionBarItem1
        '
        Me.TreemapBottomLeftToTopRightLayoutDirectionBarItem1.Id = 131
        Me.TreemapBottomLeftToTopRightLayoutDirectionBarItem1.Name = "TreemapBottomLeftToTopRightLayoutDirectionBarItem1"
        '
        'TreemapBottomRightToTopLeftLayoutDirectionBarItem1
        '
        Me.TreemapBottomRightToTopLeftLayoutDirectionBarItem1.Id = 132
        Me.TreemapBottomRightToTopLeftLayoutDirectionBarItem1.Name = "TreemapBottomRightToTopLeftLayoutDirectionBarItem1"
        '
        'TreemapTopLeftToBottomRightLayoutDirectionBarItem1
        '
        Me.TreemapTopLeftToBottomRightLayoutDirectionBarItem1.Id = 133
        Me.TreemapTopLeftToBottomRightLayoutDirectionBarItem1.Name = "TreemapTopLeftToBottomRightLayoutDirectionBarItem1"
        '
        'TreemapTopRightToBottomLeftLayoutDirectionBarItem1
        '
        Me.TreemapTopRightToBottomLeftLayoutDirectionBarItem1.Id = 134
        Me.TreemapTopRightToBottomLeftLayoutDirectionBarItem1.Name = "TreemapTopRightToBottomLeftLayoutDirectionBarItem1"
        '
        'TreemapTileLabelsBarItem1
        '
        Me.TreemapTileLabelsBarItem1.Id = 135
        Me.TreemapTileLabelsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTileLabelsNoneBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTileLabelsArgumentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTileLabelsValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTileLabelsArgumentAndValueBarItem1)})
        Me.TreemapTileLabelsBarItem1.Name = "TreemapTileLabelsBarItem1"
        Me.TreemapTileLabelsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'TreemapTileLabelsNoneBarItem1
        '
        Me.TreemapTileLabelsNoneBarItem1.Id = 136
        Me.TreemapTileLabelsNoneBarItem1.Name = "TreemapTileLabelsNoneBarItem1"
        '
        'TreemapTileLabelsArgumentBarItem1
        '
        Me.TreemapTileLabelsArgumentBarItem1.Id = 137
        Me.TreemapTileLabelsArgumentBarItem1.Name = "TreemapTileLabelsArgumentBarItem1"
        '
        'TreemapTileLabelsValueBarItem1
        '
        Me.TreemapTileLabelsValueBarItem1.Id = 138
        Me.TreemapTileLabelsValueBarItem1.Name = "TreemapTileLabelsValueBarItem1"
        '
        'TreemapTileLabelsArgumentAndValueBarItem1
        '
        Me.TreemapTileLabelsArgumentAndValueBarItem1.Id = 139
        Me.TreemapTileLabelsArgumentAndValueBarItem1.Name = "TreemapTileLabelsArgumentAndValueBarItem1"
        '
        'TreemapTileTooltipsBarItem1
        '
        Me.TreemapTileTooltipsBarItem1.Id = 140
        Me.TreemapTileTooltipsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTileTooltipsNoneBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTileTooltipsArgumentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTileTooltipsValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapTileTooltipsArgumentAndValueBarItem1)})
        Me.TreemapTileTooltipsBarItem1.Name = "TreemapTileTooltipsBarItem1"
        Me.TreemapTileTooltipsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'TreemapTileTooltipsNoneBarItem1
        '
        Me.TreemapTileTooltipsNoneBarItem1.Id = 141
        Me.TreemapTileTooltipsNoneBarItem1.Name = "TreemapTileTooltipsNoneBarItem1"
        '
        'TreemapTileTooltipsArgumentBarItem1
        '
        Me.TreemapTileTooltipsArgumentBarItem1.Id = 142
        Me.TreemapTileTooltipsArgumentBarItem1.Name = "TreemapTileTooltipsArgumentBarItem1"
        '
        'TreemapTileTooltipsValueBarItem1
        '
        Me.TreemapTileTooltipsValueBarItem1.Id = 143
        Me.TreemapTileTooltipsValueBarItem1.Name = "TreemapTileTooltipsValueBarItem1"
        '
        'TreemapTileTooltipsArgumentAndValueBarItem1
        '
        Me.TreemapTileTooltipsArgumentAndValueBarItem1.Id = 144
        Me.TreemapTileTooltipsArgumentAndValueBarItem1.Name = "TreemapTileTooltipsArgumentAndValueBarItem1"
        '
        'TreemapGroupLabelsBarItem1
        '
        Me.TreemapGroupLabelsBarItem1.Id = 145
        Me.TreemapGroupLabelsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapGroupLabelsNoneBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapGroupLabelsArgumentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapGroupLabelsValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapGroupLabelsArgumentAndValueBarItem1)})
        Me.TreemapGroupLabelsBarItem1.Name = "TreemapGroupLabelsBarItem1"
        Me.TreemapGroupLabelsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'TreemapGroupLabelsNoneBarItem1
        '
        Me.TreemapGroupLabelsNoneBarItem1.Id = 146
        Me.TreemapGroupLabelsNoneBarItem1.Name = "TreemapGroupLabelsNoneBarItem1"
        '
        'TreemapGroupLabelsArgumentBarItem1
        '
        Me.TreemapGroupLabelsArgumentBarItem1.Id = 147
        Me.TreemapGroupLabelsArgumentBarItem1.Name = "TreemapGroupLabelsArgumentBarItem1"
        '
        'TreemapGroupLabelsValueBarItem1
        '
        Me.TreemapGroupLabelsValueBarItem1.Id = 148
        Me.TreemapGroupLabelsValueBarItem1.Name = "TreemapGroupLabelsValueBarItem1"
        '
        'TreemapGroupLabelsArgumentAndValueBarItem1
        '
        Me.TreemapGroupLabelsArgumentAndValueBarItem1.Id = 149
        Me.TreemapGroupLabelsArgumentAndValueBarItem1.Name = "TreemapGroupLabelsArgumentAndValueBarItem1"
        '
        'TreemapGroupTooltipsBarItem1
        '
        Me.TreemapGroupTooltipsBarItem1.Id = 150
        Me.TreemapGroupTooltipsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapGroupTooltipsNoneBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapGroupTooltipsArgumentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapGroupTooltipsValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreemapGroupTooltipsArgumentAndValueBarItem1)})
        Me.TreemapGroupTooltipsBarItem1.Name = "TreemapGroupTooltipsBarItem1"
        Me.TreemapGroupTooltipsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'TreemapGroupTooltipsNoneBarItem1
        '
        Me.TreemapGroupTooltipsNoneBarItem1.Id = 151
        Me.TreemapGroupTooltipsNoneBarItem1.Name = "TreemapGroupTooltipsNoneBarItem1"
        '
        'TreemapGroupTooltipsArgumentBarItem1
        '
        Me.TreemapGroupTooltipsArgumentBarItem1.Id = 152
        Me.TreemapGroupTooltipsArgumentBarItem1.Name = "TreemapGroupTooltipsArgumentBarItem1"
        '
        'TreemapGroupTooltipsValueBarItem1
        '
        Me.TreemapGroupTooltipsValueBarItem1.Id = 153
        Me.TreemapGroupTooltipsValueBarItem1.Name = "TreemapGroupTooltipsValueBarItem1"
        '
        'TreemapGroupTooltipsArgumentAndValueBarItem1
        '
        Me.TreemapGroupTooltipsArgumentAndValueBarItem1.Id = 154
        Me.TreemapGroupTooltipsArgumentAndValueBarItem1.Name = "TreemapGroupTooltipsArgumentAndValueBarItem1"
        '
        'ShowGroupCaptionBarItem1
        '
        Me.ShowGroupCaptionBarItem1.Id = 155
        Me.ShowGroupCaptionBarItem1.Name = "ShowGroupCaptionBarItem1"
        '
        'EditGroupNamesBarItem1
        '
        Me.EditGroupNamesBarItem1.Id = 156
        Me.EditGroupNamesBarItem1.Name = "EditGroupNamesBarItem1"
        '
        'TabPageMasterFilterBarItem1
        '
        Me.TabPageMasterFilterBarItem1.Id = 157
        Me.TabPageMasterFilterBarItem1.Name = "TabPageMasterFilterBarItem1"
        '
        'TabPageIgnoreMasterFilterBarItem1
        '
        Me.TabPageIgnoreMasterFilterBarItem1.Id = 158
        Me.TabPageIgnoreMasterFilterBarItem1.Name = "TabPageIgnoreMasterFilterBarItem1"
        '
        'ShowTabPageCaptionBarItem1
        '
        Me.ShowTabPageCaptionBarItem1.Id = 159
        Me.ShowTabPageCaptionBarItem1.Name = "ShowTabPageCaptionBarItem1"
        '
        'EditTabPageNamesBarItem1
        '
        Me.EditTabPageNamesBarItem1.Id = 160
        Me.EditTabPageNamesBarItem1.Name = "EditTabPageNamesBarItem1"
        '
        'DisplayItemAsTabPageBarItem1
        '
        Me.DisplayItemAsTabPageBarItem1.Id = 161
        Me.DisplayItemAsTabPageBarItem1.Name = "DisplayItemAsTabPageBarItem1"
        '
        'ReorderTabsBarItem1
        '
        Me.ReorderTabsBarItem1.Id = 162
        Me.ReorderTabsBarItem1.Name = "ReorderTabsBarItem1"
        '
        'UndoItem1
        '
        Me.UndoItem1.Enabled = False
        Me.UndoItem1.Id = 170
        Me.UndoItem1.Name = "UndoItem1"
        '
        'RedoItem1
        '
        Me.RedoItem1.Enabled = False
        Me.RedoItem1.Id = 171
        Me.RedoItem1.Name = "RedoItem1"
        '
        'FileOpenItem1
        '
        Me.FileOpenItem1.Enabled = False
        Me.FileOpenItem1.Id = 172
        Me.FileOpenItem1.Name = "FileOpenItem1"
        '
        'PasteItem1
        '
        Me.PasteItem1.Enabled = False
        Me.PasteItem1.Id = 173
        Me.PasteItem1.Name = "PasteItem1"
        '
        'CutItem1
        '
        Me.CutItem1.Enabled = False
        Me.CutItem1.Id = 174
        Me.CutItem1.Name = "CutItem1"
        '
        'CopyItem1
        '
        Me.CopyItem1.Enabled = False
        Me.CopyItem1.Id = 175
        Me.CopyItem1.Name = "CopyItem1"
        '
        'PasteSpecialItem1
        '
        Me.PasteSpecialItem1.Enabled = False
        Me.PasteSpecialItem1.Id = 176
        Me.PasteSpecialItem1.Name = "PasteSpecialItem1"
        '
        'BarButtonGroup1
        '
        Me.BarButtonGroup1.Id = 163
        Me.BarButtonGroup1.ItemLinks.Add(Me.ChangeFontNameItem1)
        Me.BarButtonGroup1.ItemLinks.Add(Me.ChangeFontSizeItem1)
        Me.BarButtonGroup1.ItemLinks.Add(Me.FontSizeIncreaseItem1)
        Me.BarButtonGroup1.ItemLinks.Add(Me.FontSizeDecreaseItem1)
        Me.BarButtonGroup1.Name = "BarButtonGroup1"
        Me.BarButtonGroup1.Tag = "{97BBE334-159B-44d9-A168-0411957565E8}"
        '
        'ChangeFontNameItem1
        '
        Me.ChangeFontNameItem1.Edit = Me.RepositoryItemFontEdit1
        Me.ChangeFontNameItem1.Enabled = False
        Me.ChangeFontNameItem1.Id = 177
        Me.ChangeFontNameItem1.Name = "ChangeFontNameItem1"
        '
        'RepositoryItemFontEdit1
        '
        Me.RepositoryItemFontEdit1.AutoHeight = False
        Me.RepositoryItemFontEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemFontEdit1.Name = "RepositoryItemFontEdit1"
        '
        'ChangeFontSizeItem1
        '
        Me.ChangeFontSizeItem1.Edit = Me.RepositoryItemRichEditFontSizeEdit1
        Me.ChangeFontSizeItem1.Enabled = False
        Me.ChangeFontSizeItem1.Id = 178
        Me.ChangeFontSizeItem1.Name = "ChangeFontSizeItem1"
        '
        'RepositoryItemRichEditFontSizeEdit1
        '
        Me.RepositoryItemRichEditFontSizeEdit1.AutoHeight = False
        Me.RepositoryItemRichEditFontSizeEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemRichEditFontSizeEdit1.Control = Nothing
        Me.RepositoryItemRichEditFontSizeEdit1.Name = "RepositoryItemRichEditFontSizeEdit1"
        '
        'FontSizeIncreaseItem1
        '
        Me.FontSizeIncreaseItem1.Enabled = False
        Me.FontSizeIncreaseItem1.Id = 179
        Me.FontSizeIncreaseItem1.Name = "FontSizeIncreaseItem1"
        '
        'FontSizeDecreaseItem1
        '
        Me.FontSizeDecreaseItem1.Enabled = False
        Me.FontSizeDecreaseItem1.Id = 180
        Me.FontSizeDecreaseItem1.Name = "FontSizeDecreaseItem1"
        '
        'BarButtonGroup2
        '
        Me.BarButtonGroup2.Id = 164
        Me.BarButtonGroup2.ItemLinks.Add(Me.ToggleFontBoldItem1)
        Me.BarButtonGroup2.ItemLinks.Add(Me.ToggleFontItalicItem1)
        Me.BarButtonGroup2.ItemLinks.Add(Me.ToggleFontUnderlineItem1)
        Me.BarButtonGroup2.ItemLinks.Add(Me.ToggleFontDoubleUnderlineItem1)
        Me.BarButtonGroup2.ItemLinks.Add(Me.ToggleFontStrikeoutItem1)
        Me.BarButtonGroup2.ItemLinks.Add(Me.ToggleFontDoubleStrikeoutItem1)
        Me.BarButtonGroup2.ItemLinks.Add(Me.ToggleFontSuperscriptItem1)
        Me.BarButtonGroup2.ItemLinks.Add(Me.ToggleFontSubscriptItem1)
        Me.BarButtonGroup2.Name = "BarButtonGroup2"
        Me.BarButtonGroup2.Tag = "{433DA7F0-03E2-4650-9DB5-66DD92D16E39}"
        '
        'ToggleFontBoldItem1
        '
        Me.ToggleFontBoldItem1.Enabled = False
        Me.ToggleFontBoldItem1.Id = 181
        Me.ToggleFontBoldItem1.Name = "ToggleFontBoldItem1"
        '
        'ToggleFontItalicItem1
        '
        Me.ToggleFontItalicItem1.Enabled = False
        Me.ToggleFontItalicItem1.Id = 182
        Me.ToggleFontItalicItem1.Name = "ToggleFontItalicItem1"
        '
        'ToggleFontUnderlineItem1
        '
        Me.ToggleFontUnderlineItem1.Enabled = False
        Me.ToggleFontUnderlineItem1.Id = 183
        Me.ToggleFontUnderlineItem1.Name = "ToggleFontUnderlineItem1"
        '
        'ToggleFontDoubleUnderlineItem1
        '
        Me.ToggleFontDoubleUnderlineItem1.Enabled = False
        Me.ToggleFontDoubleUnderlineItem1.Id = 184
        Me.ToggleFontDoubleUnderlineItem1.Name = "ToggleFontDoubleUnderlineItem1"
        '
        'ToggleFontStrikeoutItem1
        '
        Me.ToggleFontStrikeoutItem1.Enabled = False
        Me.ToggleFontStrikeoutItem1.Id = 185
        Me.ToggleFontStrikeoutItem1.Name = "ToggleFontStrikeoutItem1"
        '
        'ToggleFontDoubleStrikeoutItem1
        '
        Me.ToggleFontDoubleStrikeoutItem1.Enabled = False
        Me.ToggleFontDoubleStrikeoutItem1.Id = 186
        Me.ToggleFontDoubleStrikeoutItem1.Name = "ToggleFontDoubleStrikeoutItem1"
        '
        'ToggleFontSuperscriptItem1
        '
        Me.ToggleFontSuperscriptItem1.Enabled = False
        Me.ToggleFontSuperscriptItem1.Id = 187
        Me.ToggleFontSuperscriptItem1.Name = "ToggleFontSuperscriptItem1"
        '
        'ToggleFontSubscriptItem1
        '
        Me.ToggleFontSubscriptItem1.Enabled = False
        Me.ToggleFontSubscriptItem1.Id = 188
        Me.ToggleFontSubscriptItem1.Name = "ToggleFontSubscriptItem1"
        '
        'BarButtonGroup3
        '
        Me.BarButtonGroup3.Id = 165
        Me.BarButtonGroup3.ItemLinks.Add(Me.ChangeFontColorItem1)
        Me.BarButtonGroup3.ItemLinks.Add(Me.ChangeFontHighlightColorItem1)
        Me.BarButtonGroup3.Name = "BarButtonGroup3"
        Me.BarButtonGroup3.Tag = "{DF8C5334-EDE3-47c9-A42C-FE9A9247E180}"
        '
        'ChangeFontColorItem1
        '
        Me.ChangeFontColorItem1.Enabled = False
        Me.ChangeFontColorItem1.Id = 189
        Me.ChangeFontColorItem1.Name = "ChangeFontColorItem1"
        '
        'ChangeFontHighlightColorItem1
        '
        Me.ChangeFontHighlightColorItem1.Enabled = False
        Me.ChangeFontHighlightColorItem1.Id = 190
        Me.ChangeFontHighlightColorItem1.Name = "ChangeFontHighlightColorItem1"
        '
        'ChangeTextCaseItem1
        '
        Me.ChangeTextCaseItem1.Enabled = False
        Me.ChangeTextCaseItem1.Id = 191
    End Sub

End Class
