/*
 * Presents any XAF layout item tree as dashboard layout nodes without changing it. All setters and
 * AddChildNode ignore their input. Children are wrapped lazily each time they are enumerated, and
 * the node type is chosen from the wrapped info's runtime type.
 */
using System.Collections.Generic;
using System.Linq;
using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Layout;
using DevExpress.DashboardCommon.Native;
using DevExpress.XtraLayout.Adapters;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.DashboardWin.Native {
    public class DashboardXAFLayoutInfoReadOnlyWrapper : IDashboardLayoutNode { 
        private readonly XAFLayoutItemInfo info;
        private XAFLayoutGroupInfo groupInfo;
        public DashboardXAFLayoutInfoReadOnlyWrapper(XAFLayoutItemInfo info) {
            this.info = info;
            this.groupInfo = info as XAFLayoutGroupInfo;
        }
        public IEnumerable<IDashboardLayoutNode> ChildNodes {
            get {
                if(NodeType == DashboardLayoutNodeType.LayoutItem)
                    return Enumerable.Empty<IDashboardLayoutNode>();
                if(NodeType == DashboardLayoutNodeType.Tab)
                    return ((XAFTabbedGroupInfo)info).Items.Cast<XAFLayoutItemInfo>().Select(item => new DashboardXAFLayoutInfoReadOnlyWrapper(item));
                return groupInfo.Items.Cast<XAFLayoutItemInfo>().Select(item => new DashboardXAFLayoutInfoReadOnlyWrapper(item));
            }
            set { }
        }
        public string DashboardItemName { 
            // Items that have no underlying layout item report no dashboard item name.
            get { return info.Item == null ? null : info.ID; }
            set { }
        }
        public DashboardLayoutNodeType NodeType {
            get {
                // Checked in order: neither a group nor a tabbed group is LayoutItem, a tabbed
                // group is Tab, a group with a TabbedGroupParent is TabPage, and any other group
                // is LayoutGroup.
                if(groupInfo == null && !(info is XAFTabbedGroupInfo))
                    return DashboardLayoutNodeType.LayoutItem;
                if(info is XAFTabbedGroupInfo)
                    return DashboardLayoutNodeType.Tab;
                return groupInfo != null && groupInfo.TabbedGroupParent != null ? DashboardLayoutNodeType.TabPage : DashboardLayoutNodeType.LayoutGroup;
            }
        }
        public DashboardLayoutGroupOrientation? Orientation {
            // Null when the wrapped info is not an XAFLayoutGroupInfo; otherwise, any layout type
            // except Vertical maps to Horizontal.
            get { return groupInfo == null ? null : GetOrientation(); }
            set { }
        }
        public double Weight {
            get { return info.RelativeSize; }
            set { }
        }
        public void AddChildNode(IDashboardLayoutNode node) { }
        DashboardLayoutGroupOrientation? GetOrientation() {
            return groupInfo.LayoutType == XtraLayout.Utils.LayoutType.Vertical ? DashboardLayoutGroupOrientation.Vertical : DashboardLayoutGroupOrientation.Horizontal;
        }
    }
}
