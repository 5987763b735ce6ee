// Stand-in for DevExpress.XtraVerticalGrid (property grid) and DevExpress.XtraTreeList (tree list): the
// members 009 uses. The property grid is the Windows Forms PropertyGrid; the tree list is a ListView
// in details view whose nodes hold their cell values.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraVerticalGrid.Rows
{
    public partial class RowProperties { public string Caption { get; set; } }
    public partial class BaseRow
    {
        public RowProperties Properties { get; } = new RowProperties();
        public BaseRow ParentRow { get; set; }
        public DevExpress.Utils.AppearanceObject Appearance { get; } = new DevExpress.Utils.AppearanceObject();
        public bool Visible { get; set; } = true;
    }
}

namespace DevExpress.XtraVerticalGrid
{
    using DevExpress.XtraVerticalGrid.Rows;
    public abstract partial class RowOperation { public abstract void Execute(BaseRow row); }
    public partial class VGridRowsIterator
    {
        internal readonly List<BaseRow> Rows = new List<BaseRow>();
        /// <summary>
        /// Runs the operation only on the rows in this object's own list, not on the grid's rows as
        /// DevExpress does, so it does nothing unless something has added rows to that list.
        /// </summary>
        public void DoOperation(RowOperation operation) { foreach (var r in Rows.ToArray()) operation.Execute(r); }
    }
    public partial class PropertyGridOptionsBehavior { public bool AllowDynamicRowLoading { get; set; } public bool UseDefaultEditorsCollection { get; set; } }
    public partial class PropertyGridOptionsFind { public string FindFilterColumns { get; set; } }
    public partial class PropertyGridOptionsView { public int MinRowAutoHeight { get; set; } }

    public partial class PropertyGridControl : PropertyGrid, ISupportInitialize
    {
        public PropertyGridControl() { SelectedObjectsChanged += (s, e) => DataSourceChanged?.Invoke(this, EventArgs.Empty); }
        public void BeginInit() { }
        public void EndInit() { }
        public VGridRowsIterator RowsIterator { get; } = new VGridRowsIterator();
        public PropertyGridOptionsBehavior OptionsBehavior { get; } = new PropertyGridOptionsBehavior();
        public PropertyGridOptionsFind OptionsFind { get; } = new PropertyGridOptionsFind();
        public PropertyGridOptionsView OptionsView { get; } = new PropertyGridOptionsView();
        public event EventHandler DataSourceChanged;
        /// <summary>
        /// Nothing in this stub raises this event, so no context menu handler runs, whereas
        /// DevExpress raises it when a row's menu is about to open.
        /// </summary>
        public event DevExpress.XtraVerticalGrid.Events.PopupMenuShowingEventHandler PopupMenuShowing;
    }
    public partial class PropertyDescriptionControl : Panel { public PropertyGridControl PropertyGrid { get; set; } }
}

namespace DevExpress.XtraVerticalGrid.Events
{
    public partial class PopupMenuShowingEventArgs : EventArgs
    {
        public DevExpress.XtraVerticalGrid.Rows.BaseRow Row { get; set; }
        public DevExpress.Utils.Menu.DXPopupMenu Menu { get; set; } = new DevExpress.Utils.Menu.DXPopupMenu();
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);
}

namespace DevExpress.XtraTreeList
{
    using DevExpress.XtraTreeList.Columns;
    using DevExpress.XtraTreeList.Nodes;
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public partial class TreeListOptionsBehavior { public bool Editable { get; set; } = true; public bool ReadOnly { get; set; } }
    public partial class TreeListOptionsCustomization
    {
        public bool AllowBandMoving { get; set; } public bool AllowBandResizing { get; set; } public bool AllowColumnMoving { get; set; }
        public bool AllowFilter { get; set; } public bool AllowQuickHideColumns { get; set; } public bool AllowSort { get; set; }
    }
    public partial class TreeListOptionsMenu { public bool EnableColumnMenu { get; set; } public bool EnableFooterMenu { get; set; } }
    public partial class TreeListOptionsNavigation { public bool AutoFocusNewNode { get; set; } }
    public partial class TreeListOptionsSelection { public bool EnableAppearanceFocusedCell { get; set; } }
    public partial class TreeListOptionsView { public DrawFocusRectStyle FocusRectStyle { get; set; } public bool ShowIndicator { get; set; } }

    public partial class TreeListColumnCollection : List<TreeListColumn>
    {
        readonly TreeList owner;
        public TreeListColumnCollection(TreeList owner) { this.owner = owner; }
        /// <summary>
        /// Only AddRange creates header columns, so a column added with the inherited Add never
        /// shows; every column is shown whatever its Visible is, unlike DevExpress, which hides
        /// invisible columns.
        /// </summary>
        public void AddRange(params TreeListColumn[] columns) { base.AddRange(columns); foreach (var c in columns) owner.HeaderColumns.Add(c.Caption, c.Width); }
    }
    public partial class TreeListNodes : List<TreeListNode>
    {
        readonly TreeList owner;
        public TreeListNodes(TreeList owner) { this.owner = owner; }
        /// <summary>
        /// Only this Remove also removes the row from the list view; Clear, RemoveAt and the other
        /// inherited methods leave rows on screen, unlike DevExpress, where they update the tree.
        /// </summary>
        public new void Remove(TreeListNode node) { base.Remove(node); owner.Items.Remove(node.ListItem); }
    }

    /// <summary>A details-view ListView: one row per node, one column per tree-list column.</summary>
    public partial class TreeList : ListView, ISupportInitialize
    {
        public TreeList() { View = View.Details; FullRowSelect = true; Columns = new TreeListColumnCollection(this); Nodes = new TreeListNodes(this); }
        internal ColumnHeaderCollection HeaderColumns { get { return base.Columns; } }
        public void BeginInit() { }
        public void EndInit() { }
        public new TreeListColumnCollection Columns { get; }
        public TreeListNodes Nodes { get; }
        public List<TreeListNode> Selection { get { var l = new List<TreeListNode>(); foreach (var n in Nodes) if (n.ListItem.Selected) l.Add(n); return l; } }
        public object SelectImageList { get; set; }
        public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
        public TreeListOptionsCustomization OptionsCustomization { get; } = new TreeListOptionsCustomization();
        public TreeListOptionsMenu OptionsMenu { get; } = new TreeListOptionsMenu();
        public TreeListOptionsNavigation OptionsNavigation { get; } = new TreeListOptionsNavigation();
        public TreeListOptionsSelection OptionsSelection { get; } = new TreeListOptionsSelection();
        public TreeListOptionsView OptionsView { get; } = new TreeListOptionsView();
        /// <summary>
        /// The parent is ignored and every node becomes a flat top-level row, with its values taken
        /// in column order rather than by FieldName, unlike DevExpress, which nests the node under
        /// its parent.
        /// </summary>
        public TreeListNode AppendNode(object[] values, TreeListNode parent)
        {
            var item = new ListViewItem(Array.ConvertAll(values, v => Convert.ToString(v)));
            var node = new TreeListNode(item, values);
            Nodes.Add(node); Items.Add(item);
            return node;
        }
    }
}

namespace DevExpress.XtraTreeList.Nodes
{
    using System.Windows.Forms;
    public partial class TreeListNode
    {
        readonly object[] values;
        internal readonly ListViewItem ListItem;
        internal TreeListNode(ListViewItem item, object[] values) { ListItem = item; this.values = values; }
        public object Tag { get; set; }
        public object this[int column] { get { return column < values.Length ? values[column] : null; } }
        public bool Selected { get { return ListItem.Selected; } set { ListItem.Selected = value; } }
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    public partial class TreeListColumn
    {
        public string Caption { get; set; }
        public string FieldName { get; set; }
        public string Name { get; set; }
        public bool Visible { get; set; }
        public int VisibleIndex { get; set; }
        public int Width { get; set; } = 75;
        public DevExpress.XtraGrid.ColumnSortMode SortMode { get; set; }
        public SortOrder SortOrder { get; set; }
    }
}
