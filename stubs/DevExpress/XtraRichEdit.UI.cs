// Stand-in for DevExpress.XtraRichEdit.UI (generated rich-edit ribbon/bar items used by the designer files):
// each item is a plain bar item, ribbon page or group of the stand-in; no command behind it is rebuilt.

namespace DevExpress.XtraRichEdit.UI
{
    public partial class AddSpacingAfterParagraphItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class AddSpacingBeforeParagraphItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class CapitalizeEachWordCaseItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ChangeFloatingObjectAlignmentItem : DevExpress.XtraBars.BarSubItem { }
    public partial class ChangeFontColorItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ChangeFontHighlightColorItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ChangeFontNameItem : DevExpress.XtraBars.BarEditItem { }
    public partial class ChangeFontSizeItem : DevExpress.XtraBars.BarEditItem { }
    public partial class ChangePageColorItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ChangeParagraphBackColorItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ChangeParagraphLineSpacingItem : DevExpress.XtraBars.BarSubItem { }
    public partial class ChangeTextCaseItem : DevExpress.XtraBars.BarSubItem { }
    public partial class ClearFormattingItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class CopyItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class CutItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class DecreaseIndentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FileOpenItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FindItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FloatingObjectBringForwardItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FloatingObjectBringForwardSubItem : DevExpress.XtraBars.BarSubItem { }
    public partial class FloatingObjectBringInFrontOfTextItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FloatingObjectBringToFrontItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FloatingObjectSendBackwardItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FloatingObjectSendBackwardSubItem : DevExpress.XtraBars.BarSubItem { }
    public partial class FloatingObjectSendBehindTextItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FloatingObjectSendToBackItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FontSizeDecreaseItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class FontSizeIncreaseItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class GalleryChangeStyleItem : DevExpress.XtraBars.RibbonGalleryBarItem { }
    public partial class IncreaseIndentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class InsertBookmarkItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class InsertFloatingPictureItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class InsertHyperlinkItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class InsertSymbolItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class InsertTableItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class MakeTextLowerCaseItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class MakeTextUpperCaseItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class PasteItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class PasteSpecialItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class RedoItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class RemoveSpacingAfterParagraphItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class RemoveSpacingBeforeParagraphItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ReplaceItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class RtlDecreaseIndentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class RtlIncreaseIndentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class RtlToggleBulletedListItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class RtlToggleMultiLevelListItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class RtlToggleNumberingListItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetDoubleParagraphSpacingItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectBehindTextWrapTypeItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectBottomCenterAlignmentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectBottomLeftAlignmentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectBottomRightAlignmentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectInFrontOfTextWrapTypeItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectMiddleCenterAlignmentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectMiddleLeftAlignmentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectMiddleRightAlignmentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectThroughTextWrapTypeItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectTopAndBottomTextWrapTypeItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectTopCenterAlignmentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectTopLeftAlignmentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetFloatingObjectTopRightAlignmentItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetSesquialteralParagraphSpacingItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class SetSingleParagraphSpacingItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ShowLineSpacingFormItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleBandedRowsItem : DevExpress.XtraBars.BarCheckItem { }
    public partial class ToggleBulletedListItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleFirstColumnItem : DevExpress.XtraBars.BarCheckItem { }
    public partial class ToggleFirstRowItem : DevExpress.XtraBars.BarCheckItem { }
    public partial class ToggleFontBoldItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleFontDoubleStrikeoutItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleFontDoubleUnderlineItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleFontItalicItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleFontStrikeoutItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleFontSubscriptItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleFontSuperscriptItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleFontUnderlineItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleLastColumnItem : DevExpress.XtraBars.BarCheckItem { }
    public partial class ToggleLastRowItem : DevExpress.XtraBars.BarCheckItem { }
    public partial class ToggleMultiLevelListItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleNumberingListItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentArabicJustifyGroupItem : DevExpress.XtraBars.BarSubItem { }
    public partial class ToggleParagraphAlignmentArabicJustifyItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentCenterItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentDistributeItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentJustifyHighItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentJustifyItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentJustifyLowItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentJustifyMediumItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentLeftItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentRightItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphAlignmentThaiDistributeItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphLeftToRightItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleParagraphRightToLeftItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleShowWhitespaceItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class ToggleTextCaseItem : DevExpress.XtraBars.BarButtonItem { }
    public partial class UndoItem : DevExpress.XtraBars.BarButtonItem { }
}

namespace DevExpress.XtraRichEdit.Forms.Design
{
    public partial class RepositoryItemBorderLineStyle : DevExpress.XtraEditors.Repository.RepositoryItemComboBox { public object Control { get; set; } }
    public partial class RepositoryItemBorderLineWeight : DevExpress.XtraEditors.Repository.RepositoryItemComboBox { public object Control { get; set; } }
    public partial class RepositoryItemFloatingObjectOutlineWeight : DevExpress.XtraEditors.Repository.RepositoryItemComboBox { public object Control { get; set; } }
}

// Items that XtraRichEdit.UI.DesignerItems.cs derives from the nearest plain bar item: the members the designer files set on them.
namespace DevExpress.XtraRichEdit.UI
{
    public partial class ChangeFloatingObjectOutlineWeightItem { public DevExpress.XtraEditors.Repository.RepositoryItem Edit { get; set; } public int EditWidth { get; set; } }
    public partial class ChangeFloatingObjectTextWrapTypeItem { public DevExpress.XtraBars.LinkPersistInfoCollection LinksPersistInfo { get; } = new DevExpress.XtraBars.LinkPersistInfoCollection(); }
    public partial class ChangeTableBorderLineStyleItem { public DevExpress.XtraEditors.Repository.RepositoryItem Edit { get; set; } public int EditWidth { get; set; } }
    public partial class ChangeTableBorderLineWeightItem { public DevExpress.XtraEditors.Repository.RepositoryItem Edit { get; set; } public int EditWidth { get; set; } }
    public partial class ChangeTableBordersItem { public DevExpress.XtraBars.LinkPersistInfoCollection LinksPersistInfo { get; } = new DevExpress.XtraBars.LinkPersistInfoCollection(); }
    public partial class DeleteTableElementsItem { public DevExpress.XtraBars.LinkPersistInfoCollection LinksPersistInfo { get; } = new DevExpress.XtraBars.LinkPersistInfoCollection(); }
    public partial class GalleryChangeTableStyleItem { public DevExpress.XtraBars.Ribbon.Gallery.InRibbonGallery Gallery { get; } = new DevExpress.XtraBars.Ribbon.Gallery.InRibbonGallery(); public DevExpress.XtraBars.Ribbon.Gallery.InDropDownGallery PopupGallery { get; set; } public object CurrentItem { get; set; } public DevExpress.XtraBars.BarItemLink DeleteItemLink { get; set; } public DevExpress.XtraBars.BarItemLink ModifyItemLink { get; set; } public DevExpress.XtraBars.BarItemLink NewItemLink { get; set; } }
    public partial class SelectTableElementsItem { public DevExpress.XtraBars.LinkPersistInfoCollection LinksPersistInfo { get; } = new DevExpress.XtraBars.LinkPersistInfoCollection(); }
    public partial class ToggleBandedColumnsItem { public DevExpress.XtraBars.CheckBoxVisibility CheckBoxVisibility { get; set; } }
    public partial class ToggleTableAutoFitItem { public DevExpress.XtraBars.LinkPersistInfoCollection LinksPersistInfo { get; } = new DevExpress.XtraBars.LinkPersistInfoCollection(); }
}

// Rich-edit ribbon pages and groups that frmDashboardEdit's designer files set but whose field
// declarations are not in the tree (type named after the field, without its number).
namespace DevExpress.XtraRichEdit.UI
{
    public partial class ClipboardRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class EditingRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class FileRibbonPage : DevExpress.XtraBars.Ribbon.RibbonPage { }
    public partial class FileRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class FloatingPictureToolsArrangePageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class FloatingPictureToolsFormatPage : DevExpress.XtraBars.Ribbon.RibbonPage { }
    public partial class FloatingPictureToolsShapeStylesPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class FontRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class HistoryRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class HomeRibbonPage : DevExpress.XtraBars.Ribbon.RibbonPage { }
    public partial class IllustrationsRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class InsertRibbonPage : DevExpress.XtraBars.Ribbon.RibbonPage { }
    public partial class InsertRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class LinksRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class PageBackgroundRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class PageLayoutRibbonPage : DevExpress.XtraBars.Ribbon.RibbonPage { }
    public partial class ParagraphRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class QuickAccessHistoryRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class StylesRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class SymbolsRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class TableAlignmentRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class TableCellSizeRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class TableDesignRibbonPage : DevExpress.XtraBars.Ribbon.RibbonPage { }
    public partial class TableDrawBordersRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class TableLayoutRibbonPage : DevExpress.XtraBars.Ribbon.RibbonPage { }
    public partial class TableMergeRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class TableRowsAndColumnsRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class TableStyleOptionsRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class TableStylesRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class TableTableRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class TablesRibbonPageGroup : DevExpress.XtraBars.Ribbon.RibbonPageGroup { }
    public partial class ViewRibbonPage : DevExpress.XtraBars.Ribbon.RibbonPage { }
}

namespace DevExpress.XtraRichEdit.Design
{
    public partial class RepositoryItemRichEditFontSizeEdit : DevExpress.XtraEditors.Repository.RepositoryItemComboBox { public object Control { get; set; } }
}
