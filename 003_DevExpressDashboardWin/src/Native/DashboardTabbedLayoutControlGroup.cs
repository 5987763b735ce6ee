/*
 * Hosts a dashboard tab container as a tabbed group inside the viewer's layout control. The
 * constructor always adds a "More" header button, which lists the pages whose headers are scrolled
 * out of view. When a designer factory service is available, it also adds a plus button that
 * creates a page. Selection state comes from the layout selection service. The first visible
 * header index is recorded on each unlocked layout update and put back when the dashboard layout
 * changes, so header scrolling survives a relayout. The events subscribed in the constructor are
 * removed in Dispose, which must happen while dashboardViewer is still set.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Collections;
using System.Windows.Forms;
using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Native;
using DevExpress.DashboardCommon.Service;
using DevExpress.DashboardCommon.ViewModel;
using DevExpress.DataAccess.Native;
using DevExpress.Skins;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.Utils.Svg;
using DevExpress.DashboardWin.Commands;
using DevExpress.DashboardWin.ServiceModel;
using DevExpress.XtraBars;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraTab;
using DevExpress.XtraTab.Buttons;
using DevExpress.XtraTab.ViewInfo;
using DevExpress.XtraLayout;
using DevExpress.XtraLayout.HitInfo;
using DevExpress.XtraLayout.Tab;
using DevExpress.XtraLayout.Utils;
using DevExpress.XtraLayout.ViewInfo;
using DevExpress.XtraDashboardLayout;

namespace DevExpress.DashboardWin.Native {
    public class DashboardTabbedLayoutControlGroup : DashboardTabbedControlGroupBase, IDashboardLayoutControlItem, IDashboardItemViewerContainer, IDashboardItemDesignerProvider, IDashboardLayoutItemCaption, IDashboardViewerProvider { 
        private readonly IServiceProvider serviceProvider;
        /// <summary>
        /// Locked between BeginCustomization and EndCustomization; while it is locked,
        /// HideToCustomization does nothing instead of deleting the tab container.
        /// </summary>
        private readonly Locker customizationLocker = new Locker();
        private DashboardViewer dashboardViewer;
        private bool selected;
        /// <summary>
        /// Mirrors the index of the selected page within TabPages; kept in sync both by the
        /// SelectedPageIndex setter and by RaiseTabChangedEvent.
        /// </summary>
        private int selectedPageIndex;
        /// <summary>
        /// -1 means no scroll position has been captured yet, so OnDashboardLayoutChanged leaves
        /// the header alone until OnLayoutControlUpdate records a value.
        /// </summary>
        private int firstVisiblePageIndex = -1;

        /// <summary>
        /// Hard casts: the view info's tab and header info must be the dashboard-specific types, or
        /// these throw InvalidCastException.
        /// </summary>
        DashboardLayoutTab LayoutTab { get { return (DashboardLayoutTab)ViewInfo.BorderInfo.Tab; } }
        DashboardTabHeaderViewInfo HeaderInfo { get { return (DashboardTabHeaderViewInfo)LayoutTab.ViewInfo.HeaderInfo; } }
        #region IDashboardLayoutControlItem
        bool IDashboardLayoutControlItem.IsGroup { get { return true; } }
        bool IDashboardLayoutControlItem.IsHidden { get { return false; } }
        BaseLayoutItem IDashboardLayoutControlItem.Inner { get { return this; } }
        IDashboardLayoutControlItem IDashboardLayoutControlItem.ParentGroup { get { return null; } }
        #endregion

        #region IDashboardItemViewerContainer Members
        bool IDashboardItemViewerContainer.ShowBorders { get { return true; } set { } }
        /// <summary>
        /// Outside design mode this is always true; in design mode it is true only while the
        /// selection service last reported this group's ItemViewer as selected.
        /// </summary>
        bool IDashboardItemViewerContainer.IsSelected { get { return selected || !dashboardViewer.IsDesignMode; } }
        bool IDashboardItemViewerContainer.IsMaximized { get { return false; } }
        SvgImage IDashboardItemViewerContainer.SvgImage { get { return null; } set { } }
        string IDashboardItemViewerContainer.Caption { get { return string.Empty; } }
        string IDashboardItemViewerContainer.FilterText { get { return string.Empty; } }
        public DashboardItemViewer ItemViewer { get; set; }
        #endregion

        #region IDashboardItemDesignerProvider members
        public DashboardItemDesigner ItemDesigner { get; set; }
        #endregion

        public string Type { get; set; }
        public DashboardViewer DashboardViewer { get { return dashboardViewer; } }
        public int SelectedPageIndex {
            get { return selectedPageIndex; }
            // The fields are assigned only on a change, but the visibility check always runs, so
            // setting the current index again still scrolls a hidden header back into view.
            set {
                if(selectedPageIndex != value)
                    selectedPageIndex = SelectedTabPageIndex = value;
                if(!HeaderInfo.IsPageVisible(value))
                    ScrollToSelectedTabPage(SelectedTabPage);
            }
        }
        public int StoredFirstTabIndex {
            get { return StoredFirstVisibleTabIndex; }
            set { StoredFirstVisibleTabIndex = value; }
        }

        protected override DevExpress.XtraLayout.Utils.Padding DefaultPaddings {
            get {
                Skin skin = DashboardSkins.GetSkin(Owner.LookAndFeel);
                // Uses the skin's "GroupPadding" edges when the skin defines them; otherwise falls
                // back to the base padding. Note that the Padding constructor takes left, right,
                // top, bottom in that order.
                SkinPaddingEdges padding = skin.Properties["GroupPadding"] as SkinPaddingEdges;
                if (padding != null)
                    return new DevExpress.XtraLayout.Utils.Padding(padding.Left, padding.Right, padding.Top, padding.Bottom);
                return base.DefaultPaddings;
            }
        }

        protected override Size CalculateMinSize() {
            // The constructor always adds the More button, so the minimum size is the header
            // button panel's size unless the buttons are later removed.
            if(CustomHeaderButtons.Count > 0)
                return HeaderInfo.Buttons.CalcSize(ViewInfo.Graphics);
            else
                return base.CalculateMinSize();
        }
        public DashboardTabbedLayoutControlGroup(DashboardViewer dashboardViewer, IServiceProvider serviceProvider) {
            Guard.ArgumentNotNull(dashboardViewer, "dashboardViewer");
            Guard.ArgumentNotNull(serviceProvider, "serviceProvider");
            this.dashboardViewer = dashboardViewer;
            this.serviceProvider = serviceProvider;
            HeaderAutoFill = DefaultBoolean.True;
            AllowHtmlDraw = true;


            // The plus button is added only when a designer factory service exists; its click adds
            // a page through the TabContainerDashboardItemDesigner.
            IDashboardItemDesignerFactory factory = serviceProvider.RequestService<IDashboardItemDesignerFactory>();
            if(factory != null) {
                CustomHeaderButton button = new CustomHeaderButton() { Kind = ButtonPredefines.Plus };
                button.Click += OnCustomHeaderButtonClick;
                CustomHeaderButtons.Add(button);
            }
            
            CustomHeaderButton customHeaderButton = new CustomHeaderButton() { Kind = ButtonPredefines.Ellipsis, Tag = "More" };
            customHeaderButton.Click += OnMoreButtonClick;
            CustomHeaderButtons.Add(customHeaderButton);

            SubscribeServiceEvents();
        }

        private void OnDashboardLayoutChanged(object sender, EventArgs e) {
            // Restores the header scroll offset captured before the layout change; otherwise the
            // rebuilt header would start from its default first page.
            if (firstVisiblePageIndex != -1) {
                HeaderInfo.ViewInfo.FirstVisiblePageIndex = firstVisiblePageIndex;
            }
        }

        private void OnLayoutControlUpdate(object sender, EventArgs e) {
            // Recording is skipped while the layout is locked, so updates made during a locked
            // rebuild cannot overwrite the saved scroll offset.
            if (DashboardViewer != null && !DashboardViewer.LayoutIsLocked) {
                firstVisiblePageIndex = HeaderInfo.ViewInfo.FirstVisiblePageIndex;
            }
        }

        /// <summary>
        /// Builds a new popup on every click. Each entry is named after its page group, so that
        /// OnItemClick can find the page again by name.
        /// </summary>
        void OnMoreButtonClick(object sender, EventArgs e) {
            PopupMenu popup = new PopupMenu();
            popup.Manager = dashboardViewer.ViewerBarManager;
            LayoutTab tab = ViewInfo.BorderInfo.Tab;
            foreach(LayoutTabPage page in tab.Pages) {
                if(!HeaderInfo.IsPageVisible(page)) {
                    string caption = ((IDashboardItemViewerContainer)page.Group).Caption;
                    BarButtonItem item = new BarButtonItem(dashboardViewer.ViewerBarManager, caption);
                    item.Name = page.Group.Name;
                    item.ItemClick += new ItemClickEventHandler(OnItemClick);
                    popup.AddItem(item);
                }
            }
            popup.ShowPopup(Cursor.Position);
        }

        void OnItemClick(object sender, ItemClickEventArgs e) {
            // Matches the clicked menu item to its page by Name, selects it, scrolls it into view,
            // and makes it the layout control's selected item.
            LayoutGroup selectedGroup = (LayoutGroup)TabPages.FirstOrDefault(page => page.Name == e.Item.Name);
            SelectedTabPage = selectedGroup;
            ScrollToSelectedTabPage(selectedGroup);
            dashboardViewer.LayoutControl.SelectedItem = selectedGroup;
        }

        private void ScrollToSelectedTabPage(LayoutGroup selectedGroup) {
            int pageIndex = TabPages.IndexOf(selectedGroup);
            ScrollToSelectedTabPage(pageIndex);
        }
        /// <summary>
        /// Converts the wanted page index into the first header index that keeps that page visible.
        /// The result is written both to StoredFirstVisibleTabIndex and to the live view info, so
        /// the stored and the displayed offsets agree.
        /// </summary>
        private void ScrollToSelectedTabPage(int selectedTabPageIndex) {
            DashboardTabHeaderViewInfo tabHeaderInfo = (DashboardTabHeaderViewInfo)ViewInfo.BorderInfo.Tab.ViewInfo.HeaderInfo;
            selectedTabPageIndex = tabHeaderInfo.CalcFirstVisiblePageIndex(selectedTabPageIndex);
            StoredFirstVisibleTabIndex = selectedTabPageIndex;
            tabHeaderInfo.ViewInfo.FirstVisiblePageIndex = selectedTabPageIndex;
        }

        protected override void RaiseTabChangedEvent(LayoutGroup oldValue, LayoutGroup newValue) {
            base.RaiseTabChangedEvent(oldValue, newValue);
            // The viewer's SelectedPageChanged is raised only when the layout is unlocked;
            // selectedPageIndex is updated in every case.
            if(!DashboardViewer.LayoutIsLocked) {
                SelectedTabPageChangedEventArgs eventArgs = new SelectedTabPageChangedEventArgs(Name, newValue.Name, oldValue.Name);
                DashboardViewer.RaiseSelectedPageChanged(eventArgs);
            }
            selectedPageIndex = TabPages.IndexOf(newValue);
        }

        protected override DevExpress.XtraLayout.ViewInfo.BaseLayoutItemViewInfo CreateViewInfo() {
            return new DashboardTabbedGroupViewInfo(this, TextLocation);
        }
        /// <summary>
        /// Adds a page through the designer, finds the layout group created for that page's
        /// component name, and scrolls the header so the new page is visible.
        /// </summary>
        private void OnCustomHeaderButtonClick(object sender, EventArgs e) {
            TabContainerDashboardItemDesigner designer = (TabContainerDashboardItemDesigner)ItemDesigner;
            DashboardTabPage tabPage = designer.AddTabPage();
            IDashboardLayoutAccessService layoutAccessService = dashboardViewer.ServiceProvider.RequestServiceStrictly<IDashboardLayoutAccessService>();
            LayoutGroup selectedGroup = layoutAccessService.FindLayoutControlGroup(tabPage.ComponentName);
            ScrollToSelectedTabPage(selectedGroup);
        }

        /// <summary>
        /// Hiding the group to customization is turned into a DeleteTabContainer command, unless
        /// customization is in progress or no command service is available.
        /// </summary>
        public override void HideToCustomization() {
            if(!customizationLocker.IsLocked) {
                IDashboardCommandService dashboardCommandService = serviceProvider.RequestService<IDashboardCommandService>();
                if(dashboardCommandService != null)
                    dashboardCommandService.ExecuteCommand(DashboardCommandId.DeleteTabContainer);
            }
        }

        /// <summary>
        /// A hit inside the selected page's bounds is reported as a SelectedTabPage hit on that
        /// page. When the page displays its item as a tab page and the hit is not for a handler,
        /// the tab caption area, stretched down by the top padding, gets a tab hit test.
        /// </summary>
        protected override BaseLayoutItemHitInfo CalcHitInfo(Point hitPoint, bool calcForHandler) {
            BaseLayoutItemHitInfo hitInfo = base.CalcHitInfo(hitPoint, calcForHandler);
            if(hitInfo.HitType == LayoutItemHitTest.Item && hitInfo.Item == this) {
                if(SelectedTabPage != null) {
                    Rectangle selectedPageRect = ViewInfo.BorderInfo.Tab.ViewInfo.PageBounds;
                    if(selectedPageRect.Contains(hitPoint))
                        return new BaseLayoutItemHitInfo(hitPoint, LayoutItemHitTest.SelectedTabPage, SelectedTabPage);
                    TabbedGroupHitInfo tabSelectorHitInfo = hitInfo as TabbedGroupHitInfo;
                    if(tabSelectorHitInfo != null && ((DashboardLayoutControlGroup)SelectedTabPage).DisplayItemAsTabPage && !calcForHandler) {
                        Rectangle tabsArea = ViewInfo.TabsCaptionArea;
                        tabsArea.Height += Padding.Top;
                        if(tabsArea.Contains(hitPoint))
                            CalculateTabbedGroupHitTest(hitPoint, tabSelectorHitInfo);
                    }
                }
            }
            return hitInfo;
        }

        protected override void Dispose(bool disposing) {
            if(disposing) {
                // Must run before dashboardViewer is cleared, because UnsubscribeServiceEvents
                // reaches the layout control through DashboardViewer.
                UnsubscribeServiceEvents();
                if(ItemViewer != null) {
                    ItemViewer.Parent = null;
                    ItemViewer.Dispose();
                }
                if(dashboardViewer != null)
                    dashboardViewer = null;
            }
            base.Dispose(disposing);
        }

        void SubscribeServiceEvents() {
            // The selection service is requested strictly here; UnsubscribeServiceEvents tolerates
            // its absence.
            IDashboardLayoutSelectionService service = serviceProvider.RequestServiceStrictly<IDashboardLayoutSelectionService>();
            service.ItemSelected += OnLayoutItemSelected;
            DashboardViewer.LayoutControl.LayoutUpdate += OnLayoutControlUpdate;
            DashboardViewer.LayoutControl.DashboardLayoutChanged += OnDashboardLayoutChanged;
        }

        void UnsubscribeServiceEvents() {
            IDashboardLayoutSelectionService service = serviceProvider.RequestService<IDashboardLayoutSelectionService>();
            if(service != null)
                service.ItemSelected -= OnLayoutItemSelected;
            DashboardViewer.LayoutControl.LayoutUpdate -= OnLayoutControlUpdate;
            DashboardViewer.LayoutControl.DashboardLayoutChanged -= OnDashboardLayoutChanged;
        }
        void OnLayoutItemSelected(object sender, DashboardLayoutItemSelectedEventArgs e) {
            DashboardItemViewer selectedViewer = null;
            if(e.SelectedItem != null)
                selectedViewer = e.SelectedItem.ItemViewer;
            // When nothing is selected, selectedViewer is null, so selected becomes true only if
            // this group has no ItemViewer either.
            selected = selectedViewer == ItemViewer;
        }
        #region IDashboardLayoutControlItem
        void IDashboardLayoutControlItem.BeginCustomization() {
            customizationLocker.Lock();
        }

        void IDashboardLayoutControlItem.EndCustomization() {
            customizationLocker.Unlock();
        }
        #endregion

        ClientArea IDashboardItemViewerContainer.CalcCaptionArea(ClientArea viewerArea) {
            return new ClientArea();
        }
        /// <summary>
        /// The location is relative to the layout control, while the width and height are the whole
        /// item's Size rather than the client area's.
        /// </summary>
        ClientArea IDashboardItemViewerContainer.CalcClientArea() {
            Point locationRelativeToLayoutControl = ViewInfo.ClientAreaRelativeToControl.Location;
            return new ClientArea { Left = locationRelativeToLayoutControl.X, Top = locationRelativeToLayoutControl.Y, Width = Size.Width, Height = Size.Height };
        }
        TDesigner IDashboardItemDesignerProvider.GetDesigner<TDesigner>() {
            return ItemDesigner as TDesigner;
        }
        void IDashboardItemViewerContainer.RefreshCaption(DashboardItemCaptionViewModel captionViewModel, IList<FormattableValue> drillDownValues) {
            // The caption's ShowCaption flag controls whether the tab header is shown; a null view
            // model leaves the header unchanged.
            if(captionViewModel != null)
                ShowTabHeader = captionViewModel.ShowCaption ? DefaultBoolean.True : DefaultBoolean.False;
        }
        void IDashboardItemViewerContainer.Update() {
        }
        void IDashboardLayoutItemCaption.UpdateLookAndFeel(DevExpress.LookAndFeel.UserLookAndFeel lookAndFeel) {
        }
        void IDashboardLayoutControlItem.UpdateSizeConstraints() { }
        public void SetSelectedPage(string name) {
            // If no page has that name, or the match is not a LayoutGroup, the page is null, and
            // null is assigned as the selected page.
            LayoutGroup page = TabPages.FindByName(name) as LayoutGroup;
            SelectedTabPage = page;
        }
        string IDashboardLayoutControlItem.Name {
            get { return base.Name; }
            set { base.Name = value; }
        }
    }
}
