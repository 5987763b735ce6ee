// Stand-in for DevExpress.XtraGrid (grid events, find panel, export with options): the members 009 uses.
// Exports with options write what the plain exports write: the shown rows as delimited text.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraGrid
{
    public partial class GridControl
    {
        public event ViewOperationEventHandler ViewRegistered;
        public event ViewFocusEventHandler FocusedViewChanged;
        public void ExportToCsv(string path, ExportOptionsBase options) { ExportToCsv(path); }
        /// <summary>
        /// Only a comma separator changes the output here, by writing the CSV export; any other
        /// separator gives the plain text export, whereas DevExpress writes the text with the
        /// separator the options name.
        /// </summary>
        public void ExportToText(string path, ExportOptionsBase options) { if (options is TextExportOptionsBase t && t.Separator == ",") ExportToCsv(path); else ExportToText(path); }
        public void ExportToXlsx(string path, ExportOptionsBase options) { ExportToXlsx(path); }
        public void ExportToXls(string path, ExportOptionsBase options) { ExportToXls(path); }
        /// <summary>
        /// Writes nothing to the stream in this stub, unlike DevExpress, which writes an XLS
        /// document into it.
        /// </summary>
        public void ExportToXls(System.IO.Stream stream, ExportOptionsBase options) { }
        public void ExportToRtf(string path, ExportOptionsBase options) { ExportToRtf(path); }
        public void ExportToDocx(string path, ExportOptionsBase options) { ExportToDocx(path); }
        public void ExportToHtml(string path, ExportOptionsBase options) { ExportToHtml(path); }
        /// <summary>
        /// Writes the HTML export, not an MHT web archive as DevExpress does.
        /// </summary>
        public void ExportToMht(string path, ExportOptionsBase options) { ExportToHtml(path); }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public partial class ViewOperationEventArgs : EventArgs
    {
        public ViewOperationEventArgs(BaseView view) { View = view; }
        public BaseView View { get; }
    }
    public delegate void ViewOperationEventHandler(object sender, ViewOperationEventArgs e);
    public partial class ViewFocusEventArgs : EventArgs
    {
        public BaseView View { get; set; }
    }
    public delegate void ViewFocusEventHandler(object sender, ViewFocusEventArgs e);

    public enum ShowButtonModeEnum { Default, ShowAlways, ShowForFocusedRow, ShowForFocusedCell, ShowOnlyInEditor }
    public partial class GridCell
    {
        public GridCell(int rowHandle, GridColumn column) { RowHandle = rowHandle; Column = column; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
    }
    public partial class BaseView
    {
        public GridColumnCollection Columns { get { return (this as ColumnView)?.Columns; } }
        public object GetRowCellValue(int rowHandle, GridColumn column) { return (this as ColumnView)?.GetRowCellValue(rowHandle, column); }
        public string GetRowCellDisplayText(int rowHandle, GridColumn column) { return (this as ColumnView)?.GetRowCellDisplayText(rowHandle, column); }
    }
    public partial class ColumnView
    {
        protected virtual DevExpress.XtraGrid.Controls.FindControl CreateFindPanel(object findPanelProperties) { return new DevExpress.XtraGrid.Controls.FindControl(this, findPanelProperties); }
        public void ExportToText(string path, ExportOptionsBase options) { GridControl?.ExportToText(path, options); }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    [Flags] public enum ScrollAnnotationKind { None = 0, FocusedRow = 1, SelectedRows = 2, Errors = 4, CustomScrollAnnotation = 8, All = 15 }
    public partial class RowIndicatorCustomDrawEventArgs : EventArgs
    {
        public DevExpress.Utils.Drawing.GraphicsCache Cache { get; set; }
        /// <summary>
        /// Draws nothing in this stub, unlike DevExpress, where it paints the indicator cell's
        /// default look.
        /// </summary>
        public void DefaultDraw() { }
        public int RowHandle { get; set; }
        public DevExpress.XtraGrid.Views.Grid.ViewInfo.IndicatorObjectInfoArgs Info { get; set; } = new DevExpress.XtraGrid.Views.Grid.ViewInfo.IndicatorObjectInfoArgs();
        public bool Handled { get; set; }
        public Graphics Graphics { get; set; }
        public Rectangle Bounds { get; set; }
    }
    public delegate void RowIndicatorCustomDrawEventHandler(object sender, RowIndicatorCustomDrawEventArgs e);

    public enum GridEditingMode { Default, Inplace, EditForm, EditFormInplace, EditFormInplaceHideCurrentRow }
    public enum GridBestFitMode { Default, Fast, Full }
    public enum DetailMode { Default, Classic, Embedded }
    public enum WaitAnimationOptions { Default, Indicator, Panel }
    public enum GridHitTest { None, Column, ColumnButton, RowIndicator, RowCell, Row, GroupPanel, ColumnPanel, Footer, EmptyRow }
    public partial class GridOptionsBehavior { public DevExpress.Utils.DefaultBoolean AllowFixedGroups { get; set; } public GridEditingMode EditingMode { get; set; } public DevExpress.Utils.EditorShowMode EditorShowMode { get; set; } }
    public partial class GridOptionsDetail
    {
        public bool AutoZoomDetail { get; set; } public DetailMode DetailMode { get; set; } public bool EnableDetailToolTip { get; set; }
        public DevExpress.Utils.DefaultBoolean ShowEmbeddedDetailIndent { get; set; } public bool SmartDetailHeight { get; set; }
    }
    public partial class GridOptionsFilter { public bool AllowMultiSelectInCheckedFilterPopup { get; set; } public bool ShowAllTableValuesInCheckedFilterPopup { get; set; } }
    public partial class GridOptionsFind { public bool ClearFindOnClose { get; set; } public bool SearchInPreview { get; set; } }
    public partial class GridOptionsMenu { public bool ShowFooterItem { get; set; } public bool ShowGroupSummaryEditorItem { get; set; } }
    public partial class GridOptionsPrint { public bool AllowCancelPrintExport { get; set; } public bool ExpandAllGroups { get; set; } public bool PrintFilterInfo { get; set; } public bool PrintFixedColumnsOnEveryPage { get; set; } }
    public partial class GridOptionsSelection { public DevExpress.Utils.DefaultBoolean ShowCheckBoxSelectorInPrintExport { get; set; } public bool UseIndicatorForSelection { get; set; } }
    public partial class GridOptionsView
    {
        public GridBestFitMode BestFitMode { get; set; }
        public WaitAnimationOptions WaitAnimationOptions { get; set; }
        public DevExpress.XtraEditors.Controls.FilterButtonShowMode HeaderFilterButtonShowMode { get; set; }
    }

    public partial class GridView
    {
        public new virtual string GetRowCellDisplayText(int rowHandle, GridColumn column) { return base.GetRowCellDisplayText(rowHandle, column); }
        public System.Collections.Generic.List<object> FormatRules { get; } = new System.Collections.Generic.List<object>();
        public bool IsDisposing { get; private set; }
        protected override void Dispose(bool disposing) { IsDisposing = true; base.Dispose(disposing); }
        /// <summary>
        /// Gives every column, hidden ones included, unlike DevExpress, whose VisibleColumns holds
        /// only the shown columns.
        /// </summary>
        public GridColumnCollection VisibleColumns { get { return Columns; } }
        /// <summary>Adds an unbound column to the view.</summary>
        public GridColumn AddUnboundColumn(string fieldName, string caption) { var c = Columns.AddVisible(fieldName, caption); c.UnboundType = DevExpress.Data.UnboundColumnType.Object; return c; }
        public void BeginSelection() { }
        public void EndSelection() { }
        public void BeginSort() { }
        public void EndSort() { }
        public void ClearColumnErrors() { }
        public void ClearDocument() { }
        public void ClearGrouping() { }
        /// <summary>The selected cells, one per shown column of each selected row.</summary>
        public GridCell[] GetSelectedCells()
        {
            var cells = new System.Collections.Generic.List<GridCell>();
            foreach (var r in GetSelectedRows()) foreach (var c in Columns) if (c.Visible) cells.Add(new GridCell(r, c));
            return cells.ToArray();
        }
        /// <summary>
        /// Selects each whole row from start to end and ignores both columns, whereas DevExpress
        /// selects just the block of cells between them.
        /// </summary>
        public void SelectCells(int startRowHandle, GridColumn startColumn, int endRowHandle, GridColumn endColumn) { for (int i = startRowHandle; i <= endRowHandle; i++) SelectRow(i); }
        public void MoveToNextScrollAnnotation(ScrollAnnotationKind kind) { }
        public void MoveToPrevScrollAnnotation(ScrollAnnotationKind kind) { }
        public void RefreshScrollAnnotations(ScrollAnnotationKind kind) { }
        /// <summary>
        /// Shows no print dialog in this stub, unlike DevExpress.
        /// </summary>
        public void PrintDialog() { }
        public void ResetAutoFilterConditions() { }
        public void ShowFilterEditor(GridColumn column) { }
        public void ShowPopupEditForm() { }
        public void ShowUnboundExpressionEditor(GridColumn column) { }
        public event EventHandler ColumnPositionChanged;
        public event EventHandler EndGrouping;
        public event RowIndicatorCustomDrawEventHandler CustomDrawRowIndicator;
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public partial class GridHitInfo { public DevExpress.XtraGrid.Views.Grid.GridHitTest HitTest { get; set; } public BaseView View { get; set; } }
    public partial class IndicatorObjectInfoArgs
    {
        public bool IsRowIndicator { get; set; } = true;
        public string DisplayText { get; set; }
        public int ImageIndex { get; set; }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public partial class GridColumn
    {
        public string ColumnEditName { get; set; }
        public string GetTextCaption() { return string.IsNullOrEmpty(Caption) ? FieldName : Caption; }
    }
}

namespace DevExpress.XtraGrid
{
    public partial class GridEmbeddedNavigator { public string TextStringFormat { get; set; } }
}

namespace DevExpress.XtraGrid.Localization
{
    public enum GridStringId { MenuColumnGroupBy, MenuColumnColumnGrouping, MenuColumnSortAscending, MenuColumnSortDescending }
}

namespace DevExpress.XtraGrid.Controls
{
    /// <summary>The grid's find panel: a layout control holding the find box.</summary>
    public partial class FindControl : UserControl
    {
        protected DevExpress.XtraLayout.LayoutControl layoutControl1 = new DevExpress.XtraLayout.LayoutControl();
        public FindControl(ColumnView view, object properties) { View = view; Controls.Add(layoutControl1); }
        public ColumnView View { get; }
        public string FindFilterText { get; set; } = "";
    }
}
