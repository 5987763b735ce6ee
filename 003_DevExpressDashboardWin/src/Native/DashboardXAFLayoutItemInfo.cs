/*
 * Leaf dashboard layout node built on an XAF layout item. The ID serves as the dashboard item name
 * and RelativeSize as the weight, while ChildNodes and Orientation are stored without further use.
 * AddChildNode ignores its argument.
 */
using System.Collections.Generic;
using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Layout;
using DevExpress.DashboardCommon.Native;
using DevExpress.XtraLayout.Adapters;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.DashboardWin.Native {
    public class DashboardXAFLayoutItemInfo : XAFLayoutItemInfo, IDashboardLayoutNode { 
        public DashboardXAFLayoutItemInfo()
            : base() {
        }
        public IEnumerable<IDashboardLayoutNode> ChildNodes { get; set; }
        public string DashboardItemName {
            get { return ID; }
            set { ID = value; }
        }
        public DashboardLayoutNodeType NodeType { get { return DashboardLayoutNodeType.LayoutItem; } }

        public DashboardLayoutGroupOrientation? Orientation { get; set; }

        public double Weight {
            get { return RelativeSize; }
            set { RelativeSize = value; }
        }
        public void AddChildNode(IDashboardLayoutNode node) { }
    }
}
