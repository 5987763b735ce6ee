/*
 * Registers a tab control view named "Dashboard". It swaps in the dashboard view info, header view
 * info, control box painter and tab painter, and takes header fonts from the dashboard skin.
 */
using DevExpress.Skins;
using DevExpress.XtraEditors.ButtonPanel;
using DevExpress.XtraTab;
using DevExpress.XtraTab.Buttons;
using DevExpress.XtraTab.Drawing;
using DevExpress.XtraTab.Registrator;
using DevExpress.XtraTab.ViewInfo;
using System.Drawing;

namespace DevExpress.DashboardWin.Native {
    public class DashboardSkinViewInfoRegistrator : SkinViewInfoRegistrator {
        public override string ViewName {
            get { return "Dashboard"; }
        }

        public override XtraTab.ViewInfo.BaseTabControlViewInfo CreateViewInfo(IXtraTab tabControl) {
            return new DashboardSkinTabViewInfo(tabControl);
        }

        public override XtraTab.ViewInfo.BaseTabHeaderViewInfo CreateHeaderViewInfo(BaseTabControlViewInfo viewInfo) {
            return new DashboardTabHeaderViewInfo(viewInfo);
        }

        /// <summary>
        /// The tab control's look and feel is passed as the skin provider, and the panel painter
        /// later hands that same provider to each dashboard tab page button painter it creates.
        /// </summary>
        public override BaseButtonsPanelPainter CreateControlBoxPainter(IXtraTab tabControl) {
            return new DashboardTabPageButtonsPanelPainter(tabControl.LookAndFeel);
        }

        public override BaseTabPainter CreatePainter(IXtraTab tabControl) {
            return new DashboardSkinTabPainter(tabControl);
        }

        /// <summary>
        /// Resolves the skin through DashboardSkins for the control's look and feel; GetFont
        /// indexes the returned skin with the tab header element name.
        /// </summary>
        public Skin GetDashboardSkin(IXtraTab tabControl) {
            return DashboardSkins.GetSkin(tabControl.LookAndFeel);
        }

        /// <summary>
        /// The header font comes from the tab header element of the skin returned by DashboardSkins for
        /// the control's look and feel.
        /// </summary>
        protected override Font GetFont(IXtraTab tabControl) {
            return GetDashboardSkin(tabControl)[DashboardSkins.SkinTabHeader].GetFont(null, tabControl.LookAndFeel);
        }
    }
}
