// Stand-in for DevExpress.XtraLayout (layout control, groups, items): the layout control is a plain Panel
// that shows its controls where the designer placed them; items keep their settings and hide their control.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.XtraLayout.Utils
{
    public enum LayoutVisibility { Always, Never, OnlyInCustomization, OnlyInRuntime }
    public enum LayoutType { Horizontal, Vertical }
    public enum InsertType { Left, Top, Right, Bottom }

    public partial struct Padding
    {
        public Padding(int all) { Left = Top = Right = Bottom = all; }
        public Padding(int left, int right, int top, int bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public int Left { get; set; }
        public int Right { get; set; }
        public int Top { get; set; }
        public int Bottom { get; set; }
        public int All { get { return Left; } set { Left = Right = Top = Bottom = value; } }
        public static Padding Empty { get { return new Padding(0); } }
    }
}

namespace DevExpress.XtraLayout
{
    public enum ItemDragDropMode { Default, Allow, Disable }
    public enum SizeConstraintsType { Default, SupportHorzAlignment, Custom }

    public partial class OptionsItemText
    {
        public int TextToControlDistance { get; set; }
    }
    public partial class OptionsItemCustomization
    {
        public ItemDragDropMode AllowDrag { get; set; }
        public ItemDragDropMode AllowDrop { get; set; }
    }
    public partial class OptionsPrintItem
    {
        public AppearanceObject AppearanceGroupCaption { get; } = new AppearanceObject();
        public AppearanceObject AppearanceItemCaption { get; } = new AppearanceObject();
    }
    public partial class TabPageAppearances
    {
        public AppearanceObject Header { get; } = new AppearanceObject();
        public AppearanceObject HeaderActive { get; } = new AppearanceObject();
        public AppearanceObject HeaderDisabled { get; } = new AppearanceObject();
        public AppearanceObject HeaderHotTracked { get; } = new AppearanceObject();
        public AppearanceObject PageClient { get; } = new AppearanceObject();
    }

    public partial class BaseLayoutItem : Component, ISupportInitialize
    {
        LayoutVisibility visibility;
        public void BeginInit() { }
        public void EndInit() { }
        public string Name { get; set; }
        /// <summary>
        /// Item captions are not drawn in this stub; DevExpress shows an item's Text as a label
        /// beside its control.
        /// </summary>
        public string Text { get; set; }
        public string CustomizationFormText { get; set; }
        public object Tag { get; set; }
        /// <summary>
        /// Location and size are only stored in this stub and never place the control; DevExpress
        /// arranges each item's control by them.
        /// </summary>
        public Point Location { get; set; }
        public Size Size { get; set; }
        public Size MinSize { get; set; }
        public Size MaxSize { get; set; }
        public int Width { get { return Size.Width; } set { Size = new Size(value, Size.Height); } }
        public int Height { get { return Size.Height; } set { Size = new Size(Size.Width, value); } }
        public SizeConstraintsType SizeConstraintsType { get; set; }
        public DevExpress.XtraLayout.Utils.Padding Padding { get; set; }
        public DevExpress.XtraLayout.Utils.Padding Spacing { get; set; }
        public Locations TextLocation { get; set; }
        public Size TextSize { get; set; }
        public bool TextVisible { get; set; } = true;
        public bool AllowHotTrack { get; set; }
        public bool AllowHtmlStringInCaption { get; set; }
        public OptionsItemText OptionsItemText { get; } = new OptionsItemText();
        public OptionsItemCustomization OptionsCustomization { get; } = new OptionsItemCustomization();
        public OptionsPrintItem OptionsPrint { get; } = new OptionsPrintItem();
        public AppearanceObject AppearanceItemCaption { get; } = new AppearanceObject();
        public LayoutControlGroup Parent { get; internal set; }
        public LayoutVisibility Visibility { get { return visibility; } set { visibility = value; OnVisibilityChanged(value == LayoutVisibility.Always || value == LayoutVisibility.OnlyInRuntime); } }
        public bool Visible { get { return visibility == LayoutVisibility.Always || visibility == LayoutVisibility.OnlyInRuntime; } }
        protected virtual void OnVisibilityChanged(bool visible) { }
        public void RestoreFromCustomization() { Visibility = LayoutVisibility.Always; }
        /// <summary>
        /// The position arguments are ignored in this stub, so only visibility is restored;
        /// DevExpress also inserts the item beside baseItem.
        /// </summary>
        public void RestoreFromCustomization(BaseLayoutItem baseItem, InsertType type) { Visibility = LayoutVisibility.Always; }
    }

    public partial class LayoutControlItem : BaseLayoutItem
    {
        public LayoutControlItem() { }
        public LayoutControlItem(LayoutControl layoutControl, Control control) { Control = control; }
        public Control Control { get; set; }
        public DevExpress.XtraEditors.ImageOptions ImageOptions { get; } = new DevExpress.XtraEditors.ImageOptions();
        protected override void OnVisibilityChanged(bool visible) { if (Control != null) Control.Visible = visible; }
    }

    public partial class EmptySpaceItem : BaseLayoutItem { }
    public partial class SimpleSeparator : BaseLayoutItem { }
    public partial class SimpleLabelItem : BaseLayoutItem { }
    public partial class SplitterItem : BaseLayoutItem { }

    public partial class LayoutGroupItemCollection : List<BaseLayoutItem>
    {
        readonly LayoutControlGroup owner;
        public LayoutGroupItemCollection(LayoutControlGroup owner) { this.owner = owner; }
        public new void Add(BaseLayoutItem item) { item.Parent = owner; base.Add(item); }
        public void AddRange(params BaseLayoutItem[] items) { foreach (var i in items) Add(i); }
    }

    public partial class LayoutControlGroup : BaseLayoutItem
    {
        public LayoutControlGroup() { Items = new LayoutGroupItemCollection(this); }
        public LayoutGroupItemCollection Items { get; }
        public bool ExpandButtonVisible { get; set; }
        /// <summary>
        /// Expanded is only stored in this stub; DevExpress collapses the group's contents when it
        /// is false.
        /// </summary>
        public bool Expanded { get; set; } = true;
        public bool GroupBordersVisible { get; set; } = true;
        public DefaultBoolean EnableIndentsWithoutBorders { get; set; }
        public bool AllowDropGroup { get; set; }
        public LayoutType DefaultLayoutType { get; set; }
        public DevExpress.XtraEditors.ImageOptions CaptionImageOptions { get; } = new DevExpress.XtraEditors.ImageOptions();
        public AppearanceObject AppearanceGroup { get; } = new AppearanceObject();
        public TabPageAppearances AppearanceTabPage { get; } = new TabPageAppearances();
        public LayoutControlItem AddItem(string text, Control control) { var i = new LayoutControlItem { Text = text, Control = control }; Items.Add(i); return i; }
        public LayoutControlItem AddItem(string text) { var i = new LayoutControlItem { Text = text }; Items.Add(i); return i; }
        public BaseLayoutItem AddItem(BaseLayoutItem item) { Items.Add(item); return item; }
        public LayoutControlGroup AddGroup(string text) { var g = new LayoutControlGroup { Text = text }; Items.Add(g); return g; }
        public void Remove(BaseLayoutItem item) { Items.Remove(item); }
        public void BeginUpdate() { }
        public void EndUpdate() { }
        protected override void OnVisibilityChanged(bool visible) { foreach (var i in Items) i.Visibility = visible ? LayoutVisibility.Always : LayoutVisibility.Never; }
    }

    public partial class TabbedControlGroup : LayoutControlGroup
    {
        public TabbedGroupPages TabPages { get; } = new TabbedGroupPages();
        /// <summary>
        /// Setting the selected page does not show it in this stub: only EndInit brings its
        /// controls to front, and SelectedPageChanged is never raised, unlike DevExpress.
        /// </summary>
        public LayoutControlGroup SelectedTabPage { get; set; }
        public int SelectedTabPageIndex { get { return TabPages.IndexOf(SelectedTabPage); } set { SelectedTabPage = value >= 0 && value < TabPages.Count ? TabPages[value] : null; } }
        public event DevExpress.XtraTab.TabPageChangedEventHandler SelectedPageChanged;
    }

    // The designer adds the pages as a BaseLayoutItem() array.
    public class TabbedGroupPages : List<LayoutControlGroup>
    {
        public void AddRange(BaseLayoutItem[] items) { foreach (var i in items) Add((LayoutControlGroup)i); }
    }

    public partial class OptionsCustomizationForm
    {
        public Rectangle? DesignTimeCustomizationFormPositionAndSize { get; set; }
        public bool ShowPropertyGrid { get; set; }
    }
    public partial class OptionsFocus
    {
        public bool AllowFocusControlOnLabelClick { get; set; }
        public bool MoveFocusRightToLeft { get; set; }
    }
    public partial class OptionsView
    {
        public bool AllowHotTrack { get; set; }
    }

    public partial class PopupMenuShowingEventArgs : EventArgs
    {
        public DevExpress.Utils.Menu.DXPopupMenu Menu { get; set; }
        public HitInfo.BaseLayoutItemHitInfo HitInfo { get; set; }
        public Point Point { get; set; }
        public bool Allow { get; set; } = true;
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public partial class LayoutControl : Panel, ISupportInitialize
    {
        LayoutControlGroup root;
        public void BeginInit() { }
        public void EndInit() { SelectedTabsToFront(Root); }

        /// <summary>A tabbed group's pages share one place: the selected page's controls are shown on top.</summary>
        static void SelectedTabsToFront(LayoutControlGroup g)
        {
            foreach (var i in g.Items)
            {
                if (i is TabbedControlGroup tabs && tabs.SelectedTabPage != null) foreach (var s in tabs.SelectedTabPage.Items) (s as LayoutControlItem)?.Control?.BringToFront();
                if (i is LayoutControlGroup sub) SelectedTabsToFront(sub);
            }
        }
        public LayoutControlGroup Root { get { return root ?? (root = new LayoutControlGroup { Name = "Root" }); } set { root = value; } }
        public List<BaseLayoutItem> HiddenItems { get; } = new List<BaseLayoutItem>();
        public object Images { get; set; }
        public object MenuManager { get; set; }
        public OptionsCustomizationForm OptionsCustomizationForm { get; } = new OptionsCustomizationForm();
        public OptionsFocus OptionsFocus { get; } = new OptionsFocus();
        public OptionsView OptionsView { get; } = new OptionsView();
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
        public bool AllowCustomization { get; set; } = true;
        public void BeginUpdate() { SuspendLayout(); }
        public void EndUpdate() { ResumeLayout(); }
        /// <summary>
        /// Saving and restoring a layout, and BestFit, do nothing in this stub; DevExpress writes,
        /// reads and resizes the layout.
        /// </summary>
        public void SaveLayoutToXml(string path) { }
        public void RestoreLayoutFromXml(string path) { }
        public void SaveLayoutToStream(System.IO.Stream s) { }
        public void RestoreLayoutFromStream(System.IO.Stream s) { }
        public void BestFit() { }
        public LayoutControlItem GetItemByControl(Control control) { return Find(Root, control); }
        static LayoutControlItem Find(LayoutControlGroup g, Control c)
        {
            foreach (var i in g.Items)
            {
                if (i is LayoutControlItem li && li.Control == c) return li;
                if (i is LayoutControlGroup sub) { var r = Find(sub, c); if (r != null) return r; }
                if (i is TabbedControlGroup tabs) foreach (var page in tabs.TabPages) { var r = Find(page, c); if (r != null) return r; }
            }
            return null;
        }
        /// <summary>
        /// Never raised in this stub; DevExpress raises it before showing its context menu.
        /// </summary>
        public event PopupMenuShowingEventHandler PopupMenuShowing;
    }
}

namespace DevExpress.XtraLayout.HitInfo
{
    public partial class BaseLayoutItemHitInfo
    {
        public BaseLayoutItem Item { get; set; }
        public bool IsGroup { get { return Item is LayoutControlGroup; } }
    }
}
