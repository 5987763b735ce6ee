Imports DevExpress.DashboardWin.Bars
Imports DevExpress.XtraRichEdit.UI

Partial Class frmDashboardEdit
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Holds components that the form disposes along with itself. Dispose only touches it when it
    ''' is not Nothing, so a form that never fills it still disposes without error.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Set when the user chose to keep the edited dashboard.
    ''' </summary>
    Public Property SaveDashboard As Boolean = False

    ''' <summary>
    ''' Takes the dashboard to edit and passes it straight to the designer control without keeping a
    ''' reference of its own. After the form closes, the caller reads SaveDashboard or DialogResult
    ''' to decide whether to keep the edit, and reads Dashboard to get the result.
    ''' </summary>
    Public Sub New(dashboard As DevExpress.DashboardCommon.Dashboard)
        InitializeComponent()
        ' The order matters. DashboardDesigner1 is a field and holds Nothing until the
        ' initialisation code assigns it. Setting its Dashboard before InitializeComponent has run
        ' would throw a NullReferenceException.
        DashboardDesigner1.Dashboard = dashboard
    End Sub

    ''' <summary>
    ''' Has no backing field; each read asks DashboardDesigner1 for the dashboard it holds at that
    ''' moment. If the designer's Dashboard is replaced while the form is open, this returns the new
    ''' object rather than the one given to the constructor. Being ReadOnly, it gives callers no way
    ''' to swap the dashboard through the form.
    ''' </summary>
    Public ReadOnly Property Dashboard As DevExpress.DashboardCommon.Dashboard
        Get
            ' Evaluated on every access, so reading it after the user has edited returns the
            ' designer's current state rather than a snapshot taken at construction.
            Return DashboardDesigner1.Dashboard
        End Get
    End Property

    ''' <summary>
    ''' Bound with Handles Me.FormClosing, which works without WithEvents because Me is the event
    ''' source. The handler never sets e.Cancel, so the form closes whatever the user answers. The
    ''' prompt's only effect is on the two values set below, which the caller inspects once the form
    ''' is gone.
    ''' </summary>
    Private Sub frmDashboardEdit_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The bare name DialogResult means the form's property on the left, while DialogResult.Yes
        ' means the enumeration member. AndAlso short-circuits, so the confirmation box appears
        ' only when the result is not already Yes. Example: a modal form closed with the caption
        ' button has DialogResult Cancel, so the question is asked. If code set DialogResult to
        ' Yes before closing, no question is asked and SaveDashboard keeps whatever value it
        ' already had. A True return from ShowConfirm is taken as the user choosing to keep the
        ' changes.
        If DialogResult <> DialogResult.Yes AndAlso GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to keep the changes made to the dashboard?", "") Then
            ' This is the only place in the form's code that writes the flag, and it is never set
            ' back to False here. An instance that has once received a yes answer keeps reporting
            ' True.
            SaveDashboard = True
            ' Makes the dialog result agree with the flag, so a caller checking the value returned
            ' by ShowDialog sees Yes. It also makes the condition above false, so any later
            ' FormClosing on this same instance skips the question rather than asking it twice.
            DialogResult = DialogResult.Yes
        End If
    End Sub

    ''' <summary>
    ''' Follows the standard dispose pattern. disposing is True when reached through Dispose() and
    ''' False when reached from finalisation, when managed objects such as the container must not be
    ''' touched.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Both conditions must hold. The container is released only on an explicit dispose and
        ' only if it exists.
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        ' Runs in both cases and runs last, so the base RibbonForm still releases its own
        ' resources and child controls after the container's components are gone.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' None of these fields is declared WithEvents, so no Handles clause can name them. Code that
    ''' has to react to one of them needs AddHandler. Unqualified type names resolve through the two
    ''' Imports: dashboard commands come from DevExpress.DashboardWin.Bars and text-editing commands
    ''' from DevExpress.XtraRichEdit.UI.
    ''' </summary>
    Friend AddCalculatedFieldBarItem1 As AddCalculatedFieldBarItem
    Friend AddFederationQueryBarItem1 As AddFederationQueryBarItem
    Friend AddQueryBarItem1 As AddQueryBarItem
    Friend AddSpacingAfterParagraphItem1 As AddSpacingAfterParagraphItem
    Friend AddSpacingBeforeParagraphItem1 As AddSpacingBeforeParagraphItem
    ''' <summary>
    ''' InitializeComponentPart2 calls SuspendLayout on this control, so it must already hold an
    ''' instance when that method runs. Every SuspendLayout needs a matching ResumeLayout before the
    ''' control lays out its children normally again.
    ''' </summary>
    Friend BackstageViewClientControl1 As DevExpress.XtraBars.Ribbon.BackstageViewClientControl
    ''' <summary>
    ''' One declaration gives every name before As the same type, so all six are BarButtonGroup
    ''' fields and each starts as Nothing.
    ''' </summary>
    Friend BarButtonGroup1, BarButtonGroup2, BarButtonGroup3, BarButtonGroup4, BarButtonGroup5, BarButtonGroup6 As DevExpress.XtraBars.BarButtonGroup
    Friend BarButtonGroup7 As DevExpress.XtraBars.BarButtonGroup
    ''' <summary>
    ''' These are plain XtraBars buttons, unlike the typed command items around them. A
    ''' BarButtonItem performs no action by itself, so whatever these three do has to be attached by
    ''' code through AddHandler, because they are not WithEvents.
    ''' </summary>
    Friend BarButtonItem1, btnDashboardHelp, btnInserGridWithAllields As DevExpress.XtraBars.BarButtonItem
    Friend CapitalizeEachWordCaseItem1 As CapitalizeEachWordCaseItem
    Friend ChangeFloatingObjectAlignmentItem1 As ChangeFloatingObjectAlignmentItem
    Friend ChangeFloatingObjectFillColorItem1 As ChangeFloatingObjectFillColorItem
    Friend ChangeFloatingObjectOutlineColorItem1 As ChangeFloatingObjectOutlineColorItem
    Friend ChangeFloatingObjectOutlineWeightItem1 As ChangeFloatingObjectOutlineWeightItem
    Friend ChangeFloatingObjectTextWrapTypeItem1 As ChangeFloatingObjectTextWrapTypeItem
    Friend ChangeFontColorItem1 As ChangeFontColorItem
    Friend ChangeFontHighlightColorItem1 As ChangeFontHighlightColorItem
    Friend ChangeFontNameItem1 As ChangeFontNameItem
    Friend ChangeFontSizeItem1 As ChangeFontSizeItem
    Friend ChangePageColorItem1 As ChangePageColorItem
    Friend ChangeParagraphBackColorItem1 As ChangeParagraphBackColorItem
    Friend ChangeParagraphLineSpacingItem1 As ChangeParagraphLineSpacingItem
    Friend ChangeTableBorderColorItem1 As ChangeTableBorderColorItem
    Friend ChangeTableBorderLineStyleItem1 As ChangeTableBorderLineStyleItem
    Friend ChangeTableBorderLineWeightItem1 As ChangeTableBorderLineWeightItem
    Friend ChangeTableBordersItem1 As ChangeTableBordersItem
    Friend ChangeTableCellsShadingItem1 As ChangeTableCellsShadingItem
    Friend ChangeTextCaseItem1 As ChangeTextCaseItem
    Friend ChangeWeightedLegendTypeBarItem1 As ChangeWeightedLegendTypeBarItem
    Friend ChartRotateBarItem1 As ChartRotateBarItem
    Friend ChartShowLegendBarItem1 As ChartShowLegendBarItem
    Friend ChartTargetDimensionsArgumentsBarItem1 As ChartTargetDimensionsArgumentsBarItem
    Friend ChartTargetDimensionsPointsBarItem1 As ChartTargetDimensionsPointsBarItem
    Friend ChartTargetDimensionsSeriesBarItem1 As ChartTargetDimensionsSeriesBarItem
    Friend ChartXAxisSettingsBarItem1 As ChartXAxisSettingsBarItem
    Friend ChartYAxisSettingsBarItem1 As ChartYAxisSettingsBarItem
    Friend ChoroplethMapShapeLabelsAttributeBarItem1 As ChoroplethMapShapeLabelsAttributeBarItem
    Friend ClearDataSourceFilterBarItem1 As ClearDataSourceFilterBarItem
    Friend ClearFilterBarItem1 As ClearFilterBarItem
    Friend ClearFormattingItem1 As ClearFormattingItem
    Friend ComboBoxCheckedTypeBarItem1 As ComboBoxCheckedTypeBarItem
    Friend ComboBoxStandardTypeBarItem1 As ComboBoxStandardTypeBarItem
    ''' <summary>
    ''' This line and the next three declare one CommonItemDesignRibbonPageGroup series.
    ''' InitializeComponentPart2 creates numbers 2 to 8 and 10 to 19 of it. Every instance holds
    ''' Nothing until some code assigns it.
    ''' </summary>
    Friend CommonItemDesignRibbonPageGroup1, CommonItemDesignRibbonPageGroup9, CommonItemDesignRibbonPageGroup10, CommonItemDesignRibbonPageGroup11, CommonItemDesignRibbonPageGroup12, CommonItemDesignRibbonPageGroup13 As CommonItemDesignRibbonPageGroup
    Friend CommonItemDesignRibbonPageGroup14, CommonItemDesignRibbonPageGroup15, CommonItemDesignRibbonPageGroup16, CommonItemDesignRibbonPageGroup17, CommonItemDesignRibbonPageGroup18, CommonItemDesignRibbonPageGroup19 As CommonItemDesignRibbonPageGroup
    Friend CommonItemDesignRibbonPageGroup2, CommonItemDesignRibbonPageGroup3, CommonItemDesignRibbonPageGroup4, CommonItemDesignRibbonPageGroup5, CommonItemDesignRibbonPageGroup6, CommonItemDesignRibbonPageGroup7 As CommonItemDesignRibbonPageGroup
    Friend CommonItemDesignRibbonPageGroup8 As CommonItemDesignRibbonPageGroup
    Friend ContentArrangeInColumnsBarItem1 As ContentArrangeInColumnsBarItem
    Friend ContentArrangeInRowsBarItem1 As ContentArrangeInRowsBarItem
    Friend ContentArrangementCountBarItem1 As ContentArrangementCountBarItem
    Friend ContentAutoArrangeBarItem1 As ContentAutoArrangeBarItem
    Friend ConvertDashboardItemTypeBarItem1 As ConvertDashboardItemTypeBarItem
    ''' <summary>
    ''' For every Convert item declared in pairs in this block, InitializeComponentPart2 creates
    ''' only the instance whose name ends in 2. The instances ending in 1 hold Nothing until
    ''' assigned.
    ''' </summary>
    Friend ConvertGeoPointMapBaseBarItem1, ConvertGeoPointMapBaseBarItem2 As ConvertGeoPointMapBaseBarItem
    Friend ConvertToBoundImageBarItem1 As ConvertToBoundImageBarItem
    Friend ConvertToBubbleMapBarItem1, ConvertToBubbleMapBarItem2 As ConvertToBubbleMapBarItem
    Friend ConvertToCardBarItem1, ConvertToCardBarItem2 As ConvertToCardBarItem
    Friend ConvertToChartBarItem1, ConvertToChartBarItem2 As ConvertToChartBarItem
    Friend ConvertToChoroplethMapBarItem1, ConvertToChoroplethMapBarItem2 As ConvertToChoroplethMapBarItem
    Friend ConvertToComboBoxBarItem1 As ConvertToComboBoxBarItem
    Friend ConvertToDateFilterBarItem1 As ConvertToDateFilterBarItem
    Friend ConvertToFilterElementsBaseBarItem1 As ConvertToFilterElementsBaseBarItem
    Friend ConvertToGaugeBarItem1, ConvertToGaugeBarItem2 As ConvertToGaugeBarItem
    Friend ConvertToGeoPointMapBarItem1, ConvertToGeoPointMapBarItem2 As ConvertToGeoPointMapBarItem
    Friend ConvertToGridBarItem1, ConvertToGridBarItem2 As ConvertToGridBarItem
    Friend ConvertToListBoxBarItem1 As ConvertToListBoxBarItem
    Friend ConvertToPieBarItem1, ConvertToPieBarItem2 As ConvertToPieBarItem
    Friend ConvertToPieMapBarItem1, ConvertToPieMapBarItem2 As ConvertToPieMapBarItem
    Friend ConvertToPivotBarItem1, ConvertToPivotBarItem2 As ConvertToPivotBarItem
    Friend ConvertToRangeFilterBarItem1, ConvertToRangeFilterBarItem2 As ConvertToRangeFilterBarItem
    Friend ConvertToScatterChartBarItem1 As ConvertToScatterChartBarItem
    Friend ConvertToTextBoxBarItem1 As ConvertToTextBoxBarItem
    Friend ConvertToTreeViewBarItem1 As ConvertToTreeViewBarItem
    Friend ConvertToTreemapBarItem1 As ConvertToTreemapBarItem
    ''' <summary>
    ''' CopyItem, CutItem, PasteItem and PasteSpecialItem are text-editing commands from
    ''' DevExpress.XtraRichEdit.UI, not dashboard commands. Their names do not clash with anything
    ''' in DevExpress.DashboardWin.Bars, so the unqualified form compiles.
    ''' </summary>
    Friend CopyItem1 As CopyItem
    Friend CrossDataSourceFilteringBarItem1 As CrossDataSourceFilteringBarItem
    Friend CutItem1 As CutItem
    Friend DashboardAutomaticUpdatesBarItem1 As DashboardAutomaticUpdatesBarItem
    Friend DashboardBackstageNewButton1 As DashboardBackstageNewButton
    Friend DashboardBackstageOpenButton1 As DashboardBackstageOpenButton
    Friend DashboardBackstageRecentTab1 As DashboardBackstageRecentTab
    Friend DashboardBackstageSaveAsButton1 As DashboardBackstageSaveAsButton
    Friend DashboardBackstageSaveButton1 As DashboardBackstageSaveButton
    ''' <summary>
    ''' InitializeComponentPart2 calls both BeginInit, through ISupportInitialize, and SuspendLayout
    ''' on this control. It therefore has to exist before that method runs, and both calls need
    ''' their EndInit and ResumeLayout counterparts later, or the control stays in its deferred
    ''' state.
    ''' </summary>
    Friend DashboardBackstageViewControl1 As DashboardBackstageViewControl
    ''' <summary>
    ''' InitializeComponentPart2 casts this controller to ISupportInitialize and calls BeginInit on
    ''' it. CType of Nothing yields Nothing and the call would then throw NullReferenceException, so
    ''' the controller must already be assigned.
    ''' </summary>
    Friend DashboardBarAndDockingController1 As DevExpress.DashboardWin.Native.DashboardBarAndDockingController
    Friend DashboardColorSchemeBarItem1 As DashboardColorSchemeBarItem
    ''' <summary>
    ''' The constructor and the Dashboard property both go through this control.
    ''' InitializeComponentPart2 also calls BeginInit on it. It therefore has to be assigned before
    ''' any of those run, and property changes made between BeginInit and EndInit are applied as one
    ''' batch.
    ''' </summary>
    Friend DashboardDesigner1 As DevExpress.DashboardWin.DashboardDesigner
    ''' <summary>
    ''' This line and the next three declare the DashboardItemDesignRibbonPage series.
    ''' InitializeComponentPart2 creates numbers 2 to 8 and 10 to 21 of it.
    ''' </summary>
    Friend DashboardItemDesignRibbonPage1, DashboardItemDesignRibbonPage9, DashboardItemDesignRibbonPage10, DashboardItemDesignRibbonPage11, DashboardItemDesignRibbonPage12, DashboardItemDesignRibbonPage13 As DashboardItemDesignRibbonPage
    Friend DashboardItemDesignRibbonPage14, DashboardItemDesignRibbonPage15, DashboardItemDesignRibbonPage16, DashboardItemDesignRibbonPage17, DashboardItemDesignRibbonPage18, DashboardItemDesignRibbonPage19 As DashboardItemDesignRibbonPage
    Friend DashboardItemDesignRibbonPage2, DashboardItemDesignRibbonPage20, DashboardItemDesignRibbonPage21, DashboardItemDesignRibbonPage3, DashboardItemDesignRibbonPage4, DashboardItemDesignRibbonPage5 As DashboardItemDesignRibbonPage
    Friend DashboardItemDesignRibbonPage6, DashboardItemDesignRibbonPage7, DashboardItemDesignRibbonPage8 As DashboardItemDesignRibbonPage
    Friend DashboardParametersBarItem1 As DashboardParametersBarItem
    Friend DashboardSkinDropDownButtonItem1 As DashboardSkinDropDownButtonItem
    Friend DashboardSkinPaletteRibbonGalleryBarItem1 As DashboardSkinPaletteRibbonGalleryBarItem
    Friend DashboardSkinsBarItem1, DashboardSkinsBarItem2 As DashboardSkinsBarItem
    Friend DashboardTitleBarItem1 As DashboardTitleBarItem
    ''' <summary>
    ''' This DataRibbonPage series continues over the next three lines. InitializeComponentPart2
    ''' creates numbers 3 to 19 of it.
    ''' </summary>
    Friend DataRibbonPage1, DataRibbonPage2, DataRibbonPage10, DataRibbonPage11, DataRibbonPage12, DataRibbonPage13 As DataRibbonPage
    Friend DataRibbonPage14, DataRibbonPage15, DataRibbonPage16, DataRibbonPage17, DataRibbonPage18, DataRibbonPage19 As DataRibbonPage
    Friend DataRibbonPage3, DataRibbonPage4, DataRibbonPage5, DataRibbonPage6, DataRibbonPage7, DataRibbonPage8 As DataRibbonPage
    Friend DataRibbonPage9 As DataRibbonPage
    Friend DateFilterArrangementModeBarItem1 As DateFilterArrangementModeBarItem
    Friend DateFilterAutoHeightArrangementModeBarItem1 As DateFilterAutoHeightArrangementModeBarItem
    Friend DateFilterDatePickerLocationBarItem1 As DateFilterDatePickerLocationBarItem
    Friend DateFilterEditDateTimePeriodsBarItem1 As DateFilterEditDateTimePeriodsBarItem
    Friend DateFilterExactTypeBarItem1 As DateFilterExactTypeBarItem
    Friend DateFilterFarDatePickerLocationBarItem1 As DateFilterFarDatePickerLocationBarItem
    Friend DateFilterFromTypeBarItem1 As DateFilterFromTypeBarItem
    Friend DateFilterHiddenDatePickerLocationBarItem1 As DateFilterHiddenDatePickerLocationBarItem
    Friend DateFilterHorizontalArrangementModeBarItem1 As DateFilterHorizontalArrangementModeBarItem
    Friend DateFilterNearDatePickerLocationBarItem1 As DateFilterNearDatePickerLocationBarItem
    Friend DateFilterRangeTypeBarItem1 As DateFilterRangeTypeBarItem
    Friend DateFilterToTypeBarItem1 As DateFilterToTypeBarItem
    Friend DateFilterTypeBarItem1 As DateFilterTypeBarItem
    Friend DateFilterVerticalArrangementModeBarItem1 As DateFilterVerticalArrangementModeBarItem
    Friend DecreaseIndentItem1 As DecreaseIndentItem
    Friend DeleteDataSourceBarItem1 As DeleteDataSourceBarItem
    Friend DeleteFederationQueryBarItem1 As DeleteFederationQueryBarItem
    Friend DeleteGroupBarItem1 As DeleteGroupBarItem
    Friend DeleteItemBarItem1 As DeleteItemBarItem
    Friend DeleteQueryBarItem1 As DeleteQueryBarItem
    Friend DeleteTabContainerBarItem1 As DeleteTabContainerBarItem
    Friend DeleteTabPageBarItem1 As DeleteTabPageBarItem
    Friend DeleteTableColumnsItem1 As DeleteTableColumnsItem
    Friend DeleteTableElementsItem1 As DeleteTableElementsItem
    Friend DeleteTableItem1 As DeleteTableItem
    Friend DeleteTableRowsItem1 As DeleteTableRowsItem
    Friend DisplayItemAsTabPageBarItem1 As DisplayItemAsTabPageBarItem
    Friend DrillDownBarItem1 As DrillDownBarItem
    Friend DuplicateItemBarItem1 As DuplicateItemBarItem
    Friend EditActualColorsBarItem1 As EditActualColorsBarItem
    Friend EditDataSourceBarItem1 As EditDataSourceBarItem
    Friend EditDataSourceFilterBarItem1 As EditDataSourceFilterBarItem
    Friend EditEFDataSourceBarItem1 As EditEFDataSourceBarItem
    Friend EditExcelDataSourceBarItem1 As EditExcelDataSourceBarItem
    Friend EditExtractOptionsBarItem1 As EditExtractOptionsBarItem
    Friend EditExtractSourceBarItem1 As EditExtractSourceBarItem
    Friend EditExtractSourceConnectionBarItem1 As EditExtractSourceConnectionBarItem
    Friend EditExtractSourceQueryBarItem1 As EditExtractSourceQueryBarItem
    Friend EditFederationQueryBarItem1 As EditFederationQueryBarItem
    Friend EditFilterBarItem1 As EditFilterBarItem
    Friend EditGroupNamesBarItem1 As EditGroupNamesBarItem
    Friend EditItemNamesBarItem1 As EditItemNamesBarItem
    Friend EditObjectDataSourceBarItem1 As EditObjectDataSourceBarItem
    Friend EditOlapConnectionBarItem1 As EditOlapConnectionBarItem
    Friend EditQueryBarItem1 As EditQueryBarItem
    Friend EditQueryFilterBarItem1 As EditQueryFilterBarItem
    Friend EditRulesBarItem1 As EditRulesBarItem
    Friend EditSqlConnectionBarItem1 As EditSqlConnectionBarItem
    Friend EditTabPageNamesBarItem1 As EditTabPageNamesBarItem
    Friend FileNewBarItem1 As FileNewBarItem
    Friend FileOpenBarItem1 As FileOpenBarItem
    Friend FileOpenItem1 As FileOpenItem
    Friend FileSaveAsBarItem1 As FileSaveAsBarItem
    Friend FileSaveBarItem1 As FileSaveBarItem
    Friend FilterElementEnableSearchBarItem1 As FilterElementEnableSearchBarItem
    Friend FilterElementShowAllValueBarItem1 As FilterElementShowAllValueBarItem
    ''' <summary>
    ''' This FilteringRibbonPageGroup series continues over the next two lines.
    ''' InitializeComponentPart2 creates numbers 3 to 16 of it.
    ''' </summary>
    Friend FilteringRibbonPageGroup1, FilteringRibbonPageGroup2, FilteringRibbonPageGroup10, FilteringRibbonPageGroup11, FilteringRibbonPageGroup12, FilteringRibbonPageGroup13 As FilteringRibbonPageGroup
    Friend FilteringRibbonPageGroup14, FilteringRibbonPageGroup15, FilteringRibbonPageGroup16, FilteringRibbonPageGroup3, FilteringRibbonPageGroup4, FilteringRibbonPageGroup5 As FilteringRibbonPageGroup
    Friend FilteringRibbonPageGroup6, FilteringRibbonPageGroup7, FilteringRibbonPageGroup8, FilteringRibbonPageGroup9 As FilteringRibbonPageGroup
    Friend FindItem1 As FindItem
    Friend FloatingObjectBringForwardItem1 As FloatingObjectBringForwardItem
    Friend FloatingObjectBringForwardSubItem1 As FloatingObjectBringForwardSubItem
    Friend FloatingObjectBringInFrontOfTextItem1 As FloatingObjectBringInFrontOfTextItem
    Friend FloatingObjectBringToFrontItem1 As FloatingObjectBringToFrontItem
    Friend FloatingObjectSendBackwardItem1 As FloatingObjectSendBackwardItem
    Friend FloatingObjectSendBackwardSubItem1 As FloatingObjectSendBackwardSubItem
    Friend FloatingObjectSendBehindTextItem1 As FloatingObjectSendBehindTextItem
    Friend FloatingObjectSendToBackItem1 As FloatingObjectSendToBackItem
    Friend FontSizeDecreaseItem1 As FontSizeDecreaseItem
    Friend FontSizeIncreaseItem1 As FontSizeIncreaseItem
    Friend GalleryChangeStyleItem1 As GalleryChangeStyleItem
    Friend GalleryChangeTableStyleItem1 As GalleryChangeTableStyleItem
    Friend GalleryChartLegendPositionItem1 As GalleryChartLegendPositionItem
    Friend GalleryChartSeriesTypeItem1 As GalleryChartSeriesTypeItem
    Friend GalleryMapLegendPositionItem1 As GalleryMapLegendPositionItem
    Friend GalleryRangeFilterSeriesTypeItem1 As GalleryRangeFilterSeriesTypeItem
    Friend GalleryScatterChartLegendPositionItem1 As GalleryScatterChartLegendPositionItem
    Friend GalleryWeightedLegendPositionItem1 As GalleryWeightedLegendPositionItem
    Friend GaugeShowCaptionsBarItem1 As GaugeShowCaptionsBarItem
    Friend GaugeStyleFullCircularBarItem1 As GaugeStyleFullCircularBarItem
    Friend GaugeStyleHalfCircularBarItem1 As GaugeStyleHalfCircularBarItem
    Friend GaugeStyleLeftQuarterCircularBarItem1 As GaugeStyleLeftQuarterCircularBarItem
    Friend GaugeStyleLinearHorizontalBarItem1 As GaugeStyleLinearHorizontalBarItem
    Friend GaugeStyleLinearVerticalBarItem1 As GaugeStyleLinearVerticalBarItem
    Friend GaugeStyleRightQuarterCircularBarItem1 As GaugeStyleRightQuarterCircularBarItem
    Friend GaugeStyleThreeForthCircularBarItem1 As GaugeStyleThreeForthCircularBarItem
    Friend GeoPointMapClusterizationBarItem1 As GeoPointMapClusterizationBarItem
    Friend GridAutoFitToContentsColumnWidthModeBarItem1 As GridAutoFitToContentsColumnWidthModeBarItem
    Friend GridAutoFitToGridColumnWidthModeBarItem1 As GridAutoFitToGridColumnWidthModeBarItem
    Friend GridBandedRowsBarItem1 As GridBandedRowsBarItem
    Friend GridColumnHeadersBarItem1 As GridColumnHeadersBarItem
    Friend GridHorizontalLinesBarItem1 As GridHorizontalLinesBarItem
    Friend GridLayoutRibbonPageGroup1 As GridLayoutRibbonPageGroup
    Friend GridMergeCellsBarItem1 As GridMergeCellsBarItem
    Friend GridStyleRibbonPageGroup1 As GridStyleRibbonPageGroup
    Friend GridToolsRibbonPageCategory1 As GridToolsRibbonPageCategory
    Friend GridVerticalLinesBarItem1 As GridVerticalLinesBarItem
    Friend GridWordWrapBarItem1 As GridWordWrapBarItem
    Friend GroupIgnoreMasterFilterBarItem1 As GroupIgnoreMasterFilterBarItem
    Friend GroupMasterFilterBarItem1 As GroupMasterFilterBarItem
    Friend IgnoreMasterFiltersBarItem1 As IgnoreMasterFiltersBarItem
    Friend ImageAlignmentBottomCenterBarItem1 As ImageAlignmentBottomCenterBarItem
    Friend ImageAlignmentBottomLeftBarItem1 As ImageAlignmentBottomLeftBarItem
    Friend ImageAlignmentBottomRightBarItem1 As ImageAlignmentBottomRightBarItem
    Friend ImageAlignmentCenterCenterBarItem1 As ImageAlignmentCenterCenterBarItem
    Friend ImageAlignmentCenterLeftBarItem1 As ImageAlignmentCenterLeftBarItem
    Friend ImageAlignmentCenterRightBarItem1 As ImageAlignmentCenterRightBarItem
    Friend ImageAlignmentTopCenterBarItem1 As ImageAlignmentTopCenterBarItem
    Friend ImageAlignmentTopLeftBarItem1 As ImageAlignmentTopLeftBarItem
    Friend ImageAlignmentTopRightBarItem1 As ImageAlignmentTopRightBarItem
    Friend ImageImportBarItem1 As ImageImportBarItem
    Friend ImageLoadBarItem1 As ImageLoadBarItem
    Friend ImageSizeModeClipBarItem1 As ImageSizeModeClipBarItem
    Friend ImageSizeModeSqueezeBarItem1 As ImageSizeModeSqueezeBarItem
    Friend ImageSizeModeStretchBarItem1 As ImageSizeModeStretchBarItem
    Friend ImageSizeModeZoomBarItem1 As ImageSizeModeZoomBarItem
    Friend IncreaseIndentItem1 As IncreaseIndentItem
    Friend InsertBookmarkItem1 As InsertBookmarkItem
    Friend InsertBoundImageBarItem1 As InsertBoundImageBarItem
    Friend InsertBubbleMapBarItem1 As InsertBubbleMapBarItem
    Friend InsertCardsBarItem1 As InsertCardsBarItem
    Friend InsertChartBarItem1 As InsertChartBarItem
    Friend InsertChoroplethMapBarItem1 As InsertChoroplethMapBarItem
    Friend InsertComboBoxBarItem1 As InsertComboBoxBarItem
    Friend InsertDateFilterBarItem1 As InsertDateFilterBarItem
    Friend InsertFilterElementSubItem1 As InsertFilterElementSubItem
    Friend InsertFloatingPictureItem1 As InsertFloatingPictureItem
    Friend InsertGaugesBarItem1 As InsertGaugesBarItem
    Friend InsertGeoPointMapBarItem1 As InsertGeoPointMapBarItem
    Friend InsertGeoPointMapBarSubItem1 As InsertGeoPointMapBarSubItem
    Friend InsertGridBarItem1 As InsertGridBarItem
    Friend InsertGroupBarItem1 As InsertGroupBarItem
    Friend InsertHyperlinkItem1 As InsertHyperlinkItem
    Friend InsertImageBarItem1 As InsertImageBarItem
    Friend InsertImagesBarSubItem1 As InsertImagesBarSubItem
    Friend InsertListBoxBarItem1 As InsertListBoxBarItem
    Friend InsertPieMapBarItem1 As InsertPieMapBarItem
    Friend InsertPiesBarItem1 As InsertPiesBarItem
    Friend InsertPivotBarItem1 As InsertPivotBarItem
    Friend InsertRangeFilterBarItem1 As InsertRangeFilterBarItem
    Friend InsertScatterChartBarItem1 As InsertScatterChartBarItem
    Friend InsertSymbolItem1 As InsertSymbolItem
    Friend InsertTabContainerBarItem1 As InsertTabContainerBarItem
    Friend InsertTableColumnToLeftItem1 As InsertTableColumnToLeftItem
    Friend InsertTableColumnToRightItem1 As InsertTableColumnToRightItem
    Friend InsertTableItem1 As InsertTableItem
    Friend InsertTableRowAboveItem1 As InsertTableRowAboveItem
    Friend InsertTableRowBelowItem1 As InsertTableRowBelowItem
    Friend InsertTextBoxBarItem1 As InsertTextBoxBarItem
    Friend InsertTreeViewBarItem1 As InsertTreeViewBarItem
    Friend InsertTreemapBarItem1 As InsertTreemapBarItem
    ''' <summary>
    ''' This InteractivitySettingsRibbonPageGroup series continues over the next two lines.
    ''' InitializeComponentPart2 creates numbers 3 to 17 of it.
    ''' </summary>
    Friend InteractivitySettingsRibbonPageGroup1, InteractivitySettingsRibbonPageGroup2, InteractivitySettingsRibbonPageGroup10, InteractivitySettingsRibbonPageGroup11, InteractivitySettingsRibbonPageGroup12, InteractivitySettingsRibbonPageGroup13 As InteractivitySettingsRibbonPageGroup
    Friend InteractivitySettingsRibbonPageGroup14, InteractivitySettingsRibbonPageGroup15, InteractivitySettingsRibbonPageGroup16, InteractivitySettingsRibbonPageGroup17, InteractivitySettingsRibbonPageGroup3, InteractivitySettingsRibbonPageGroup4 As InteractivitySettingsRibbonPageGroup
    Friend InteractivitySettingsRibbonPageGroup5, InteractivitySettingsRibbonPageGroup6, InteractivitySettingsRibbonPageGroup7, InteractivitySettingsRibbonPageGroup8, InteractivitySettingsRibbonPageGroup9 As InteractivitySettingsRibbonPageGroup
    Friend ListBoxCheckedTypeBarItem1 As ListBoxCheckedTypeBarItem
    Friend ListBoxRadioTypeBarItem1 As ListBoxRadioTypeBarItem
    Friend MakeTextLowerCaseItem1 As MakeTextLowerCaseItem
    Friend MakeTextUpperCaseItem1 As MakeTextUpperCaseItem
    Friend ManualGridColumnWidthModeBarItem1 As ManualGridColumnWidthModeBarItem
    Friend MapAfricaBarItem1 As MapAfricaBarItem
    Friend MapAsiaBarItem1 As MapAsiaBarItem
    Friend MapCanadaBarItem1 As MapCanadaBarItem
    Friend MapDefaultShapefileBarItem1 As MapDefaultShapefileBarItem
    Friend MapEuropeBarItem1 As MapEuropeBarItem
    Friend MapFullExtentBarItem1 As MapFullExtentBarItem
    Friend MapImportBarItem1 As MapImportBarItem
    Friend MapLoadBarItem1 As MapLoadBarItem
    Friend MapLockNavigationBarItem1 As MapLockNavigationBarItem
    Friend MapNorthAmericaBarItem1 As MapNorthAmericaBarItem
    Friend MapShapeTitleAttributeBarItem1 As MapShapeTitleAttributeBarItem
    Friend MapShowLegendBarItem1 As MapShowLegendBarItem
    Friend MapSouthAmericaBarItem1 As MapSouthAmericaBarItem
    Friend MapUSABarItem1 As MapUSABarItem
    Friend MapWorldCountriesBarItem1 As MapWorldCountriesBarItem
    Friend MasterFilterBarItem1 As MasterFilterBarItem
    ''' <summary>
    ''' This MasterFilterRibbonPageGroup series continues over the next two lines.
    ''' InitializeComponentPart2 creates numbers 2 to 13 of it.
    ''' </summary>
    Friend MasterFilterRibbonPageGroup1, MasterFilterRibbonPageGroup10, MasterFilterRibbonPageGroup11, MasterFilterRibbonPageGroup12, MasterFilterRibbonPageGroup13, MasterFilterRibbonPageGroup2 As MasterFilterRibbonPageGroup
    Friend MasterFilterRibbonPageGroup3, MasterFilterRibbonPageGroup4, MasterFilterRibbonPageGroup5, MasterFilterRibbonPageGroup6, MasterFilterRibbonPageGroup7, MasterFilterRibbonPageGroup8 As MasterFilterRibbonPageGroup
    Friend MasterFilterRibbonPageGroup9 As MasterFilterRibbonPageGroup
    Friend MergeTableCellsItem1 As MergeTableCellsItem
    Friend MultipleValuesMasterFilterBarItem1 As MultipleValuesMasterFilterBarItem
    Friend NewDataSourceBarItem1 As NewDataSourceBarItem
    Friend PasteItem1 As PasteItem
    Friend PasteSpecialItem1 As PasteSpecialItem
    Friend PieLabelPositionBarItem1 As PieLabelPositionBarItem
    Friend PieLabelPositionInsideBarItem1 As PieLabelPositionInsideBarItem
    Friend PieLabelPositionOutsideBarItem1 As PieLabelPositionOutsideBarItem
    Friend PieLabelsDataLabelArgumentBarItem1 As PieLabelsDataLabelArgumentBarItem
    Friend PieLabelsDataLabelsArgumentAndPercentBarItem1 As PieLabelsDataLabelsArgumentAndPercentBarItem
    Friend PieLabelsDataLabelsArgumentAndValueBarItem1 As PieLabelsDataLabelsArgumentAndValueBarItem
    Friend PieLabelsDataLabelsArgumentValueAndPercentBarItem1 As PieLabelsDataLabelsArgumentValueAndPercentBarItem
    Friend PieLabelsDataLabelsBarItem1 As PieLabelsDataLabelsBarItem
    Friend PieLabelsDataLabelsNoneBarItem1 As PieLabelsDataLabelsNoneBarItem
    Friend PieLabelsDataLabelsPercentBarItem1 As PieLabelsDataLabelsPercentBarItem
    Friend PieLabelsDataLabelsValueAndPercentBarItem1 As PieLabelsDataLabelsValueAndPercentBarItem
    Friend PieLabelsDataLabelsValueBarItem1 As PieLabelsDataLabelsValueBarItem
    Friend PieLabelsTooltipsArgumentAndPercentBarItem1 As PieLabelsTooltipsArgumentAndPercentBarItem
    Friend PieLabelsTooltipsArgumentAndValueBarItem1 As PieLabelsTooltipsArgumentAndValueBarItem
    Friend PieLabelsTooltipsArgumentBarItem1 As PieLabelsTooltipsArgumentBarItem
    Friend PieLabelsTooltipsArgumentValueAndPercentBarItem1 As PieLabelsTooltipsArgumentValueAndPercentBarItem
    Friend PieLabelsTooltipsNoneBarItem1 As PieLabelsTooltipsNoneBarItem
    Friend PieLabelsTooltipsPercentBarItem1 As PieLabelsTooltipsPercentBarItem
    Friend PieLabelsTooltipsValueAndPercentBarItem1 As PieLabelsTooltipsValueAndPercentBarItem
    Friend PieLabelsTooltipsValueBarItem1 As PieLabelsTooltipsValueBarItem
    Friend PieMapIsWeightedBarItem1 As PieMapIsWeightedBarItem
    Friend PieShowCaptionsBarItem1 As PieShowCaptionsBarItem
    Friend PieStyleDonutBarItem1 As PieStyleDonutBarItem
    Friend PieStylePieBarItem1 As PieStylePieBarItem
    Friend PieTargetDimensionsArgumentsBarItem1 As PieTargetDimensionsArgumentsBarItem
    Friend PieTargetDimensionsPointsBarItem1 As PieTargetDimensionsPointsBarItem
    Friend PieTargetDimensionsSeriesBarItem1 As PieTargetDimensionsSeriesBarItem
    Friend PieTooltipsBarItem1 As PieTooltipsBarItem
    Friend PivotAutoExpandColumnBarItem1 As PivotAutoExpandColumnBarItem
    Friend PivotAutoExpandRowBarItem1 As PivotAutoExpandRowBarItem
    Friend PivotColumnTotalsPositionBarItem1 As PivotColumnTotalsPositionBarItem
    Friend PivotColumnTotalsPositionFarBarItem1 As PivotColumnTotalsPositionFarBarItem
    Friend PivotColumnTotalsPositionNearBarItem1 As PivotColumnTotalsPositionNearBarItem
    Friend PivotInitialStateBarItem1 As PivotInitialStateBarItem
    Friend PivotInitialStateRibbonPageGroup1 As PivotInitialStateRibbonPageGroup
    Friend PivotLayoutRibbonPageGroup1 As PivotLayoutRibbonPageGroup
    Friend PivotLayoutTypeBarItem1 As PivotLayoutTypeBarItem
    Friend PivotLayoutTypeCompactBarItem1 As PivotLayoutTypeCompactBarItem
    Friend PivotLayoutTypeTabularBarItem1 As PivotLayoutTypeTabularBarItem
    Friend PivotResetLayoutOptionsBarItem1 As PivotResetLayoutOptionsBarItem
    Friend PivotRowTotalsPositionBarItem1 As PivotRowTotalsPositionBarItem
    Friend PivotRowTotalsPositionBottomBarItem1 As PivotRowTotalsPositionBottomBarItem
    Friend PivotRowTotalsPositionTopBarItem1 As PivotRowTotalsPositionTopBarItem
    Friend PivotShowColumnGrandTotalsBarItem1 As PivotShowColumnGrandTotalsBarItem
    Friend PivotShowColumnTotalsBarItem1 As PivotShowColumnTotalsBarItem
    Friend PivotShowGrandTotalsBarItem1 As PivotShowGrandTotalsBarItem
    Friend PivotShowRowGrandTotalsBarItem1 As PivotShowRowGrandTotalsBarItem
    Friend PivotShowRowTotalsBarItem1 As PivotShowRowTotalsBarItem
    Friend PivotShowTotalsBarItem1 As PivotShowTotalsBarItem
    Friend PivotToolsRibbonPageCategory1 As PivotToolsRibbonPageCategory
    Friend PivotValuesPositionBarItem1 As PivotValuesPositionBarItem
    Friend PivotValuesPositionColumnsBarItem1 As PivotValuesPositionColumnsBarItem
    Friend PivotValuesPositionRowsBarItem1 As PivotValuesPositionRowsBarItem
    ''' <summary>
    ''' A plain XtraBars popup menu, separate from DashboardPopupMenu1. InitializeComponentPart2
    ''' calls BeginInit on it, so it must be assigned before that method runs.
    ''' </summary>
    Friend PopupMenu1 As DevExpress.XtraBars.PopupMenu
    ''' <summary>
    ''' The quick-access undo and redo items are separate types from UndoBarItem1 and RedoBarItem1,
    ''' so each sits in its own place on the ribbon. Changing one does not affect the other.
    ''' </summary>
    Friend QuickAccessRedoBarItem1 As QuickAccessRedoBarItem
    Friend QuickAccessUndoBarItem1 As QuickAccessUndoBarItem
    Friend RangeFilterEditDateTimePeriodsBarItem1 As RangeFilterEditDateTimePeriodsBarItem
    Friend RecentDashboardsControl1 As RecentDashboardsControl
    Friend RedoBarItem1 As RedoBarItem
    ''' <summary>
    ''' RedoItem and UndoItem come from DevExpress.XtraRichEdit.UI, while RedoBarItem and
    ''' UndoBarItem come from DevExpress.DashboardWin.Bars. Both pairs are declared, and they are
    ''' distinct types.
    ''' </summary>
    Friend RedoItem1 As RedoItem
    Friend RemoveDataItemsBarItem1 As RemoveDataItemsBarItem
    Friend RemoveSpacingAfterParagraphItem1 As RemoveSpacingAfterParagraphItem
    Friend RemoveSpacingBeforeParagraphItem1 As RemoveSpacingBeforeParagraphItem
    Friend RenameDataSourceBarItem1 As RenameDataSourceBarItem
    Friend RenameFederationQueryBarItem1 As RenameFederationQueryBarItem
    Friend RenameQueryBarItem1 As RenameQueryBarItem
    Friend ReorderTabsBarItem1 As ReorderTabsBarItem
    Friend ReplaceItem1 As ReplaceItem
    ''' <summary>
    ''' Repository items hold editor settings for editors placed in bars and ribbons. All six
    ''' declared here are put into initialisation mode by InitializeComponentPart2, so each must
    ''' hold an instance before that method runs. Their types are written fully qualified because
    ''' their namespaces are not among the Imports.
    ''' </summary>
    Friend RepositoryItemBorderLineStyle1 As DevExpress.XtraRichEdit.Forms.Design.RepositoryItemBorderLineStyle
    Friend RepositoryItemBorderLineWeight1 As DevExpress.XtraRichEdit.Forms.Design.RepositoryItemBorderLineWeight
    Friend RepositoryItemFloatingObjectOutlineWeight1 As DevExpress.XtraRichEdit.Forms.Design.RepositoryItemFloatingObjectOutlineWeight
    Friend RepositoryItemFontEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemFontEdit
    Friend RepositoryItemRichEditFontSizeEdit1 As DevExpress.XtraRichEdit.Design.RepositoryItemRichEditFontSizeEdit
    Friend RepositoryItemSpinEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend ResetTableCellsAllBordersItem1 As ResetTableCellsAllBordersItem
    ''' <summary>
    ''' InitializeComponentPart2 calls BeginInit on the ribbon, so it must exist before that method
    ''' runs. Pages and categories attached to it are then set up while it is in initialisation
    ''' mode.
    ''' </summary>
    Friend RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend RtlDecreaseIndentItem1 As RtlDecreaseIndentItem
    Friend RtlIncreaseIndentItem1 As RtlIncreaseIndentItem
    Friend RtlToggleBulletedListItem1 As RtlToggleBulletedListItem
    Friend RtlToggleMultiLevelListItem1 As RtlToggleMultiLevelListItem
    Friend RtlToggleNumberingListItem1 As RtlToggleNumberingListItem
    Friend ScatterChartPointLabelOptionsBarItem1 As ScatterChartPointLabelOptionsBarItem
    Friend ScatterChartRotateBarItem1 As ScatterChartRotateBarItem
    Friend ScatterChartShowLegendBarItem1 As ScatterChartShowLegendBarItem
    Friend ScatterChartXAxisSettingsBarItem1 As ScatterChartXAxisSettingsBarItem
    Friend ScatterChartYAxisSettingsBarItem1 As ScatterChartYAxisSettingsBarItem
    Friend SelectTableCellItem1 As SelectTableCellItem
    Friend SelectTableColumnItem1 As SelectTableColumnItem
    Friend SelectTableElementsItem1 As SelectTableElementsItem
    Friend SelectTableItem1 As SelectTableItem
    Friend SelectTableRowItem1 As SelectTableRowItem
    Friend ServerModeBarItem1 As ServerModeBarItem
    Friend SetCurrencyCultureBarItem1 As SetCurrencyCultureBarItem
    Friend SetDoubleParagraphSpacingItem1 As SetDoubleParagraphSpacingItem
    Friend SetFloatingObjectBehindTextWrapTypeItem1 As SetFloatingObjectBehindTextWrapTypeItem
    Friend SetFloatingObjectBottomCenterAlignmentItem1 As SetFloatingObjectBottomCenterAlignmentItem
    Friend SetFloatingObjectBottomLeftAlignmentItem1 As SetFloatingObjectBottomLeftAlignmentItem
    Friend SetFloatingObjectBottomRightAlignmentItem1 As SetFloatingObjectBottomRightAlignmentItem
    Friend SetFloatingObjectInFrontOfTextWrapTypeItem1 As SetFloatingObjectInFrontOfTextWrapTypeItem
    Friend SetFloatingObjectInlineTextWrapTypeItem1 As SetFloatingObjectInlineTextWrapTypeItem
    Friend SetFloatingObjectMiddleCenterAlignmentItem1 As SetFloatingObjectMiddleCenterAlignmentItem
    Friend SetFloatingObjectMiddleLeftAlignmentItem1 As SetFloatingObjectMiddleLeftAlignmentItem
    Friend SetFloatingObjectMiddleRightAlignmentItem1 As SetFloatingObjectMiddleRightAlignmentItem
    Friend SetFloatingObjectSquareTextWrapTypeItem1 As SetFloatingObjectSquareTextWrapTypeItem
    Friend SetFloatingObjectThroughTextWrapTypeItem1 As SetFloatingObjectThroughTextWrapTypeItem
    Friend SetFloatingObjectTightTextWrapTypeItem1 As SetFloatingObjectTightTextWrapTypeItem
    Friend SetFloatingObjectTopAndBottomTextWrapTypeItem1 As SetFloatingObjectTopAndBottomTextWrapTypeItem
    Friend SetFloatingObjectTopCenterAlignmentItem1 As SetFloatingObjectTopCenterAlignmentItem
    Friend SetFloatingObjectTopLeftAlignmentItem1 As SetFloatingObjectTopLeftAlignmentItem
    Friend SetFloatingObjectTopRightAlignmentItem1 As SetFloatingObjectTopRightAlignmentItem
    Friend SetSesquialteralParagraphSpacingItem1 As SetSesquialteralParagraphSpacingItem
    Friend SetSingleParagraphSpacingItem1 As SetSingleParagraphSpacingItem
    Friend ShowDeleteTableCellsFormItem1 As ShowDeleteTableCellsFormItem
    Friend ShowGroupCaptionBarItem1 As ShowGroupCaptionBarItem
    Friend ShowItemCaptionBarItem1 As ShowItemCaptionBarItem
    Friend ShowLineSpacingFormItem1 As ShowLineSpacingFormItem
    Friend ShowSplitTableCellsForm1 As ShowSplitTableCellsForm
    Friend ShowTabPageCaptionBarItem1 As ShowTabPageCaptionBarItem
    Friend ShowTableOptionsFormItem1 As ShowTableOptionsFormItem
    Friend ShowTablePropertiesFormItem1 As ShowTablePropertiesFormItem
    Friend SplitTableItem1 As SplitTableItem
    Friend TabPageIgnoreMasterFilterBarItem1 As TabPageIgnoreMasterFilterBarItem
    Friend TabPageMasterFilterBarItem1 As TabPageMasterFilterBarItem
    Friend TextBoxEditTextBarItem1 As TextBoxEditTextBarItem
    Friend TextBoxInsertFieldBarItem1 As TextBoxInsertFieldBarItem
    Friend ToggleBandedColumnsItem1 As ToggleBandedColumnsItem
    Friend ToggleBandedRowsItem1 As ToggleBandedRowsItem
    Friend ToggleBulletedListItem1 As ToggleBulletedListItem
    Friend ToggleFirstColumnItem1 As ToggleFirstColumnItem
    Friend ToggleFirstRowItem1 As ToggleFirstRowItem
    Friend ToggleFontBoldItem1 As ToggleFontBoldItem
    Friend ToggleFontDoubleStrikeoutItem1 As ToggleFontDoubleStrikeoutItem
    Friend ToggleFontDoubleUnderlineItem1 As ToggleFontDoubleUnderlineItem
    Friend ToggleFontItalicItem1 As ToggleFontItalicItem
    Friend ToggleFontStrikeoutItem1 As ToggleFontStrikeoutItem
    Friend ToggleFontSubscriptItem1 As ToggleFontSubscriptItem
    Friend ToggleFontSuperscriptItem1 As ToggleFontSuperscriptItem
    Friend ToggleFontUnderlineItem1 As ToggleFontUnderlineItem
    Friend ToggleLastColumnItem1 As ToggleLastColumnItem
    Friend ToggleLastRowItem1 As ToggleLastRowItem
    Friend ToggleMultiLevelListItem1 As ToggleMultiLevelListItem
    Friend ToggleNumberingListItem1 As ToggleNumberingListItem
    Friend ToggleParagraphAlignmentArabicJustifyGroupItem1 As ToggleParagraphAlignmentArabicJustifyGroupItem
    Friend ToggleParagraphAlignmentArabicJustifyItem1 As ToggleParagraphAlignmentArabicJustifyItem
    Friend ToggleParagraphAlignmentCenterItem1 As ToggleParagraphAlignmentCenterItem
    Friend ToggleParagraphAlignmentDistributeItem1 As ToggleParagraphAlignmentDistributeItem
    Friend ToggleParagraphAlignmentJustifyHighItem1 As ToggleParagraphAlignmentJustifyHighItem
    Friend ToggleParagraphAlignmentJustifyItem1 As ToggleParagraphAlignmentJustifyItem
    Friend ToggleParagraphAlignmentJustifyLowItem1 As ToggleParagraphAlignmentJustifyLowItem
    Friend ToggleParagraphAlignmentJustifyMediumItem1 As ToggleParagraphAlignmentJustifyMediumItem
    Friend ToggleParagraphAlignmentLeftItem1 As ToggleParagraphAlignmentLeftItem
    Friend ToggleParagraphAlignmentRightItem1 As ToggleParagraphAlignmentRightItem
    Friend ToggleParagraphAlignmentThaiDistributeItem1 As ToggleParagraphAlignmentThaiDistributeItem
    Friend ToggleParagraphLeftToRightItem1 As ToggleParagraphLeftToRightItem
    Friend ToggleParagraphRightToLeftItem1 As ToggleParagraphRightToLeftItem
    Friend ToggleShowTableGridLinesItem1 As ToggleShowTableGridLinesItem
    Friend ToggleShowWhitespaceItem1 As ToggleShowWhitespaceItem
    Friend ToggleTableAutoFitContentsItem1 As ToggleTableAutoFitContentsItem
    Friend ToggleTableAutoFitItem1 As ToggleTableAutoFitItem
    Friend ToggleTableAutoFitWindowItem1 As ToggleTableAutoFitWindowItem
    Friend ToggleTableCellsAllBordersItem1 As ToggleTableCellsAllBordersItem
    Friend ToggleTableCellsBottomBorderItem1 As ToggleTableCellsBottomBorderItem
    Friend ToggleTableCellsBottomCenterAlignmentItem1 As ToggleTableCellsBottomCenterAlignmentItem
    Friend ToggleTableCellsBottomLeftAlignmentItem1 As ToggleTableCellsBottomLeftAlignmentItem
    Friend ToggleTableCellsBottomRightAlignmentItem1 As ToggleTableCellsBottomRightAlignmentItem
    Friend ToggleTableCellsInsideBorderItem1 As ToggleTableCellsInsideBorderItem
    Friend ToggleTableCellsInsideHorizontalBorderItem1 As ToggleTableCellsInsideHorizontalBorderItem
    Friend ToggleTableCellsInsideVerticalBorderItem1 As ToggleTableCellsInsideVerticalBorderItem
    Friend ToggleTableCellsLeftBorderItem1 As ToggleTableCellsLeftBorderItem
    Friend ToggleTableCellsMiddleCenterAlignmentItem1 As ToggleTableCellsMiddleCenterAlignmentItem
    Friend ToggleTableCellsMiddleLeftAlignmentItem1 As ToggleTableCellsMiddleLeftAlignmentItem
    Friend ToggleTableCellsMiddleRightAlignmentItem1 As ToggleTableCellsMiddleRightAlignmentItem
    Friend ToggleTableCellsOutsideBorderItem1 As ToggleTableCellsOutsideBorderItem
    Friend ToggleTableCellsRightBorderItem1 As ToggleTableCellsRightBorderItem
    Friend ToggleTableCellsTopBorderItem1 As ToggleTableCellsTopBorderItem
    Friend ToggleTableCellsTopCenterAlignmentItem1 As ToggleTableCellsTopCenterAlignmentItem
    Friend ToggleTableCellsTopLeftAlignmentItem1 As ToggleTableCellsTopLeftAlignmentItem
    Friend ToggleTableCellsTopRightAlignmentItem1 As ToggleTableCellsTopRightAlignmentItem
    Friend ToggleTableFixedColumnWidthItem1 As ToggleTableFixedColumnWidthItem
    Friend ToggleTextCaseItem1 As ToggleTextCaseItem
    Friend TransposeItemBarItem1 As TransposeItemBarItem
    Friend TreeViewAutoExpandBarItem1 As TreeViewAutoExpandBarItem
    Friend TreemapBottomLeftToTopRightLayoutDirectionBarItem1 As TreemapBottomLeftToTopRightLayoutDirectionBarItem
    Friend TreemapBottomRightToTopLeftLayoutDirectionBarItem1 As TreemapBottomRightToTopLeftLayoutDirectionBarItem
    Friend TreemapGroupLabelsArgumentAndValueBarItem1 As TreemapGroupLabelsArgumentAndValueBarItem
    Friend TreemapGroupLabelsArgumentBarItem1 As TreemapGroupLabelsArgumentBarItem
    Friend TreemapGroupLabelsBarItem1 As TreemapGroupLabelsBarItem
    Friend TreemapGroupLabelsNoneBarItem1 As TreemapGroupLabelsNoneBarItem
    Friend TreemapGroupLabelsValueBarItem1 As TreemapGroupLabelsValueBarItem
    Friend TreemapGroupTooltipsArgumentAndValueBarItem1 As TreemapGroupTooltipsArgumentAndValueBarItem
    Friend TreemapGroupTooltipsArgumentBarItem1 As TreemapGroupTooltipsArgumentBarItem
    Friend TreemapGroupTooltipsBarItem1 As TreemapGroupTooltipsBarItem
    Friend TreemapGroupTooltipsNoneBarItem1 As TreemapGroupTooltipsNoneBarItem
    Friend TreemapGroupTooltipsValueBarItem1 As TreemapGroupTooltipsValueBarItem
    Friend TreemapLayoutDirectionBarItem1 As TreemapLayoutDirectionBarItem
    Friend TreemapSliceAndDiceLayoutAlgorithmBarItem1 As TreemapSliceAndDiceLayoutAlgorithmBarItem
    Friend TreemapSquarifiedLayoutAlgorithmBarItem1 As TreemapSquarifiedLayoutAlgorithmBarItem
    Friend TreemapStripedLayoutAlgorithmBarItem1 As TreemapStripedLayoutAlgorithmBarItem
    Friend TreemapTileLabelsArgumentAndValueBarItem1 As TreemapTileLabelsArgumentAndValueBarItem
    Friend TreemapTileLabelsArgumentBarItem1 As TreemapTileLabelsArgumentBarItem
    Friend TreemapTileLabelsBarItem1 As TreemapTileLabelsBarItem
    Friend TreemapTileLabelsNoneBarItem1 As TreemapTileLabelsNoneBarItem
    Friend TreemapTileLabelsValueBarItem1 As TreemapTileLabelsValueBarItem
    Friend TreemapTileTooltipsArgumentAndValueBarItem1 As TreemapTileTooltipsArgumentAndValueBarItem
    Friend TreemapTileTooltipsArgumentBarItem1 As TreemapTileTooltipsArgumentBarItem
    Friend TreemapTileTooltipsBarItem1 As TreemapTileTooltipsBarItem
    Friend TreemapTileTooltipsNoneBarItem1 As TreemapTileTooltipsNoneBarItem
    Friend TreemapTileTooltipsValueBarItem1 As TreemapTileTooltipsValueBarItem
    Friend TreemapTopLeftToBottomRightLayoutDirectionBarItem1 As TreemapTopLeftToBottomRightLayoutDirectionBarItem
    Friend TreemapTopRightToBottomLeftLayoutDirectionBarItem1 As TreemapTopRightToBottomLeftLayoutDirectionBarItem
    Friend UndoBarItem1 As UndoBarItem
    ''' <summary>
    ''' These are the text-editor undo item and the dashboard undo item. They are independent fields
    ''' of different types.
    ''' </summary>
    Friend UndoItem1 As UndoItem
    Friend UpateDataExtractBarItem1 As UpateDataExtractBarItem
    Friend UpdateDataBarItem1 As UpdateDataBarItem
    Friend UseGlobalColorsBarItem1 As UseGlobalColorsBarItem
    Friend UseLocalColorsBarItem1 As UseLocalColorsBarItem
    Friend WeightedLegendLinearBarItem1 As WeightedLegendLinearBarItem
    Friend WeightedLegendNestedBarItem1 As WeightedLegendNestedBarItem
    Friend WeightedLegendNoneBarItem1 As WeightedLegendNoneBarItem
    ''' <summary>
    ''' From here to the end of the declarations, InitializeComponentPart2 creates every field with
    ''' a parameterless constructor. Before that method runs, all of them hold Nothing, so nothing
    ''' may use them earlier.
    ''' </summary>
    Friend BoundImageToolsRibbonPageCategory1 As BoundImageToolsRibbonPageCategory
    Friend BubbleMapToolsRibbonPageCategory1 As BubbleMapToolsRibbonPageCategory
    Friend CardsToolsRibbonPageCategory1 As CardsToolsRibbonPageCategory
    Friend ChartLayoutPageGroup1 As ChartLayoutPageGroup
    Friend ChartLegendPositionPageGroup1 As ChartLegendPositionPageGroup
    Friend ChartStylePageGroup1 As ChartStylePageGroup
    Friend ChartToolsRibbonPageCategory1 As ChartToolsRibbonPageCategory
    Friend ChoroplethMapToolsRibbonPageCategory1 As ChoroplethMapToolsRibbonPageCategory
    Friend ClipboardRibbonPageGroup1 As ClipboardRibbonPageGroup
    ''' <summary>
    ''' InitializeComponentPart2 creates all six ColoringOptionsRibbonPageGroup instances.
    ''' </summary>
    Friend ColoringOptionsRibbonPageGroup1, ColoringOptionsRibbonPageGroup2, ColoringOptionsRibbonPageGroup3, ColoringOptionsRibbonPageGroup4, ColoringOptionsRibbonPageGroup5, ColoringOptionsRibbonPageGroup6 As ColoringOptionsRibbonPageGroup
    Friend CommonRibbonPageGroup1 As CommonRibbonPageGroup
    ''' <summary>
    ''' InitializeComponentPart2 creates all three ContentArrangementRibbonPageGroup instances.
    ''' </summary>
    Friend ContentArrangementRibbonPageGroup1, ContentArrangementRibbonPageGroup2, ContentArrangementRibbonPageGroup3 As ContentArrangementRibbonPageGroup
    ''' <summary>
    ''' InitializeComponentPart2 creates this controller and, further down, calls BeginInit on it.
    ''' Within that method the creation must stay ahead of the BeginInit call, or the cast would
    ''' operate on Nothing.
    ''' </summary>
    Friend DashboardBarController1 As DashboardBarController
    Friend DashboardDesignRibbonPageGroup1 As DashboardDesignRibbonPageGroup
    ''' <summary>
    ''' Like DashboardBarController1, this menu is created early in InitializeComponentPart2 and put
    ''' into initialisation mode later in the same method. The creation must stay first.
    ''' </summary>
    Friend DashboardPopupMenu1 As DashboardPopupMenu
    Friend DataSourceFilteringRibbonPageGroup1 As DataSourceFilteringRibbonPageGroup
    Friend DataSourceRibbonPage1 As DataSourceRibbonPage
    Friend DataSourceRibbonPageGroup1 As DataSourceRibbonPageGroup
    Friend DateFilterInteractivityRibbonPageGroup1 As DateFilterInteractivityRibbonPageGroup
    Friend DateFilterLayoutRibbonPageGroup1 As DateFilterLayoutRibbonPageGroup
    Friend DateFilterToolsRibbonPageCategory1 As DateFilterToolsRibbonPageCategory
    Friend EditingRibbonPageGroup1 As EditingRibbonPageGroup
    Friend ExtractSourceRibbonPageGroup1 As ExtractSourceRibbonPageGroup
    Friend FederationDataSourceQueryRibbonPageGroup1 As FederationDataSourceQueryRibbonPageGroup
    Friend FileRibbonPage1 As FileRibbonPage
    Friend FileRibbonPageGroup1 As FileRibbonPageGroup
    Friend FilterElementItemOptionsRibbonPageGroup1 As FilterElementItemOptionsRibbonPageGroup
    Friend FilterElementToolsRibbonPageCategory1 As FilterElementToolsRibbonPageCategory
    Friend FilterElementTypeRibbonPageGroup1 As FilterElementTypeRibbonPageGroup
    Friend FloatingPictureToolsArrangePageGroup1 As FloatingPictureToolsArrangePageGroup
    Friend FloatingPictureToolsFormatPage1 As FloatingPictureToolsFormatPage
    Friend FloatingPictureToolsShapeStylesPageGroup1 As FloatingPictureToolsShapeStylesPageGroup
    Friend FontRibbonPageGroup1 As FontRibbonPageGroup
    Friend GaugeStyleRibbonPageGroup1 As GaugeStyleRibbonPageGroup
    Friend GaugesLabelsRibbonPageGroup1 As GaugesLabelsRibbonPageGroup
    Friend GaugesToolsRibbonPageCategory1 As GaugesToolsRibbonPageCategory
    ''' <summary>
    ''' InitializeComponentPart2 creates all three clustering groups.
    ''' </summary>
    Friend GeoPointMapClusterizationRibbonPageGroup1, GeoPointMapClusterizationRibbonPageGroup2, GeoPointMapClusterizationRibbonPageGroup3 As GeoPointMapClusterizationRibbonPageGroup
    Friend GeoPointMapToolsRibbonPageCategory1 As GeoPointMapToolsRibbonPageCategory
    Friend GridColumnWidthModeRibbonPageGroup1 As GridColumnWidthModeRibbonPageGroup
    Friend GroupOperationRibbonPageGroup1 As GroupOperationRibbonPageGroup
    Friend GroupToolsRibbonPageCategory1 As GroupToolsRibbonPageCategory
    Friend HistoryRibbonPageGroup1 As HistoryRibbonPageGroup
    ''' <summary>
    ''' InitializeComponentPart2 creates both HomeRibbonPage instances.
    ''' </summary>
    Friend HomeRibbonPage1, HomeRibbonPage2 As HomeRibbonPage
    Friend IllustrationsRibbonPageGroup1 As IllustrationsRibbonPageGroup
    Friend ImageAlignmentRibbonPageGroup1, ImageAlignmentRibbonPageGroup2 As ImageAlignmentRibbonPageGroup
    Friend ImageOpenRibbonPageGroup1 As ImageOpenRibbonPageGroup
    Friend ImageSizeModeRibbonPageGroup1, ImageSizeModeRibbonPageGroup2 As ImageSizeModeRibbonPageGroup
    Friend ImageToolsRibbonPageCategory1 As ImageToolsRibbonPageCategory
    Friend InsertRibbonPage1 As InsertRibbonPage
    Friend InsertRibbonPageGroup1 As InsertRibbonPageGroup
    Friend ItemOperationRibbonPageGroup1 As ItemOperationRibbonPageGroup
    Friend LinksRibbonPageGroup1 As LinksRibbonPageGroup
    ''' <summary>
    ''' InitializeComponentPart2 creates all three legend-position groups, and all four instances of
    ''' each of the next three map series.
    ''' </summary>
    Friend MapLegendPositionPageGroup1, MapLegendPositionPageGroup2, MapLegendPositionPageGroup3 As MapLegendPositionPageGroup
    Friend MapNavigationPageGroup1, MapNavigationPageGroup2, MapNavigationPageGroup3, MapNavigationPageGroup4 As MapNavigationPageGroup
    Friend MapShapeLabelsAttributePageGroup1, MapShapeLabelsAttributePageGroup2, MapShapeLabelsAttributePageGroup3, MapShapeLabelsAttributePageGroup4 As MapShapeLabelsAttributePageGroup
    Friend MapShapefileRibbonPageGroup1, MapShapefileRibbonPageGroup2, MapShapefileRibbonPageGroup3, MapShapefileRibbonPageGroup4 As MapShapefileRibbonPageGroup
    Friend PageBackgroundRibbonPageGroup1 As PageBackgroundRibbonPageGroup
    Friend PageLayoutRibbonPage1 As PageLayoutRibbonPage
    Friend ParagraphRibbonPageGroup1 As ParagraphRibbonPageGroup
    Friend PieLabelsRibbonPageGroup1 As PieLabelsRibbonPageGroup
    Friend PieMapOptionsPageGroup1 As PieMapOptionsPageGroup
    Friend PieMapToolsRibbonPageCategory1 As PieMapToolsRibbonPageCategory
    Friend PieStyleRibbonPageGroup1 As PieStyleRibbonPageGroup
    Friend PiesToolsRibbonPageCategory1 As PiesToolsRibbonPageCategory
    Friend QuickAccessHistoryRibbonPageGroup1 As QuickAccessHistoryRibbonPageGroup
    Friend RangeFilterInteractivityRibbonPageGroup1 As RangeFilterInteractivityRibbonPageGroup
    Friend RangeFilterSeriesTypeRibbonPageGroup1 As RangeFilterSeriesTypeRibbonPageGroup
    Friend RangeFilterToolsRibbonPageCategory1 As RangeFilterToolsRibbonPageCategory
    ''' <summary>
    ''' This is the only untyped RibbonPageGroup among the declared groups. It is written fully
    ''' qualified because DevExpress.XtraBars.Ribbon is not imported.
    ''' </summary>
    Friend RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend ScatterChartLayoutPageGroup1 As ScatterChartLayoutPageGroup
    Friend ScatterChartLegendPositionPageGroup1 As ScatterChartLegendPositionPageGroup
    Friend ScatterChartPointLabelPageGroup1 As ScatterChartPointLabelPageGroup
    Friend ScatterChartToolsRibbonPageCategory1 As ScatterChartToolsRibbonPageCategory
    Friend SkinPaletteGalleryRibbonPageGroup1 As SkinPaletteGalleryRibbonPageGroup
    Friend SkinsRibbonPageGroup1 As SkinsRibbonPageGroup
    Friend SqlDataSourceQueryRibbonPageGroup1 As SqlDataSourceQueryRibbonPageGroup
    Friend StylesRibbonPageGroup1 As StylesRibbonPageGroup
    Friend SymbolsRibbonPageGroup1 As SymbolsRibbonPageGroup
    Friend TabContainerOperationRibbonPageGroup1 As TabContainerOperationRibbonPageGroup
    Friend TabContainerReorderTabsRibbonPageGroup1 As TabContainerReorderTabsRibbonPageGroup
    Friend TabContainerToolsRibbonPageCategory1 As TabContainerToolsRibbonPageCategory
    Friend TabPageLayoutRibbonPageGroup1 As TabPageLayoutRibbonPageGroup
    Friend TabPageOperationRibbonPageGroup1 As TabPageOperationRibbonPageGroup
    Friend TabPageToolsRibbonPageCategory1 As TabPageToolsRibbonPageCategory
    Friend TableAlignmentRibbonPageGroup1 As TableAlignmentRibbonPageGroup
    Friend TableCellSizeRibbonPageGroup1 As TableCellSizeRibbonPageGroup
    Friend TableDesignRibbonPage1 As TableDesignRibbonPage
    Friend TableDrawBordersRibbonPageGroup1 As TableDrawBordersRibbonPageGroup
    Friend TableLayoutRibbonPage1 As TableLayoutRibbonPage
    Friend TableMergeRibbonPageGroup1 As TableMergeRibbonPageGroup
    Friend TableRowsAndColumnsRibbonPageGroup1 As TableRowsAndColumnsRibbonPageGroup
    Friend TableStyleOptionsRibbonPageGroup1 As TableStyleOptionsRibbonPageGroup
    Friend TableStylesRibbonPageGroup1 As TableStylesRibbonPageGroup
    Friend TableTableRibbonPageGroup1 As TableTableRibbonPageGroup
    Friend TablesRibbonPageGroup1 As TablesRibbonPageGroup
    ''' <summary>
    ''' InitializeComponentPart2 creates both TargetDimensionsRibbonPageGroup instances.
    ''' </summary>
    Friend TargetDimensionsRibbonPageGroup1, TargetDimensionsRibbonPageGroup2 As TargetDimensionsRibbonPageGroup
    Friend TextBoxEditingRibbonPageGroup1 As TextBoxEditingRibbonPageGroup
    ''' <summary>
    ''' InitializeComponentPart2 creates this controller and then calls BeginInit on it. It is the
    ''' last of the three controllers put into initialisation mode in that method.
    ''' </summary>
    Friend TextBoxEditorBarController1 As TextBoxEditorBarController
    Friend TextBoxEditorRibbonPageCategory1 As TextBoxEditorRibbonPageCategory
    Friend TextBoxToolsRibbonPageCategory1 As TextBoxToolsRibbonPageCategory
    Friend TreeViewLayoutRibbonPageGroup1 As TreeViewLayoutRibbonPageGroup
    Friend TreeViewOptionsRibbonPageGroup1 As TreeViewOptionsRibbonPageGroup
    Friend TreemapGroupLabelsRibbonPageGroup1 As TreemapGroupLabelsRibbonPageGroup
    Friend TreemapLayoutRibbonPageGroup1 As TreemapLayoutRibbonPageGroup
    Friend TreemapTileLabelsRibbonPageGroup1 As TreemapTileLabelsRibbonPageGroup
    Friend TreemapToolsRibbonPageCategory1 As TreemapToolsRibbonPageCategory
    Friend ViewRibbonPage1 As ViewRibbonPage
    ''' <summary>
    ''' InitializeComponentPart2 creates both WeightedLegendPageGroup instances, which are the last
    ''' fields it assigns before entering initialisation mode.
    ''' </summary>
    Friend WeightedLegendPageGroup1, WeightedLegendPageGroup2 As WeightedLegendPageGroup

    ''' <summary>
    ''' Creates the ribbon pages, groups, categories and controllers that the later parts set up, and
    ''' begins the initialisation that InitializeComponentPart11 ends.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Me.BoundImageToolsRibbonPageCategory1 = New BoundImageToolsRibbonPageCategory()
        Me.BubbleMapToolsRibbonPageCategory1 = New BubbleMapToolsRibbonPageCategory()
        Me.CardsToolsRibbonPageCategory1 = New CardsToolsRibbonPageCategory()
        Me.ChartLayoutPageGroup1 = New ChartLayoutPageGroup()
        Me.ChartLegendPositionPageGroup1 = New ChartLegendPositionPageGroup()
        Me.ChartStylePageGroup1 = New ChartStylePageGroup()
        Me.ChartToolsRibbonPageCategory1 = New ChartToolsRibbonPageCategory()
        Me.ChoroplethMapToolsRibbonPageCategory1 = New ChoroplethMapToolsRibbonPageCategory()
        Me.ClipboardRibbonPageGroup1 = New ClipboardRibbonPageGroup()
        Me.ColoringOptionsRibbonPageGroup1 = New ColoringOptionsRibbonPageGroup()
        Me.ColoringOptionsRibbonPageGroup2 = New ColoringOptionsRibbonPageGroup()
        Me.ColoringOptionsRibbonPageGroup3 = New ColoringOptionsRibbonPageGroup()
        Me.ColoringOptionsRibbonPageGroup4 = New ColoringOptionsRibbonPageGroup()
        Me.ColoringOptionsRibbonPageGroup5 = New ColoringOptionsRibbonPageGroup()
        Me.ColoringOptionsRibbonPageGroup6 = New ColoringOptionsRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup10 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup11 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup12 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup13 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup14 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup15 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup16 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup17 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup18 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup19 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup2 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup3 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup4 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup5 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup6 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup7 = New CommonItemDesignRibbonPageGroup()
        Me.CommonItemDesignRibbonPageGroup8 = New CommonItemDesignRibbonPageGroup()
        Me.CommonRibbonPageGroup1 = New CommonRibbonPageGroup()
        Me.ContentArrangementRibbonPageGroup1 = New ContentArrangementRibbonPageGroup()
        Me.ContentArrangementRibbonPageGroup2 = New ContentArrangementRibbonPageGroup()
        Me.ContentArrangementRibbonPageGroup3 = New ContentArrangementRibbonPageGroup()
        Me.ConvertGeoPointMapBaseBarItem2 = New ConvertGeoPointMapBaseBarItem()
        Me.ConvertToBubbleMapBarItem2 = New ConvertToBubbleMapBarItem()
        Me.ConvertToCardBarItem2 = New ConvertToCardBarItem()
        Me.ConvertToChartBarItem2 = New ConvertToChartBarItem()
        Me.ConvertToChoroplethMapBarItem2 = New ConvertToChoroplethMapBarItem()
        Me.ConvertToGaugeBarItem2 = New ConvertToGaugeBarItem()
        Me.ConvertToGeoPointMapBarItem2 = New ConvertToGeoPointMapBarItem()
        Me.ConvertToGridBarItem2 = New ConvertToGridBarItem()
        Me.ConvertToPieBarItem2 = New ConvertToPieBarItem()
        Me.ConvertToPieMapBarItem2 = New ConvertToPieMapBarItem()
        Me.ConvertToPivotBarItem2 = New ConvertToPivotBarItem()
        Me.ConvertToRangeFilterBarItem2 = New ConvertToRangeFilterBarItem()
        Me.DashboardBarController1 = New DashboardBarController()
        Me.DashboardDesignRibbonPageGroup1 = New DashboardDesignRibbonPageGroup()
        Me.DashboardItemDesignRibbonPage10 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage11 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage12 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage13 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage14 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage15 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage16 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage17 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage18 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage19 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage2 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage20 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage21 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage3 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage4 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage5 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage6 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage7 = New DashboardItemDesignRibbonPage()
        Me.DashboardItemDesignRibbonPage8 = New DashboardItemDesignRibbonPage()
        Me.DashboardPopupMenu1 = New DashboardPopupMenu()
        Me.DataRibbonPage10 = New DataRibbonPage()
        Me.DataRibbonPage11 = New DataRibbonPage()
        Me.DataRibbonPage12 = New DataRibbonPage()
        Me.DataRibbonPage13 = New DataRibbonPage()
        Me.DataRibbonPage14 = New DataRibbonPage()
        Me.DataRibbonPage15 = New DataRibbonPage()
        Me.DataRibbonPage16 = New DataRibbonPage()
        Me.DataRibbonPage17 = New DataRibbonPage()
        Me.DataRibbonPage18 = New DataRibbonPage()
        Me.DataRibbonPage19 = New DataRibbonPage()
        Me.DataRibbonPage3 = New DataRibbonPage()
        Me.DataRibbonPage4 = New DataRibbonPage()
        Me.DataRibbonPage5 = New DataRibbonPage()
        Me.DataRibbonPage6 = New DataRibbonPage()
        Me.DataRibbonPage7 = New DataRibbonPage()
        Me.DataRibbonPage8 = New DataRibbonPage()
        Me.DataRibbonPage9 = New DataRibbonPage()
        Me.DataSourceFilteringRibbonPageGroup1 = New DataSourceFilteringRibbonPageGroup()
        Me.DataSourceRibbonPage1 = New DataSourceRibbonPage()
        Me.DataSourceRibbonPageGroup1 = New DataSourceRibbonPageGroup()
        Me.DateFilterInteractivityRibbonPageGroup1 = New DateFilterInteractivityRibbonPageGroup()
        Me.DateFilterLayoutRibbonPageGroup1 = New DateFilterLayoutRibbonPageGroup()
        Me.DateFilterToolsRibbonPageCategory1 = New DateFilterToolsRibbonPageCategory()
        Me.EditingRibbonPageGroup1 = New EditingRibbonPageGroup()
        Me.ExtractSourceRibbonPageGroup1 = New ExtractSourceRibbonPageGroup()
        Me.FederationDataSourceQueryRibbonPageGroup1 = New FederationDataSourceQueryRibbonPageGroup()
        Me.FileRibbonPage1 = New FileRibbonPage()
        Me.FileRibbonPageGroup1 = New FileRibbonPageGroup()
        Me.FilterElementItemOptionsRibbonPageGroup1 = New FilterElementItemOptionsRibbonPageGroup()
        Me.FilterElementToolsRibbonPageCategory1 = New FilterElementToolsRibbonPageCategory()
        Me.FilterElementTypeRibbonPageGroup1 = New FilterElementTypeRibbonPageGroup()
        Me.FilteringRibbonPageGroup10 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup11 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup12 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup13 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup14 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup15 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup16 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup3 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup4 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup5 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup6 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup7 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup8 = New FilteringRibbonPageGroup()
        Me.FilteringRibbonPageGroup9 = New FilteringRibbonPageGroup()
        Me.FloatingPictureToolsArrangePageGroup1 = New FloatingPictureToolsArrangePageGroup()
        Me.FloatingPictureToolsFormatPage1 = New FloatingPictureToolsFormatPage()
        Me.FloatingPictureToolsShapeStylesPageGroup1 = New FloatingPictureToolsShapeStylesPageGroup()
        Me.FontRibbonPageGroup1 = New FontRibbonPageGroup()
        Me.GaugeStyleRibbonPageGroup1 = New GaugeStyleRibbonPageGroup()
        Me.GaugesLabelsRibbonPageGroup1 = New GaugesLabelsRibbonPageGroup()
        Me.GaugesToolsRibbonPageCategory1 = New GaugesToolsRibbonPageCategory()
        Me.GeoPointMapClusterizationRibbonPageGroup1 = New GeoPointMapClusterizationRibbonPageGroup()
        Me.GeoPointMapClusterizationRibbonPageGroup2 = New GeoPointMapClusterizationRibbonPageGroup()
        Me.GeoPointMapClusterizationRibbonPageGroup3 = New GeoPointMapClusterizationRibbonPageGroup()
        Me.GeoPointMapToolsRibbonPageCategory1 = New GeoPointMapToolsRibbonPageCategory()
        Me.GridColumnWidthModeRibbonPageGroup1 = New GridColumnWidthModeRibbonPageGroup()
        Me.GroupOperationRibbonPageGroup1 = New GroupOperationRibbonPageGroup()
        Me.GroupToolsRibbonPageCategory1 = New GroupToolsRibbonPageCategory()
        Me.HistoryRibbonPageGroup1 = New HistoryRibbonPageGroup()
        Me.HomeRibbonPage1 = New HomeRibbonPage()
        Me.HomeRibbonPage2 = New HomeRibbonPage()
        Me.IllustrationsRibbonPageGroup1 = New IllustrationsRibbonPageGroup()
        Me.ImageAlignmentRibbonPageGroup1 = New ImageAlignmentRibbonPageGroup()
        Me.ImageAlignmentRibbonPageGroup2 = New ImageAlignmentRibbonPageGroup()
        Me.ImageOpenRibbonPageGroup1 = New ImageOpenRibbonPageGroup()
        Me.ImageSizeModeRibbonPageGroup1 = New ImageSizeModeRibbonPageGroup()
        Me.ImageSizeModeRibbonPageGroup2 = New ImageSizeModeRibbonPageGroup()
        Me.ImageToolsRibbonPageCategory1 = New ImageToolsRibbonPageCategory()
        Me.InsertRibbonPage1 = New InsertRibbonPage()
        Me.InsertRibbonPageGroup1 = New InsertRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup10 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup11 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup12 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup13 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup14 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup15 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup16 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup17 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup3 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup4 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup5 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup6 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup7 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup8 = New InteractivitySettingsRibbonPageGroup()
        Me.InteractivitySettingsRibbonPageGroup9 = New InteractivitySettingsRibbonPageGroup()
        Me.ItemOperationRibbonPageGroup1 = New ItemOperationRibbonPageGroup()
        Me.LinksRibbonPageGroup1 = New LinksRibbonPageGroup()
        Me.MapLegendPositionPageGroup1 = New MapLegendPositionPageGroup()
        Me.MapLegendPositionPageGroup2 = New MapLegendPositionPageGroup()
        Me.MapLegendPositionPageGroup3 = New MapLegendPositionPageGroup()
        Me.MapNavigationPageGroup1 = New MapNavigationPageGroup()
        Me.MapNavigationPageGroup2 = New MapNavigationPageGroup()
        Me.MapNavigationPageGroup3 = New MapNavigationPageGroup()
        Me.MapNavigationPageGroup4 = New MapNavigationPageGroup()
        Me.MapShapeLabelsAttributePageGroup1 = New MapShapeLabelsAttributePageGroup()
        Me.MapShapeLabelsAttributePageGroup2 = New MapShapeLabelsAttributePageGroup()
        Me.MapShapeLabelsAttributePageGroup3 = New MapShapeLabelsAttributePageGroup()
        Me.MapShapeLabelsAttributePageGroup4 = New MapShapeLabelsAttributePageGroup()
        Me.MapShapefileRibbonPageGroup1 = New MapShapefileRibbonPageGroup()
        Me.MapShapefileRibbonPageGroup2 = New MapShapefileRibbonPageGroup()
        Me.MapShapefileRibbonPageGroup3 = New MapShapefileRibbonPageGroup()
        Me.MapShapefileRibbonPageGroup4 = New MapShapefileRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup10 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup11 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup12 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup13 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup2 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup3 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup4 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup5 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup6 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup7 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup8 = New MasterFilterRibbonPageGroup()
        Me.MasterFilterRibbonPageGroup9 = New MasterFilterRibbonPageGroup()
        Me.PageBackgroundRibbonPageGroup1 = New PageBackgroundRibbonPageGroup()
        Me.PageLayoutRibbonPage1 = New PageLayoutRibbonPage()
        Me.ParagraphRibbonPageGroup1 = New ParagraphRibbonPageGroup()
        Me.PieLabelsRibbonPageGroup1 = New PieLabelsRibbonPageGroup()
        Me.PieMapOptionsPageGroup1 = New PieMapOptionsPageGroup()
        Me.PieMapToolsRibbonPageCategory1 = New PieMapToolsRibbonPageCategory()
        Me.PieStyleRibbonPageGroup1 = New PieStyleRibbonPageGroup()
        Me.PiesToolsRibbonPageCategory1 = New PiesToolsRibbonPageCategory()
        Me.QuickAccessHistoryRibbonPageGroup1 = New QuickAccessHistoryRibbonPageGroup()
        Me.RangeFilterInteractivityRibbonPageGroup1 = New RangeFilterInteractivityRibbonPageGroup()
        Me.RangeFilterSeriesTypeRibbonPageGroup1 = New RangeFilterSeriesTypeRibbonPageGroup()
        Me.RangeFilterToolsRibbonPageCategory1 = New RangeFilterToolsRibbonPageCategory()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ScatterChartLayoutPageGroup1 = New ScatterChartLayoutPageGroup()
        Me.ScatterChartLegendPositionPageGroup1 = New ScatterChartLegendPositionPageGroup()
        Me.ScatterChartPointLabelPageGroup1 = New ScatterChartPointLabelPageGroup()
        Me.ScatterChartToolsRibbonPageCategory1 = New ScatterChartToolsRibbonPageCategory()
        Me.SkinPaletteGalleryRibbonPageGroup1 = New SkinPaletteGalleryRibbonPageGroup()
        Me.SkinsRibbonPageGroup1 = New SkinsRibbonPageGroup()
        Me.SqlDataSourceQueryRibbonPageGroup1 = New SqlDataSourceQueryRibbonPageGroup()
        Me.StylesRibbonPageGroup1 = New StylesRibbonPageGroup()
        Me.SymbolsRibbonPageGroup1 = New SymbolsRibbonPageGroup()
        Me.TabContainerOperationRibbonPageGroup1 = New TabContainerOperationRibbonPageGroup()
        Me.TabContainerReorderTabsRibbonPageGroup1 = New TabContainerReorderTabsRibbonPageGroup()
        Me.TabContainerToolsRibbonPageCategory1 = New TabContainerToolsRibbonPageCategory()
        Me.TabPageLayoutRibbonPageGroup1 = New TabPageLayoutRibbonPageGroup()
        Me.TabPageOperationRibbonPageGroup1 = New TabPageOperationRibbonPageGroup()
        Me.TabPageToolsRibbonPageCategory1 = New TabPageToolsRibbonPageCategory()
        Me.TableAlignmentRibbonPageGroup1 = New TableAlignmentRibbonPageGroup()
        Me.TableCellSizeRibbonPageGroup1 = New TableCellSizeRibbonPageGroup()
        Me.TableDesignRibbonPage1 = New TableDesignRibbonPage()
        Me.TableDrawBordersRibbonPageGroup1 = New TableDrawBordersRibbonPageGroup()
        Me.TableLayoutRibbonPage1 = New TableLayoutRibbonPage()
        Me.TableMergeRibbonPageGroup1 = New TableMergeRibbonPageGroup()
        Me.TableRowsAndColumnsRibbonPageGroup1 = New TableRowsAndColumnsRibbonPageGroup()
        Me.TableStyleOptionsRibbonPageGroup1 = New TableStyleOptionsRibbonPageGroup()
        Me.TableStylesRibbonPageGroup1 = New TableStylesRibbonPageGroup()
        Me.TableTableRibbonPageGroup1 = New TableTableRibbonPageGroup()
        Me.TablesRibbonPageGroup1 = New TablesRibbonPageGroup()
        Me.TargetDimensionsRibbonPageGroup1 = New TargetDimensionsRibbonPageGroup()
        Me.TargetDimensionsRibbonPageGroup2 = New TargetDimensionsRibbonPageGroup()
        Me.TextBoxEditingRibbonPageGroup1 = New TextBoxEditingRibbonPageGroup()
        Me.TextBoxEditorBarController1 = New TextBoxEditorBarController()
        Me.TextBoxEditorRibbonPageCategory1 = New TextBoxEditorRibbonPageCategory()
        Me.TextBoxToolsRibbonPageCategory1 = New TextBoxToolsRibbonPageCategory()
        Me.TreeViewLayoutRibbonPageGroup1 = New TreeViewLayoutRibbonPageGroup()
        Me.TreeViewOptionsRibbonPageGroup1 = New TreeViewOptionsRibbonPageGroup()
        Me.TreemapGroupLabelsRibbonPageGroup1 = New TreemapGroupLabelsRibbonPageGroup()
        Me.TreemapLayoutRibbonPageGroup1 = New TreemapLayoutRibbonPageGroup()
        Me.TreemapTileLabelsRibbonPageGroup1 = New TreemapTileLabelsRibbonPageGroup()
        Me.TreemapToolsRibbonPageCategory1 = New TreemapToolsRibbonPageCategory()
        Me.ViewRibbonPage1 = New ViewRibbonPage()
        Me.WeightedLegendPageGroup1 = New WeightedLegendPageGroup()
        Me.WeightedLegendPageGroup2 = New WeightedLegendPageGroup()
        CType(Me.DashboardDesigner1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DashboardBarAndDockingController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DashboardBackstageViewControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemFontEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemRichEditFontSizeEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemBorderLineStyle1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemBorderLineWeight1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemFloatingObjectOutlineWeight1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DashboardPopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DashboardBarController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxEditorBarController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DashboardBackstageViewControl1.SuspendLayout()
        Me.BackstageViewClientControl1.SuspendLayout()
        Me.SuspendLayout()
    End Sub
End Class
