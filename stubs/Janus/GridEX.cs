// Stands in for Janus GridEX (Janus.Windows.GridEX): the grid is a plain DataGridView; only the members
// that the callers use are here.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Janus.Windows.Common.Layouts
{
    public class JanusLayoutReference
    {
        public JanusLayoutReference(string path) { Path = path; }
        public string Path { get; }
        public object Instance { get; set; }
    }
}

namespace Janus.Windows.GridEX
{
    public enum AggregateFunction { None, Count, Sum, Average, Min, Max }
    public enum BackgroundImageDrawMode { Tile, Stretch, CenterTile, CenterJustified, CenterScaleAspectRatio, OntoHeader }
    public enum BorderStyle { None, FixedSingle, Flat, Raised, Sunken }
    public enum CardViewGridlines { None, Inner, Both }
    public enum CellToolTip { None, Data, Cell, Display }
    public enum EnterKeyBehavior { None, AddRow, ExitCell, MoveToNextCell, MoveToNextColumn, MoveToNextField, NextCell }
    public enum ExpandBoxStyle { ExpandButton, Glyphs, Hover, Office2007, SquareBox, Triangle }
    public enum FilterMode { None, Automatic, Excel2007, Manual }
    public enum FilterRowButtonStyle { None, ConditionOperatorDropDown }
    public enum FilterRowUpdateMode { WhenValueChanges, WhenCellLeaves }
    public enum FocusCellDisplayMode { AlwaysHighlight, UseSelectedFormatStyle }
    public enum FocusStyle { None, Dotted, ItemFocus, Solid }
    public enum GridLineStyle { Solid, Dotted }
    public enum GridLines { None, Horizontal, Vertical, Both }
    public enum GroupRowVisualStyle { BoldOnly, GroupByBoxOnly, Outlook2003, UseControlStyle, UseRowStyle }
    public enum HideSelection { Highlight, HighlightInactive }
    public enum ImageHorizontalAlignment { Empty, Near, Center, Far }
    public enum ImageVerticalAlignment { Empty, Near, Center, Far }
    public enum InheritableBoolean { Default, False, True }
    public enum InvalidValueAction { Discard, ShowMessage }
    public enum ScrollBars { None, Automatic, Both, Horizontal, Vertical }
    public enum SelectionMode { SingleSelection, MultipleSelection }
    public enum TextAlignment { Empty, Near, Center, Far }
    public enum TotalRowPosition { BottomFixed, BottomScrollable }
    public enum TriState { Empty, False, True }
    public enum View { TableView, CardView }
    public enum VisualStyle { Standard, Office2003, Office2007 }
    public enum CellButtonDisplayMode { Always, OnCurrentCell }
    public enum ButtonStyle { NoButton, PushButton, Ellipsis }
    public enum EditType { NoEdit, TextBox, CheckBox, NumericUpDown, Combo }
    public enum FormatMode { UseStringFormat, UseIFormattable }
    public enum ColumnType { Text, CheckBox, Image }
    public enum RowType { Record, GroupHeader, TotalRow }

    public class GridEXFormatStyle
    {
        public Color BackColor { get; set; }
        public Color BackColorGradient { get; set; }
        public Color ForeColor { get; set; }
        public Font Font { get; set; }
        public TriState FontBold { get; set; }
        public Image BackgroundImage { get; set; }
        public BackgroundImageDrawMode BackgroundImageDrawMode { get; set; }
        public ImageHorizontalAlignment ImageHorizontalAlignment { get; set; }
        public ImageVerticalAlignment ImageVerticalAlignment { get; set; }
        public TextAlignment LineAlignment { get; set; }
        public TextAlignment TextAlignment { get; set; }
    }

    public class GridEXLayout
    {
        public string Description { get; set; }
        public bool IsCurrentLayout { get; set; }
        public string Key { get; set; }
        public string LayoutString { get; set; }
        public List<Common.Layouts.JanusLayoutReference> LayoutReferences { get; } = new List<Common.Layouts.JanusLayoutReference>();
    }

    public class GridEXLayoutCollection : List<GridEXLayout> { }

    public class GridEXColumn
    {
        public GridEXColumn() { }
        public GridEXColumn(string key) { Key = key; DataMember = key; Caption = key; }
        public GridEXColumn(string key, ColumnType columnType) : this(key) { ColumnType = columnType; }
        public string Key { get; set; }
        public string Caption { get; set; }
        public string DataMember { get; set; }
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        public int Width { get; set; } = 100;
        public int Position { get; set; }
        public CellButtonDisplayMode ButtonDisplayMode { get; set; }
        public Image ButtonImage { get; set; }
        public ButtonStyle ButtonStyle { get; set; }
        public string ButtonToolTipText { get; set; }
        public EditType EditType { get; set; }
        public ColumnType ColumnType { get; set; }
        public FormatMode FormatMode { get; set; }
        public string FormatString { get; set; }
        public string InputMask { get; set; }
        public InvalidValueAction InvalidValueAction { get; set; }
        public decimal UpDownMaximum { get; set; }
        public bool Selectable { get; set; } = true;
        public AggregateFunction AggregateFunction { get; set; }
    }

    public class GridEXColumnCollection : List<GridEXColumn>
    {
        public GridEXColumn this[string key] => Find(c => c.Key == key);
        public GridEXColumn Add(string key) { var c = new GridEXColumn(key); Add(c); return c; }
    }

    public class GridEXSortKeyCollection : List<object> { }

    public class GridEXTable
    {
        public InheritableBoolean AllowEdit { get; set; }
        public GridEXColumnCollection Columns { get; } = new GridEXColumnCollection();
        public GridEXSortKeyCollection SortKeys { get; } = new GridEXSortKeyCollection();
    }

    public class GridEXCell
    {
        internal GridEXCell(GridEXRow row, GridEXColumn column) { Row = row; Column = column; }
        public GridEXRow Row { get; }
        public GridEXColumn Column { get; }
        public object Value
        {
            // Value works only when the row is bound to a DataRowView. For any other data source
            // it gives null and ignores writes, and the row's Delete, BeginEdit and EndEdit do
            // nothing, unlike GridEX.
            get => Row.DataRow is DataRowView drv && Column != null ? drv[Column.DataMember] : null;
            set { if (Row.DataRow is DataRowView drv && Column != null) drv[Column.DataMember] = value; }
        }
        public string Text => Convert.ToString(Value);
    }

    public class GridEXCellCollection
    {
        private readonly GridEXRow row;
        internal GridEXCellCollection(GridEXRow row) { this.row = row; }
        public GridEXCell this[string key] => new GridEXCell(row, row.Grid.RootTable.Columns[key] ?? new GridEXColumn(key));
        public GridEXCell this[int index] => new GridEXCell(row, row.Grid.RootTable.Columns[index]);
        public GridEXCell this[GridEXColumn column] => new GridEXCell(row, column);
    }

    public class GridEXRow
    {
        internal GridEXRow(GridEX grid, int index, object dataRow) { Grid = grid; RowIndex = index; DataRow = dataRow; Cells = new GridEXCellCollection(this); }
        internal GridEX Grid { get; }
        public int RowIndex { get; }
        public int Position => RowIndex;
        public object DataRow { get; }
        public RowType RowType { get; set; } = RowType.Record;
        public GridEXCellCollection Cells { get; }
        public void Delete() { (DataRow as DataRowView)?.Delete(); }
        public void BeginEdit() { (DataRow as DataRowView)?.BeginEdit(); }
        public void EndEdit() { (DataRow as DataRowView)?.EndEdit(); }
    }

    /// <summary>A selected row of the grid.</summary>
    public class GridEXSelectedItem
    {
        private readonly GridEXRow row;
        internal GridEXSelectedItem(GridEXRow row) { this.row = row; }
        public GridEXRow GetRow() => row;
    }

    public class RowLoadEventArgs : EventArgs
    {
        public RowLoadEventArgs(GridEXRow row) { Row = row; }
        public GridEXRow Row { get; }
    }
    public delegate void RowLoadEventHandler(object sender, RowLoadEventArgs e);

    public class RowActionEventArgs : EventArgs
    {
        public RowActionEventArgs(GridEXRow row) { Row = row; }
        public GridEXRow Row { get; }
    }
    public delegate void RowActionEventHandler(object sender, RowActionEventArgs e);

    public class ColumnActionEventArgs : EventArgs
    {
        public ColumnActionEventArgs(GridEXColumn column) { Column = column; }
        public GridEXColumn Column { get; }
    }
    public delegate void ColumnActionEventHandler(object sender, ColumnActionEventArgs e);

    /// <summary>The grid: a DataGridView bound to DataSource.</summary>
    public class GridEX : DataGridView
    {
        public event RowLoadEventHandler FormattingRow;
        public event RowActionEventHandler RowDoubleClick;
        /// <summary>
        /// Nothing in this stub raises ColumnButtonClick, and columns show no buttons. GridEX
        /// raises it when a column's button is clicked.
        /// </summary>
        public event ColumnActionEventHandler ColumnButtonClick;

        public GridEX()
        {
            AutoGenerateColumns = true;
            AllowUserToAddRows = false; // GridEX shows no new-record row unless asked to (AllowAddNew)
            CellDoubleClick += (s, e) => { if (e.RowIndex >= 0) RowDoubleClick?.Invoke(this, new RowActionEventArgs(GetRow(e.RowIndex))); };
            RowPrePaint += (s, e) => FormattingRow?.Invoke(this, new RowLoadEventArgs(GetRow(e.RowIndex)));
        }

        public InheritableBoolean AllowEdit { get => ReadOnly ? InheritableBoolean.False : InheritableBoolean.True; set => ReadOnly = value == InheritableBoolean.False; }
        /// <summary>
        /// AlternatingColors and the display properties after it up to VisualStyle, Layouts among
        /// them, only store their values, except RowHeaders and SelectionMode. Unlike GridEX,
        /// setting them changes nothing on screen. The new BorderStyle and ScrollBars hide the
        /// DataGridView ones rather than set them.
        /// </summary>
        public bool AlternatingColors { get; set; }
        public new BorderStyle BorderStyle { get; set; }
        public GridEXFormatStyle CardCaptionFormatStyle { get; } = new GridEXFormatStyle();
        public GridEXFormatStyle CardColumnHeaderFormatStyle { get; } = new GridEXFormatStyle();
        public GridEXFormatStyle FocusCellFormatStyle { get; } = new GridEXFormatStyle();
        public GridEXFormatStyle SelectedFormatStyle { get; } = new GridEXFormatStyle();
        public GridEXFormatStyle SelectedInactiveFormatStyle { get; } = new GridEXFormatStyle();
        public GridEXFormatStyle TotalRowFormatStyle { get; } = new GridEXFormatStyle();
        public string CardCaptionPrefix { get; set; }
        public bool CardHeaders { get; set; }
        public int CardInnerSpacing { get; set; }
        public int CardSpacing { get; set; }
        public CardViewGridlines CardViewGridlines { get; set; }
        public int CardWidth { get; set; }
        public CellToolTip CellToolTip { get; set; }
        public bool DynamicFiltering { get; set; }
        public EnterKeyBehavior EnterKeyBehavior { get; set; }
        public bool ExpandableCards { get; set; }
        public InheritableBoolean ExpandableGroups { get; set; }
        public FilterMode FilterMode { get; set; }
        public FilterRowButtonStyle FilterRowButtonStyle { get; set; }
        public FilterRowUpdateMode FilterRowUpdateMode { get; set; }
        public FocusCellDisplayMode FocusCellDisplayMode { get; set; }
        public FocusStyle FocusStyle { get; set; }
        public GridLineStyle GridLineStyle { get; set; }
        public GridLines GridLines { get; set; }
        public bool GroupByBoxVisible { get; set; }
        public ExpandBoxStyle GroupExpandBoxStyle { get; set; }
        public GroupRowVisualStyle GroupRowVisualStyle { get; set; }
        public HideSelection HideSelection { get; set; }
        public bool Hierarchical { get; set; }
        public TriState IsCurrentCellHighlight { get; set; }
        public GridEXLayoutCollection Layouts { get; } = new GridEXLayoutCollection();
        public new InheritableBoolean RowHeaders { get => RowHeadersVisible ? InheritableBoolean.True : InheritableBoolean.False; set => RowHeadersVisible = value == InheritableBoolean.True; }
        public new ScrollBars ScrollBars { get; set; }
        public new SelectionMode SelectionMode { get => MultiSelect ? SelectionMode.MultipleSelection : SelectionMode.SingleSelection; set => MultiSelect = value == SelectionMode.MultipleSelection; }
        public InheritableBoolean TableHeaders { get; set; }
        public InheritableBoolean TotalRow { get; set; }
        public TotalRowPosition TotalRowPosition { get; set; }
        public Color TreeLineColor { get; set; }
        public bool UseGroupRowSelector { get; set; }
        public View View { get; set; }
        public VisualStyle VisualStyle { get; set; }
        /// <summary>
        /// Unlike GridEX, columns added or changed in RootTable (Caption, Visible, Width, EditType)
        /// do not reach the screen. The shown columns are those the DataGridView generates from
        /// DataSource.
        /// </summary>
        public GridEXTable RootTable { get; } = new GridEXTable();
        public GridEXTable[] Tables => new[] { RootTable };
        public int RecordCount => Rows.Count;
        public List<GridEXSelectedItem> SelectedItems
        {
            get
            {
                var itens = new List<GridEXSelectedItem>();
                // DataGridView.SelectedRows lists only whole selected rows, so selecting single
                // cells leaves this empty. GridEX gives the row of the selected cell.
                foreach (DataGridViewRow r in SelectedRows) itens.Add(new GridEXSelectedItem(GetRow(r.Index)));
                return itens;
            }
        }
        public void ClearStructure() { RootTable.Columns.Clear(); Columns.Clear(); }

        public int RowCount => Rows.Count;
        public int Row { get => CurrentCell?.RowIndex ?? -1; set { if (value >= 0 && value < Rows.Count && ColumnCount > 0) CurrentCell = Rows[value].Cells[0]; } }
        public int Col { get => CurrentCell?.ColumnIndex ?? -1; set { if (Row >= 0 && value >= 0 && value < ColumnCount) CurrentCell = Rows[Row].Cells[value]; } }
        public new GridEXRow CurrentRow => Row < 0 ? null : GetRow(Row);
        /// <summary>
        /// Unlike GridEX, this is a new column built from the bound property name, not the
        /// RootTable column. Its Tag, Width and other settings are lost.
        /// </summary>
        public GridEXColumn CurrentColumn => Col < 0 ? null : new GridEXColumn(Columns[Col].DataPropertyName);

        public GridEXRow GetRow() => CurrentRow;
        public GridEXRow GetRow(int index) => index < 0 || index >= Rows.Count ? null : new GridEXRow(this, index, Rows[index].DataBoundItem);
        /// <summary>
        /// Gives the selected rows, not the rows whose check box is ticked as in GridEX.
        /// </summary>
        public GridEXRow[] GetCheckedRows()
        {
            var rows = new List<GridEXRow>();
            foreach (DataGridViewRow r in SelectedRows) rows.Add(GetRow(r.Index));
            return rows.ToArray();
        }

        public bool UpdateData() { EndEdit(); return true; }
        /// <summary>
        /// Only repaints, whereas GridEX re-reads the rows from the data source.
        /// </summary>
        public void Refetch() => Refresh();
        /// <summary>
        /// Copies the columns the DataGridView has already generated, so before binding RootTable
        /// ends up empty. GridEX reads the structure from the data source.
        /// </summary>
        public void RetrieveStructure()
        {
            RootTable.Columns.Clear();
            foreach (DataGridViewColumn c in Columns) RootTable.Columns.Add(new GridEXColumn(c.DataPropertyName) { Caption = c.HeaderText });
        }
        public void MoveFirst() => Row = 0;
        public void AutoSizeColumns() => AutoResizeColumns();
        public void AutoSizeColumns(GridEXTable table) => AutoResizeColumns();
        public void ApplicationVisualStyles() { }
    }

    /// <summary>Prints the grid's rows as text lines.</summary>
    public class GridEXPrintDocument : PrintDocument
    {
        public GridEX GridEX { get; set; }
        public string PageHeaderCenter { get; set; }
        public string PageFooterCenter { get; set; }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            using (var font = new Font("Courier New", 8))
            {
                float y = e.MarginBounds.Top;
                e.Graphics.DrawString(PageHeaderCenter ?? "", font, Brushes.Black, e.MarginBounds.Left, y);
                y += font.Height * 2;
                if (GridEX != null)
                    foreach (DataGridViewRow r in GridEX.Rows)
                    {
                        var campos = new List<string>();
                        foreach (DataGridViewCell c in r.Cells) campos.Add(Convert.ToString(c.Value));
                        e.Graphics.DrawString(string.Join(" | ", campos), font, Brushes.Black, e.MarginBounds.Left, y);
                        y += font.Height;
                    }
                e.Graphics.DrawString(PageFooterCenter ?? "", font, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom);
            }
            // Everything goes on one page with no page breaks, so rows below the bottom margin are
            // cut off, unlike GridEX's paged printing.
            e.HasMorePages = false;
        }
    }
}
