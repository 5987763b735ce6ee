/*
 * Routes tab header button clicks to the dashboard tab view info's RaiseHeaderButtonClick while
 * keepButtons is raised. The finally block restores the counter even if a click handler throws.
 */
using DevExpress.XtraEditors.ButtonPanel;
using DevExpress.XtraTab.ViewInfo;
using DevExpress.XtraTab.Buttons;

namespace DevExpress.DashboardWin.Native {
    public class DashboardTabButtonsPanel : TabButtonsPanel {
        public DashboardTabButtonsPanel(BaseTabControlViewInfo tabViewInfo)
            : base(tabViewInfo) {
        }

        protected override void OnClickButton(TabButtonInfo button) {
            keepButtons++;
            try {
                ((DashboardSkinTabViewInfo)TabViewInfo).RaiseHeaderButtonClick(button.Button as CustomHeaderButton);
            }
            finally {
                keepButtons--;
            }
        }
    }
}
