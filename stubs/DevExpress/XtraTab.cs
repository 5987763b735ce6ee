// Stand-in for DevExpress.XtraTab (tab control and pages): a plain TabControl and TabPages.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraTab
{
    public enum ClosePageButtonShowMode { Default, InActiveTabPageHeader, InAllTabPageHeaders, InTabControlHeader, InActiveTabPageAndTabControlHeader, InActiveTabPageHeaderAndOnMouseHover, InAllTabPagesAndTabControlHeader }
    public enum TabHeaderLocation { Top, Bottom, Left, Right }

    public partial class XtraTabPage : TabPage
    {
        public XtraTabPage() { }
        public XtraTabPage(string text) : base(text) { }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public DevExpress.XtraEditors.ImageOptions ImageOptions { get; } = new DevExpress.XtraEditors.ImageOptions();
        bool pageVisible = true;
        internal XtraTabControl Owner;
        // A hidden page keeps its place in TabPages but has no tab: the TabControl shows the visible pages only.
        public bool PageVisible { get { return pageVisible; } set { pageVisible = value; Owner?.ShowPages(); } }
        /// <summary>
        /// Only stored in this stub: no close button is drawn on the tab.
        /// </summary>
        public DefaultBoolean ShowCloseButton { get; set; }
        /// <summary>
        /// Only stored here; DevExpress shows this text as a hint when the mouse rests on the page
        /// header.
        /// </summary>
        public string Tooltip { get; set; }
    }

    public partial class XtraTabPageCollection
    {
        readonly XtraTabControl owner;
        readonly System.Collections.Generic.List<XtraTabPage> pages = new System.Collections.Generic.List<XtraTabPage>();
        public XtraTabPageCollection(XtraTabControl owner) { this.owner = owner; }
        public int Count { get { return pages.Count; } }
        public XtraTabPage this[int index] { get { return pages[index]; } }
        public void Add(XtraTabPage page) { Insert(pages.Count, page); }
        public XtraTabPage Add(string text) { var p = new XtraTabPage(text); Add(p); return p; }
        public void AddRange(params XtraTabPage[] pages) { foreach (var p in pages) Add(p); }
        public void Insert(int index, XtraTabPage page) { pages.Insert(index, page); page.Owner = owner; owner.ShowPages(); }
        public void Remove(XtraTabPage page) { pages.Remove(page); page.Owner = null; owner.TabPagesCore.Remove(page); }
        public void RemoveAt(int index) { Remove(pages[index]); }
        public void Clear() { pages.ForEach(p => p.Owner = null); pages.Clear(); owner.TabPagesCore.Clear(); }
        public bool Contains(XtraTabPage page) { return pages.Contains(page); }
        public int IndexOf(XtraTabPage page) { return pages.IndexOf(page); }
        public System.Collections.IEnumerator GetEnumerator() { return pages.GetEnumerator(); }
    }

    public partial class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }
    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    public partial class TabPageCancelEventArgs : System.ComponentModel.CancelEventArgs
    {
        public TabPageCancelEventArgs(XtraTabPage page) { Page = page; }
        public XtraTabPage Page { get; }
    }

    public partial class XtraTabControl : TabControl, System.ComponentModel.ISupportInitialize
    {
        XtraTabPage previous;
        public XtraTabControl() { TabPages = new XtraTabPageCollection(this); }
        public void BeginInit() { }
        public void EndInit() { }
        internal TabPageCollection TabPagesCore { get { return base.TabPages; } }
        public new XtraTabPageCollection TabPages { get; }
        // Tabs of the visible pages, in their order among all the pages.
        internal void ShowPages()
        {
            int i = 0;
            var selected = SelectedTab;
            foreach (XtraTabPage p in TabPages)
                if (!p.PageVisible) TabPagesCore.Remove(p);
                else if (i < TabPagesCore.Count && TabPagesCore[i] == p) i++;
                else TabPagesCore.Insert(i++, p);
            // A tab put back before the selected one keeps that one selected.
            if (selected?.Parent == this) SelectedTab = selected;
        }
        // A hidden page is not selected; the index counts hidden pages too.
        public XtraTabPage SelectedTabPage { get { return SelectedTab as XtraTabPage; } set { if (value == null || value.PageVisible) SelectedTab = value; } }
        public int SelectedTabPageIndex { get { return TabPages.IndexOf(SelectedTabPage); } set { SelectedTabPage = TabPages[value]; } }
        public DevExpress.XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public DevExpress.XtraEditors.Controls.BorderStyles BorderStylePage { get; set; }
        public TabHeaderLocation HeaderLocation { get { return (TabHeaderLocation)(int)Alignment; } set { Alignment = (TabAlignment)(int)value; } }
        /// <summary>
        /// Only stored in this stub, so the tabs stay visible even with False, which in DevExpress
        /// hides the header.
        /// </summary>
        public DefaultBoolean ShowTabHeader { get; set; }
        /// <summary>
        /// Only stored here: the plain TabControl draws no close buttons in any mode.
        /// </summary>
        public ClosePageButtonShowMode ClosePageButtonShowMode { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
        public object Images { get; set; }
        public event TabPageChangedEventHandler SelectedPageChanged;
        /// <summary>
        /// This stub never raises this event, so a handler cannot cancel a page change; DevExpress
        /// raises it before the selection changes and honours Cancel.
        /// </summary>
        public event TabPageChangingEventHandler SelectedPageChanging;
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(previous, SelectedTabPage));
            previous = SelectedTabPage;
        }
    }

    public partial class TabPageChangingEventArgs : TabPageChangedEventArgs
    {
        public TabPageChangingEventArgs(XtraTabPage prevPage, XtraTabPage page) : base(prevPage, page) { }
        public bool Cancel { get; set; }
    }
    public delegate void TabPageChangingEventHandler(object sender, TabPageChangingEventArgs e);
}
