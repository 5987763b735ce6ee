/*
 * Lays out dashboard tab headers: page header images, sizes, scroll buttons, a "More" button and
 * how many pages fit in a single header row. Most sizing overrides take the base value and let a
 * dashboard skin property replace it through GetSkinPropertyValue. CalcRowAutoFill chooses the
 * first visible page with CalcFirstVisiblePageIndex, places pages until one no longer fits, then
 * spreads the leftover width over the fitted pages.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DevExpress.XtraTab.ViewInfo;
using DevExpress.XtraGrid.Skins;
using DevExpress.Skins;
using System.Drawing;
using DevExpress.XtraTab.Drawing;
using System.Windows.Forms;
using DevExpress.XtraTab.Buttons;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraDashboardLayout;
using DevExpress.XtraTab;
using DevExpress.Dashboard.Native;

namespace DevExpress.DashboardWin.Native {
    public class DashboardTabHeaderViewInfo : SkinTabHeaderViewInfo {
        protected override int BorderToTabHeadersIndent {
            get {
                int value = base.BorderToTabHeadersIndent;
                return GetSkinPropertyValue(TabSkinProperties.BorderToTabHeadersIndent, value);
            }
        }
        public DashboardTabHeaderViewInfo(BaseTabControlViewInfo viewInfo) : base(viewInfo) { }

        /// <summary>
        /// Only for an active page when the layout control allows selection: image 6 marks the
        /// page's group as selected, and image 5 marks it as hot. Each image is used only if the
        /// skin element has enough images. Otherwise the base state applies. The casts require a
        /// DashboardLayoutControl owner and DashboardTabLayoutPage pages.
        /// </summary>
        protected override SkinTabPageObjectInfo UpdatePageInfo(BaseTabPageViewInfo pInfo) {
            SkinTabControlViewInfo viewInfo = ViewInfo as SkinTabControlViewInfo;
            SkinTabPageObjectInfo state = new SkinTabPageObjectInfo(viewInfo.SkinHeader, pInfo);
            state.HeaderLocation = HeaderLocation;
            state.ImageIndex = 0;
            int imageCount = state.Element.Image.ImageCount;
            DashboardLayoutControl control = (DashboardLayoutControl)viewInfo.TabControl.OwnerControl;
            if(control.AllowSelection && pInfo.IsActiveState) {
                DashboardTabLayoutPage page = (DashboardTabLayoutPage)pInfo.Page;
                DashboardLayoutControlGroup group = (DashboardLayoutControlGroup)page.Group;
                XtraLayout.BaseLayoutItem selectedItem = control.SelectedItem;
                if(selectedItem != null) {
                    // For a group shown as a tab page, an item directly inside the group counts as
                    // selecting it, because its parent is compared with the group.
                    if(group.DisplayItemAsTabPage)
                        selectedItem = selectedItem.Parent;
                    // The image count check guards index 6, so a skin with fewer images falls
                    // through to the hot check or to the base state.
                    if(selectedItem == group && imageCount > 6) {
                        state.ImageIndex = 6;
                        return state;
                    }
                }
                // Items[0] is read without a count check, so a group shown as a tab page must hold
                // at least one item.
                XtraLayout.BaseLayoutItem groupToCheck = group.DisplayItemAsTabPage ? group.Items[0] : group;
                if(groupToCheck.ViewInfo.State == DevExpress.Utils.Drawing.ObjectState.Hot && imageCount > 5) {
                    state.ImageIndex = 5;
                    return state;
                }
            }
            return base.UpdatePageInfo(pInfo);
        }
        protected override BaseTabPageViewInfo CreatePage(IXtraTabPage page) {
            return new DashboardTabPageViewInfo(page);
        }

        protected override TabButtonsPanel CreateHeaderButtons() {
            return new DashboardTabButtonsPanel(ViewInfo);
        }


        protected override EditorButtonPainter OnHeaderButtonGetPainter(TabButtonInfo button) {
            return new DashboardTabButtonPainter(ViewInfo as SkinTabControlViewInfo, button.Button.Kind);
        }


        /// <summary>
        /// Headers reserve no extra length and no space for a close button.
        /// </summary>
        protected override int GetAdditionalLength()
        {
            return 0;
        }

        protected override Size CalcCloseButtonSize(Graphics g)
        {
            return Size.Empty;
        }

        /// <summary>
        /// The skin's pages-to-buttons indent replaces the base extent, and this extent is
        /// subtracted from the row width whenever pages are fitted.
        /// </summary>
        protected override int CalcMaxPageExtent()
        {
            int value = base.CalcMaxPageExtent();
            return GetSkinPropertyValue(DashboardSkins.SkinPagesToButtonsIndent, value);
        }

        protected override int GetRowIndent(string propertyName)
        {
            int value = base.GetRowIndent(propertyName);
            return GetSkinPropertyValue(propertyName, value);
        }

        protected override int GetSelectedHeaderHGrow()
        {
            int value = base.GetSelectedHeaderHGrow();
            return GetSkinPropertyValue(TabSkinProperties.SelectedHeaderHGrow, value);
        }

        protected override int GetSelectedHeaderUpGrow()
        {
            int value = base.GetSelectedHeaderUpGrow();
            return GetSkinPropertyValue(TabSkinProperties.SelectedHeaderUpGrow, value);
        }

        protected override int GetHeaderGrowDownValue(BaseTabPageViewInfo info, Skin skin)
        {
            int value = base.GetHeaderGrowDownValue(info, skin);
            // Selected and unselected headers read different skin properties for their downward
            // grow.
            string propertyName = info.Page == info.ViewInfo.SelectedTabPage ? TabSkinProperties.SelectedHeaderDownGrow : TabSkinProperties.HeaderDownGrow;
            return GetSkinPropertyValue(propertyName, value);
        }

        /// <summary>
        /// Returns defaultValue when DashboardSkins has no skin for the look and feel. Otherwise
        /// the property is read with defaultValue as the fallback and scaled by the skin's
        /// DpiScaleFactor.
        /// </summary>
        int GetSkinPropertyValue(string propertyName, int defaultValue)
        {
            Skin skin = DashboardSkins.GetSkin(TabControl.LookAndFeel);
            if(skin == null)
                return defaultValue; 
            return skin.Properties.GetRoundScaledIntegerOrDefault(propertyName, defaultValue, skin.DpiScaleFactor);
        }

        /// <summary>
        /// Prev and Next are shown only with exactly one row: when pages are already scrolled, or
        /// when the pages are wider than the row client plus 2. The buttons size is measured while
        /// canShow is still None. E.g., pages 300 wide in a 297-wide row: 300 &gt; 299, so both
        /// buttons show.
        /// </summary>
        protected override TabButtons CalcCanShowButtons()
        {
            TabButtons canShow = TabButtons.None;
            BaseTabRowViewInfo ViewInfoRow = Rows.Count == 1 ? Rows[0] : null;
            if(ViewInfoRow != null) {
                if(ViewInfo.FirstVisiblePageIndex > 0) {
                    canShow |= TabButtons.Prev | TabButtons.Next;
                } else {
                    Size pagesSize = CalcRowPagesSize(ViewInfoRow);
                    Size buttonsSize = CalcButtonsSize(canShow);
                    int width = pagesSize.Width + buttonsSize.Width;
                    if(width > ViewInfoRow.Client.Width + 2)
                        canShow |= TabButtons.Prev | TabButtons.Next;
                }
                // The "More" button follows the scroll buttons; with more than one row it is left
                // untouched.
                AddMoreButton((canShow & TabButtons.Prev) > 0 || (canShow & TabButtons.Next) > 0);
            }
            return canShow;
        }

        void AddMoreButton(bool visible) {
            ViewInfo.CustomHeaderButtons.BeginUpdate();
            foreach(CustomHeaderButton button in ViewInfo.CustomHeaderButtons) {
                if(Object.Equals(button.Tag, "More"))
                    button.Visible = visible;
            }
            ViewInfo.CustomHeaderButtons.CancelUpdate();
        }
        public int GetBorderSideSize() {
            return CalcBorderSideSize();
        }

        /// <summary>
        /// Returns 0 with no visible pages, and the current first index when the last visible page
        /// is fully shown and the visible window reaches the final page. In every other case it
        /// returns VisiblePagesCount - 1.
        /// </summary>
        protected override int CalcMaxFirstVisibleIndex() {
            BaseTabPageViewInfo pageViewInfo = VisiblePages.Count > 0 ? VisiblePages[VisiblePages.Count-1] : null;
            if(pageViewInfo == null)
                return 0;
            if(IsPageFullyVisible(pageViewInfo.Page) && ViewInfo.FirstVisiblePageIndex + VisiblePages.Count >= AllPages.Count) 
                return ViewInfo.FirstVisiblePageIndex;
            return ViewInfo.VisiblePagesCount - 1;
        }

        /// <summary>
        /// The minimum header size comes from the dashboard tab header element, falling back to the
        /// base when the skin or the element is missing.
        /// </summary>
        public override Size CalcMinPageSize() {
            Skin headerSkin = DashboardSkins.GetSkin(TabControl.LookAndFeel);
            if(headerSkin != null) {
                SkinElement row = headerSkin[DashboardSkins.SkinTabHeader];
                if(row != null)
                    return row.Size.MinSize;
            }
            return base.CalcMinPageSize();
        }

        /// <summary>
        /// Puts the buttons panel at the content's right edge, centred vertically, and narrows
        /// contentWithoutButton by the panel width plus the page post-indent. A panel wider than
        /// the page is recalculated within the page bounds and measured again. E.g., content X=10,
        /// width 100, height 20, panel 30×16, indent 4: rect (80, Y+2, 30, 16), remaining width 66.
        /// </summary>
        protected override Rectangle CalcControlBoxRect(BaseTabPageViewInfo info, Rectangle contentAll, ref Rectangle contentWithoutButton) {
            Size size = info.ButtonsPanel.ViewInfo.CalcMinSize(GraphicsInfo.Cache);
            if(size.IsEmpty)
                return Rectangle.Empty;
            if(size.Width > info.Bounds.Width) {
                info.ButtonsPanel.ViewInfo.SetDirty();
                info.ButtonsPanel.ViewInfo.Calc(GraphicsInfo.Cache, info.Bounds);
                size = info.ButtonsPanel.ViewInfo.CalcMinSize(GraphicsInfo.Cache);
            }
            int indent = CalcPageIndent(info, IndentType.PostIndent);
            int x = contentAll.Right - size.Width;
            int y = contentAll.Y + ((contentAll.Height - size.Height) / 2);
            contentWithoutButton = new Rectangle(contentAll.Left, contentAll.Top, contentAll.Width - size.Width - indent, contentAll.Height);
            return new Rectangle(x, y, size.Width, size.Height);
        }

        /// <summary>
        /// Starts from the horizontal page size, raises the height to fit the buttons panel and
        /// uses any user-set width. It then grows by whatever the resulting page bounds fall short
        /// of CalcMinPageSize.
        /// </summary>
        protected override Size CalcPageClientSize(BaseTabPageViewInfo info) {
            Size res = Size.Empty;
            GraphicsInfo.AddGraphics(null);
            try {
                res = CalcHPageSize(info);
                Size buttons = info.ButtonsPanel.ViewInfo.CalcMinSize(GraphicsInfo.Cache);
                if(!buttons.IsEmpty)
                    res.Height = Math.Max(res.Height, buttons.Height);
                int user = GetUserPageSize(info, res);
                if(user != 0)
                    res.Width = user;
            } finally {
                // Graphics taken for the GraphicsInfo.Cache measurements are released here even if
                // measuring throws.
                GraphicsInfo.ReleaseGraphics();
            }
            Size pbs = GetPageBoundsByClientSize(info, res);
            Size minPageSize = CalcMinPageSize();
            // E.g., page bounds 40 wide against a minimum of 50 add 10 to the client width.
            if(pbs.Width < minPageSize.Width) res.Width += minPageSize.Width - pbs.Width;
            if(pbs.Height < minPageSize.Height) res.Height += minPageSize.Height - pbs.Height;

            return res;
        }

        public int CalcFirstVisiblePageIndex(int selectedPageIndex) {
            return CalcFirstVisiblePageIndex(selectedPageIndex, Rows[0].Client.Width, ButtonsBounds.Width);
        }
        /// <summary>
        /// The budget is the client width minus the buttons and the max page extent. It pays first
        /// for the selected page, then for following pages until one fails, and the remainder goes
        /// to earlier pages walking left. E.g., 500 available, pages 100 wide, index 3 of 6: pages
        /// 4 and 5 leave 200, pages 2 and 1 use it, result 1.
        /// </summary>
        public int CalcFirstVisiblePageIndex(int selectedPageIndex, int clientWidth, int buttonsWidth) {
            int allPagesWidth = clientWidth - buttonsWidth - CalcMaxPageExtent();
            allPagesWidth -= AllPages[selectedPageIndex].Bounds.Width;
            for(int i = selectedPageIndex + 1; i < AllPages.Count; i++) {
                if(!IsPageVisible(i, ref allPagesWidth))
                    break;
            }
            int result = selectedPageIndex;
            for(int i = selectedPageIndex - 1; i >= 0; i--) {
                if(!IsPageVisible(i, ref allPagesWidth))
                    break;
                result = i;
            }
            return result;
        }
        /// <summary>
        /// Takes the page's width from the budget only when it fits; a budget of zero or less
        /// always fails and is left unchanged.
        /// </summary>
        bool IsPageVisible(int pageIndex, ref int allPagesWidth) {
            int pageWidth = AllPages[pageIndex].Bounds.Width;
            if(allPagesWidth > 0 && allPagesWidth >= pageWidth) {
                allPagesWidth = allPagesWidth - pageWidth;
                return true;
            }
            return false;
        }
        public bool IsPageVisible(int index) {
            IXtraTabPage page = TabControl.GetTabPage(index);
            return IsPageFullyVisible(page);
        }
        public bool IsPageVisible(IXtraTabPage tabPage) {
            return IsPageFullyVisible(tabPage);
        }
        protected override bool IsPageFullyVisible(IXtraTabPage page) {
            return IsPageFullyVisible(page, Client, ButtonsBounds.Width);
        }
        /// <summary>
        /// A page is fully visible only if its visible-page view info exists and is allowed to
        /// draw. It must also lie within the row, with the buttons' width reserved on the right, or
        /// on the left for right-to-left locations.
        /// </summary>
        bool IsPageFullyVisible(IXtraTabPage page, Rectangle rowClient, int buttonsWidth) {
            int maxPos = IsRightToLeftLocation ? rowClient.Right: rowClient.Right - buttonsWidth;
            int minPos = IsRightToLeftLocation ? rowClient.Left + buttonsWidth : rowClient.Left;
            BaseTabPageViewInfo page_viewInfo = VisiblePages[page];
            if((page_viewInfo != null) && page_viewInfo.AllowDraw) {
                if(page_viewInfo.Bounds.Left >= minPos) {
                    return (page_viewInfo.Bounds.Right <= maxPos);
                }
                return false;
            }
            return false;
        }
        /// <summary>
        /// Walks left from currentFirstIndex, clamped to the page count, subtracting each earlier
        /// page from the last row's unused width minus the buttons. It keeps the lowest index at
        /// which the remainder is still positive. The input is returned unchanged with no rows or
        /// under one pixel of room.
        /// </summary>
        public int CalcFirstVisibleIndex(int currentFirstIndex) {
            if(Rows.LastRow == null) return currentFirstIndex;
            int allPagesWidth = Rows.LastRow.GetUnusedSize() - ButtonsBounds.Size.Width;
            if(allPagesWidth < 1) return currentFirstIndex;
            currentFirstIndex = currentFirstIndex > AllPages.Count ? AllPages.Count : currentFirstIndex;
            for(int i = currentFirstIndex - 1; i >= 0; i--) {
                BaseTabPageViewInfo page = AllPages[i];
                allPagesWidth -= page.Bounds.Size.Width;
                if(allPagesWidth > 0)
                    currentFirstIndex = i;
            }
            return currentFirstIndex;
        }

        /// <summary>
        /// The skin's OverlapPagesValue narrows the width used to pick the first page and is
        /// subtracted twice from the fill width. Pages are placed from that first page and
        /// collected until one is not fully visible.
        /// </summary>
        protected override void CalcRowAutoFill(BaseTabRowViewInfo row, Size buttonsSize) {
            int overlapSize = 0;
            SkinTabControlViewInfo svi = row.Header.TabControl.ViewInfo as SkinTabControlViewInfo;
            if(svi != null) {
                overlapSize = svi.SkinHeader.Properties.GetInteger("OverlapPagesValue", 0);
            }
            List<BaseTabPageViewInfo> list = new List<BaseTabPageViewInfo>();
            Point startPoint = CalcStartPoint(row.Client);
            int firstIndex = 0;
            if(row.Pages.Count > 0) {
                int index = AllPages.IndexOf(row.Pages[0]);
                firstIndex = CalcFirstVisiblePageIndex(index, Rows[0].Client.Width-overlapSize, ButtonsBounds.Width);
            }
            for(int i = firstIndex; i < AllPages.Count; i++) {
                BaseTabPageViewInfo page = AllPages[i];
                page.Bounds = new Rectangle(startPoint, page.Bounds.Size);
                NextStartPoint(page, ref startPoint);
                if(!IsPageFullyVisible(page.Page, row.Client, buttonsSize.Width))
                    break;
                list.Add(page);
            }
            int totalPagesWidth = list.Sum((BaseTabPageViewInfo page) => page.Bounds.Width);
            int allPagesWidth = row.Client.Size.Width - CalcMaxPageExtent();
            int autoFillWidth = allPagesWidth - totalPagesWidth - buttonsSize.Width - overlapSize*2;

            // If no page fits, the row's first page is shrunk to the fill width, never below zero,
            // and nothing is widened.
            if(list.Count == 0 && row.Pages.Count > 0) {
                BaseTabPageViewInfo viewInfo = row.Pages[0];
                if(viewInfo.Bounds.Width > autoFillWidth) {
                    int newWidth = Math.Max(autoFillWidth, 0);
                    viewInfo.Bounds = new Rectangle(viewInfo.Bounds.Location, new Size(newWidth, viewInfo.Bounds.Height));
                }
            }
            if(autoFillWidth < 1 || list.Count == 0) return;
            // Every fitted page but the last gets an equal share. The last gets the remainder,
            // minus the selected header's horizontal grow if it is active. E.g., 100 over 3 pages
            // gives 33, 33 and 34.
            int autoFillIncreaseWidth = autoFillWidth / list.Count;
            int selectedHGrow = GetSelectedHeaderHGrow();
            int originalIncreaseWidthSum = 0;
            for(int i = 0; i < list.Count; i++) {
                BaseTabPageViewInfo page = list[i];
                bool isLast = i == list.Count - 1;
                int increaseWidth;
                if(isLast) {
                    increaseWidth = autoFillWidth - originalIncreaseWidthSum;
                    if(page.IsActiveState)
                        increaseWidth = increaseWidth - selectedHGrow;
                } else {
                    increaseWidth = autoFillIncreaseWidth;
                }
                Rectangle bounds = page.Bounds;
                bounds.Width = bounds.Width + increaseWidth;
                page.Bounds = bounds;
                originalIncreaseWidthSum = originalIncreaseWidthSum + increaseWidth;
            }
        }

        /// <summary>
        /// Clears merged buttons from each page's buttons panel before the base disposal.
        /// </summary>
        public override void Dispose() {
            foreach(BaseTabPageViewInfo page in this.AllPages) {
                if(page.ButtonsPanel != null)
                    page.ButtonsPanel.Buttons.ClearMergedButtons();
            }
            base.Dispose();
        }
    }
}
