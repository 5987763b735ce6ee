// Stand-in for DevExpress.XtraGrid (grid control, grid view, columns, grid menus): the grid is a plain
// DataGridView that shows its DataSource's rows; the view reads rows and cells through it.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid
{
    public enum ColumnSortMode { Default, Value, DisplayText, Custom }

    public partial class GridLevelNode
    {
        public string RelationName { get; set; }
        public List<GridLevelNode> Nodes { get; } = new List<GridLevelNode>();
    }

    public partial class GridEmbeddedNavigator : DevExpress.XtraEditors.ControlNavigator { }

    public partial class GridViewCollection : List<BaseView>
    {
        public void AddRange(params BaseView[] views) { base.AddRange(views); }
    }

    public partial class GridControl : DataGridView
    {
        BaseView mainView;
        public GridControl()
        {
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            ReadOnly = true;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            BackgroundColor = SystemColors.Window;
        }
        public BaseView MainView { get { return mainView ?? (mainView = new GridView(this)); } set { mainView = value; if (value != null) value.GridControl = this; } }
        public BaseView DefaultView { get { return MainView; } }
        /// <summary>
        /// Setting FocusedView is ignored in this stub, and reading it always gives MainView;
        /// DevExpress moves focus to the view that is set.
        /// </summary>
        public BaseView FocusedView { get { return MainView; } set { } }
        public GridViewCollection ViewCollection { get; } = new GridViewCollection();
        public DevExpress.XtraEditors.Repository.RepositoryItemCollection RepositoryItems { get; } = new DevExpress.XtraEditors.Repository.RepositoryItemCollection();
        [System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)]
        public GridEmbeddedNavigator EmbeddedNavigator { get; } = new GridEmbeddedNavigator();
        public bool UseEmbeddedNavigator { get; set; }
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
        public object MenuManager { get; set; }
        public ToolTipController ToolTipController { get; set; }
        public void RefreshDataSource() { var ds = DataSource; DataSource = null; DataSource = ds; }
        public void ForceInitialize() { }
        public void BeginUpdate() { }
        public void EndUpdate() { }
        /// <summary>
        /// Print preview and printing do nothing in this stub, whereas DevExpress opens a preview
        /// or prints the grid.
        /// </summary>
        public void ShowPrintPreview() { }
        public void ShowRibbonPrintPreview() { }
        public void Print() { }
        public void ExportToCsv(string path) { ExportText(path, ","); }
        public void ExportToText(string path) { ExportText(path, "\t"); }
        public void ExportToXlsx(string path) { DevExpress.XtraPrinting.DocumentExport.WriteXlsx(path, new[] { (true, ShownRows()) }); }
        /// <summary>
        /// This writes tab-separated text to the path in this stub, not an Excel workbook as
        /// DevExpress does.
        /// </summary>
        public void ExportToXls(string path) { ExportText(path, "\t"); }
        public void ExportToHtml(string path) { DevExpress.XtraPrinting.DocumentExport.WriteHtml(path, new[] { (true, ShownRows()) }); }
        /// <summary>
        /// PDF, RTF and DOCX exports likewise write tab-separated text here, not documents in those
        /// formats as DevExpress does.
        /// </summary>
        public void ExportToPdf(string path) { ExportText(path, "\t"); }
        public void ExportToRtf(string path) { ExportText(path, "\t"); }
        public void ExportToDocx(string path) { ExportText(path, "\t"); }

        /// <summary>Writes the shown columns and rows as delimited text.</summary>
        void ExportText(string path, string sep)
        {
            var sb = new System.Text.StringBuilder();
            foreach (var r in ShownRows()) sb.AppendLine(string.Join(sep, r));
            System.IO.File.WriteAllText(path, sb.ToString());
        }

        /// <summary>The shown columns' headers, then each row's shown values.</summary>
        internal List<string[]> ShownRows()
        {
            var cols = new List<DataGridViewColumn>();
            foreach (DataGridViewColumn c in Columns) if (c.Visible) cols.Add(c);
            var rows = new List<string[]> { cols.ConvertAll(c => c.HeaderText).ToArray() };
            foreach (DataGridViewRow r in Rows)
                rows.Add(cols.ConvertAll(c => Convert.ToString(r.Cells[c.Index].FormattedValue)).ToArray());
            return rows;
        }

        /// <summary>When the view has its own columns, shows those (by FieldName) instead of generated ones.</summary>
        protected override void OnDataSourceChanged(EventArgs e)
        {
            if (mainView is GridView gv && gv.Columns.Count > 0 && !gv.AutoPopulated)
            {
                AutoGenerateColumns = false;
                base.Columns.Clear();
                foreach (var c in gv.Columns)
                {
                    if (string.IsNullOrEmpty(c.FieldName)) continue;
                    base.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = c.FieldName, HeaderText = c.Caption ?? c.FieldName, Name = c.FieldName, Visible = c.Visible, Width = c.Width > 0 ? c.Width : 100 });
                }
            }
            base.OnDataSourceChanged(e);
            ShowNewItemRow();
            // As the grid does, a view without columns gets one for each field of the new data source.
            if (mainView is ColumnView cv && (cv.Columns.Count == 0 || cv.AutoPopulated)) { cv.PopulateColumns(); cv.AutoPopulated = true; }
        }
        protected override void OnCurrentCellChanged(EventArgs e) { base.OnCurrentCellChanged(e); (mainView as ColumnView)?.RaiseFocusedRowChanged(); }
        protected override void OnSelectionChanged(EventArgs e) { base.OnSelectionChanged(e); (mainView as ColumnView)?.RaiseSelectionChanged(); }

        bool addRows;
        DataRowView newItem;
        object[] newItemBlank;
        /// <summary>Whether the view shows the new-item row: the grid's add row at the bottom.</summary>
        internal bool AddRows { get { return addRows; } set { if (addRows == value) return; addRows = value; ShowNewItemRow(); } }
        CurrencyManager Manager { get { return DataSource == null || BindingContext == null ? null : BindingContext[DataSource, DataMember] as CurrencyManager; } }
        bool NewItemBlank { get { return newItem.Row.ItemArray.SequenceEqual(newItemBlank); } }

        /// <summary>
        /// The add row, as the suite's new-item row: once entered, its row is one the data view adds and holds back
        /// until the user leaves it, added then with values in it and dropped when blank.
        /// </summary>
        void ShowNewItemRow()
        {
            var item = newItem;
            newItem = null;
            if (item != null && item.IsNew) item.CancelEdit();
            // Mono's grid keeps a stale row for one the view has just added.
            if (addRows) Manager?.Refresh();
            AllowUserToAddRows = addRows && (Manager?.List as DataView)?.AllowNew == true;
            // Made current by the grid itself (as it binds), the add row would take edits with no row behind them.
            if (CurrentRow?.IsNewRow == true) CurrentCell = null;
        }
        /// <summary>Entering the add row: the view adds the row here (Mono's grid adds it twice and commits the first blank).</summary>
        protected override void OnUserAddedRow(DataGridViewRowEventArgs e)
        {
            int col = CurrentCell.ColumnIndex, row = NewRowIndex;
            AllowUserToAddRows = false;
            newItem = ((DataView)Manager.List).AddNew();
            newItemBlank = newItem.Row.ItemArray;
            CurrentCell = this[col, row];
        }
        /// <summary>
        /// Ends the edit of the new-item row: adds the row when it holds values, drops it when blank. A row the data refuses
        /// (a missing or repeated key) stays, as the suite keeps it: the error is shown and the user corrects it or drops it with Esc.
        /// </summary>
        bool EndNewItem()
        {
            EndEdit();
            bool blank = NewItemBlank;
            var item = newItem;
            newItem = null;
            if (blank) { item.CancelEdit(); return true; }
            try { item.EndEdit(); return true; }
            catch (DataException e)
            {
                newItem = item;
                MessageBox.Show(this, e.Message + "\n\nCorrect the row, or press Esc to drop it.", "Invalid Row", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }
        protected override bool SetCurrentCellAddressCore(int columnIndex, int rowIndex, bool setAnchorCellAddress, bool validateCurrentCell, bool throughMouseClick)
        {
            bool leaving = newItem != null && CurrentRow?.DataBoundItem == newItem && (rowIndex < 0 || Rows[rowIndex].DataBoundItem != newItem);
            if (leaving && !EndNewItem()) return false;
            bool done = base.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick);
            if (!leaving) return done;
            ShowNewItemRow();
            if (rowIndex >= 0 && rowIndex < Rows.Count) CurrentCell = this[columnIndex, rowIndex];
            return done;
        }
        /// <summary>A click on another row that the refused new-item row holds back leaves that row selected (Mono's grid selects the clicked one).</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (newItem != null && CurrentRow?.DataBoundItem == newItem && !CurrentRow.Selected) { ClearSelection(); CurrentRow.Selected = true; }
        }
        /// <summary>
        /// Enter ends the edit and goes to the next row (Mono's grid leaves it to the form's accept button); Esc, once the cell's
        /// editor is closed, drops the new-item row (Mono's grid leaves it to the form's cancel button).
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            bool onNewItem = newItem != null && CurrentRow?.DataBoundItem == newItem;
            if (keyData == Keys.Escape && onNewItem && !IsCurrentCellInEditMode) { ShowNewItemRow(); return true; }
            if (keyData != Keys.Enter || CurrentCell == null || ReadOnly) return base.ProcessDialogKey(keyData);
            int col = CurrentCell.ColumnIndex, row = CurrentCell.RowIndex;
            if (onNewItem)
            {
                if (EndEdit() && NewItemBlank) return true;
                if (!EndNewItem()) return true;
                ShowNewItemRow();
            }
            else EndEdit();
            CurrentCell = this[col, Math.Min(row + 1, Rows.Count - 1)];
            return true;
        }
    }

    public partial class StyleFormatCondition
    {
        public StyleFormatCondition() { }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public GridColumn Column { get; set; }
        public string Expression { get; set; }
        public object Value1 { get; set; }
        public object Value2 { get; set; }
        public bool ApplyToRow { get; set; }
        public bool Enabled { get; set; } = true;
        public DevExpress.XtraGrid.FormatConditionEnum Condition { get; set; }
    }
    public enum FormatConditionEnum { None, Equal, NotEqual, Between, NotBetween, Less, Greater, GreaterOrEqual, LessOrEqual, Expression }
}

namespace DevExpress.XtraGrid.Columns
{
    public enum FixedStyle { None, Left, Right }

    public partial class OptionsColumn
    {
        internal GridColumn Column;
        bool allowEdit = true, readOnly;
        public bool AllowEdit { get { return allowEdit; } set { allowEdit = value; Column?.ApplyToGrid(); } }
        public bool ReadOnly { get { return readOnly; } set { readOnly = value; Column?.ApplyToGrid(); } }
        public bool AllowFocus { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public DefaultBoolean AllowGroup { get; set; }
        public bool ShowCaption { get; set; } = true;
        public bool ShowInCustomizationForm { get; set; } = true;
        public bool Printable { get; set; } = true;
    }

    public partial class GridColumn
    {
        public GridColumn() { OptionsColumn = new OptionsColumn { Column = this }; }
        bool visible;
        public string Name { get; set; }
        public string Caption { get; set; }
        public string FieldName { get; set; }
        public bool Visible { get { return visible; } set { visible = value; ApplyToGrid(); } }
        public int VisibleIndex { get; set; } = -1;
        public int Width { get; set; } = 75;
        public int MinWidth { get; set; }
        public int AbsoluteIndex { get; set; }
        public int GroupIndex { get; set; } = -1;
        public object Tag { get; set; }
        public string ToolTip { get; set; }
        public DevExpress.XtraEditors.Repository.RepositoryItem ColumnEdit { get; set; }
        public OptionsColumn OptionsColumn { get; }
        public DevExpress.XtraEditors.Repository.FormatInfo DisplayFormat { get; } = new DevExpress.XtraEditors.Repository.FormatInfo();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public DevExpress.Data.UnboundColumnType UnboundType { get; set; }
        public string UnboundExpression { get; set; }
        public bool ShowUnboundExpressionMenu { get; set; }
        /// <summary>
        /// Sort order and sort mode are only stored in this stub and never reorder the rows, unlike
        /// DevExpress, which sorts by them.
        /// </summary>
        public DevExpress.Data.ColumnSortOrder SortOrder { get; set; }
        public DevExpress.XtraGrid.ColumnSortMode SortMode { get; set; }
        public FixedStyle Fixed { get; set; }
        public Type ColumnType { get; set; } = typeof(object);
        public BaseView View { get; internal set; }
        /// <summary>
        /// BestFit does nothing in this stub; DevExpress resizes the column to fit its content.
        /// </summary>
        public void BestFit() { }

        /// <summary>Shows or hides the grid's columns of this field, and makes them read-only where the column is not to be edited.</summary>
        internal void ApplyToGrid()
        {
            var g = View?.GridControl;
            if (g == null) return;
            foreach (DataGridViewColumn c in g.Columns)
                if (c.DataPropertyName == FieldName)
                {
                    c.Visible = visible;
                    if (!OptionsColumn.AllowEdit || OptionsColumn.ReadOnly) c.ReadOnly = true;
                }
        }
    }

    public partial class GridColumnCollection : List<GridColumn>
    {
        readonly ColumnView view;
        public GridColumnCollection(ColumnView view) { this.view = view; }
        public new void Add(GridColumn column) { column.View = view; column.AbsoluteIndex = Count; base.Add(column); }
        public GridColumn Add() { var c = new GridColumn(); Add(c); return c; }
        public GridColumn AddField(string fieldName) { var c = new GridColumn { FieldName = fieldName, Caption = fieldName, Name = "col" + fieldName }; Add(c); return c; }
        public GridColumn AddVisible(string fieldName) { var c = AddField(fieldName); c.Visible = true; c.VisibleIndex = Count - 1; return c; }
        public GridColumn AddVisible(string fieldName, string caption) { var c = AddVisible(fieldName); c.Caption = caption; return c; }
        public void AddRange(params GridColumn[] columns) { foreach (var c in columns) Add(c); }
        public GridColumn this[string fieldName] { get { return ColumnByFieldName(fieldName); } }
        public GridColumn ColumnByFieldName(string fieldName) { return Find(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)); }
        public GridColumn ColumnByName(string name) { return Find(c => c.Name == name); }
    }
}

namespace DevExpress.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum CacheRowValuesMode { Default, CacheAll, Disabled }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public partial class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(int prevFocusedRowHandle, int focusedRowHandle) { PrevFocusedRowHandle = prevFocusedRowHandle; FocusedRowHandle = focusedRowHandle; }
        public int PrevFocusedRowHandle { get; }
        public int FocusedRowHandle { get; }
    }
    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

    public partial class FocusedColumnChangedEventArgs : EventArgs
    {
        public FocusedColumnChangedEventArgs(GridColumn prev, GridColumn focused) { PrevFocusedColumn = prev; FocusedColumn = focused; }
        public GridColumn PrevFocusedColumn { get; }
        public GridColumn FocusedColumn { get; }
    }

    public partial class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(int rowHandle, GridColumn column, object value) { RowHandle = rowHandle; Column = column; Value = value; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object Value { get; }
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public partial class CustomColumnDisplayTextEventArgs : EventArgs
    {
        public GridColumn Column { get; set; }
        public object Value { get; set; }
        public string DisplayText { get; set; }
    }

    public partial class RowCellCustomDrawEventArgs : EventArgs
    {
        public GridColumn Column { get; set; }
        public int RowHandle { get; set; }
        public object CellValue { get; set; }
        public string DisplayText { get; set; }
        public Rectangle Bounds { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public Graphics Graphics { get; set; }
        public bool Handled { get; set; }
    }

    public partial class SelectionChangedEventArgs : EventArgs
    {
        public CollectionChangeAction Action { get; set; }
    }
    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);

    public partial class BaseView : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public GridControl GridControl { get; set; }
        public string Name { get; set; }
        public string ViewCaption { get; set; }
        public object Tag { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public virtual int RowCount { get { return GridControl?.Rows.Count ?? 0; } }
        public object DataSource { get { return GridControl?.DataSource; } }
        public void BeginUpdate() { }
        public void EndUpdate() { }
        public void BeginDataUpdate() { }
        public void EndDataUpdate() { }
        public void RefreshData() { GridControl?.Refresh(); }
        public void LayoutChanged() { }
        public void Invalidate() { GridControl?.Invalidate(); }
        /// <summary>
        /// Saving and restoring a layout do nothing in this stub; DevExpress writes and reads the
        /// view's layout.
        /// </summary>
        public void SaveLayoutToXml(string path) { }
        public void SaveLayoutToStream(System.IO.Stream stream) { }
        public void RestoreLayoutFromXml(string path) { }
        public void RestoreLayoutFromStream(System.IO.Stream stream) { }
        public void ExportToXlsx(string path) { GridControl?.ExportToXlsx(path); }
        public void ExportToCsv(string path) { GridControl?.ExportToCsv(path); }
        public void ExportToHtml(string path) { GridControl?.ExportToHtml(path); }
        public void ExportToPdf(string path) { GridControl?.ExportToPdf(path); }
        public void ExportToText(string path) { GridControl?.ExportToText(path); }
        public void ShowPrintPreview() { }
        public void ShowRibbonPrintPreview() { }
        public void Print() { }
        /// <summary>
        /// These events are declared but never raised by this stub, unlike DevExpress, which raises
        /// them on clicks, keys, mouse input and data-source changes.
        /// </summary>
        public event EventHandler DoubleClick;
        public event EventHandler Click;
        public event KeyEventHandler KeyDown;
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event EventHandler DataSourceChanged;
    }

    public partial class ColumnView : BaseView
    {
        public ColumnView() { Columns = new GridColumnCollection(this); }
        internal bool AutoPopulated;
        public GridColumnCollection Columns { get; }
        public GridColumn FocusedColumn { get; set; }
        /// <summary>
        /// The filter string is only stored in this stub; DevExpress filters the rows by it.
        /// </summary>
        public string ActiveFilterString { get; set; }
        /// <summary>
        /// Format conditions are kept but never applied to cells in this stub; DevExpress styles
        /// the cells or rows they match.
        /// </summary>
        public DevExpress.XtraGrid.StyleFormatConditionCollection FormatConditions { get; } = new DevExpress.XtraGrid.StyleFormatConditionCollection();
        public int FocusedRowHandle
        {
            get { return GridControl?.CurrentCell?.RowIndex ?? -1; }
            set
            {
                var g = GridControl;
                if (g == null || value < 0 || value >= g.Rows.Count) return;
                int col = g.CurrentCell?.ColumnIndex ?? FirstVisibleColumn(g);
                if (col >= 0) g.CurrentCell = g.Rows[value].Cells[col];
            }
        }
        static int FirstVisibleColumn(DataGridView g) { foreach (DataGridViewColumn c in g.Columns) if (c.Visible) return c.Index; return -1; }
        public bool IsValidRowHandle(int rowHandle) { return rowHandle >= 0 && rowHandle < RowCount; }
        /// <summary>
        /// Row handles and data source indexes are the same number in this stub; DevExpress maps
        /// between them through sorting, grouping and filtering.
        /// </summary>
        public int GetDataSourceRowIndex(int rowHandle) { return rowHandle; }
        public int GetRowHandle(int dataSourceIndex) { return dataSourceIndex; }
        public object GetRow(int rowHandle) { return IsValidRowHandle(rowHandle) ? GridControl.Rows[rowHandle].DataBoundItem : null; }
        public DataRow GetDataRow(int rowHandle) { return (GetRow(rowHandle) as DataRowView)?.Row; }
        public object GetRowCellValue(int rowHandle, GridColumn column) { return GetRowCellValue(rowHandle, column?.FieldName); }
        public object GetRowCellValue(int rowHandle, string fieldName)
        {
            var row = GetRow(rowHandle);
            if (row == null || fieldName == null) return null;
            if (row is DataRowView drv) return drv.Row.Table.Columns.Contains(fieldName) ? drv[fieldName] : null;
            var p = TypeDescriptor.GetProperties(row)[fieldName];
            return p?.GetValue(row);
        }
        /// <summary>
        /// Display text here is the plain string of the value; DevExpress applies the column's
        /// display format and editor.
        /// </summary>
        public string GetRowCellDisplayText(int rowHandle, GridColumn column) { return Convert.ToString(GetRowCellValue(rowHandle, column)); }
        public string GetRowCellDisplayText(int rowHandle, string fieldName) { return Convert.ToString(GetRowCellValue(rowHandle, fieldName)); }
        public object GetFocusedRowCellValue(GridColumn column) { return GetRowCellValue(FocusedRowHandle, column); }
        public object GetFocusedRowCellValue(string fieldName) { return GetRowCellValue(FocusedRowHandle, fieldName); }
        public void SetRowCellValue(int rowHandle, GridColumn column, object value) { SetRowCellValue(rowHandle, column?.FieldName, value); }
        public void SetRowCellValue(int rowHandle, string fieldName, object value)
        {
            var row = GetRow(rowHandle);
            if (row is DataRowView drv) drv[fieldName] = value;
            else if (row != null) TypeDescriptor.GetProperties(row)[fieldName]?.SetValue(row, value);
        }
        public void SetFocusedRowCellValue(GridColumn column, object value) { SetRowCellValue(FocusedRowHandle, column, value); }
        public void SetFocusedRowCellValue(string fieldName, object value) { SetRowCellValue(FocusedRowHandle, fieldName, value); }
        public int[] GetSelectedRows()
        {
            var l = new List<int>();
            if (GridControl != null) foreach (DataGridViewRow r in GridControl.SelectedRows) l.Add(r.Index);
            if (l.Count == 0 && FocusedRowHandle >= 0) l.Add(FocusedRowHandle);
            l.Sort();
            return l.ToArray();
        }
        public int SelectedRowsCount { get { return GetSelectedRows().Length; } }
        public void SelectRow(int rowHandle) { if (IsValidRowHandle(rowHandle)) GridControl.Rows[rowHandle].Selected = true; }
        public void SelectAll() { GridControl?.SelectAll(); }
        public void ClearSelection() { GridControl?.ClearSelection(); }
        public void MoveFirst() { FocusedRowHandle = 0; }
        public void MoveNext() { FocusedRowHandle = FocusedRowHandle + 1; }
        /// <summary>
        /// HideEditor, ClearSorting, ShowFindPanel and ApplyFindFilter do nothing in this stub;
        /// DevExpress closes the active editor, removes sorting, shows the find panel and filters
        /// by the text.
        /// </summary>
        public void HideEditor() { }
        public void ClearColumnsFilter() { ActiveFilterString = null; }
        public void ClearSorting() { }
        public void ShowFindPanel() { }
        public void ApplyFindFilter(string text) { }
        public void PopulateColumns() { PopulateColumns(DataSource); }
        public void PopulateColumns(object dataSource)
        {
            var cv = this as ColumnView;
            if (cv == null || dataSource == null) return;
            cv.Columns.Clear();
            foreach (PropertyDescriptor p in ListBindingHelper.GetListItemProperties(ListBindingHelper.GetList(dataSource, GridControl?.DataMember ?? ""))) cv.Columns.AddVisible(p.Name);
        }
        public virtual void BestFitColumns() { GridControl?.AutoResizeColumns(); }
        /// <summary>
        /// The row limit is ignored in this stub, so every row is measured.
        /// </summary>
        public void BestFitColumns(bool useRowsLimit) { BestFitColumns(); }
        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event SelectionChangedEventHandler SelectionChanged;
        /// <summary>
        /// CellValueChanged, ColumnFilterChanged, ShownEditor and HiddenEditor are never raised by
        /// this stub; DevExpress raises them as cell values change, the filter changes and editors
        /// open or close.
        /// </summary>
        public event CellValueChangedEventHandler CellValueChanged;
        public event EventHandler ColumnFilterChanged;
        public event EventHandler ShownEditor;
        public event EventHandler HiddenEditor;
        int lastFocused = -1;
        internal void RaiseFocusedRowChanged()
        {
            int now = FocusedRowHandle;
            if (now == lastFocused) return;
            var e = new FocusedRowChangedEventArgs(lastFocused, now);
            lastFocused = now;
            FocusedRowChanged?.Invoke(this, e);
        }
        internal void RaiseSelectionChanged() { SelectionChanged?.Invoke(this, new SelectionChangedEventArgs()); }
    }
}

namespace DevExpress.XtraGrid
{
    public partial class StyleFormatConditionCollection : List<StyleFormatCondition>
    {
        public void AddRange(params StyleFormatCondition[] c) { base.AddRange(c); }
    }
}
