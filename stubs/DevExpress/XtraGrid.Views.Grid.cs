// Stand-in for DevExpress.XtraGrid.Views.Grid (GridView and its options, event args, hit info) and
// DevExpress.XtraGrid.Menu: plain option holders over the DataGridView-backed grid.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum GridMultiSelectMode { RowSelect, CellSelect, CheckBoxRowSelect }
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public enum GroupFooterShowMode { Hidden, VisibleIfExpanded, VisibleAlways }
    public enum NewItemRowPosition { None, Top, Bottom }
    public enum GridMenuType { Column, Group, Summary, User, Row, AutoFilter }

    public partial class GridOptionsView
    {
        internal GridView View;
        NewItemRowPosition newItemRowPosition;
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
        public bool ShowFooter { get; set; }
        public bool ShowAutoFilterRow { get; set; }
        public bool ShowColumnHeaders { get; set; } = true;
        public bool ShowHorizontalLines { get; set; } = true;
        public bool ShowVerticalLines { get; set; } = true;
        public DefaultBoolean ShowHorzLines { get; set; }
        public DefaultBoolean ShowVertLines { get; set; }
        public bool ShowDetailButtons { get; set; } = true;
        public bool ShowChildrenInGroupPanel { get; set; }
        public bool ColumnAutoWidth { get; set; } = true;
        public bool RowAutoHeight { get; set; }
        public bool EnableAppearanceEvenRow { get; set; }
        public bool EnableAppearanceOddRow { get; set; }
        public NewItemRowPosition NewItemRowPosition { get { return newItemRowPosition; } set { newItemRowPosition = value; View?.ApplyEditOptions(); } }
        public GroupFooterShowMode GroupFooterShowMode { get; set; }
        /// <summary>
        /// Typed as DefaultBoolean in this stub, whereas DevExpress types this option as
        /// ShowButtonModeEnum.
        /// </summary>
        public DefaultBoolean ShowButtonMode { get; set; }
        /// <summary>
        /// A bool in this stub, whereas DevExpress takes an int row count here.
        /// </summary>
        public bool BestFitMaxRowCount { get; set; }
        public bool AllowCellMerge { get; set; }
        public bool AllowHtmlDrawHeaders { get; set; }
        public bool ShowGroupedColumns { get; set; }
    }
    public partial class GridOptionsSelection
    {
        public bool MultiSelect { get; set; }
        public GridMultiSelectMode MultiSelectMode { get; set; }
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool EnableAppearanceHideSelection { get; set; } = true;
        public DefaultBoolean ShowCheckBoxSelectorInColumnHeader { get; set; }
        public int CheckBoxSelectorColumnWidth { get; set; }
    }
    public partial class GridOptionsBehavior
    {
        internal GridView View;
        bool editable = true, readOnly;
        DefaultBoolean allowAddRows, allowDeleteRows;
        public bool Editable { get { return editable; } set { editable = value; View?.ApplyEditOptions(); } }
        public bool ReadOnly { get { return readOnly; } set { readOnly = value; View?.ApplyEditOptions(); } }
        public bool AutoPopulateColumns { get; set; } = true;
        public bool AllowIncrementalSearch { get; set; }
        public bool AutoExpandAllGroups { get; set; }
        public bool CopyToClipboardWithColumnHeaders { get; set; } = true;
        public DefaultBoolean AllowAddRows { get { return allowAddRows; } set { allowAddRows = value; View?.ApplyEditOptions(); } }
        public DefaultBoolean AllowDeleteRows { get { return allowDeleteRows; } set { allowDeleteRows = value; View?.ApplyEditOptions(); } }
        public bool AllowPixelScrolling { get; set; }
        public DevExpress.Data.CacheRowValuesMode CacheValuesOnRowUpdating { get; set; }
    }
    public partial class GridOptionsCustomization
    {
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowColumnResizing { get; set; } = true;
        public bool AllowFilter { get; set; } = true;
        public bool AllowGroup { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public bool AllowQuickHideColumns { get; set; } = true;
        public bool AllowRowSizing { get; set; }
    }
    public partial class OptionsLayoutColumns
    {
        public bool StoreAppearance { get; set; }
        public bool StoreAllOptions { get; set; }
        public bool StoreLayout { get; set; } = true;
        public bool AddNewColumns { get; set; } = true;
        public bool RemoveOldColumns { get; set; } = true;
    }
    public partial class OptionsLayoutGrid
    {
        public OptionsLayoutColumns Columns { get; } = new OptionsLayoutColumns();
        public bool StoreAppearance { get; set; }
        public bool StoreFormatRules { get; set; }
        public bool StoreDataSettings { get; set; } = true;
        public bool StoreVisualOptions { get; set; } = true;
        public bool StoreAllOptions { get; set; }
        public string LayoutVersion { get; set; }
    }
    public partial class GridOptionsFind
    {
        public bool AlwaysVisible { get; set; }
        public bool AllowFindPanel { get; set; } = true;
        public DevExpress.XtraEditors.FindMode FindMode { get; set; }
        public DevExpress.XtraEditors.FindPanelBehavior Behavior { get; set; }
        public string FindFilterColumns { get; set; } = "*";
        public bool ShowCloseButton { get; set; } = true;
        public bool ShowFindButton { get; set; } = true;
        public bool ShowClearButton { get; set; } = true;
        public bool HighlightFindResults { get; set; } = true;
        /// <summary>
        /// Defaults to 0 in this stub, unlike DevExpress, where the find panel waits 1000
        /// milliseconds by default.
        /// </summary>
        public int FindDelay { get; set; }
        public DevExpress.Data.Filtering.FilterCondition Condition { get; set; }
        public DevExpress.Data.Filtering.FindPanelParserKind ParserKind { get; set; }
    }
    public partial class GridOptionsPrint
    {
        public bool AutoWidth { get; set; } = true;
        public bool PrintHeader { get; set; } = true;
        public bool PrintFooter { get; set; } = true;
        public bool PrintGroupFooter { get; set; } = true;
        public bool PrintHorzLines { get; set; } = true;
        public bool PrintVertLines { get; set; } = true;
        public bool PrintDetails { get; set; }
        public bool ExpandAllDetails { get; set; }
        public bool UsePrintStyles { get; set; } = true;
        public bool EnableAppearanceEvenRow { get; set; }
        public bool EnableAppearanceOddRow { get; set; }
        public bool PrintPreview { get; set; }
        public bool PrintSelectedRowsOnly { get; set; }
        public bool ShowPrintExportProgress { get; set; } = true;
    }
    public partial class GridOptionsClipboard
    {
        public DefaultBoolean CopyColumnHeaders { get; set; }
        public DevExpress.Export.ClipboardMode ClipboardMode { get; set; }
        public DefaultBoolean ShowProgress { get; set; }
    }
    public partial class GridOptionsFilter
    {
        public bool AllowFilterEditor { get; set; } = true;
        public bool AllowColumnMRUFilterList { get; set; } = true;
        public bool AllowMRUFilterList { get; set; } = true;
        public DevExpress.XtraEditors.FilterEditorViewMode DefaultFilterEditorView { get; set; }
        public DevExpress.XtraEditors.ColumnFilterPopupMode ColumnFilterPopupMode { get; set; }
        public bool ShowAllTableValuesInFilterPopup { get; set; }
        public bool UseNewCustomFilterDialog { get; set; }
        public DevExpress.XtraEditors.Controls.FilterButtonShowMode HeaderFilterButtonShowMode { get; set; }
    }
    public partial class GridOptionsDetail
    {
        public bool EnableMasterViewMode { get; set; } = true;
        public bool ShowDetailTabs { get; set; } = true;
        public bool SmartDetailExpand { get; set; } = true;
        public bool AllowZoomDetail { get; set; } = true;
    }
    public partial class GridOptionsMenu
    {
        public bool EnableColumnMenu { get; set; } = true;
        public bool EnableFooterMenu { get; set; } = true;
        public bool ShowAutoFilterRowItem { get; set; } = true;
        public bool ShowGroupSortSummaryItems { get; set; } = true;
        public bool ShowAddNewSummaryItem { get; set; }
        public bool ShowConditionalFormattingItem { get; set; }
        public bool ShowSplitItem { get; set; }
    }
    public partial class GridOptionsHint
    {
        public bool ShowCellHints { get; set; } = true;
        public bool ShowColumnHeaderHints { get; set; } = true;
        public bool ShowFooterHints { get; set; } = true;
    }
    public partial class GridOptionsScrollAnnotations
    {
        public DefaultBoolean ShowCustomAnnotations { get; set; }
        public DefaultBoolean ShowErrors { get; set; }
        public DefaultBoolean ShowFocusedRow { get; set; }
        public DefaultBoolean ShowSelectedRows { get; set; }
    }
    public partial class GridViewAppearances
    {
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedCell { get; } = new AppearanceObject();
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
        public AppearanceObject OddRow { get; } = new AppearanceObject();
        public AppearanceObject FooterPanel { get; } = new AppearanceObject();
        public AppearanceObject GroupRow { get; } = new AppearanceObject();
        public AppearanceObject ViewCaption { get; } = new AppearanceObject();
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject Lines { get; } = new AppearanceObject();
    }

    public partial class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(GridMenuType menuType, DevExpress.XtraGrid.Menu.GridViewMenu menu, ViewInfo.GridHitInfo hitInfo) { MenuType = menuType; Menu = menu; HitInfo = hitInfo; }
        public GridMenuType MenuType { get; }
        public DevExpress.XtraGrid.Menu.GridViewMenu Menu { get; set; }
        public ViewInfo.GridHitInfo HitInfo { get; }
        public bool Allow { get; set; } = true;
        public Point Point { get; set; }
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public partial class RowCellStyleEventArgs : EventArgs
    {
        public int RowHandle { get; set; }
        public GridColumn Column { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public object CellValue { get; set; }
    }

    public partial class RowStyleEventArgs : EventArgs
    {
        public int RowHandle { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool HighPriority { get; set; }
    }
    public delegate void RowStyleEventHandler(object sender, RowStyleEventArgs e);

    public partial class RowClickEventArgs : MouseEventArgs
    {
        public RowClickEventArgs(MouseEventArgs me, int rowHandle) : base(me.Button, me.Clicks, me.X, me.Y, me.Delta) { RowHandle = rowHandle; }
        public int RowHandle { get; }
        public bool Handled { get; set; }
    }

    public partial class CustomMasterRowEventArgs : EventArgs
    {
        public CustomMasterRowEventArgs(int rowHandle, int relationIndex) { RowHandle = rowHandle; RelationIndex = relationIndex; }
        public int RowHandle { get; }
        public int RelationIndex { get; }
    }
    public partial class MasterRowEmptyEventArgs : CustomMasterRowEventArgs
    {
        public MasterRowEmptyEventArgs(int rowHandle, int relationIndex) : base(rowHandle, relationIndex) { }
        public bool IsEmpty { get; set; }
    }
    public partial class MasterRowGetChildListEventArgs : CustomMasterRowEventArgs
    {
        /// <summary>
        /// Lacks the ChildList property that DevExpress handlers set to supply the detail rows.
        /// </summary>
        public MasterRowGetChildListEventArgs(int rowHandle, int relationIndex) : base(rowHandle, relationIndex) { }
    }
    public partial class MasterRowGetRelationNameEventArgs : CustomMasterRowEventArgs
    {
        public MasterRowGetRelationNameEventArgs(int rowHandle, int relationIndex) : base(rowHandle, relationIndex) { }
        public string RelationName { get; set; }
    }
    public partial class MasterRowGetRelationCountEventArgs : CustomMasterRowEventArgs
    {
        /// <summary>
        /// Lacks the RelationCount property that DevExpress handlers set; the relation index is
        /// fixed at 0.
        /// </summary>
        public MasterRowGetRelationCountEventArgs(int rowHandle) : base(rowHandle, 0) { }
    }
    public delegate void CustomMasterRowEventHandler(object sender, CustomMasterRowEventArgs e);

    public partial class GridScrollAnnotationInfo
    {
        public int RowHandle { get; set; }
        public Color Color { get; set; }
    }
    public partial class GridCustomScrollAnnotationsEventArgs : EventArgs
    {
        public List<GridScrollAnnotationInfo> Annotations { get; set; } = new List<GridScrollAnnotationInfo>();
    }

    public partial class GridView : ColumnView
    {
        /// <summary>The view's edit options reach its grid as they are set; the focused master row shows its details.</summary>
        public GridView() { OptionsView.View = this; OptionsBehavior.View = this; FocusedRowChanged += (s, e) => ExpandMasterRow(e.FocusedRowHandle); }
        public GridView(GridControl grid) : this() { GridControl = grid; }
        /// <summary>
        /// Edits, the new-item row (the grid's last row, wherever the view puts it) and deleting rows, as the
        /// suite allows them: a grid whose view never sets these stays read-only.
        /// </summary>
        internal void ApplyEditOptions()
        {
            var g = GridControl;
            if (g == null) return;
            bool edit = OptionsBehavior.Editable && !OptionsBehavior.ReadOnly;
            g.ReadOnly = !edit;
            g.AddRows = edit && OptionsBehavior.AllowAddRows != DefaultBoolean.False && OptionsView.NewItemRowPosition != NewItemRowPosition.None;
            g.AllowUserToDeleteRows = edit && OptionsBehavior.AllowDeleteRows == DefaultBoolean.True;
        }
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public OptionsLayoutGrid OptionsLayout { get; } = new OptionsLayoutGrid();
        public GridOptionsFind OptionsFind { get; } = new GridOptionsFind();
        public GridOptionsPrint OptionsPrint { get; } = new GridOptionsPrint();
        public GridOptionsClipboard OptionsClipboard { get; } = new GridOptionsClipboard();
        public GridOptionsFilter OptionsFilter { get; } = new GridOptionsFilter();
        public GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();
        public GridOptionsMenu OptionsMenu { get; } = new GridOptionsMenu();
        public GridOptionsHint OptionsHint { get; } = new GridOptionsHint();
        public GridOptionsScrollAnnotations OptionsScrollAnnotations { get; } = new GridOptionsScrollAnnotations();
        public new GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public GridViewAppearances AppearancePrint { get; } = new GridViewAppearances();
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public int DetailHeight { get; set; } = 350;
        public int RowHeight { get; set; } = -1;
        public int ColumnPanelRowHeight { get; set; } = -1;
        public int IndicatorWidth { get; set; } = -1;
        public int TopRowIndex { get { return GridControl?.FirstDisplayedScrollingRowIndex ?? 0; } set { if (GridControl != null && value >= 0 && value < RowCount) GridControl.FirstDisplayedScrollingRowIndex = value; } }
        public ViewInfo.GridHitInfo CalcHitInfo(Point pt)
        {
            var h = new ViewInfo.GridHitInfo();
            var t = GridControl?.HitTest(pt.X, pt.Y);
            // Column stays null and HitTest stays None, whereas DevExpress fills both with the
            // column and view element under the point.
            if (t != null) { h.RowHandle = t.RowIndex; h.InRow = t.RowIndex >= 0; h.InRowCell = t.Type == DataGridViewHitTestType.Cell; h.InColumnPanel = t.Type == DataGridViewHitTestType.ColumnHeader; }
            return h;
        }
        public ViewInfo.GridHitInfo CalcHitInfo(int x, int y) { return CalcHitInfo(new Point(x, y)); }
        /// <summary>
        /// Both do nothing in this stub, unlike DevExpress, where they expand or collapse every
        /// group row.
        /// </summary>
        public void ExpandAllGroups() { }
        public void CollapseAllGroups() { }
        GridControl detail;
        /// <summary>
        /// Shows the row's child rows (its table's first relation) in a detail grid that takes the lower half of
        /// the master grid's place, where the suite draws them under the expanded row; the detail edits as the
        /// master does.
        /// </summary>
        public void ExpandMasterRow(int rowHandle)
        {
            var g = GridControl;
            var row = GetRow(rowHandle) as System.Data.DataRowView;
            if (row == null || row.IsNew || row.Row.Table.ChildRelations.Count == 0 || g.Parent == null || !OptionsDetail.EnableMasterViewMode) return;
            var e = new MasterRowCanExpandEventArgs(rowHandle, 0);
            MasterRowExpanding?.Invoke(this, e);
            if (!e.Allow) return;
            if (detail == null)
            {
                detail = new GridControl { MainView = new GridView(), ReadOnly = g.ReadOnly, AddRows = g.AddRows, AllowUserToDeleteRows = g.AllowUserToDeleteRows, Anchor = g.Anchor & ~AnchorStyles.Top };
                detail.SetBounds(g.Left, g.Top + g.Height / 2, g.Width, g.Height - g.Height / 2);
                if (g.Dock != DockStyle.None) detail.Dock = DockStyle.Bottom; else g.Height /= 2;
                g.Parent.Controls.Add(detail);
            }
            detail.DataSource = row.CreateChildView(row.Row.Table.ChildRelations[0]);
            MasterRowExpanded?.Invoke(this, new CustomMasterRowEventArgs(rowHandle, 0));
        }
        /// <summary>
        /// Takes the DataGridView's own clipboard content, so OptionsClipboard and
        /// CopyToClipboardWithColumnHeaders have no effect here, unlike DevExpress.
        /// </summary>
        public void CopyToClipboard() { var o = GridControl?.GetClipboardContent(); if (o != null) Clipboard.SetDataObject(o); }
        /// <summary>
        /// Opens no Customization Form in this stub, unlike DevExpress.
        /// </summary>
        public void ShowCustomization() { }
        /// <summary>
        /// Sets no auto filter row value and filters nothing in this stub, unlike DevExpress.
        /// </summary>
        public void SetAutoFilterValue(GridColumn column, object value, DevExpress.XtraGrid.Columns.AutoFilterCondition condition) { }
        public void InvalidateRow(int rowHandle) { GridControl?.InvalidateRow(rowHandle); }
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event RowStyleEventHandler RowStyle;
        public event EventHandler<GridCustomScrollAnnotationsEventArgs> CustomScrollAnnotation;
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public enum AutoFilterCondition { Default, Like, Equals, Contains, BeginsWith, EndsWith, DoesNotContain, DoesNotEqual, Greater, GreaterOrEqual, Less, LessOrEqual }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public partial class GridHitInfo
    {
        public int RowHandle { get; set; } = -1;
        public GridColumn Column { get; set; }
        public bool InRow { get; set; }
        public bool InRowCell { get; set; }
        public bool InColumnPanel { get; set; }
        public bool IsValid { get { return true; } }
    }
}

namespace DevExpress.XtraGrid.Menu
{
    public partial class GridViewMenu : DevExpress.Utils.Menu.DXPopupMenu
    {
        public GridViewMenu() { }
        public GridViewMenu(DevExpress.XtraGrid.Views.Grid.GridView view) { View = view; }
        public DevExpress.XtraGrid.Views.Grid.GridView View { get; }
        public GridColumn Column { get; set; }
        public event EventHandler ItemClick;
    }
    public partial class GridViewColumnMenu : GridViewMenu
    {
        public GridViewColumnMenu(DevExpress.XtraGrid.Views.Grid.GridView view) : base(view) { }
    }
}

namespace DevExpress.Data.Filtering
{
    public enum FilterCondition { Default, Contains, StartsWith, Like, Equals }
    public enum FindPanelParserKind { Default, And, Or, Exact, Mixed }
}

namespace DevExpress.Export
{
    public enum ClipboardMode { Default, PlainText, Formatted }
    public enum ExportType { Default, DataAware, WYSIWYG }
    public enum ProgressMode { Automatic, Never, Always }
    public static partial class ExportSettings
    {
        public static ExportType DefaultExportType { get; set; }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public partial class FilterItem
    {
        public FilterItem(string text, object value) { Text = text; Value = value; }
        public string Text { get; set; }
        public object Value { get; set; }
        public override string ToString() { return Text; }
    }

    public partial class FilterPopupComboBox
    {
        public List<object> Items { get; } = new List<object>();
    }

    public partial class FilterPopupListBoxEventArgs : EventArgs
    {
        public GridColumn Column { get; set; }
        public FilterPopupComboBox ComboBox { get; } = new FilterPopupComboBox();
    }
    public delegate void FilterPopupListBoxEventHandler(object sender, FilterPopupListBoxEventArgs e);

    public partial class MasterRowCanExpandEventArgs : CustomMasterRowEventArgs
    {
        public MasterRowCanExpandEventArgs(int rowHandle, int relationIndex) : base(rowHandle, relationIndex) { }
        public bool Allow { get; set; } = true;
    }
    public delegate void MasterRowCanExpandEventHandler(object sender, MasterRowCanExpandEventArgs e);

    public partial class GridView
    {
        public event FilterPopupListBoxEventHandler ShowFilterPopupListBox;
        public event MasterRowCanExpandEventHandler MasterRowExpanding;
        public event CustomMasterRowEventHandler MasterRowExpanded;
    }
}
