Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraRichEdit.UI
Imports DevExpress.XtraRichEdit.Forms.Design
Partial Class ucOutputWindow
    Inherits DevExpress.XtraEditors.XtraUserControl

    Friend WithEvents ToggleBandedColumnsItem1 As ToggleBandedColumnsItem
    Friend WithEvents GalleryChangeTableStyleItem1 As GalleryChangeTableStyleItem
    Friend WithEvents ChangeTableBorderLineStyleItem1 As ChangeTableBorderLineStyleItem
    Friend WithEvents RepositoryItemBorderLineStyle1 As RepositoryItemBorderLineStyle
    Friend WithEvents ChangeTableBorderLineWeightItem1 As ChangeTableBorderLineWeightItem
    Friend WithEvents RepositoryItemBorderLineWeight1 As RepositoryItemBorderLineWeight
    Friend WithEvents ChangeTableBorderColorItem1 As ChangeTableBorderColorItem
    Friend WithEvents ChangeTableBordersItem1 As ChangeTableBordersItem
    Friend WithEvents ToggleTableCellsBottomBorderItem1 As ToggleTableCellsBottomBorderItem
    Friend WithEvents ToggleTableCellsTopBorderItem1 As ToggleTableCellsTopBorderItem
    Friend WithEvents ToggleTableCellsLeftBorderItem1 As ToggleTableCellsLeftBorderItem
    Friend WithEvents ToggleTableCellsRightBorderItem1 As ToggleTableCellsRightBorderItem
    Friend WithEvents ResetTableCellsAllBordersItem1 As ResetTableCellsAllBordersItem
    Friend WithEvents ToggleTableCellsAllBordersItem1 As ToggleTableCellsAllBordersItem
    Friend WithEvents ToggleTableCellsOutsideBorderItem1 As ToggleTableCellsOutsideBorderItem
    Friend WithEvents ToggleTableCellsInsideBorderItem1 As ToggleTableCellsInsideBorderItem
    Friend WithEvents ToggleTableCellsInsideHorizontalBorderItem1 As ToggleTableCellsInsideHorizontalBorderItem
    Friend WithEvents ToggleTableCellsInsideVerticalBorderItem1 As ToggleTableCellsInsideVerticalBorderItem
    Friend WithEvents ToggleShowTableGridLinesItem1 As ToggleShowTableGridLinesItem
    Friend WithEvents ChangeTableCellsShadingItem1 As ChangeTableCellsShadingItem
    Friend WithEvents SelectTableElementsItem1 As SelectTableElementsItem
    Friend WithEvents SelectTableCellItem1 As SelectTableCellItem
    Friend WithEvents SelectTableColumnItem1 As SelectTableColumnItem
    Friend WithEvents SelectTableRowItem1 As SelectTableRowItem
    Friend WithEvents SelectTableItem1 As SelectTableItem
    Friend WithEvents ShowTablePropertiesFormItem1 As ShowTablePropertiesFormItem
    Friend WithEvents DeleteTableElementsItem1 As DeleteTableElementsItem
    Friend WithEvents ShowDeleteTableCellsFormItem1 As ShowDeleteTableCellsFormItem
    Friend WithEvents DeleteTableColumnsItem1 As DeleteTableColumnsItem
    Friend WithEvents DeleteTableRowsItem1 As DeleteTableRowsItem
    Friend WithEvents DeleteTableItem1 As DeleteTableItem
    Friend WithEvents InsertTableRowAboveItem1 As InsertTableRowAboveItem
    Friend WithEvents InsertTableRowBelowItem1 As InsertTableRowBelowItem
    Friend WithEvents InsertTableColumnToLeftItem1 As InsertTableColumnToLeftItem
    Friend WithEvents InsertTableColumnToRightItem1 As InsertTableColumnToRightItem
    Friend WithEvents MergeTableCellsItem1 As MergeTableCellsItem
    Friend WithEvents ShowSplitTableCellsForm1 As ShowSplitTableCellsForm
    Friend WithEvents SplitTableItem1 As SplitTableItem
    Friend WithEvents ToggleTableAutoFitItem1 As ToggleTableAutoFitItem
    Friend WithEvents ToggleTableAutoFitContentsItem1 As ToggleTableAutoFitContentsItem
    Friend WithEvents ToggleTableAutoFitWindowItem1 As ToggleTableAutoFitWindowItem
    Friend WithEvents ToggleTableFixedColumnWidthItem1 As ToggleTableFixedColumnWidthItem
    Friend WithEvents ToggleTableCellsTopLeftAlignmentItem1 As ToggleTableCellsTopLeftAlignmentItem
    Friend WithEvents ToggleTableCellsMiddleLeftAlignmentItem1 As ToggleTableCellsMiddleLeftAlignmentItem
    Friend WithEvents ToggleTableCellsBottomLeftAlignmentItem1 As ToggleTableCellsBottomLeftAlignmentItem
    Friend WithEvents ToggleTableCellsTopCenterAlignmentItem1 As ToggleTableCellsTopCenterAlignmentItem
    Friend WithEvents ToggleTableCellsMiddleCenterAlignmentItem1 As ToggleTableCellsMiddleCenterAlignmentItem
    Friend WithEvents ToggleTableCellsBottomCenterAlignmentItem1 As ToggleTableCellsBottomCenterAlignmentItem
    Friend WithEvents ToggleTableCellsTopRightAlignmentItem1 As ToggleTableCellsTopRightAlignmentItem
    Friend WithEvents ToggleTableCellsMiddleRightAlignmentItem1 As ToggleTableCellsMiddleRightAlignmentItem
    Friend WithEvents ToggleTableCellsBottomRightAlignmentItem1 As ToggleTableCellsBottomRightAlignmentItem
    Friend WithEvents ShowTableOptionsFormItem1 As ShowTableOptionsFormItem
    Friend WithEvents ChangeFloatingObjectFillColorItem1 As ChangeFloatingObjectFillColorItem
    Friend WithEvents ChangeFloatingObjectOutlineColorItem1 As ChangeFloatingObjectOutlineColorItem
    Friend WithEvents ChangeFloatingObjectOutlineWeightItem1 As ChangeFloatingObjectOutlineWeightItem
    Friend WithEvents RepositoryItemFloatingObjectOutlineWeight1 As RepositoryItemFloatingObjectOutlineWeight
    Friend WithEvents ChangeFloatingObjectTextWrapTypeItem1 As ChangeFloatingObjectTextWrapTypeItem
    Friend WithEvents SetFloatingObjectInlineTextWrapTypeItem1 As SetFloatingObjectInlineTextWrapTypeItem
    Friend WithEvents SetFloatingObjectSquareTextWrapTypeItem1 As SetFloatingObjectSquareTextWrapTypeItem
    Friend WithEvents SetFloatingObjectTightTextWrapTypeItem1 As SetFloatingObjectTightTextWrapTypeItem
End Class
