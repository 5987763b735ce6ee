// Stand-in for DevExpress.XtraBars.Ribbon (ribbon, pages, groups, status bar, galleries, backstage view):
// the ribbon is a plain MenuStrip with one menu per page whose entries raise the items' ItemClick; galleries show as submenus.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraBars.Ribbon.Gallery;

namespace DevExpress.XtraBars.Ribbon
{
    [Flags] public enum RibbonItemStyles { Default = 0, Large = 1, SmallWithText = 2, SmallWithoutText = 4, All = 7 }
    public enum RibbonControlStyle { Default, Office2007, Office2010, Office2013, MacOffice, TabletOffice, OfficeUniversal, Office2019 }
    public enum RibbonMdiMergeStyle { Default, Always, OnlyWhenMaximized, Never }
    public enum RibbonQuickAccessToolbarLocation { Default, Above, Below, Hidden }
    public enum ReduceOperationBehavior { Single, UntilAvailable }
    public enum ReduceOperationType { ButtonGroups, LargeButtons, SmallButtonsWithText, Gallery, CollapseGroup }
    public enum ShowPageHeadersMode { Default, Show, ShowOnMultiplePages, Hide }

    public partial class RibbonPageImageOptions : DevExpress.XtraEditors.ImageOptions { }

    public partial class RibbonPageGroup : Component
    {
        public RibbonPageGroup() { }
        public RibbonPageGroup(string text) { Text = text; }
        public string Name { get; set; }
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public int MergeOrder { get; set; }
        public bool AllowTextClipping { get; set; } = true;
        public RibbonPageImageOptions ImageOptions { get; } = new RibbonPageImageOptions();
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public RibbonPage Page { get; internal set; }
        public RibbonControl Ribbon { get { return Page?.Ribbon; } }
    }
    public partial class RibbonPageGroupEventArgs : EventArgs
    {
        public RibbonPageGroupEventArgs(RibbonPageGroup group) { PageGroup = group; }
        public RibbonPageGroup PageGroup { get; }
    }

    public partial class RibbonPageGroupCollection : List<RibbonPageGroup>
    {
        readonly RibbonPage owner;
        public RibbonPageGroupCollection(RibbonPage owner) { this.owner = owner; }
        public new void Add(RibbonPageGroup g) { g.Page = owner; base.Add(g); }
        public void AddRange(params RibbonPageGroup[] groups) { foreach (var g in groups) Add(g); }
        public RibbonPageGroup this[string text] { get { return Find(g => g.Text == text || g.Name == text); } }
        public RibbonPageGroup GetGroupByName(string name) { return Find(g => g.Name == name); }
    }

    public partial class RibbonPage : Component
    {
        public RibbonPage() { Groups = new RibbonPageGroupCollection(this); }
        public RibbonPage(string text) : this() { Text = text; }
        public string Name { get; set; }
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public int MergeOrder { get; set; }
        public RibbonPageImageOptions ImageOptions { get; } = new RibbonPageImageOptions();
        public RibbonPageGroupCollection Groups { get; }
        public List<ReduceOperation> ReduceOperations { get; } = new List<ReduceOperation>();
        public RibbonPageCategory Category { get; internal set; }
        public RibbonControl Ribbon { get; internal set; }
        public RibbonPageGroup GetGroupByName(string name) { return Groups.GetGroupByName(name); }
    }

    public partial class RibbonPageCollection : List<RibbonPage>
    {
        readonly RibbonControl owner;
        readonly RibbonPageCategory category;
        public RibbonPageCollection(RibbonControl owner) { this.owner = owner; }
        public RibbonPageCollection(RibbonPageCategory category) { this.category = category; }
        public new void Add(RibbonPage p) { p.Ribbon = owner ?? p.Ribbon; if (category != null) p.Category = category; base.Add(p); }
        public void AddRange(params RibbonPage[] pages) { foreach (var p in pages) Add(p); }
        public RibbonPage this[string text] { get { return Find(p => p.Text == text || p.Name == text); } }
        public RibbonPage GetPageByName(string name) { return Find(p => p.Name == name); }
    }

    public partial class RibbonPageCategory : Component
    {
        public RibbonPageCategory() { Pages = new RibbonPageCollection(this); }
        public RibbonPageCategory(string text, Color color) : this() { Text = text; Color = color; }
        public RibbonPageCategory(string text, Color color, bool visible) : this(text, color) { Visible = visible; }
        public string Name { get; set; }
        public string Text { get; set; }
        public Color Color { get; set; }
        public bool Visible { get; set; } = true;
        public RibbonPageCollection Pages { get; }
    }

    public partial class RibbonPageCategoryCollection : List<RibbonPageCategory>
    {
        public void AddRange(params RibbonPageCategory[] c) { base.AddRange(c); }
    }

    public partial class ReduceOperation
    {
        public ReduceOperation() { }
        public ReduceOperation(RibbonPageGroup group, BarItemLink link, ReduceOperationType type, ReduceOperationBehavior behavior) { Group = group; ItemLink = link; Operation = type; Behavior = behavior; }
        public RibbonPageGroup Group { get; set; }
        public BarItemLink ItemLink { get; set; }
        public ReduceOperationType Operation { get; set; }
        public ReduceOperationBehavior Behavior { get; set; }
    }

    public partial class RibbonQuickAccessToolbar
    {
        public bool ShowCustomizeItem { get; set; } = true;
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }

    public partial class RibbonCustomizationMenuEventArgs : EventArgs
    {
        public BarItemLink Link { get; set; }
        public bool ShowCustomizationMenu { get; set; } = true;
    }
    public delegate void RibbonCustomizationMenuEventHandler(object sender, RibbonCustomizationMenuEventArgs e);

    public partial class RibbonBarManager : BarManager
    {
        public RibbonBarManager(RibbonControl ribbon) { Ribbon = ribbon; }
        public RibbonControl Ribbon { get; }
    }

    public partial class RibbonBarItems : BarItems
    {
        readonly RibbonControl owner;
        public RibbonBarItems(RibbonControl owner) { this.owner = owner; }
        public new void Add(BarItem item) { item.Manager = owner.Manager; base.Add(item); }
        public new void AddRange(params BarItem[] items) { foreach (var i in items) Add(i); }
    }

    public partial class RibbonSearchEditItem : BarEditItem { }

    public partial class RibbonControl : MenuStrip, ISupportInitialize
    {
        public RibbonControl()
        {
            DockedFirst.Keep(this);
            Manager = new RibbonBarManager(this);
            Pages = new RibbonPageCollection(this);
            Items = new RibbonBarItems(this);
            Items.Add(ExpandCollapseItem);
            Items.Add(SearchEditItem);
        }
        public void BeginInit() { }
        public void EndInit() { }
        public RibbonBarManager Manager { get; }
        public RibbonPageCollection Pages { get; }
        public new RibbonBarItems Items { get; }
        public RibbonPageCategoryCollection PageCategories { get; } = new RibbonPageCategoryCollection();
        public BarButtonItem ExpandCollapseItem { get; } = new BarButtonItem { Name = "ExpandCollapseItem", Visibility = BarItemVisibility.Never };
        public RibbonSearchEditItem SearchEditItem { get; } = new RibbonSearchEditItem { Name = "SearchEditItem", Visibility = BarItemVisibility.Never };
        public DevExpress.XtraEditors.Repository.RepositoryItemCollection RepositoryItems { get; } = new DevExpress.XtraEditors.Repository.RepositoryItemCollection();
        public RibbonQuickAccessToolbar Toolbar { get; } = new RibbonQuickAccessToolbar();
        public BarItemLinkCollection QuickToolbarItemLinks { get { return Toolbar.ItemLinks; } }
        public BarItemLinkCollection CaptionBarItemLinks { get; } = new BarItemLinkCollection();
        public BarItemLinkCollection PageHeaderItemLinks { get; } = new BarItemLinkCollection();
        public int MaxItemId { get; set; }
        public DefaultBoolean ShowApplicationButton { get; set; }
        public RibbonControlStyle RibbonStyle { get; set; }
        public RibbonMdiMergeStyle MdiMergeStyle { get; set; }
        public object ApplicationButtonDropDownControl { get; set; }
        public RibbonStatusBar StatusBar { get; set; }
        public string ApplicationCaption { get; set; }
        public string ApplicationButtonText { get; set; }
        public bool Minimized { get; set; }
        public bool AllowMinimizeRibbon { get; set; } = true;
        public bool ShowSearchItem { get; set; }
        public ToolTipController ToolTipController { get; set; }
        public BarAndDockingController Controller { get; set; }
        public DefaultBoolean DrawGroupCaptions { get; set; }
        public DefaultBoolean ShowExpandCollapseButton { get; set; }
        public bool ShowQatLocationSelector { get; set; } = true;
        public bool ShowToolbarCustomizeItem { get; set; } = true;
        public DefaultBoolean ShowPageHeadersInFormCaption { get; set; }
        public ShowPageHeadersMode ShowPageHeadersMode { get; set; }
        public RibbonQuickAccessToolbarLocation ToolbarLocation { get; set; }
        public int OptTabHeaderRightXIndent { get; set; }
        public int OptTabHeaderDownGrow { get; set; }
        public object Images { get; set; }
        public object LargeImages { get; set; }
        public RibbonPageCollection MergedPages { get; } = new RibbonPageCollection((RibbonControl)null);
        /// <summary>
        /// Assigning SelectedPage raises no SelectedPageChanged in this stub, unlike DevExpress,
        /// which raises it whenever the selected page changes. Here only SelectPage raises the
        /// event.
        /// </summary>
        public RibbonPage SelectedPage { get; set; }
        public event ItemClickEventHandler ItemClick { add { Manager.ItemClick += value; } remove { Manager.ItemClick -= value; } }
        public event RibbonCustomizationMenuEventHandler ShowCustomizationMenu;
        public event EventHandler SelectedPageChanged;
        public RibbonPage GetPageByName(string name) { return Pages.GetPageByName(name); }
        public void SelectPage(RibbonPage page) { SelectedPage = page; SelectedPageChanged?.Invoke(this, EventArgs.Empty); }
        /// <summary>
        /// This method is empty in this stub. In DevExpress, ForceInitialize makes the ribbon
        /// finish its initialization at once.
        /// </summary>
        public void ForceInitialize() { }
        public void SetUniversalRibbon() { }

        protected override void OnCreateControl() { base.OnCreateControl(); BuildMenus(); }

        /// <summary>Shows the application menu and each visible page as one plain menu.</summary>
        void BuildMenus()
        {
            base.Items.Clear();
            if (ApplicationButtonDropDownControl is PopupMenuBase app)
            {
                var appItem = new ToolStripMenuItem(ApplicationButtonText ?? "File");
                appItem.DropDownItems.Add(new ToolStripSeparator());
                appItem.DropDownOpening += (s, e) => { appItem.DropDownItems.Clear(); app.ItemLinks.FillToolStrip(appItem.DropDownItems); };
                base.Items.Add(appItem);
            }
            var pages = new List<RibbonPage>(Pages);
            foreach (var c in PageCategories) if (c.Visible) pages.AddRange(c.Pages);
            pages.AddRange(MergedPages);
            foreach (var page in pages)
            {
                if (!page.Visible) continue;
                var p = page;
                var item = new ToolStripMenuItem(p.Text);
                item.DropDownItems.Add(new ToolStripSeparator());
                item.DropDownOpening += (s, e) =>
                {
                    if (SelectedPage != p) SelectPage(p);
                    item.DropDownItems.Clear();
                    foreach (var g in p.Groups)
                    {
                        if (!g.Visible) continue;
                        if (item.DropDownItems.Count > 0) item.DropDownItems.Add(new ToolStripSeparator());
                        g.ItemLinks.FillToolStrip(item.DropDownItems);
                    }
                };
                base.Items.Add(item);
            }
        }
    }

    /// <summary>
    /// Keeps a parent's controls in the suite's docking order: the ribbon (top) and its status bar (bottom) outermost, then
    /// the dock panels (a lower SavedIndex nearer the edge), then the other controls with the Fill content between them.
    /// Docking lays out the parent's last control first, so the order is set as each layout of the parent begins, whatever
    /// moved a control since (Mono's MDI form sends its MdiClient to the back whenever a control joins it).
    /// </summary>
    static class DockedFirst
    {
        internal static void Keep(Control bar) { bar.ParentChanged += (s, e) => Order(bar.Parent); }
        internal static void Order(Control parent)
        {
            if (parent == null) return;
            parent.Layout -= Arrange;
            parent.Layout += Arrange;
        }
        static void Arrange(object sender, LayoutEventArgs e)
        {
            var controls = ((Control)sender).Controls;
            var order = controls.Cast<Control>().OrderBy(Rank).ToList();
            for (int i = 0; i < order.Count; i++) if (controls.GetChildIndex(order[i]) != i) controls.SetChildIndex(order[i], i);
        }
        static int Rank(Control c)
        {
            return c is RibbonControl || c is RibbonStatusBar ? int.MaxValue : c is DevExpress.XtraBars.Docking.DockPanel p ? int.MaxValue - 1 - Math.Max(0, p.SavedIndex) : 0;
        }
    }

    public partial class RibbonStatusBar : StatusStrip
    {
        public RibbonStatusBar() { DockedFirst.Keep(this); }
        public RibbonControl Ribbon { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public DefaultBoolean HideWhenMerging { get; set; }
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            base.Items.Clear();
            ItemLinks.FillToolStrip(base.Items);
        }
    }

    public partial class RibbonForm : DevExpress.XtraEditors.XtraForm
    {
        public RibbonControl Ribbon { get; set; }
        public RibbonStatusBar StatusBar { get; set; }
    }

    public partial class ApplicationMenu : PopupMenuBase
    {
        public ApplicationMenu() { }
        public ApplicationMenu(IContainer container) : base(container) { }
        public Control RightPaneControlContainer { get; set; }
        public bool ShowRightPane { get; set; }
        public int RightPaneWidth { get; set; }
    }

    public partial class BackstageViewItemBase : Component
    {
        public string Name { get; set; }
        public string Caption { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public object Tag { get; set; }
        public BackstageViewItemImageOptions ImageOptions { get; } = new BackstageViewItemImageOptions();
    }
    public partial class BackstageViewItemImageOptions : DevExpress.XtraEditors.ImageOptions
    {
        public DevExpress.XtraEditors.ImageOptions ItemNormal { get; } = new DevExpress.XtraEditors.ImageOptions();
    }
    public partial class BackstageViewButtonItem : BackstageViewItemBase
    {
        public event BackstageViewItemEventHandler ItemClick;
    }
    public partial class BackstageViewItemEventArgs : EventArgs
    {
        public BackstageViewItemEventArgs(BackstageViewItemBase item) { Item = item; }
        public BackstageViewItemBase Item { get; }
    }
    public delegate void BackstageViewItemEventHandler(object sender, BackstageViewItemEventArgs e);
    public partial class BackstageViewItemSeparator : BackstageViewItemBase { }
    public partial class BackstageViewTabItem : BackstageViewItemBase
    {
        public bool Selected { get; set; }
    }
    public partial class BackstageViewClientControl : Panel { }
    public partial class BackstageViewControl : Control, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public List<BackstageViewItemBase> Items { get; } = new List<BackstageViewItemBase>();
        public BackstageViewTabItem SelectedTab { get; set; }
    }

    public partial class GalleryItemClickEventArgs : EventArgs
    {
        public GalleryItemClickEventArgs(BaseGallery gallery, GalleryItem item) { Gallery = gallery; Item = item; }
        public BaseGallery Gallery { get; }
        public GalleryItem Item { get; }
    }
    public delegate void GalleryItemClickEventHandler(object sender, GalleryItemClickEventArgs e);

    public partial class GalleryItemEventArgs : EventArgs
    {
        public GalleryItemEventArgs(GalleryItem item) { Item = item; }
        public GalleryItem Item { get; }
    }
    public delegate void GalleryItemEventHandler(object sender, GalleryItemEventArgs e);

    public partial class GalleryItem
    {
        public GalleryItem() { }
        public GalleryItem(Image image, string caption, string description) { Image = image; Caption = caption; Description = description; }
        /// <summary>
        /// This stub drops the hover image and both image indexes. DevExpress keeps them on the
        /// item.
        /// </summary>
        public GalleryItem(Image image, Image hoverImage, string caption, string description, int imageIndex, int hoverImageIndex, object tag, string hint) { Image = image; Caption = caption; Description = description; Tag = tag; Hint = hint; }
        public string Caption { get; set; }
        public string Description { get; set; }
        public string Hint { get; set; }
        public object Tag { get; set; }
        public object Value { get; set; }
        public Image Image { get; set; }
        public int ImageIndex { get; set; } = -1;
        public bool Checked { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public DevExpress.XtraEditors.ImageOptions ImageOptions { get; } = new DevExpress.XtraEditors.ImageOptions();
        public GalleryItemGroup GalleryGroup { get; internal set; }
    }

    public partial class GalleryItemCollection : List<GalleryItem>
    {
        readonly GalleryItemGroup owner;
        public GalleryItemCollection(GalleryItemGroup owner) { this.owner = owner; }
        public new void Add(GalleryItem item) { item.GalleryGroup = owner; base.Add(item); }
        public void AddRange(params GalleryItem[] items) { foreach (var i in items) Add(i); }
    }

    public partial class GalleryItemGroup
    {
        public GalleryItemGroup() { Items = new GalleryItemCollection(this); }
        public string Caption { get; set; }
        public string Name { get; set; }
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public GalleryItemCollection Items { get; }
    }

    public partial class GalleryItemGroupCollection : List<GalleryItemGroup>
    {
        public void AddRange(params GalleryItemGroup[] groups) { base.AddRange(groups); }
        public GalleryItemGroup this[string caption] { get { return Find(g => g.Caption == caption || g.Name == caption); } }
    }

    public partial class OptionsMultiColumn
    {
        public DefaultBoolean ShowItemText { get; set; }
        public int ColumnCount { get; set; }
        public bool ShowCaption { get; set; }
    }

    public partial class GalleryDropDown : PopupMenuBase
    {
        public GalleryDropDown() { }
        public GalleryDropDown(IContainer container) : base(container) { }
        public InDropDownGallery Gallery { get; } = new InDropDownGallery();
        public OptionsMultiColumn OptionsMultiColumn { get; } = new OptionsMultiColumn();
        public event GalleryItemClickEventHandler GalleryItemClick { add { Gallery.ItemClick += value; } remove { Gallery.ItemClick -= value; } }
        public event GalleryItemEventHandler GalleryItemCheckedChanged { add { Gallery.ItemCheckedChanged += value; } remove { Gallery.ItemCheckedChanged -= value; } }
        internal override void FillToolStrip(ToolStripItemCollection items) { Gallery.FillToolStrip(items); base.FillToolStrip(items); }
    }
}

namespace DevExpress.XtraBars.Ribbon.Gallery
{
    public enum ItemCheckMode { None, SingleCheck, SingleRadio, Multiple, SingleRadioInGroup, SingleCheckInGroup }

    public partial class BaseGallery
    {
        public GalleryItemGroupCollection Groups { get; } = new GalleryItemGroupCollection();
        public ItemCheckMode ItemCheckMode { get; set; }
        public int ColumnCount { get; set; }
        public int RowCount { get; set; }
        public bool ShowItemText { get; set; }
        public bool AllowFilter { get; set; }
        public bool AllowHoverImages { get; set; }
        public bool FixedHoverImageSize { get; set; }
        public bool ScaleImages { get; set; }
        public DevExpress.Utils.Drawing.ImageLayoutMode ItemImageLayout { get; set; }
        public DevExpress.Utils.Locations ItemImageLocation { get; set; }
        public DevExpress.Skins.SkinPaddingEdges ItemImagePadding { get; set; }
        public Size ImageSize { get; set; }
        public object Images { get; set; }
        public event GalleryItemClickEventHandler ItemClick;
        public event GalleryItemEventHandler ItemCheckedChanged;
        public List<GalleryItem> GetVisibleItems()
        {
            var l = new List<GalleryItem>();
            foreach (var g in Groups) if (g.Visible) foreach (var i in g.Items) if (i.Visible) l.Add(i);
            return l;
        }
        public List<GalleryItem> GetAllItems()
        {
            var l = new List<GalleryItem>();
            foreach (var g in Groups) l.AddRange(g.Items);
            return l;
        }
        public GalleryItem GetItemByValue(object value) { return GetAllItems().Find(i => Equals(i.Value, value)); }

        /// <summary>Shows the visible items as menu items (a submenu per group when there are several) that raise ItemClick.</summary>
        internal void FillToolStrip(ToolStripItemCollection items)
        {
            var groups = Groups.FindAll(g => g.Visible);
            foreach (var g in groups)
            {
                var into = items;
                if (groups.Count > 1) { var sub = new ToolStripMenuItem(g.Caption); items.Add(sub); into = sub.DropDownItems; }
                foreach (var i in g.Items)
                {
                    if (!i.Visible) continue;
                    var item = i;
                    into.Add(new ToolStripMenuItem(i.Caption, i.Image, (s, e) => ItemClick?.Invoke(this, new GalleryItemClickEventArgs(this, item))) { Checked = i.Checked, Enabled = i.Enabled, ToolTipText = i.Hint });
                }
            }
        }
        public void SetItemCheck(GalleryItem item, bool check)
        {
            // In this stub, SingleCheckInGroup and SingleRadioInGroup uncheck no other item.
            // DevExpress clears the other checked items of the same group in those modes.
            if (check && (ItemCheckMode == ItemCheckMode.SingleCheck || ItemCheckMode == ItemCheckMode.SingleRadio))
                foreach (var i in GetAllItems()) i.Checked = false;
            if (item != null) { item.Checked = check; ItemCheckedChanged?.Invoke(this, new GalleryItemEventArgs(item)); }
        }
    }

    public partial class InDropDownGallery : BaseGallery { }
    public partial class InRibbonGallery : BaseGallery { }
    public partial class GalleryControlGallery : BaseGallery { }
}

namespace DevExpress.XtraBars
{
    public partial class RibbonGalleryBarItem : BarItem
    {
        public DevExpress.XtraBars.Ribbon.Gallery.InRibbonGallery Gallery { get; } = new DevExpress.XtraBars.Ribbon.Gallery.InRibbonGallery();
        public DevExpress.XtraBars.Ribbon.GalleryDropDown GalleryDropDown { get; set; }
        public event DevExpress.XtraBars.Ribbon.GalleryItemClickEventHandler GalleryItemClick { add { Gallery.ItemClick += value; } remove { Gallery.ItemClick -= value; } }
        /// <summary>The gallery's items show as the menu item's submenu.</summary>
        internal override ToolStripItem CreateToolStripItem(BarItemLink link)
        {
            var t = (ToolStripMenuItem)base.CreateToolStripItem(link);
            FillOnOpening(t, Gallery.FillToolStrip);
            return t;
        }
    }
}
