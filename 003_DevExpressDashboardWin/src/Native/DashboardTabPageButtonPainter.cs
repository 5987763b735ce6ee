/*
 * Picks skin elements for buttons on dashboard tab pages: the active page button element when the
 * owner's tab page is selected, and the disabled one otherwise. The panel painter creates that
 * button painter with its own skin provider.
 */
using DevExpress.Skins;
using DevExpress.XtraDashboardLayout;
using DevExpress.XtraEditors.ButtonPanel;
using DevExpress.XtraLayout;
using DevExpress.XtraTab.ViewInfo;

namespace DevExpress.DashboardWin.Native {
    public class DashboardTabPageButtonPainter : DashboardGroupBoxButtonSkinPainter {
        public override string ButtonSkinElementName
        {
            get
            {
                // Starts true, so buttons without Info or with another owner type use the active
                // element. The casts are checked in turn, and a later match overrides an earlier
                // one. For a layout item, the parent group's name is compared with its tabbed
                // group's selected page, so the item needs a parent inside a tabbed group.
                bool isActive = true;
                if (Info != null)
                {
                    LayoutControlItem li = Info.ButtonPanelOwner as LayoutControlItem;
                    if (li != null)
                    {
                        LayoutGroup lg = li.Parent;
                        isActive = lg.ParentTabbedGroup.SelectedTabPageName == lg.Name;
                    }
                    LayoutGroup item = Info.ButtonPanelOwner as LayoutGroup;
                    if (item != null && item.IsInTabbedGroup)
                    {
                        isActive = item.ParentTabbedGroup.SelectedTabPageName == item.Name;
                    }
                    BaseTabPageViewInfo lc = Info.ButtonPanelOwner as BaseTabPageViewInfo;
                    if (lc != null)
                    {
                        isActive = lc.IsActiveState;
                    }
                }
                string skinElementName = isActive ? DashboardSkins.SkinTabPageButton : DashboardSkins.SkinTabDisabledPageButton;
                Skin headerSkin = DashboardSkins.GetSkin(SkinProvider);
                SkinElement element = headerSkin != null ? headerSkin[skinElementName] : null;
                // Falls back to the base element name when there is no dashboard skin or it lacks
                // the chosen element.
                return element == null ? base.ButtonSkinElementName : skinElementName;
            }
        }
        public DashboardTabPageButtonPainter(DevExpress.Skins.ISkinProvider provider) : base(provider) {
            RegisterPainter<DashboardUIButton>(this);

        }
    }
     public class DashboardTabPageButtonsPanelPainter : DashboardGroupBoxButtonsSkinPainter
     {
        public DashboardTabPageButtonsPanelPainter(Skins.ISkinProvider provider) : base(provider)
        {
        }

        public override BaseButtonPainter GetButtonPainter()
        {
            return new DashboardTabPageButtonPainter(Provider);
        }
     }
}
