// Stand-in for DevExpress.XtraBars (bar manager, bar items, popup menus, dock controls): items hold their
// settings and raise ItemClick; menus and bars show them through plain ToolStrip items.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars
{
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }
    public enum BarButtonStyle { Default, Check, DropDown, CheckDropDown }
    public enum BarItemLinkAlignment { Default, Left, Right }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }
    public enum BarStaticItemSize { None, Content, Spring }
    public enum CheckBoxVisibility { None, BeforeText, AfterText }
    public enum MenuDrawMode { Default, LargeImagesText, SmallImagesText, LargeImagesTextDescription }
    public enum BarDockStyle { None, Left, Top, Right, Bottom, Standalone }
    public enum BarItemBorderStyle { None, Single, Raised, Lowered }

    public partial class BarItemImageOptions : DevExpress.XtraEditors.ImageOptions
    {
        public Image LargeImage { get; set; }
    }

    public partial class StateAppearances
    {
        public AppearanceObject Normal { get; } = new AppearanceObject();
        public AppearanceObject Hovered { get; } = new AppearanceObject();
        public AppearanceObject Pressed { get; } = new AppearanceObject();
        public AppearanceObject Disabled { get; } = new AppearanceObject();
    }

    public partial class BarShortcut
    {
        public BarShortcut() { }
        public BarShortcut(Keys key) { Key = key; }
        public BarShortcut(Keys key1, Keys key2) { Key = key1; SecondKey = key2; }
        public BarShortcut(Shortcut shortcut) { Key = (Keys)shortcut; }
        public Keys Key { get; set; }
        public Keys SecondKey { get; set; }
        public static BarShortcut Empty { get; } = new BarShortcut();
    }

    public partial class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public partial class BarItem : Component
    {
        string caption;
        bool enabled = true;
        readonly List<ToolStripItem> shownIn = new List<ToolStripItem>();
        public BarItem() { }
        public BarItem(BarManager manager, string caption) { Manager = manager; Caption = caption; manager?.Items.Add(this); }
        public string Caption { get { return caption; } set { caption = value; foreach (var t in shownIn) t.Text = value; } }
        public bool Enabled { get { return enabled; } set { enabled = value; foreach (var t in shownIn) t.Enabled = value; } }
        public int Id { get; set; }
        public string Name { get; set; }
        public object Tag { get; set; }
        public string Description { get; set; }
        public string Hint { get; set; }
        public Guid CategoryGuid { get; set; }
        public BarItemVisibility Visibility { get; set; }
        public BarItemImageOptions ImageOptions { get; } = new BarItemImageOptions();
        public Image Glyph { get { return ImageOptions.Image; } set { ImageOptions.Image = value; } }
        public Image LargeGlyph { get { return ImageOptions.LargeImage; } set { ImageOptions.LargeImage = value; } }
        public int ImageIndex { get { return ImageOptions.ImageIndex; } set { ImageOptions.ImageIndex = value; } }
        public Ribbon.RibbonItemStyles RibbonStyle { get; set; }
        public BarShortcut ItemShortcut { get; set; } = BarShortcut.Empty;
        public DefaultBoolean ShowItemShortcut { get; set; }
        public StateAppearances ItemAppearance { get; } = new StateAppearances();
        public SuperToolTip SuperTip { get; set; }
        public BarItemLinkAlignment Alignment { get; set; }
        public BarItemPaintStyle PaintStyle { get; set; }
        public bool AllowHtmlText { get; set; }
        public BarManager Manager { get; set; }
        public List<BarItemLink> Links { get; } = new List<BarItemLink>();
        public event ItemClickEventHandler ItemClick;
        public event DevExpress.XtraEditors.HyperlinkClickEventHandler HyperlinkClick;
        public void PerformClick() { PerformClick(null); }
        public virtual void PerformClick(BarItemLink link)
        {
            if (!Enabled) return;
            OnClick(link);
            var e = new ItemClickEventArgs(this, link);
            ItemClick?.Invoke(this, e);
            Manager?.RaiseItemClick(e);
        }
        protected virtual void OnClick(BarItemLink link) { }
        /// <summary>
        /// This method is empty in this stub. In DevExpress, Refresh repaints the item's links.
        /// </summary>
        public void Refresh() { }

        /// <summary>Makes a plain ToolStrip item that shows this bar item and raises its ItemClick.</summary>
        internal virtual ToolStripItem CreateToolStripItem(BarItemLink link)
        {
            var t = new ToolStripMenuItem(Caption, ImageOptions.Image) { Enabled = Enabled, Visible = Visibility != BarItemVisibility.Never, ToolTipText = Hint };
            t.Click += (s, e) => PerformClick(link);
            shownIn.Add(t);
            return t;
        }

        /// <summary>Gives a menu item a submenu that is filled anew each time it opens.</summary>
        internal static void FillOnOpening(ToolStripMenuItem t, Action<ToolStripItemCollection> fill)
        {
            t.DropDownItems.Add(new ToolStripSeparator());
            t.DropDownOpening += (s, e) => { t.DropDownItems.Clear(); fill(t.DropDownItems); };
        }
    }

    public partial class BarButtonItem : BarItem
    {
        bool down;
        public BarButtonItem() { }
        public BarButtonItem(BarManager manager, string caption) : base(manager, caption) { }
        public BarButtonItem(BarManager manager, string caption, int imageIndex) : base(manager, caption) { ImageIndex = imageIndex; }
        public BarButtonStyle ButtonStyle { get; set; }
        public PopupControl DropDownControl { get; set; }
        public bool ActAsDropDown { get; set; }
        public int GroupIndex { get; set; }
        public bool Down { get { return down; } set { if (down == value) return; down = value; DownChanged?.Invoke(this, new ItemClickEventArgs(this, null)); } }
        public event ItemClickEventHandler DownChanged;
        protected override void OnClick(BarItemLink link) { if (ButtonStyle == BarButtonStyle.Check || ButtonStyle == BarButtonStyle.CheckDropDown) Down = !Down; }
        /// <summary>A drop-down (popup menu or gallery) shows as the menu item's submenu.</summary>
        internal override ToolStripItem CreateToolStripItem(BarItemLink link)
        {
            var t = (ToolStripMenuItem)base.CreateToolStripItem(link);
            if (DropDownControl is PopupMenuBase p) FillOnOpening(t, p.FillToolStrip);
            return t;
        }
    }

    public partial class BarBaseButtonItem : BarButtonItem { }

    public partial class BarCheckItem : BarItem
    {
        bool isChecked;
        public BarCheckItem() { }
        public BarCheckItem(BarManager manager) { Manager = manager; }
        public BarCheckItem(BarManager manager, bool check) { Manager = manager; isChecked = check; }
        public bool Checked { get { return isChecked; } set { if (isChecked == value) return; isChecked = value; CheckedChanged?.Invoke(this, new ItemClickEventArgs(this, null)); } }
        public CheckBoxVisibility CheckBoxVisibility { get; set; }
        public int GroupIndex { get; set; }
        public CheckStyles CheckStyle { get; set; }
        public event ItemClickEventHandler CheckedChanged;
        protected override void OnClick(BarItemLink link) { Checked = !Checked; }
        internal override ToolStripItem CreateToolStripItem(BarItemLink link)
        {
            var t = (ToolStripMenuItem)base.CreateToolStripItem(link);
            t.Checked = Checked;
            CheckedChanged += (s, e) => t.Checked = Checked;
            return t;
        }
    }
    public enum CheckStyles { Standard, Radio }

    public partial class BarStaticItem : BarItem
    {
        public BarStaticItemSize AutoSize { get; set; }
        public int Width { get; set; }
        public StringAlignment TextAlignment { get; set; }
        public BarItemBorderStyle Border { get; set; }
    }

    public partial class BarHeaderItem : BarItem { }

    public partial class BarEditItem : BarItem
    {
        object editValue;
        public BarEditItem() { }
        public BarEditItem(BarManager manager, DevExpress.XtraEditors.Repository.RepositoryItem edit) { Manager = manager; Edit = edit; }
        public DevExpress.XtraEditors.Repository.RepositoryItem Edit { get; set; }
        public int EditWidth { get; set; }
        public object EditValue { get { return editValue; } set { if (Equals(editValue, value)) return; editValue = value; EditValueChanged?.Invoke(this, EventArgs.Empty); } }
        public event EventHandler EditValueChanged;
        public event EventHandler ShownEditor;
        public event EventHandler HiddenEditor;
    }

    public partial class BarListItem : BarItem
    {
        public List<string> Strings { get; } = new List<string>();
        public int ItemIndex { get; set; } = -1;
        public event ListItemClickEventHandler ListItemClick;
    }
    public partial class ListItemClickEventArgs : EventArgs
    {
        public ListItemClickEventArgs(BarListItem item, int index) { Item = item; Index = index; }
        public BarListItem Item { get; }
        public int Index { get; }
    }
    public delegate void ListItemClickEventHandler(object sender, ListItemClickEventArgs e);

    public partial class BarLinkContainerItem : BarItem
    {
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public LinkPersistInfoCollection LinksPersistInfo { get { return linksPersistInfo ?? (linksPersistInfo = new LinkPersistInfoCollection(ItemLinks)); } }
        LinkPersistInfoCollection linksPersistInfo;
        public event EventHandler Popup;
        public event EventHandler CloseUp;
        internal override ToolStripItem CreateToolStripItem(BarItemLink link)
        {
            var t = (ToolStripMenuItem)base.CreateToolStripItem(link);
            FillOnOpening(t, items => { Popup?.Invoke(this, EventArgs.Empty); ItemLinks.FillToolStrip(items); });
            return t;
        }
    }
    public partial class BarSubItem : BarLinkContainerItem
    {
        public BarSubItem() { }
        public BarSubItem(BarManager manager, string caption) : base() { Manager = manager; Caption = caption; }
        public MenuDrawMode MenuDrawMode { get; set; }
        public BarItemLink AddItem(BarItem item) { return ItemLinks.Add(item); }
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }
    }
    public partial class BarButtonGroup : BarLinkContainerItem { }
    public partial class BarDockingMenuItem : BarLinkContainerItem { }
    public partial class BarMdiChildrenListItem : BarLinkContainerItem { }
    public partial class SkinBarSubItem : BarSubItem { }
    public partial class SkinDropDownButtonItem : BarButtonItem { }
    public partial class SkinPaletteDropDownButtonItem : BarButtonItem { }

    public partial class BarItemLink
    {
        public BarItemLink(BarItem item) { Item = item; }
        public BarItem Item { get; }
        public bool BeginGroup { get; set; }
        public bool Visible { get; set; } = true;
        public string Caption { get { return Item.Caption; } set { Item.Caption = value; } }
        public BarItemPaintStyle PaintStyle { get; set; }
        public string KeyTip { get; set; }
        public Rectangle Bounds { get; set; }
        public BarItemLinkCollection Links { get; set; }
        /// <summary>
        /// This method is empty in this stub. In DevExpress, Focus moves keyboard focus to the
        /// link.
        /// </summary>
        public void Focus() { }
    }

    public partial class BarItemLinkCollection : List<BarItemLink>
    {
        public BarItemLink Add(BarItem item) { var l = new BarItemLink(item); base.Add(l); item.Links.Add(l); l.Links = this; return l; }
        public BarItemLink Add(BarItem item, bool beginGroup) { var l = Add(item); l.BeginGroup = beginGroup; return l; }
        public BarItemLink Add(BarItem item, bool beginGroup, string keyTip) { var l = Add(item, beginGroup); l.KeyTip = keyTip; return l; }
        public BarItemLink Add(BarItem item, string keyTip) { var l = Add(item); l.KeyTip = keyTip; return l; }
        public BarItemLink Insert(int index, BarItem item) { var l = new BarItemLink(item); base.Insert(index, l); item.Links.Add(l); l.Links = this; return l; }
        public void Remove(BarItem item) { RemoveAll(l => l.Item == item); }
        public int IndexOf(BarItem item) { return FindIndex(l => l.Item == item); }

        /// <summary>Shows the links as plain ToolStrip items.</summary>
        internal void FillToolStrip(ToolStripItemCollection items)
        {
            foreach (var link in this)
            {
                if (!link.Visible || link.Item.Visibility == BarItemVisibility.Never) continue;
                if (link.BeginGroup && items.Count > 0) items.Add(new ToolStripSeparator());
                items.Add(link.Item.CreateToolStripItem(link));
            }
        }
    }

    public partial class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) { Item = item; }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        /// <summary>
        /// This stub ignores userDefine and paintStyle. DevExpress applies the user-defined
        /// settings to the link.
        /// </summary>
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, bool beginGroup, BarItemPaintStyle paintStyle) { Item = item; BeginGroup = beginGroup; }
        /// <summary>
        /// This stub keeps only the item and beginGroup. It drops the key tip, visibility, width,
        /// caption and paint style, which DevExpress applies to the link.
        /// </summary>
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string keyTip, bool beginGroup, bool mostRecentlyUsed, bool visible, int width, string caption, BarItemPaintStyle paintStyle) { Item = item; BeginGroup = beginGroup; }
        public BarItem Item { get; }
        public bool BeginGroup { get; set; }
    }
    [Flags] public enum BarLinkUserDefines { None = 0, PaintStyle = 1, Caption = 2, Width = 4 }

    /// <summary>Designer-saved links; each one added also becomes a link of the owner's ItemLinks.</summary>
    public partial class LinkPersistInfoCollection : List<LinkPersistInfo>
    {
        readonly BarItemLinkCollection links;
        public LinkPersistInfoCollection() { }
        public LinkPersistInfoCollection(BarItemLinkCollection links) { this.links = links; }
        public void AddRange(params LinkPersistInfo[] infos)
        {
            base.AddRange(infos);
            if (links != null) foreach (var i in infos) if (i.Item != null) links.Add(i.Item, i.BeginGroup);
        }
    }

    public partial class BarItems : List<BarItem>
    {
        public void AddRange(params BarItem[] items) { base.AddRange(items); }
        public BarItem this[string name] { get { return Find(i => i.Name == name); } }
        public BarItem FindById(int id) { return Find(i => i.Id == id); }
    }

    public partial class Bar
    {
        public Bar() { }
        public Bar(BarManager manager, string name) { Manager = manager; BarName = name; }
        public string BarName { get; set; }
        public string Text { get; set; }
        public BarManager Manager { get; set; }
        public BarDockStyle DockStyle { get; set; }
        public bool Visible { get; set; } = true;
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public LinkPersistInfoCollection LinksPersistInfo { get { return linksPersistInfo ?? (linksPersistInfo = new LinkPersistInfoCollection(ItemLinks)); } }
        LinkPersistInfoCollection linksPersistInfo;
        public StandaloneBarDockControl StandaloneBarDockControl { get; set; }
        public BarItemLink AddItem(BarItem item) { return ItemLinks.Add(item); }
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }
    }

    public partial class Bars : List<Bar>
    {
        public void AddRange(params Bar[] bars) { base.AddRange(bars); }
        public Bar this[string name] { get { return Find(b => b.BarName == name); } }
    }

    public partial class BarManagerCategory
    {
        public BarManagerCategory() { }
        public BarManagerCategory(string name, Guid guid) { Name = name; Guid = guid; }
        public string Name { get; set; }
        public Guid Guid { get; set; }
    }
    public partial class BarManagerCategoryCollection : List<BarManagerCategory>
    {
        public void AddRange(params BarManagerCategory[] c) { base.AddRange(c); }
    }

    public partial class BarManager : Component, ISupportInitialize
    {
        public BarManager() { }
        public BarManager(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public Control Form { get; set; }
        public BarItems Items { get; } = new BarItems();
        public Bars Bars { get; } = new Bars();
        public List<BarDockControl> DockControls { get; } = new List<BarDockControl>();
        public BarManagerCategoryCollection Categories { get; } = new BarManagerCategoryCollection();
        public int MaxItemId { get; set; }
        public BarAndDockingController Controller { get; set; }
        public object Images { get; set; }
        public object LargeImages { get; set; }
        public DevExpress.XtraBars.Docking.DockManager DockManager { get; set; }
        public Bar StatusBar { get; set; }
        public bool AllowCustomization { get; set; } = true;
        public event ItemClickEventHandler ItemClick;
        internal void RaiseItemClick(ItemClickEventArgs e) { ItemClick?.Invoke(this, e); }
        /// <summary>
        /// Both methods are empty in this stub, so changes are not batched. In DevExpress they
        /// suspend and then resume the manager's updates.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }

    public partial class BarDockControl : Control
    {
        public BarDockControl() { TabStop = false; }
        public BarManager Manager { get; set; }

        /// <summary>Shows each bar of the manager docked on this control's side as a plain ToolStrip.</summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            if (Manager == null) return;
            // Bars docked Left, Right or Standalone are never shown by this stub. DevExpress lays
            // them out on those sides or in their standalone dock control.
            var side = base.Dock == System.Windows.Forms.DockStyle.Top ? BarDockStyle.Top : base.Dock == System.Windows.Forms.DockStyle.Bottom ? BarDockStyle.Bottom : BarDockStyle.None;
            int height = 0;
            foreach (var bar in Manager.Bars)
            {
                if (side == BarDockStyle.None || bar.DockStyle != side || !bar.Visible) continue;
                ToolStrip strip = bar == Manager.StatusBar ? new StatusStrip() : new ToolStrip();
                strip.Dock = System.Windows.Forms.DockStyle.Top;
                bar.ItemLinks.FillToolStrip(strip.Items);
                Controls.Add(strip);
                height += strip.PreferredSize.Height;
            }
            if (height > 0) Height = height;
        }
        public BarDockStyle DockStyle { get; set; }
    }

    public partial class StandaloneBarDockControl : BarDockControl
    {
        public bool AutoSize { get; set; }
    }

    public partial class PopupControl : Component
    {
        public DevExpress.XtraBars.Ribbon.RibbonControl Ribbon { get; set; }
        BarManager manager;
        /// <summary>The manager set, else that of the ribbon the popup belongs to.</summary>
        public BarManager Manager { get { return manager ?? Ribbon?.Manager; } set { manager = value; } }
    }

    public partial class PopupMenuBase : PopupControl, ISupportInitialize
    {
        public PopupMenuBase() { }
        public PopupMenuBase(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public string Name { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public LinkPersistInfoCollection LinksPersistInfo { get { return linksPersistInfo ?? (linksPersistInfo = new LinkPersistInfoCollection(ItemLinks)); } }
        LinkPersistInfoCollection linksPersistInfo;
        public MenuDrawMode MenuDrawMode { get; set; }
        public bool Visible { get; private set; }
        public event CancelEventHandler BeforePopup;
        public event EventHandler Popup;
        public event EventHandler CloseUp;
        public BarItemLink AddItem(BarItem item) { return ItemLinks.Add(item); }
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }
        /// <summary>
        /// This only clears Visible in this stub and leaves an open context menu on screen. In
        /// DevExpress, HidePopup closes the menu.
        /// </summary>
        public void HidePopup() { Visible = false; }
        internal virtual void FillToolStrip(ToolStripItemCollection items) { ItemLinks.FillToolStrip(items); }
        /// <summary>Shows the links as a plain context menu at a screen point.</summary>
        public virtual void ShowPopup(Point screenPoint)
        {
            var c = new CancelEventArgs();
            BeforePopup?.Invoke(this, c);
            if (c.Cancel) return;
            var menu = new ContextMenuStrip();
            FillToolStrip(menu.Items);
            menu.Closed += (s, e) => { Visible = false; CloseUp?.Invoke(this, EventArgs.Empty); };
            Visible = true;
            Popup?.Invoke(this, EventArgs.Empty);
            menu.Show(screenPoint);
        }
        /// <summary>
        /// The manager argument is ignored in this stub. DevExpress shows the menu through the
        /// given manager.
        /// </summary>
        public void ShowPopup(BarManager manager, Point screenPoint) { ShowPopup(screenPoint); }
    }

    public partial class PopupMenu : PopupMenuBase
    {
        public PopupMenu() { }
        public PopupMenu(IContainer container) : base(container) { }
        public PopupMenu(BarManager manager) { Manager = manager; }
    }

    public partial class PopupControlContainer : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public DevExpress.XtraBars.Ribbon.RibbonControl Ribbon { get; set; }
        public BarManager Manager { get; set; }
        public new DevExpress.XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public bool ShowCloseButton { get; set; }
        /// <summary>
        /// The point is ignored in this stub, which only makes the panel visible where it already
        /// is. DevExpress shows the container as a popup at the given screen point.
        /// </summary>
        public void ShowPopup(Point p) { Show(); }
        public void HidePopup() { Hide(); }
    }

    public partial class BarAndDockingControllerPropertiesBar
    {
        public bool AllowLinkLighting { get; set; } = true;
        public DefaultBoolean ScaleIcons { get; set; }
    }
    public partial class BarAndDockingControllerPropertiesDocking
    {
        public DevExpress.XtraBars.Docking2010.Views.DockingViewStyle ViewStyle { get; set; }
    }
    public partial class BarAndDockingControllerPropertiesRibbon
    {
        public DefaultBoolean ScaleIcons { get; set; }
    }
    public partial class RibbonAppearances
    {
        public AppearanceObject FormCaption { get; } = new AppearanceObject();
        public AppearanceObject PageHeader { get; } = new AppearanceObject();
        public AppearanceObject Item { get; } = new AppearanceObject();
    }

    public partial class BarAndDockingController : Component, ISupportInitialize
    {
        public BarAndDockingController() { }
        public BarAndDockingController(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public BarAndDockingControllerPropertiesBar PropertiesBar { get; } = new BarAndDockingControllerPropertiesBar();
        public BarAndDockingControllerPropertiesDocking PropertiesDocking { get; } = new BarAndDockingControllerPropertiesDocking();
        public BarAndDockingControllerPropertiesRibbon PropertiesRibbon { get; } = new BarAndDockingControllerPropertiesRibbon();
        public RibbonAppearances AppearancesRibbon { get; } = new RibbonAppearances();
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
        public static BarAndDockingController Default { get; } = new BarAndDockingController();
    }

    public partial class DefaultBarAndDockingController : Component
    {
        public DefaultBarAndDockingController() { }
        public DefaultBarAndDockingController(IContainer container) { container?.Add(this); }
        public BarAndDockingController Controller { get { return BarAndDockingController.Default; } }
    }
}
