Partial Class frmDashboardEdit
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart7()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDashboardEdit))
        '
        'FloatingObjectBringForwardSubItem1
        '
        Me.FloatingObjectBringForwardSubItem1.Name = "FloatingObjectBringForwardSubItem1"
        '
        'FloatingObjectBringForwardItem1
        '
        Me.FloatingObjectBringForwardItem1.Enabled = False
        Me.FloatingObjectBringForwardItem1.Id = 317
        Me.FloatingObjectBringForwardItem1.Name = "FloatingObjectBringForwardItem1"
        '
        'FloatingObjectBringToFrontItem1
        '
        Me.FloatingObjectBringToFrontItem1.Enabled = False
        Me.FloatingObjectBringToFrontItem1.Id = 318
        Me.FloatingObjectBringToFrontItem1.Name = "FloatingObjectBringToFrontItem1"
        '
        'FloatingObjectBringInFrontOfTextItem1
        '
        Me.FloatingObjectBringInFrontOfTextItem1.Enabled = False
        Me.FloatingObjectBringInFrontOfTextItem1.Id = 319
        Me.FloatingObjectBringInFrontOfTextItem1.Name = "FloatingObjectBringInFrontOfTextItem1"
        '
        'FloatingObjectSendBackwardSubItem1
        '
        Me.FloatingObjectSendBackwardSubItem1.Enabled = False
        Me.FloatingObjectSendBackwardSubItem1.Id = 320
        Me.FloatingObjectSendBackwardSubItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.FloatingObjectSendBackwardItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.FloatingObjectSendToBackItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.FloatingObjectSendBehindTextItem1)})
        Me.FloatingObjectSendBackwardSubItem1.Name = "FloatingObjectSendBackwardSubItem1"
        '
        'FloatingObjectSendBackwardItem1
        '
        Me.FloatingObjectSendBackwardItem1.Enabled = False
        Me.FloatingObjectSendBackwardItem1.Id = 321
        Me.FloatingObjectSendBackwardItem1.Name = "FloatingObjectSendBackwardItem1"
        '
        'FloatingObjectSendToBackItem1
        '
        Me.FloatingObjectSendToBackItem1.Enabled = False
        Me.FloatingObjectSendToBackItem1.Id = 322
        Me.FloatingObjectSendToBackItem1.Name = "FloatingObjectSendToBackItem1"
        '
        'FloatingObjectSendBehindTextItem1
        '
        Me.FloatingObjectSendBehindTextItem1.Enabled = False
        Me.FloatingObjectSendBehindTextItem1.Id = 323
        Me.FloatingObjectSendBehindTextItem1.Name = "FloatingObjectSendBehindTextItem1"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "Clear Dashboard"
        Me.BarButtonItem1.Id = 324
        Me.BarButtonItem1.ImageOptions.Image = CType(resources.GetObject("BarButtonItem1.ImageOptions.Image"), System.Drawing.Image)
        Me.BarButtonItem1.ImageOptions.LargeImage = CType(resources.GetObject("BarButtonItem1.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarButtonItem1.Name = "BarButtonItem1"
        Me.BarButtonItem1.Tag = "Clear Dashboard"
        '
        'PivotToolsRibbonPageCategory1
        '
        Me.PivotToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.PivotToolsRibbonPageCategory1.Name = "PivotToolsRibbonPageCategory1"
        Me.PivotToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage1, Me.DashboardItemDesignRibbonPage9})
        Me.PivotToolsRibbonPageCategory1.Visible = False
        '
        'DataRibbonPage1
        '
        Me.DataRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup1, Me.InteractivitySettingsRibbonPageGroup1})
        Me.DataRibbonPage1.Name = "DataRibbonPage1"
        Me.DataRibbonPage1.Visible = False
        '
        'FilteringRibbonPageGroup1
        '
        Me.FilteringRibbonPageGroup1.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup1.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup1.Name = "FilteringRibbonPageGroup1"
        '
        'InteractivitySettingsRibbonPageGroup1
        '
        Me.InteractivitySettingsRibbonPageGroup1.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.InteractivitySettingsRibbonPageGroup1.Name = "InteractivitySettingsRibbonPageGroup1"
        '
        'DashboardItemDesignRibbonPage9
        '
        Me.DashboardItemDesignRibbonPage9.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.CommonItemDesignRibbonPageGroup9, Me.PivotInitialStateRibbonPageGroup1, Me.PivotLayoutRibbonPageGroup1})
        Me.DashboardItemDesignRibbonPage9.Name = "DashboardItemDesignRibbonPage9"
        Me.DashboardItemDesignRibbonPage9.Visible = False
        '
        'CommonItemDesignRibbonPageGroup9
        '
        Me.CommonItemDesignRibbonPageGroup9.ItemLinks.Add(Me.ShowItemCaptionBarItem1)
        Me.CommonItemDesignRibbonPageGroup9.ItemLinks.Add(Me.EditItemNamesBarItem1)
        Me.CommonItemDesignRibbonPageGroup9.Name = "CommonItemDesignRibbonPageGroup9"
        '
        'PivotInitialStateRibbonPageGroup1
        '
        Me.PivotInitialStateRibbonPageGroup1.ItemLinks.Add(Me.PivotInitialStateBarItem1)
        Me.PivotInitialStateRibbonPageGroup1.Name = "PivotInitialStateRibbonPageGroup1"
        '
        'PivotLayoutRibbonPageGroup1
        '
        Me.PivotLayoutRibbonPageGroup1.ItemLinks.Add(Me.PivotShowTotalsBarItem1)
        Me.PivotLayoutRibbonPageGroup1.ItemLinks.Add(Me.PivotShowGrandTotalsBarItem1)
        Me.PivotLayoutRibbonPageGroup1.ItemLinks.Add(Me.PivotLayoutTypeBarItem1)
        Me.PivotLayoutRibbonPageGroup1.ItemLinks.Add(Me.PivotRowTotalsPositionBarItem1)
        Me.PivotLayoutRibbonPageGroup1.ItemLinks.Add(Me.PivotColumnTotalsPositionBarItem1)
        Me.PivotLayoutRibbonPageGroup1.ItemLinks.Add(Me.PivotValuesPositionBarItem1)
        Me.PivotLayoutRibbonPageGroup1.ItemLinks.Add(Me.PivotResetLayoutOptionsBarItem1)
        Me.PivotLayoutRibbonPageGroup1.Name = "PivotLayoutRibbonPageGroup1"
        '
        'GridToolsRibbonPageCategory1
        '
        Me.GridToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.GridToolsRibbonPageCategory1.Name = "GridToolsRibbonPageCategory1"
        Me.GridToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage2, Me.DashboardItemDesignRibbonPage1})
        Me.GridToolsRibbonPageCategory1.Visible = False
        '
        'DataRibbonPage2
        '
        Me.DataRibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup2, Me.MasterFilterRibbonPageGroup1, Me.InteractivitySettingsRibbonPageGroup2})
        Me.DataRibbonPage2.Name = "DataRibbonPage2"
        Me.DataRibbonPage2.Visible = False
        '
        'FilteringRibbonPageGroup2
        '
        Me.FilteringRibbonPageGroup2.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup2.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup2.Name = "FilteringRibbonPageGroup2"
        '
        'MasterFilterRibbonPageGroup1
        '
        Me.MasterFilterRibbonPageGroup1.ItemLinks.Add(Me.MasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup1.ItemLinks.Add(Me.MultipleValuesMasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup1.ItemLinks.Add(Me.DrillDownBarItem1)
        Me.MasterFilterRibbonPageGroup1.Name = "MasterFilterRibbonPageGroup1"
        '
        'InteractivitySettingsRibbonPageGroup2
        '
        Me.InteractivitySettingsRibbonPageGroup2.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.InteractivitySettingsRibbonPageGroup2.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.InteractivitySettingsRibbonPageGroup2.Name = "InteractivitySettingsRibbonPageGroup2"
        '
        'DashboardItemDesignRibbonPage1
        '
        Me.DashboardItemDesignRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.CommonItemDesignRibbonPageGroup1, Me.GridStyleRibbonPageGroup1, Me.GridLayoutRibbonPageGroup1, Me.GridColumnWidthModeRibbonPageGroup1})
        Me.DashboardItemDesignRibbonPage1.Name = "DashboardItemDesignRibbonPage1"
        Me.DashboardItemDesignRibbonPage1.Visible = False
        '
        'CommonItemDesignRibbonPageGroup1
        '
        Me.CommonItemDesignRibbonPageGroup1.ItemLinks.Add(Me.ShowItemCaptionBarItem1)
        Me.CommonItemDesignRibbonPageGroup1.ItemLinks.Add(Me.EditItemNamesBarItem1)
        Me.CommonItemDesignRibbonPageGroup1.Name = "CommonItemDesignRibbonPageGroup1"
        '
        'GridStyleRibbonPageGroup1
        '
        Me.GridStyleRibbonPageGroup1.ItemLinks.Add(Me.GridHorizontalLinesBarItem1)
        Me.GridStyleRibbonPageGroup1.ItemLinks.Add(Me.GridVerticalLinesBarItem1)
        Me.GridStyleRibbonPageGroup1.ItemLinks.Add(Me.GridBandedRowsBarItem1)
        Me.GridStyleRibbonPageGroup1.Name = "GridStyleRibbonPageGroup1"
        '
        'GridLayoutRibbonPageGroup1
        '
        Me.GridLayoutRibbonPageGroup1.ItemLinks.Add(Me.GridMergeCellsBarItem1)
        Me.GridLayoutRibbonPageGroup1.ItemLinks.Add(Me.GridColumnHeadersBarItem1)
        Me.GridLayoutRibbonPageGroup1.ItemLinks.Add(Me.GridWordWrapBarItem1)
        Me.GridLayoutRibbonPageGroup1.Name = "GridLayoutRibbonPageGroup1"
        '
        'GridColumnWidthModeRibbonPageGroup1
        '
        Me.GridColumnWidthModeRibbonPageGroup1.ItemLinks.Add(Me.GridAutoFitToContentsColumnWidthModeBarItem1)
        Me.GridColumnWidthModeRibbonPageGroup1.ItemLinks.Add(Me.GridAutoFitToGridColumnWidthModeBarItem1)
        Me.GridColumnWidthModeRibbonPageGroup1.ItemLinks.Add(Me.ManualGridColumnWidthModeBarItem1)
        Me.GridColumnWidthModeRibbonPageGroup1.Name = "GridColumnWidthModeRibbonPageGroup1"
        '
        'ChartToolsRibbonPageCategory1
        '
        Me.ChartToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.ChartToolsRibbonPageCategory1.Name = "ChartToolsRibbonPageCategory1"
        Me.ChartToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage3, Me.DashboardItemDesignRibbonPage2})
        Me.ChartToolsRibbonPageCategory1.Visible = False
        '
        'DataRibbonPage3
        '
        Me.DataRibbonPage3.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup3, Me.MasterFilterRibbonPageGroup2, Me.InteractivitySettingsRibbonPageGroup3, Me.TargetDimensionsRibbonPageGroup1})
        Me.DataRibbonPage3.Name = "DataRibbonPage3"
        Me.DataRibbonPage3.Visible = False
        '
        'FilteringRibbonPageGroup3
        '
        Me.FilteringRibbonPageGroup3.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup3.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup3.Name = "FilteringRibbonPageGroup3"
        '
        'MasterFilterRibbonPageGroup2
        '
        Me.MasterFilterRibbonPageGroup2.ItemLinks.Add(Me.MasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup2.ItemLinks.Add(Me.MultipleValuesMasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup2.ItemLinks.Add(Me.DrillDownBarItem1)
        Me.MasterFilterRibbonPageGroup2.Name = "MasterFilterRibbonPageGroup2"
        '
        'InteractivitySettingsRibbonPageGroup3
        '
        Me.InteractivitySettingsRibbonPageGroup3.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.InteractivitySettingsRibbonPageGroup3.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.InteractivitySettingsRibbonPageGroup3.Name = "InteractivitySettingsRibbonPageGroup3"
        '
        'TargetDimensionsRibbonPageGroup1
        '
        Me.TargetDimensionsRibbonPageGroup1.ItemLinks.Add(Me.ChartTargetDimensionsArgumentsBarItem1)
        Me.TargetDimensionsRibbonPageGroup1.ItemLinks.Add(Me.ChartTargetDimensionsSeriesBarItem1)
        Me.TargetDimensionsRibbonPageGroup1.ItemLinks.Add(Me.ChartTargetDimensionsPointsBarItem1)
        Me.TargetDimensionsRibbonPageGroup1.Name = "TargetDimensionsRibbonPageGroup1"
        '
        'DashboardItemDesignRibbonPage2
        '
        Me.DashboardItemDesignRibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.CommonItemDesignRibbonPageGroup2, Me.ChartLayoutPageGroup1, Me.ChartLegendPositionPageGroup1, Me.ChartStylePageGroup1, Me.ColoringOptionsRibbonPageGroup1})
        Me.DashboardItemDesignRibbonPage2.Name = "DashboardItemDesignRibbonPage2"
        Me.DashboardItemDesignRibbonPage2.Visible = False
        '
        'CommonItemDesignRibbonPageGroup2
        '
        Me.CommonItemDesignRibbonPageGroup2.ItemLinks.Add(Me.ShowItemCaptionBarItem1)
        Me.CommonItemDesignRibbonPageGroup2.ItemLinks.Add(Me.EditItemNamesBarItem1)
        Me.CommonItemDesignRibbonPageGroup2.Name = "CommonItemDesignRibbonPageGroup2"
        '
        'ChartLayoutPageGroup1
        '
        Me.ChartLayoutPageGroup1.ItemLinks.Add(Me.ChartRotateBarItem1)
        Me.ChartLayoutPageGroup1.ItemLinks.Add(Me.ChartXAxisSettingsBarItem1)
        Me.ChartLayoutPageGroup1.ItemLinks.Add(Me.ChartYAxisSettingsBarItem1)
        Me.ChartLayoutPageGroup1.Name = "ChartLayoutPageGroup1"
        '
        'ChartLegendPositionPageGroup1
        '
        Me.ChartLegendPositionPageGroup1.ItemLinks.Add(Me.ChartShowLegendBarItem1)
        Me.ChartLegendPositionPageGroup1.ItemLinks.Add(Me.GalleryChartLegendPositionItem1)
        Me.ChartLegendPositionPageGroup1.Name = "ChartLegendPositionPageGroup1"
        '
        'ChartStylePageGroup1
        '
        Me.ChartStylePageGroup1.ItemLinks.Add(Me.GalleryChartSeriesTypeItem1)
        Me.ChartStylePageGroup1.Name = "ChartStylePageGroup1"
        '
        'ColoringOptionsRibbonPageGroup1
        '
        Me.ColoringOptionsRibbonPageGroup1.ItemLinks.Add(Me.UseGlobalColorsBarItem1)
        Me.ColoringOptionsRibbonPageGroup1.ItemLinks.Add(Me.UseLocalColorsBarItem1)
        Me.ColoringOptionsRibbonPageGroup1.ItemLinks.Add(Me.EditActualColorsBarItem1)
        Me.ColoringOptionsRibbonPageGroup1.Name = "ColoringOptionsRibbonPageGroup1"
        '
        'PiesToolsRibbonPageCategory1
        '
        Me.PiesToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.PiesToolsRibbonPageCategory1.Name = "PiesToolsRibbonPageCategory1"
        Me.PiesToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage4, Me.DashboardItemDesignRibbonPage3})
        Me.PiesToolsRibbonPageCategory1.Visible = False
        '
        'DataRibbonPage4
        '
        Me.DataRibbonPage4.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup4, Me.MasterFilterRibbonPageGroup3, Me.InteractivitySettingsRibbonPageGroup4, Me.TargetDimensionsRibbonPageGroup2})
        Me.DataRibbonPage4.Name = "DataRibbonPage4"
        Me.DataRibbonPage4.Visible = False
        '
        'FilteringRibbonPageGroup4
        '
        Me.FilteringRibbonPageGroup4.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup4.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup4.Name = "FilteringRibbonPageGroup4"
        '
        'MasterFilterRibbonPageGroup3
        '
        Me.MasterFilterRibbonPageGroup3.ItemLinks.Add(Me.MasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup3.ItemLinks.Add(Me.MultipleValuesMasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup3.ItemLinks.Add(Me.DrillDownBarItem1)
        Me.MasterFilterRibbonPageGroup3.Name = "MasterFilterRibbonPageGroup3"
        '
        'InteractivitySettingsRibbonPageGroup4
        '
        Me.InteractivitySettingsRibbonPageGroup4.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.InteractivitySettingsRibbonPageGroup4.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.InteractivitySettingsRibbonPageGroup4.Name = "InteractivitySettingsRibbonPageGroup4"
        '
        'TargetDimensionsRibbonPageGroup2
        '
        Me.TargetDimensionsRibbonPageGroup2.ItemLinks.Add(Me.PieTargetDimensionsArgumentsBarItem1)
        Me.TargetDimensionsRibbonPageGroup2.ItemLinks.Add(Me.PieTargetDimensionsSeriesBarItem1)
        Me.TargetDimensionsRibbonPageGroup2.ItemLinks.Add(Me.PieTargetDimensionsPointsBarItem1)
        Me.TargetDimensionsRibbonPageGroup2.Name = "TargetDimensionsRibbonPageGroup2"
        '
        'DashboardItemDesignRibbonPage3
        '
        Me.DashboardItemDesignRibbonPage3.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.CommonItemDesignRibbonPageGroup3, Me.ContentArrangementRibbonPageGroup1, Me.PieLabelsRibbonPageGroup1, Me.PieStyleRibbonPageGroup1, Me.ColoringOptionsRibbonPageGroup2})
        Me.DashboardItemDesignRibbonPage3.Name = "DashboardItemDesignRibbonPage3"
        Me.DashboardItemDesignRibbonPage3.Visible = False
        '
        'CommonItemDesignRibbonPageGroup3
        '
        Me.CommonItemDesignRibbonPageGroup3.ItemLinks.Add(Me.ShowItemCaptionBarItem1)
        Me.CommonItemDesignRibbonPageGroup3.ItemLinks.Add(Me.EditItemNamesBarItem1)
        Me.CommonItemDesignRibbonPageGroup3.Name = "CommonItemDesignRibbonPageGroup3"
        '
        'ContentArrangementRibbonPageGroup1
        '
        Me.ContentArrangementRibbonPageGroup1.ItemLinks.Add(Me.ContentAutoArrangeBarItem1)
        Me.ContentArrangementRibbonPageGroup1.ItemLinks.Add(Me.ContentArrangeInColumnsBarItem1)
        Me.ContentArrangementRibbonPageGroup1.ItemLinks.Add(Me.ContentArrangeInRowsBarItem1)
        Me.ContentArrangementRibbonPageGroup1.ItemLinks.Add(Me.ContentArrangementCountBarItem1)
        Me.ContentArrangementRibbonPageGroup1.Name = "ContentArrangementRibbonPageGroup1"
        '
        'PieLabelsRibbonPageGroup1
        '
        Me.PieLabelsRibbonPageGroup1.ItemLinks.Add(Me.PieLabelsDataLabelsBarItem1)
        Me.PieLabelsRibbonPageGroup1.ItemLinks.Add(Me.PieTooltipsBarItem1)
        Me.PieLabelsRibbonPageGroup1.ItemLinks.Add(Me.PieShowCaptionsBarItem1)
        Me.PieLabelsRibbonPageGroup1.ItemLinks.Add(Me.PieLabelPositionBarItem1)
        Me.PieLabelsRibbonPageGroup1.Name = "PieLabelsRibbonPageGroup1"
        '
        'PieStyleRibbonPageGroup1
        '
        Me.PieStyleRibbonPageGroup1.ItemLinks.Add(Me.PieStylePieBarItem1)
        Me.PieStyleRibbonPageGroup1.ItemLinks.Add(Me.PieStyleDonutBarItem1)
        Me.PieStyleRibbonPageGroup1.Name = "PieStyleRibbonPageGroup1"
        '
        'ColoringOptionsRibbonPageGroup2
        '
        Me.ColoringOptionsRibbonPageGroup2.ItemLinks.Add(Me.UseGlobalColorsBarItem1)
        Me.ColoringOptionsRibbonPageGroup2.ItemLinks.Add(Me.UseLocalColorsBarItem1)
        Me.ColoringOptionsRibbonPageGroup2.ItemLinks.Add(Me.EditActualColorsBarItem1)
        Me.ColoringOptionsRibbonPageGroup2.Name = "ColoringOptionsRibbonPageGroup2"
        '
        'GaugesToolsRibbonPageCategory1
        '
        Me.GaugesToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.GaugesToolsRibbonPageCategory1.Name = "GaugesToolsRibbonPageCategory1"
        Me.GaugesToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage5, Me.DashboardItemDesignRibbonPage4})
        Me.GaugesToolsRibbonPageCategory1.Visible = False
        '
        'DataRibbonPage5
        '
        Me.DataRibbonPage5.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup5, Me.MasterFilterRibbonPageGroup4, Me.InteractivitySettingsRibbonPageGroup5})
        Me.DataRibbonPage5.Name = "DataRibbonPage5"
        Me.DataRibbonPage5.Visible = False
        '
        'FilteringRibbonPageGroup5
        '
        Me.FilteringRibbonPageGroup5.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup5.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup5.Name = "FilteringRibbonPageGroup5"
        '
        'MasterFilterRibbonPageGroup4
        '
        Me.MasterFilterRibbonPageGroup4.ItemLinks.Add(Me.MasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup4.ItemLinks.Add(Me.MultipleValuesMasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup4.ItemLinks.Add(Me.DrillDownBarItem1)
        Me.MasterFilterRibbonPageGroup4.Name = "MasterFilterRibbonPageGroup4"
        '
        'InteractivitySettingsRibbonPageGroup5
        '
        Me.InteractivitySettingsRibbonPageGroup5.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.InteractivitySettingsRibbonPageGroup5.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.InteractivitySettingsRibbonPageGroup5.Name = "InteractivitySettingsRibbonPageGroup5"
        '
        'DashboardItemDesignRibbonPage4
        '
        Me.DashboardItemDesignRibbonPage4.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.CommonItemDesignRibbonPageGroup4, Me.ContentArrangementRibbonPageGroup2, Me.GaugeStyleRibbonPageGroup1, Me.GaugesLabelsRibbonPageGroup1})
        Me.DashboardItemDesignRibbonPage4.Name = "DashboardItemDesignRibbonPage4"
        Me.DashboardItemDesignRibbonPage4.Visible = False
        '
        'CommonItemDesignRibbonPageGroup4
        '
        Me.CommonItemDesignRibbonPageGroup4.ItemLinks.Add(Me.ShowItemCaptionBarItem1)
        Me.CommonItemDesignRibbonPageGroup4.ItemLinks.Add(Me.EditItemNamesBarItem1)
        Me.CommonItemDesignRibbonPageGroup4.Name = "CommonItemDesignRibbonPageGroup4"
        '
        'ContentArrangementRibbonPageGroup2
        '
        Me.ContentArrangementRibbonPageGroup2.ItemLinks.Add(Me.ContentAutoArrangeBarItem1)
        Me.ContentArrangementRibbonPageGroup2.ItemLinks.Add(Me.ContentArrangeInColumnsBarItem1)
        Me.ContentArrangementRibbonPageGroup2.ItemLinks.Add(Me.ContentArrangeInRowsBarItem1)
        Me.ContentArrangementRibbonPageGroup2.ItemLinks.Add(Me.ContentArrangementCountBarItem1)
        Me.ContentArrangementRibbonPageGroup2.Name = "ContentArrangementRibbonPageGroup2"
        '
        'GaugeStyleRibbonPageGroup1
        '
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleFullCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleHalfCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleLeftQuarterCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleRightQuarterCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleThreeForthCircularBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleLinearHorizontalBarItem1)
        Me.GaugeStyleRibbonPageGroup1.ItemLinks.Add(Me.GaugeStyleLinearVerticalBarItem1)
        Me.GaugeStyleRibbonPageGroup1.Name = "GaugeStyleRibbonPageGroup1"
        '
        'GaugesLabelsRibbonPageGroup1
        '
        Me.GaugesLabelsRibbonPageGroup1.ItemLinks.Add(Me.GaugeShowCaptionsBarItem1)
        Me.GaugesLabelsRibbonPageGroup1.Name = "GaugesLabelsRibbonPageGroup1"
        '
        'CardsToolsRibbonPageCategory1
        '
        Me.CardsToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.CardsToolsRibbonPageCategory1.Name = "CardsToolsRibbonPageCategory1"
        Me.CardsToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage6, Me.DashboardItemDesignRibbonPage5})
        Me.CardsToolsRibbonPageCategory1.Visible = False
        '
        'DataRibbonPage6
        '
        Me.DataRibbonPage6.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup6, Me.MasterFilterRibbonPageGroup5, Me.InteractivitySettingsRibbonPageGroup6})
        Me.DataRibbonPage6.Name = "DataRibbonPage6"
        Me.DataRibbonPage6.Visible = False
        '
        'FilteringRibbonPageGroup6
        '
        Me.FilteringRibbonPageGroup6.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup6.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup6.Name = "FilteringRibbonPageGroup6"
        '
        'MasterFilterRibbonPageGroup5
        '
        Me.MasterFilterRibbonPageGroup5.ItemLinks.Add(Me.MasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup5.ItemLinks.Add(Me.MultipleValuesMasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup5.ItemLinks.Add(Me.DrillDownBarItem1)
        Me.MasterFilterRibbonPageGroup5.Name = "MasterFilterRibbonPageGroup5"
        '
        'InteractivitySettingsRibbonPageGroup6
        '
        Me.InteractivitySettingsRibbonPageGroup6.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.InteractivitySettingsRibbonPageGroup6.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.InteractivitySettingsRibbonPageGroup6.Name = "InteractivitySettingsRibbonPageGroup6"
        '
        'DashboardItemDesignRibbonPage5
        '
        Me.DashboardItemDesignRibbonPage5.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.CommonItemDesignRibbonPageGroup5, Me.ContentArrangementRibbonPageGroup3})
        Me.DashboardItemDesignRibbonPage5.Name = "DashboardItemDesignRibbonPage5"
        Me.DashboardItemDesignRibbonPage5.Visible = False
        '
        'CommonItemDesignRibbonPageGroup5
        '
        Me.CommonItemDesignRibbonPageGroup5.ItemLinks.Add(Me.ShowItemCaptionBarItem1)
        Me.CommonItemDesignRibbonPageGroup5.ItemLinks.Add(Me.EditItemNamesBarItem1)
        Me.CommonItemDesignRibbonPageGroup5.Name = "CommonItemDesignRibbonPageGroup5"
        '
        'ContentArrangementRibbonPageGroup3
        '
        Me.ContentArrangementRibbonPageGroup3.ItemLinks.Add(Me.ContentAutoArrangeBarItem1)
        Me.ContentArrangementRibbonPageGroup3.ItemLinks.Add(Me.ContentArrangeInColumnsBarItem1)
        Me.ContentArrangementRibbonPageGroup3.ItemLinks.Add(Me.ContentArrangeInRowsBarItem1)
        Me.ContentArrangementRibbonPageGroup3.ItemLinks.Add(Me.ContentArrangementCountBarItem1)
        Me.ContentArrangementRibbonPageGroup3.Name = "ContentArrangementRibbonPageGroup3"
        '
        'RangeFilterToolsRibbonPageCategory1
        '
        Me.RangeFilterToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.RangeFilterToolsRibbonPageCategory1.Name = "RangeFilterToolsRibbonPageCategory1"
        Me.RangeFilterToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage7, Me.DashboardItemDesignRibbonPage8})
        Me.RangeFilterToolsRibbonPageCategory1.Visible = False
        '
        'DataRibbonPage7
        '
        Me.DataRibbonPage7.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup7, Me.InteractivitySettingsRibbonPageGroup7})
        Me.DataRibbonPage7.Name = "DataRibbonPage7"
        Me.DataRibbonPage7.Visible = False
        '
        'FilteringRibbonPageGroup7
        '
        Me.FilteringRibbonPageGroup7.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup7.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup7.Name = "FilteringRibbonPageGroup7"
        '
        'InteractivitySettingsRibbonPageGroup7
        '
        Me.InteractivitySettingsRibbonPageGroup7.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.InteractivitySettingsRibbonPageGroup7.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.InteractivitySettingsRibbonPageGroup7.Name = "InteractivitySettingsRibbonPageGroup7"
        '
        'DashboardItemDesignRibbonPage8
        '
        Me.DashboardItemDesignRibbonPage8.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.CommonItemDesignRibbonPageGroup8, Me.RangeFilterSeriesTypeRibbonPageGroup1, Me.RangeFilterInteractivityRibbonPageGroup1, Me.ColoringOptionsRibbonPageGroup4})
        Me.DashboardItemDesignRibbonPage8.Name = "DashboardItemDesignRibbonPage8"
        Me.DashboardItemDesignRibbonPage8.Visible = False
        '
        'CommonItemDesignRibbonPageGroup8
        '
        Me.CommonItemDesignRibbonPageGroup8.ItemLinks.Add(Me.ShowItemCaptionBarItem1)
        Me.CommonItemDesignRibbonPageGroup8.ItemLinks.Add(Me.EditItemNamesBarItem1)
        Me.CommonItemDesignRibbonPageGroup8.Name = "CommonItemDesignRibbonPageGroup8"
        '
        'RangeFilterSeriesTypeRibbonPageGroup1
        '
        Me.RangeFilterSeriesTypeRibbonPageGroup1.ItemLinks.Add(Me.GalleryRangeFilterSeriesTypeItem1)
        Me.RangeFilterSeriesTypeRibbonPageGroup1.Name = "RangeFilterSeriesTypeRibbonPageGroup1"
        '
        'RangeFilterInteractivityRibbonPageGroup1
        '
        Me.RangeFilterInteractivityRibbonPageGroup1.ItemLinks.Add(Me.RangeFilterEditDateTimePeriodsBarItem1)
        Me.RangeFilterInteractivityRibbonPageGroup1.Name = "RangeFilterInteractivityRibbonPageGroup1"
        '
        'ColoringOptionsRibbonPageGroup4
        '
        Me.ColoringOptionsRibbonPageGroup4.ItemLinks.Add(Me.UseGlobalColorsBarItem1)
        Me.ColoringOptionsRibbonPageGroup4.ItemLinks.Add(Me.UseLocalColorsBarItem1)
        Me.ColoringOptionsRibbonPageGroup4.ItemLinks.Add(Me.EditActualColorsBarItem1)
        Me.ColoringOptionsRibbonPageGroup4.Name = "ColoringOptionsRibbonPageGroup4"
        '
        'ChoroplethMapToolsRibbonPageCategory1
        '
        Me.ChoroplethMapToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.ChoroplethMapToolsRibbonPageCategory1.Name = "ChoroplethMapToolsRibbonPageCategory1"
        Me.ChoroplethMapToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage8, Me.DashboardItemDesignRibbonPage10})
        Me.ChoroplethMapToolsRibbonPageCategory1.Visible = False
        '
        'DataRibbonPage8
        '
        Me.DataRibbonPage8.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup8, Me.MasterFilterRibbonPageGroup6, Me.InteractivitySettingsRibbonPageGroup8})
        Me.DataRibbonPage8.Name = "DataRibbonPage8"
        Me.DataRibbonPage8.Visible = False
        '
        'FilteringRibbonPageGroup8
        '
        Me.FilteringRibbonPageGroup8.ItemLinks.Add(Me.EditFilterBarItem1)
        Me.FilteringRibbonPageGroup8.ItemLinks.Add(Me.ClearFilterBarItem1)
        Me.FilteringRibbonPageGroup8.Name = "FilteringRibbonPageGroup8"
        '
        'MasterFilterRibbonPageGroup6
        '
        Me.MasterFilterRibbonPageGroup6.ItemLinks.Add(Me.MasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup6.ItemLinks.Add(Me.MultipleValuesMasterFilterBarItem1)
        Me.MasterFilterRibbonPageGroup6.Name = "MasterFilterRibbonPageGroup6"
        '
        'InteractivitySettingsRibbonPageGroup8
        '
        Me.InteractivitySettingsRibbonPageGroup8.ItemLinks.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.InteractivitySettingsRibbonPageGroup8.ItemLinks.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.InteractivitySettingsRibbonPageGroup8.Name = "InteractivitySettingsRibbonPageGroup8"
        '
        'DashboardItemDesignRibbonPage10
        '
        Me.DashboardItemDesignRibbonPage10.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.CommonItemDesignRibbonPageGroup10, Me.MapShapefileRibbonPageGroup1, Me.MapLegendPositionPageGroup1, Me.MapNavigationPageGroup1, Me.MapShapeLabelsAttributePageGroup1})
        Me.DashboardItemDesignRibbonPage10.Name = "DashboardItemDesignRibbonPage10"
        Me.DashboardItemDesignRibbonPage10.Visible = False
        '
        'CommonItemDesignRibbonPageGroup10
        '
        Me.CommonItemDesignRibbonPageGroup10.ItemLinks.Add(Me.ShowItemCaptionBarItem1)
        Me.CommonItemDesignRibbonPageGroup10.ItemLinks.Add(Me.EditItemNamesBarItem1)
        Me.CommonItemDesignRibbonPageGroup10.Name = "CommonItemDesignRibbonPageGroup10"
        '
        'MapShapefileRibbonPageGroup1
        '
        Me.MapShapefileRibbonPageGroup1.ItemLinks.Add(Me.MapLoadBarItem1)
        Me.MapShapefileRibbonPageGroup1.ItemLinks.Add(Me.MapImportBarItem1)
        Me.MapShapefileRibbonPageGroup1.ItemLinks.Add(Me.MapDefaultShapefileBarItem1)
        Me.MapShapefileRibbonPageGroup1.Name = "MapShapefileRibbonPageGroup1"
        '
        'MapLegendPositionPageGroup1
        '
        Me.MapLegendPositionPageGroup1.ItemLinks.Add(Me.MapShowLegendBarItem1)
        Me.MapLegendPositionPageGroup1.ItemLinks.Add(Me.GalleryMapLegendPositionItem1)
        Me.MapLegendPositionPageGroup1.Name = "MapLegendPositionPageGroup1"
        '
        'MapNavigationPageGroup1
        '
        Me.MapNavigationPageGroup1.ItemLinks.Add(Me.MapLockNavigationBarItem1)
        Me.MapNavigationPageGroup1.ItemLinks.Add(Me.MapFullExtentBarItem1)
        Me.MapNavigationPageGroup1.Name = "MapNavigationPageGroup1"
        '
        'MapShapeLabelsAttributePageGroup1
        '
        Me.MapShapeLabelsAttributePageGroup1.ItemLinks.Add(Me.ChoroplethMapShapeLabelsAttributeBarItem1)
        Me.MapShapeLabelsAttributePageGroup1.Name = "MapShapeLabelsAttributePageGroup1"
        '
        'GeoPointMapToolsRibbonPageCategory1
        '
        Me.GeoPointMapToolsRibbonPageCategory1.Control = Me.DashboardDesigner1
        Me.GeoPointMapToolsRibbonPageCategory1.Name = "GeoPointMapToolsRibbonPageCategory1"
        Me.GeoPointMapToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.DataRibbonPage9, Me.DashboardItemDesignRibbonPage11})
        Me.GeoPointMapToolsRibbonPageCategory1.Visible = False
        '
        'DataRibbonPage9
        '
        Me.DataRibbonPage9.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FilteringRibbonPageGroup9, Me.MasterFilterRibbonPageGroup7, Me.InteractivitySettingsRibbonPageGroup9, Me.GeoPointMapClusterizationRibbonPageGroup1})
        Me.DataRibbonPage9.Name = "DataRibbonPage9"
        Me.DataRibbonPage9.Visible = False
    End Sub

End Class
