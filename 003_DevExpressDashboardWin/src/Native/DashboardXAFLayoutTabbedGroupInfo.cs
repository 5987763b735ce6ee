/*
 * Dashboard "Tab" node built on an XAF tabbed group; its children are its Items, and its
 * orientation is always null. Each added child becomes a page, which is what leads the read-only
 * wrapper to classify it as TabPage.
 */
using System.Collections.Generic;
using System.Linq;
using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Layout;
using DevExpress.DashboardCommon.Native;
using DevExpress.XtraLayout.Adapters;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.DashboardWin.Native {
    public class DashboardXAFLayoutTabbedGroupInfo : XAFTabbedGroupInfo, IDashboardLayoutNode { 
        public DashboardXAFLayoutTabbedGroupInfo()
            : base() {
        }
        public IEnumerable<IDashboardLayoutNode> ChildNodes {
            get { return Items.Cast<IDashboardLayoutNode>(); }
            set { }
        }
        public string DashboardItemName {
            get { return ID; }
            set { ID = value; }
        }
        public DashboardLayoutNodeType NodeType {
            get { return DashboardLayoutNodeType.Tab; }
            set { }
        }
        public DashboardLayoutGroupOrientation? Orientation {
            get { return null; }
            set { }
        }

        public double Weight {
            get { return RelativeSize; }
            set { RelativeSize = value; }
        }
        public void AddChildNode(IDashboardLayoutNode node) {
            // The node must be a DashboardXAFLayoutGroupInfo. Setting TabbedGroupParent as well as
            // Parent marks it as a tab page rather than a plain group.
            DashboardXAFLayoutGroupInfo item = node as DashboardXAFLayoutGroupInfo;
            item.Parent = this;
            item.TabbedGroupParent = this;
            Items.Add(node);
        }
    }
}
