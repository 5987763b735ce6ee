/*
 * Supplies a buttons panel with state whose view info is a DashboardBaseButtonsPanelViewInfo,
 * which adds nothing to the group box buttons panel view info it derives from.
 */
using DevExpress.XtraEditors.ButtonPanel;

namespace DevExpress.DashboardWin.Native {
    public class DashboardBaseButtonsPanelWithState : BaseButtonsPanelWithState {
        public DashboardBaseButtonsPanelWithState(IButtonsPanelOwner owner) : base(owner) {
        }
        protected override IButtonsPanelViewInfo CreateViewInfo() {
            return new DashboardBaseButtonsPanelViewInfo(this);
        }
    }
    public class DashboardBaseButtonsPanelViewInfo : GroupBoxButtonsPanelViewInfo {
        public DashboardBaseButtonsPanelViewInfo(IButtonsPanel panel) : base(panel) { }
    }
}
