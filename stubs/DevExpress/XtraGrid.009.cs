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
        public void ExportToText(string path, ExportOptionsBase options) { if (options is TextExportOptionsBase t && t.Separator == ",") ExportToCsv(path); else ExportToText(path); }
        public void ExportToXlsx(string path, ExportOptionsBase options) { ExportToXlsx(path); }
        public void ExportToXls(string path, ExportOptionsBase options) { ExportToXls(path); }
        public void ExportToXls(System.IO.Stream stream, ExportOptionsBase options) { }
        public void ExportToRtf(string path, ExportOptionsBase options) { ExportToRtf(path); }
        public void ExportToDocx(string path, ExportOptionsBase options) { ExportToDocx(path); }
        public void ExportToHtml(string path, ExportOptionsBase options) { ExportToHtml(path); }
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
        public BaseView PrevView { get; set; }
    }
    public delegate void ViewFocusEventHandler(object sender, ViewFocusEventArgs e);

    public partial class ColumnView
    {
        protected virtual DevExpress.XtraGrid.Controls.FindControl CreateFindPanel(object findPanelProperties) { return new DevExpress.XtraGrid.Controls.FindControl(this, findPanelProperties); }
        public void ExportToText(string path, ExportOptionsBase options) { GridControl?.ExportToText(path, options); }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public partial class RowIndicatorCustomDrawEventArgs : EventArgs
    {
        public int RowHandle { get; set; }
        public DevExpress.XtraGrid.Views.Grid.ViewInfo.IndicatorObjectInfoArgs Info { get; set; } = new DevExpress.XtraGrid.Views.Grid.ViewInfo.IndicatorObjectInfoArgs();
        public bool Handled { get; set; }
        public Graphics Graphics { get; set; }
        public Rectangle Bounds { get; set; }
    }
    public delegate void RowIndicatorCustomDrawEventHandler(object sender, RowIndicatorCustomDrawEventArgs e);

    public partial class GridView
    {
        public new virtual string GetRowCellDisplayText(int rowHandle, GridColumn column) { return base.GetRowCellDisplayText(rowHandle, column); }
        public event EventHandler ColumnPositionChanged;
        public event EventHandler EndGrouping;
        public event RowIndicatorCustomDrawEventHandler CustomDrawRowIndicator;
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public partial class IndicatorObjectInfoArgs
    {
        public bool IsRowIndicator { get; set; } = true;
        public string DisplayText { get; set; }
        public int ImageIndex { get; set; }
    }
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
