Partial Class frmDashboardEdit
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart6()
        Dim GalleryItemGroup21 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup22 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Me.ChangeTextCaseItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.MakeTextUpperCaseItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MakeTextLowerCaseItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CapitalizeEachWordCaseItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTextCaseItem1)})
        Me.ChangeTextCaseItem1.Name = "ChangeTextCaseItem1"
        Me.MakeTextUpperCaseItem1.Enabled = False
        Me.MakeTextUpperCaseItem1.Id = 192
        Me.MakeTextUpperCaseItem1.Name = "MakeTextUpperCaseItem1"
        Me.MakeTextLowerCaseItem1.Enabled = False
        Me.MakeTextLowerCaseItem1.Id = 193
        Me.MakeTextLowerCaseItem1.Name = "MakeTextLowerCaseItem1"
        Me.CapitalizeEachWordCaseItem1.Enabled = False
        Me.CapitalizeEachWordCaseItem1.Id = 194
        Me.CapitalizeEachWordCaseItem1.Name = "CapitalizeEachWordCaseItem1"
        Me.ToggleTextCaseItem1.Enabled = False
        Me.ToggleTextCaseItem1.Id = 195
        Me.ToggleTextCaseItem1.Name = "ToggleTextCaseItem1"
        Me.ClearFormattingItem1.Enabled = False
        Me.ClearFormattingItem1.Id = 196
        Me.ClearFormattingItem1.Name = "ClearFormattingItem1"
        Me.BarButtonGroup4.Id = 166
        Me.BarButtonGroup4.ItemLinks.Add(Me.ToggleBulletedListItem1)
        Me.BarButtonGroup4.ItemLinks.Add(Me.ToggleNumberingListItem1)
        Me.BarButtonGroup4.ItemLinks.Add(Me.ToggleMultiLevelListItem1)
        Me.BarButtonGroup4.ItemLinks.Add(Me.RtlToggleBulletedListItem1)
        Me.BarButtonGroup4.ItemLinks.Add(Me.RtlToggleNumberingListItem1)
        Me.BarButtonGroup4.ItemLinks.Add(Me.RtlToggleMultiLevelListItem1)
        Me.BarButtonGroup4.Name = "BarButtonGroup4"
        Me.BarButtonGroup4.Tag = "{0B3A7A43-3079-4ce0-83A8-3789F5F6DC9F}"
        Me.ToggleBulletedListItem1.Enabled = False
        Me.ToggleBulletedListItem1.Id = 197
        Me.ToggleBulletedListItem1.Name = "ToggleBulletedListItem1"
        Me.ToggleNumberingListItem1.Enabled = False
        Me.ToggleNumberingListItem1.Id = 198
        Me.ToggleNumberingListItem1.Name = "ToggleNumberingListItem1"
        Me.ToggleMultiLevelListItem1.Enabled = False
        Me.ToggleMultiLevelListItem1.Id = 199
        Me.ToggleMultiLevelListItem1.Name = "ToggleMultiLevelListItem1"
        Me.RtlToggleBulletedListItem1.Enabled = False
        Me.RtlToggleBulletedListItem1.Id = 202
        Me.RtlToggleBulletedListItem1.Name = "RtlToggleBulletedListItem1"
        Me.RtlToggleNumberingListItem1.Enabled = False
        Me.RtlToggleNumberingListItem1.Id = 203
        Me.RtlToggleNumberingListItem1.Name = "RtlToggleNumberingListItem1"
        Me.RtlToggleMultiLevelListItem1.Enabled = False
        Me.RtlToggleMultiLevelListItem1.Id = 204
        Me.RtlToggleMultiLevelListItem1.Name = "RtlToggleMultiLevelListItem1"
        Me.BarButtonGroup5.Id = 167
        Me.BarButtonGroup5.ItemLinks.Add(Me.DecreaseIndentItem1)
        Me.BarButtonGroup5.ItemLinks.Add(Me.IncreaseIndentItem1)
        Me.BarButtonGroup5.ItemLinks.Add(Me.RtlDecreaseIndentItem1)
        Me.BarButtonGroup5.ItemLinks.Add(Me.RtlIncreaseIndentItem1)
        Me.BarButtonGroup5.ItemLinks.Add(Me.ToggleParagraphLeftToRightItem1)
        Me.BarButtonGroup5.ItemLinks.Add(Me.ToggleParagraphRightToLeftItem1)
        Me.BarButtonGroup5.ItemLinks.Add(Me.ToggleShowWhitespaceItem1)
        Me.BarButtonGroup5.Name = "BarButtonGroup5"
        Me.BarButtonGroup5.Tag = "{4747D5AB-2BEB-4ea6-9A1D-8E4FB36F1B40}"
        Me.DecreaseIndentItem1.Enabled = False
        Me.DecreaseIndentItem1.Id = 200
        Me.DecreaseIndentItem1.Name = "DecreaseIndentItem1"
        Me.IncreaseIndentItem1.Enabled = False
        Me.IncreaseIndentItem1.Id = 201
        Me.IncreaseIndentItem1.Name = "IncreaseIndentItem1"
        Me.RtlDecreaseIndentItem1.Enabled = False
        Me.RtlDecreaseIndentItem1.Id = 205
        Me.RtlDecreaseIndentItem1.Name = "RtlDecreaseIndentItem1"
        Me.RtlIncreaseIndentItem1.Enabled = False
        Me.RtlIncreaseIndentItem1.Id = 206
        Me.RtlIncreaseIndentItem1.Name = "RtlIncreaseIndentItem1"
        Me.ToggleParagraphLeftToRightItem1.Enabled = False
        Me.ToggleParagraphLeftToRightItem1.Id = 207
        Me.ToggleParagraphLeftToRightItem1.Name = "ToggleParagraphLeftToRightItem1"
        Me.ToggleParagraphRightToLeftItem1.Enabled = False
        Me.ToggleParagraphRightToLeftItem1.Id = 208
        Me.ToggleParagraphRightToLeftItem1.Name = "ToggleParagraphRightToLeftItem1"
        Me.ToggleShowWhitespaceItem1.Enabled = False
        Me.ToggleShowWhitespaceItem1.Id = 220
        Me.ToggleShowWhitespaceItem1.Name = "ToggleShowWhitespaceItem1"
        Me.BarButtonGroup6.Id = 168
        Me.BarButtonGroup6.ItemLinks.Add(Me.ToggleParagraphAlignmentLeftItem1)
        Me.BarButtonGroup6.ItemLinks.Add(Me.ToggleParagraphAlignmentCenterItem1)
        Me.BarButtonGroup6.ItemLinks.Add(Me.ToggleParagraphAlignmentRightItem1)
        Me.BarButtonGroup6.ItemLinks.Add(Me.ToggleParagraphAlignmentJustifyItem1)
        Me.BarButtonGroup6.ItemLinks.Add(Me.ToggleParagraphAlignmentArabicJustifyGroupItem1)
        Me.BarButtonGroup6.ItemLinks.Add(Me.ToggleParagraphAlignmentDistributeItem1)
        Me.BarButtonGroup6.ItemLinks.Add(Me.ToggleParagraphAlignmentThaiDistributeItem1)
        Me.BarButtonGroup6.Name = "BarButtonGroup6"
        Me.BarButtonGroup6.Tag = "{8E89E775-996E-49a0-AADA-DE338E34732E}"
        Me.ToggleParagraphAlignmentLeftItem1.Enabled = False
        Me.ToggleParagraphAlignmentLeftItem1.Id = 209
        Me.ToggleParagraphAlignmentLeftItem1.Name = "ToggleParagraphAlignmentLeftItem1"
        Me.ToggleParagraphAlignmentCenterItem1.Enabled = False
        Me.ToggleParagraphAlignmentCenterItem1.Id = 210
        Me.ToggleParagraphAlignmentCenterItem1.Name = "ToggleParagraphAlignmentCenterItem1"
        Me.ToggleParagraphAlignmentRightItem1.Enabled = False
        Me.ToggleParagraphAlignmentRightItem1.Id = 211
        Me.ToggleParagraphAlignmentRightItem1.Name = "ToggleParagraphAlignmentRightItem1"
        Me.ToggleParagraphAlignmentJustifyItem1.Enabled = False
        Me.ToggleParagraphAlignmentJustifyItem1.Id = 212
        Me.ToggleParagraphAlignmentJustifyItem1.Name = "ToggleParagraphAlignmentJustifyItem1"
        Me.ToggleParagraphAlignmentArabicJustifyGroupItem1.Enabled = False
        Me.ToggleParagraphAlignmentArabicJustifyGroupItem1.Id = 213
        Me.ToggleParagraphAlignmentArabicJustifyGroupItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleParagraphAlignmentArabicJustifyItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleParagraphAlignmentJustifyLowItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleParagraphAlignmentJustifyMediumItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleParagraphAlignmentJustifyHighItem1)})
        Me.ToggleParagraphAlignmentArabicJustifyGroupItem1.Name = "ToggleParagraphAlignmentArabicJustifyGroupItem1"
        Me.ToggleParagraphAlignmentArabicJustifyItem1.Enabled = False
        Me.ToggleParagraphAlignmentArabicJustifyItem1.Id = 214
        Me.ToggleParagraphAlignmentArabicJustifyItem1.Name = "ToggleParagraphAlignmentArabicJustifyItem1"
        Me.ToggleParagraphAlignmentJustifyLowItem1.Enabled = False
        Me.ToggleParagraphAlignmentJustifyLowItem1.Id = 215
        Me.ToggleParagraphAlignmentJustifyLowItem1.Name = "ToggleParagraphAlignmentJustifyLowItem1"
        Me.ToggleParagraphAlignmentJustifyMediumItem1.Enabled = False
        Me.ToggleParagraphAlignmentJustifyMediumItem1.Id = 216
        Me.ToggleParagraphAlignmentJustifyMediumItem1.Name = "ToggleParagraphAlignmentJustifyMediumItem1"
        Me.ToggleParagraphAlignmentJustifyHighItem1.Enabled = False
        Me.ToggleParagraphAlignmentJustifyHighItem1.Id = 217
        Me.ToggleParagraphAlignmentJustifyHighItem1.Name = "ToggleParagraphAlignmentJustifyHighItem1"
        Me.ToggleParagraphAlignmentDistributeItem1.Enabled = False
        Me.ToggleParagraphAlignmentDistributeItem1.Id = 218
        Me.ToggleParagraphAlignmentDistributeItem1.Name = "ToggleParagraphAlignmentDistributeItem1"
        Me.ToggleParagraphAlignmentThaiDistributeItem1.Enabled = False
        Me.ToggleParagraphAlignmentThaiDistributeItem1.Id = 219
        Me.ToggleParagraphAlignmentThaiDistributeItem1.Name = "ToggleParagraphAlignmentThaiDistributeItem1"
        Me.BarButtonGroup7.Id = 169
        Me.BarButtonGroup7.ItemLinks.Add(Me.ChangeParagraphLineSpacingItem1)
        Me.BarButtonGroup7.ItemLinks.Add(Me.ChangeParagraphBackColorItem1)
        Me.BarButtonGroup7.Name = "BarButtonGroup7"
        Me.BarButtonGroup7.Tag = "{9A8DEAD8-3890-4857-A395-EC625FD02217}"
        Me.ChangeParagraphLineSpacingItem1.Enabled = False
        Me.ChangeParagraphLineSpacingItem1.Id = 221
        Me.ChangeParagraphLineSpacingItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.SetSingleParagraphSpacingItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetSesquialteralParagraphSpacingItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetDoubleParagraphSpacingItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ShowLineSpacingFormItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.AddSpacingBeforeParagraphItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RemoveSpacingBeforeParagraphItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.AddSpacingAfterParagraphItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RemoveSpacingAfterParagraphItem1)})
        Me.ChangeParagraphLineSpacingItem1.Name = "ChangeParagraphLineSpacingItem1"
        Me.SetSingleParagraphSpacingItem1.Enabled = False
        Me.SetSingleParagraphSpacingItem1.Id = 222
        Me.SetSingleParagraphSpacingItem1.Name = "SetSingleParagraphSpacingItem1"
        Me.SetSesquialteralParagraphSpacingItem1.Enabled = False
        Me.SetSesquialteralParagraphSpacingItem1.Id = 223
        Me.SetSesquialteralParagraphSpacingItem1.Name = "SetSesquialteralParagraphSpacingItem1"
        Me.SetDoubleParagraphSpacingItem1.Enabled = False
        Me.SetDoubleParagraphSpacingItem1.Id = 224
        Me.SetDoubleParagraphSpacingItem1.Name = "SetDoubleParagraphSpacingItem1"
        Me.ShowLineSpacingFormItem1.Enabled = False
        Me.ShowLineSpacingFormItem1.Id = 225
        Me.ShowLineSpacingFormItem1.Name = "ShowLineSpacingFormItem1"
        Me.AddSpacingBeforeParagraphItem1.Enabled = False
        Me.AddSpacingBeforeParagraphItem1.Id = 226
        Me.AddSpacingBeforeParagraphItem1.Name = "AddSpacingBeforeParagraphItem1"
        Me.RemoveSpacingBeforeParagraphItem1.Enabled = False
        Me.RemoveSpacingBeforeParagraphItem1.Id = 227
        Me.RemoveSpacingBeforeParagraphItem1.Name = "RemoveSpacingBeforeParagraphItem1"
        Me.AddSpacingAfterParagraphItem1.Enabled = False
        Me.AddSpacingAfterParagraphItem1.Id = 228
        Me.AddSpacingAfterParagraphItem1.Name = "AddSpacingAfterParagraphItem1"
        Me.RemoveSpacingAfterParagraphItem1.Enabled = False
        Me.RemoveSpacingAfterParagraphItem1.Id = 229
        Me.RemoveSpacingAfterParagraphItem1.Name = "RemoveSpacingAfterParagraphItem1"
        Me.ChangeParagraphBackColorItem1.Enabled = False
        Me.ChangeParagraphBackColorItem1.Id = 230
        Me.ChangeParagraphBackColorItem1.Name = "ChangeParagraphBackColorItem1"
        Me.GalleryChangeStyleItem1.Enabled = False
        Me.GalleryChangeStyleItem1.Gallery.ColumnCount = 10
        Me.GalleryChangeStyleItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup21})
        Me.GalleryChangeStyleItem1.Gallery.ImageSize = New System.Drawing.Size(65, 46)
        Me.GalleryChangeStyleItem1.Id = 231
        Me.GalleryChangeStyleItem1.Name = "GalleryChangeStyleItem1"
        Me.FindItem1.Enabled = False
        Me.FindItem1.Id = 232
        Me.FindItem1.Name = "FindItem1"
        Me.ReplaceItem1.Enabled = False
        Me.ReplaceItem1.Id = 233
        Me.ReplaceItem1.Name = "ReplaceItem1"
        Me.InsertTableItem1.Enabled = False
        Me.InsertTableItem1.Id = 234
        Me.InsertTableItem1.Name = "InsertTableItem1"
        Me.InsertFloatingPictureItem1.Enabled = False
        Me.InsertFloatingPictureItem1.Id = 235
        Me.InsertFloatingPictureItem1.Name = "InsertFloatingPictureItem1"
        Me.InsertBookmarkItem1.Enabled = False
        Me.InsertBookmarkItem1.Id = 236
        Me.InsertBookmarkItem1.Name = "InsertBookmarkItem1"
        Me.InsertHyperlinkItem1.Enabled = False
        Me.InsertHyperlinkItem1.Id = 237
        Me.InsertHyperlinkItem1.Name = "InsertHyperlinkItem1"
        Me.InsertSymbolItem1.Enabled = False
        Me.InsertSymbolItem1.Id = 238
        Me.InsertSymbolItem1.Name = "InsertSymbolItem1"
        Me.ChangePageColorItem1.Enabled = False
        Me.ChangePageColorItem1.Id = 239
        Me.ChangePageColorItem1.Name = "ChangePageColorItem1"
        Me.ToggleFirstRowItem1.CheckBoxVisibility = DevExpress.XtraBars.CheckBoxVisibility.BeforeText
        Me.ToggleFirstRowItem1.Enabled = False
        Me.ToggleFirstRowItem1.Id = 240
        Me.ToggleFirstRowItem1.Name = "ToggleFirstRowItem1"
        Me.ToggleLastRowItem1.CheckBoxVisibility = DevExpress.XtraBars.CheckBoxVisibility.BeforeText
        Me.ToggleLastRowItem1.Enabled = False
        Me.ToggleLastRowItem1.Id = 241
        Me.ToggleLastRowItem1.Name = "ToggleLastRowItem1"
        Me.ToggleBandedRowsItem1.CheckBoxVisibility = DevExpress.XtraBars.CheckBoxVisibility.BeforeText
        Me.ToggleBandedRowsItem1.Enabled = False
        Me.ToggleBandedRowsItem1.Id = 242
        Me.ToggleBandedRowsItem1.Name = "ToggleBandedRowsItem1"
        Me.ToggleFirstColumnItem1.CheckBoxVisibility = DevExpress.XtraBars.CheckBoxVisibility.BeforeText
        Me.ToggleFirstColumnItem1.Enabled = False
        Me.ToggleFirstColumnItem1.Id = 243
        Me.ToggleFirstColumnItem1.Name = "ToggleFirstColumnItem1"
        Me.ToggleLastColumnItem1.CheckBoxVisibility = DevExpress.XtraBars.CheckBoxVisibility.BeforeText
        Me.ToggleLastColumnItem1.Enabled = False
        Me.ToggleLastColumnItem1.Id = 244
        Me.ToggleLastColumnItem1.Name = "ToggleLastColumnItem1"
        Me.ToggleBandedColumnsItem1.CheckBoxVisibility = DevExpress.XtraBars.CheckBoxVisibility.BeforeText
        Me.ToggleBandedColumnsItem1.Enabled = False
        Me.ToggleBandedColumnsItem1.Id = 245
        Me.ToggleBandedColumnsItem1.Name = "ToggleBandedColumnsItem1"
        Me.GalleryChangeTableStyleItem1.CurrentItem = Nothing
        Me.GalleryChangeTableStyleItem1.DeleteItemLink = Nothing
        Me.GalleryChangeTableStyleItem1.Enabled = False
        Me.GalleryChangeTableStyleItem1.Gallery.ColumnCount = 3
        Me.GalleryChangeTableStyleItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup22})
        Me.GalleryChangeTableStyleItem1.Gallery.ImageSize = New System.Drawing.Size(65, 46)
        Me.GalleryChangeTableStyleItem1.Id = 246
        Me.GalleryChangeTableStyleItem1.ModifyItemLink = Nothing
        Me.GalleryChangeTableStyleItem1.Name = "GalleryChangeTableStyleItem1"
        Me.GalleryChangeTableStyleItem1.NewItemLink = Nothing
        Me.GalleryChangeTableStyleItem1.PopupGallery = Nothing
        Me.ChangeTableBorderLineStyleItem1.Edit = Me.RepositoryItemBorderLineStyle1
        Me.ChangeTableBorderLineStyleItem1.EditWidth = 130
        Me.ChangeTableBorderLineStyleItem1.Enabled = False
        Me.ChangeTableBorderLineStyleItem1.Id = 247
        Me.ChangeTableBorderLineStyleItem1.Name = "ChangeTableBorderLineStyleItem1"
        Me.RepositoryItemBorderLineStyle1.AutoHeight = False
        Me.RepositoryItemBorderLineStyle1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemBorderLineStyle1.Control = Nothing
        Me.RepositoryItemBorderLineStyle1.Name = "RepositoryItemBorderLineStyle1"
        Me.ChangeTableBorderLineWeightItem1.Edit = Me.RepositoryItemBorderLineWeight1
        Me.ChangeTableBorderLineWeightItem1.EditWidth = 130
        Me.ChangeTableBorderLineWeightItem1.Enabled = False
        Me.ChangeTableBorderLineWeightItem1.Id = 248
        Me.ChangeTableBorderLineWeightItem1.Name = "ChangeTableBorderLineWeightItem1"
        Me.RepositoryItemBorderLineWeight1.AutoHeight = False
        Me.RepositoryItemBorderLineWeight1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemBorderLineWeight1.Control = Nothing
        Me.RepositoryItemBorderLineWeight1.Name = "RepositoryItemBorderLineWeight1"
        Me.ChangeTableBorderColorItem1.Enabled = False
        Me.ChangeTableBorderColorItem1.Id = 249
        Me.ChangeTableBorderColorItem1.Name = "ChangeTableBorderColorItem1"
        Me.ChangeTableBordersItem1.Enabled = False
        Me.ChangeTableBordersItem1.Id = 250
        Me.ChangeTableBordersItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsBottomBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsTopBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsLeftBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsRightBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ResetTableCellsAllBordersItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsAllBordersItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsOutsideBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsInsideBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsInsideHorizontalBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsInsideVerticalBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleShowTableGridLinesItem1)})
        Me.ChangeTableBordersItem1.Name = "ChangeTableBordersItem1"
        Me.ToggleTableCellsBottomBorderItem1.Enabled = False
        Me.ToggleTableCellsBottomBorderItem1.Id = 251
        Me.ToggleTableCellsBottomBorderItem1.Name = "ToggleTableCellsBottomBorderItem1"
        Me.ToggleTableCellsTopBorderItem1.Enabled = False
        Me.ToggleTableCellsTopBorderItem1.Id = 252
        Me.ToggleTableCellsTopBorderItem1.Name = "ToggleTableCellsTopBorderItem1"
        Me.ToggleTableCellsLeftBorderItem1.Enabled = False
        Me.ToggleTableCellsLeftBorderItem1.Id = 253
        Me.ToggleTableCellsLeftBorderItem1.Name = "ToggleTableCellsLeftBorderItem1"
        Me.ToggleTableCellsRightBorderItem1.Enabled = False
        Me.ToggleTableCellsRightBorderItem1.Id = 254
        Me.ToggleTableCellsRightBorderItem1.Name = "ToggleTableCellsRightBorderItem1"
        Me.ResetTableCellsAllBordersItem1.Enabled = False
        Me.ResetTableCellsAllBordersItem1.Id = 255
        Me.ResetTableCellsAllBordersItem1.Name = "ResetTableCellsAllBordersItem1"
        Me.ToggleTableCellsAllBordersItem1.Enabled = False
        Me.ToggleTableCellsAllBordersItem1.Id = 256
        Me.ToggleTableCellsAllBordersItem1.Name = "ToggleTableCellsAllBordersItem1"
        Me.ToggleTableCellsOutsideBorderItem1.Enabled = False
        Me.ToggleTableCellsOutsideBorderItem1.Id = 257
        Me.ToggleTableCellsOutsideBorderItem1.Name = "ToggleTableCellsOutsideBorderItem1"
        Me.ToggleTableCellsInsideBorderItem1.Enabled = False
        Me.ToggleTableCellsInsideBorderItem1.Id = 258
        Me.ToggleTableCellsInsideBorderItem1.Name = "ToggleTableCellsInsideBorderItem1"
        Me.ToggleTableCellsInsideHorizontalBorderItem1.Enabled = False
        Me.ToggleTableCellsInsideHorizontalBorderItem1.Id = 259
        Me.ToggleTableCellsInsideHorizontalBorderItem1.Name = "ToggleTableCellsInsideHorizontalBorderItem1"
        Me.ToggleTableCellsInsideVerticalBorderItem1.Enabled = False
        Me.ToggleTableCellsInsideVerticalBorderItem1.Id = 260
        Me.ToggleTableCellsInsideVerticalBorderItem1.Name = "ToggleTableCellsInsideVerticalBorderItem1"
        Me.ToggleShowTableGridLinesItem1.Enabled = False
        Me.ToggleShowTableGridLinesItem1.Id = 261
        Me.ToggleShowTableGridLinesItem1.Name = "ToggleShowTableGridLinesItem1"
        Me.ChangeTableCellsShadingItem1.Enabled = False
        Me.ChangeTableCellsShadingItem1.Id = 262
        Me.ChangeTableCellsShadingItem1.Name = "ChangeTableCellsShadingItem1"
        Me.SelectTableElementsItem1.Enabled = False
        Me.SelectTableElementsItem1.Id = 263
        Me.SelectTableElementsItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.SelectTableCellItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SelectTableColumnItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SelectTableRowItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SelectTableItem1)})
        Me.SelectTableElementsItem1.Name = "SelectTableElementsItem1"
        Me.SelectTableCellItem1.Enabled = False
        Me.SelectTableCellItem1.Id = 264
        Me.SelectTableCellItem1.Name = "SelectTableCellItem1"
        Me.SelectTableColumnItem1.Enabled = False
        Me.SelectTableColumnItem1.Id = 265
        Me.SelectTableColumnItem1.Name = "SelectTableColumnItem1"
        Me.SelectTableRowItem1.Enabled = False
        Me.SelectTableRowItem1.Id = 266
        Me.SelectTableRowItem1.Name = "SelectTableRowItem1"
        Me.SelectTableItem1.Enabled = False
        Me.SelectTableItem1.Id = 267
        Me.SelectTableItem1.Name = "SelectTableItem1"
        Me.ShowTablePropertiesFormItem1.Enabled = False
        Me.ShowTablePropertiesFormItem1.Id = 268
        Me.ShowTablePropertiesFormItem1.Name = "ShowTablePropertiesFormItem1"
        Me.DeleteTableElementsItem1.Enabled = False
        Me.DeleteTableElementsItem1.Id = 269
        Me.DeleteTableElementsItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ShowDeleteTableCellsFormItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteTableColumnsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteTableRowsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteTableItem1)})
        Me.DeleteTableElementsItem1.Name = "DeleteTableElementsItem1"
        Me.ShowDeleteTableCellsFormItem1.Enabled = False
        Me.ShowDeleteTableCellsFormItem1.Id = 270
        Me.ShowDeleteTableCellsFormItem1.Name = "ShowDeleteTableCellsFormItem1"
        Me.DeleteTableColumnsItem1.Enabled = False
        Me.DeleteTableColumnsItem1.Id = 271
        Me.DeleteTableColumnsItem1.Name = "DeleteTableColumnsItem1"
        Me.DeleteTableRowsItem1.Enabled = False
        Me.DeleteTableRowsItem1.Id = 272
        Me.DeleteTableRowsItem1.Name = "DeleteTableRowsItem1"
        Me.DeleteTableItem1.Enabled = False
        Me.DeleteTableItem1.Id = 273
        Me.DeleteTableItem1.Name = "DeleteTableItem1"
        Me.InsertTableRowAboveItem1.Enabled = False
        Me.InsertTableRowAboveItem1.Id = 274
        Me.InsertTableRowAboveItem1.Name = "InsertTableRowAboveItem1"
        Me.InsertTableRowBelowItem1.Enabled = False
        Me.InsertTableRowBelowItem1.Id = 275
        Me.InsertTableRowBelowItem1.Name = "InsertTableRowBelowItem1"
        Me.InsertTableColumnToLeftItem1.Enabled = False
        Me.InsertTableColumnToLeftItem1.Id = 276
        Me.InsertTableColumnToLeftItem1.Name = "InsertTableColumnToLeftItem1"
        Me.InsertTableColumnToRightItem1.Enabled = False
        Me.InsertTableColumnToRightItem1.Id = 277
        Me.InsertTableColumnToRightItem1.Name = "InsertTableColumnToRightItem1"
        Me.MergeTableCellsItem1.Enabled = False
        Me.MergeTableCellsItem1.Id = 278
        Me.MergeTableCellsItem1.Name = "MergeTableCellsItem1"
        Me.ShowSplitTableCellsForm1.Enabled = False
        Me.ShowSplitTableCellsForm1.Id = 279
        Me.ShowSplitTableCellsForm1.Name = "ShowSplitTableCellsForm1"
        Me.SplitTableItem1.Enabled = False
        Me.SplitTableItem1.Id = 280
        Me.SplitTableItem1.Name = "SplitTableItem1"
        Me.ToggleTableAutoFitItem1.Enabled = False
        Me.ToggleTableAutoFitItem1.Id = 281
        Me.ToggleTableAutoFitItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableAutoFitContentsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableAutoFitWindowItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableFixedColumnWidthItem1)})
        Me.ToggleTableAutoFitItem1.Name = "ToggleTableAutoFitItem1"
        Me.ToggleTableAutoFitContentsItem1.Enabled = False
        Me.ToggleTableAutoFitContentsItem1.Id = 282
        Me.ToggleTableAutoFitContentsItem1.Name = "ToggleTableAutoFitContentsItem1"
        Me.ToggleTableAutoFitWindowItem1.Enabled = False
        Me.ToggleTableAutoFitWindowItem1.Id = 283
        Me.ToggleTableAutoFitWindowItem1.Name = "ToggleTableAutoFitWindowItem1"
        Me.ToggleTableFixedColumnWidthItem1.Enabled = False
        Me.ToggleTableFixedColumnWidthItem1.Id = 284
        Me.ToggleTableFixedColumnWidthItem1.Name = "ToggleTableFixedColumnWidthItem1"
        Me.ToggleTableCellsTopLeftAlignmentItem1.Enabled = False
        Me.ToggleTableCellsTopLeftAlignmentItem1.Id = 285
        Me.ToggleTableCellsTopLeftAlignmentItem1.Name = "ToggleTableCellsTopLeftAlignmentItem1"
        Me.ToggleTableCellsMiddleLeftAlignmentItem1.Enabled = False
        Me.ToggleTableCellsMiddleLeftAlignmentItem1.Id = 286
        Me.ToggleTableCellsMiddleLeftAlignmentItem1.Name = "ToggleTableCellsMiddleLeftAlignmentItem1"
        Me.ToggleTableCellsBottomLeftAlignmentItem1.Enabled = False
        Me.ToggleTableCellsBottomLeftAlignmentItem1.Id = 287
        Me.ToggleTableCellsBottomLeftAlignmentItem1.Name = "ToggleTableCellsBottomLeftAlignmentItem1"
        Me.ToggleTableCellsTopCenterAlignmentItem1.Enabled = False
        Me.ToggleTableCellsTopCenterAlignmentItem1.Id = 288
        Me.ToggleTableCellsTopCenterAlignmentItem1.Name = "ToggleTableCellsTopCenterAlignmentItem1"
        Me.ToggleTableCellsMiddleCenterAlignmentItem1.Enabled = False
        Me.ToggleTableCellsMiddleCenterAlignmentItem1.Id = 289
        Me.ToggleTableCellsMiddleCenterAlignmentItem1.Name = "ToggleTableCellsMiddleCenterAlignmentItem1"
        Me.ToggleTableCellsBottomCenterAlignmentItem1.Enabled = False
        Me.ToggleTableCellsBottomCenterAlignmentItem1.Id = 290
        Me.ToggleTableCellsBottomCenterAlignmentItem1.Name = "ToggleTableCellsBottomCenterAlignmentItem1"
        Me.ToggleTableCellsTopRightAlignmentItem1.Enabled = False
        Me.ToggleTableCellsTopRightAlignmentItem1.Id = 291
        Me.ToggleTableCellsTopRightAlignmentItem1.Name = "ToggleTableCellsTopRightAlignmentItem1"
        Me.ToggleTableCellsMiddleRightAlignmentItem1.Enabled = False
        Me.ToggleTableCellsMiddleRightAlignmentItem1.Id = 292
        Me.ToggleTableCellsMiddleRightAlignmentItem1.Name = "ToggleTableCellsMiddleRightAlignmentItem1"
        Me.ToggleTableCellsBottomRightAlignmentItem1.Enabled = False
        Me.ToggleTableCellsBottomRightAlignmentItem1.Id = 293
        Me.ToggleTableCellsBottomRightAlignmentItem1.Name = "ToggleTableCellsBottomRightAlignmentItem1"
        Me.ShowTableOptionsFormItem1.Enabled = False
        Me.ShowTableOptionsFormItem1.Id = 294
        Me.ShowTableOptionsFormItem1.Name = "ShowTableOptionsFormItem1"
        Me.ChangeFloatingObjectFillColorItem1.Enabled = False
        Me.ChangeFloatingObjectFillColorItem1.Id = 295
        Me.ChangeFloatingObjectFillColorItem1.Name = "ChangeFloatingObjectFillColorItem1"
        Me.ChangeFloatingObjectOutlineColorItem1.Enabled = False
        Me.ChangeFloatingObjectOutlineColorItem1.Id = 296
        Me.ChangeFloatingObjectOutlineColorItem1.Name = "ChangeFloatingObjectOutlineColorItem1"
        Me.ChangeFloatingObjectOutlineWeightItem1.Edit = Me.RepositoryItemFloatingObjectOutlineWeight1
        Me.ChangeFloatingObjectOutlineWeightItem1.Enabled = False
        Me.ChangeFloatingObjectOutlineWeightItem1.Id = 297
        Me.ChangeFloatingObjectOutlineWeightItem1.Name = "ChangeFloatingObjectOutlineWeightItem1"
        Me.RepositoryItemFloatingObjectOutlineWeight1.AutoHeight = False
        Me.RepositoryItemFloatingObjectOutlineWeight1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemFloatingObjectOutlineWeight1.Control = Nothing
        Me.RepositoryItemFloatingObjectOutlineWeight1.Name = "RepositoryItemFloatingObjectOutlineWeight1"
        Me.ChangeFloatingObjectTextWrapTypeItem1.Enabled = False
        Me.ChangeFloatingObjectTextWrapTypeItem1.Id = 298
        Me.ChangeFloatingObjectTextWrapTypeItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectInlineTextWrapTypeItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectSquareTextWrapTypeItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectTightTextWrapTypeItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectThroughTextWrapTypeItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectTopAndBottomTextWrapTypeItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectBehindTextWrapTypeItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectInFrontOfTextWrapTypeItem1)})
        Me.ChangeFloatingObjectTextWrapTypeItem1.Name = "ChangeFloatingObjectTextWrapTypeItem1"
        Me.SetFloatingObjectInlineTextWrapTypeItem1.Enabled = False
        Me.SetFloatingObjectInlineTextWrapTypeItem1.Id = 299
        Me.SetFloatingObjectInlineTextWrapTypeItem1.Name = "SetFloatingObjectInlineTextWrapTypeItem1"
        Me.SetFloatingObjectSquareTextWrapTypeItem1.Enabled = False
        Me.SetFloatingObjectSquareTextWrapTypeItem1.Id = 300
        Me.SetFloatingObjectSquareTextWrapTypeItem1.Name = "SetFloatingObjectSquareTextWrapTypeItem1"
        Me.SetFloatingObjectTightTextWrapTypeItem1.Enabled = False
        Me.SetFloatingObjectTightTextWrapTypeItem1.Id = 301
        Me.SetFloatingObjectTightTextWrapTypeItem1.Name = "SetFloatingObjectTightTextWrapTypeItem1"
        Me.SetFloatingObjectThroughTextWrapTypeItem1.Enabled = False
        Me.SetFloatingObjectThroughTextWrapTypeItem1.Id = 302
        Me.SetFloatingObjectThroughTextWrapTypeItem1.Name = "SetFloatingObjectThroughTextWrapTypeItem1"
        Me.SetFloatingObjectTopAndBottomTextWrapTypeItem1.Enabled = False
        Me.SetFloatingObjectTopAndBottomTextWrapTypeItem1.Id = 303
        Me.SetFloatingObjectTopAndBottomTextWrapTypeItem1.Name = "SetFloatingObjectTopAndBottomTextWrapTypeItem1"
        Me.SetFloatingObjectBehindTextWrapTypeItem1.Enabled = False
        Me.SetFloatingObjectBehindTextWrapTypeItem1.Id = 304
        Me.SetFloatingObjectBehindTextWrapTypeItem1.Name = "SetFloatingObjectBehindTextWrapTypeItem1"
        Me.SetFloatingObjectInFrontOfTextWrapTypeItem1.Enabled = False
        Me.SetFloatingObjectInFrontOfTextWrapTypeItem1.Id = 305
        Me.SetFloatingObjectInFrontOfTextWrapTypeItem1.Name = "SetFloatingObjectInFrontOfTextWrapTypeItem1"
        Me.ChangeFloatingObjectAlignmentItem1.Enabled = False
        Me.ChangeFloatingObjectAlignmentItem1.Id = 306
        Me.ChangeFloatingObjectAlignmentItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectTopLeftAlignmentItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectTopCenterAlignmentItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectTopRightAlignmentItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectMiddleLeftAlignmentItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectMiddleCenterAlignmentItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectMiddleRightAlignmentItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectBottomLeftAlignmentItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectBottomCenterAlignmentItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetFloatingObjectBottomRightAlignmentItem1)})
        Me.ChangeFloatingObjectAlignmentItem1.Name = "ChangeFloatingObjectAlignmentItem1"
        Me.SetFloatingObjectTopLeftAlignmentItem1.Enabled = False
        Me.SetFloatingObjectTopLeftAlignmentItem1.Id = 307
        Me.SetFloatingObjectTopLeftAlignmentItem1.Name = "SetFloatingObjectTopLeftAlignmentItem1"
        Me.SetFloatingObjectTopCenterAlignmentItem1.Enabled = False
        Me.SetFloatingObjectTopCenterAlignmentItem1.Id = 308
        Me.SetFloatingObjectTopCenterAlignmentItem1.Name = "SetFloatingObjectTopCenterAlignmentItem1"
        Me.SetFloatingObjectTopRightAlignmentItem1.Enabled = False
        Me.SetFloatingObjectTopRightAlignmentItem1.Id = 309
        Me.SetFloatingObjectTopRightAlignmentItem1.Name = "SetFloatingObjectTopRightAlignmentItem1"
        Me.SetFloatingObjectMiddleLeftAlignmentItem1.Enabled = False
        Me.SetFloatingObjectMiddleLeftAlignmentItem1.Id = 310
        Me.SetFloatingObjectMiddleLeftAlignmentItem1.Name = "SetFloatingObjectMiddleLeftAlignmentItem1"
        Me.SetFloatingObjectMiddleCenterAlignmentItem1.Enabled = False
        Me.SetFloatingObjectMiddleCenterAlignmentItem1.Id = 311
        Me.SetFloatingObjectMiddleCenterAlignmentItem1.Name = "SetFloatingObjectMiddleCenterAlignmentItem1"
        Me.SetFloatingObjectMiddleRightAlignmentItem1.Enabled = False
        Me.SetFloatingObjectMiddleRightAlignmentItem1.Id = 312
        Me.SetFloatingObjectMiddleRightAlignmentItem1.Name = "SetFloatingObjectMiddleRightAlignmentItem1"
        Me.SetFloatingObjectBottomLeftAlignmentItem1.Enabled = False
        Me.SetFloatingObjectBottomLeftAlignmentItem1.Id = 313
        Me.SetFloatingObjectBottomLeftAlignmentItem1.Name = "SetFloatingObjectBottomLeftAlignmentItem1"
        Me.SetFloatingObjectBottomCenterAlignmentItem1.Enabled = False
        Me.SetFloatingObjectBottomCenterAlignmentItem1.Id = 314
        Me.SetFloatingObjectBottomCenterAlignmentItem1.Name = "SetFloatingObjectBottomCenterAlignmentItem1"
        Me.SetFloatingObjectBottomRightAlignmentItem1.Enabled = False
        Me.SetFloatingObjectBottomRightAlignmentItem1.Id = 315
        Me.SetFloatingObjectBottomRightAlignmentItem1.Name = "SetFloatingObjectBottomRightAlignmentItem1"
        Me.FloatingObjectBringForwardSubItem1.Enabled = False
        Me.FloatingObjectBringForwardSubItem1.Id = 316
        Me.FloatingObjectBringForwardSubItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.FloatingObjectBringForwardItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.FloatingObjectBringToFrontItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.FloatingObjectBringInFrontOfTextItem1)})
    End Sub

End Class
