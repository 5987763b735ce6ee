/*
 * Exposes an XAF layout group as a dashboard layout node. Its children are its Items, its name is
 * the ID, its weight is RelativeSize, and its orientation maps onto LayoutType. Assigning a null
 * name generates an ID of the form "#Group…" that no other ID in the tree already uses, so the
 * Parent should be set before the name.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Layout;
using DevExpress.DashboardCommon.Native;
using DevExpress.DataAccess.Native;
using DevExpress.XtraLayout.Adapters;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.DashboardWin.Native {
    public class DashboardXAFLayoutGroupInfo : XAFLayoutGroupInfo, IDashboardLayoutNode {
        /// <summary>
        /// Produces names with the "#Group" prefix; the check against existing IDs is supplied on
        /// each call by GenerateGroupID.
        /// </summary>
        readonly PrefixNameGenerator groupNameGenerator = new PrefixNameGenerator("#Group");

        public DashboardXAFLayoutGroupInfo()
            : base() {
        }
        public IEnumerable<IDashboardLayoutNode> ChildNodes {
            get { return Items.Cast<IDashboardLayoutNode>(); }
            set { }
        }
        public string DashboardItemName {
            get { return ID; }
            // A null name triggers generation against the tree rooted at Parent; if Parent is
            // null, no existing names are checked.
            set { ID = value ?? GenerateGroupID((XAFLayoutGroupInfo)Parent); }
        }
        public DashboardLayoutNodeType NodeType {
            get { return DashboardLayoutNodeType.LayoutGroup; }
            set { }
        }
        public DashboardLayoutGroupOrientation? Orientation {
            get { return GetOrientation(); }
            set { SetLayoutType(value); }
        }

        public double Weight {
            get { return RelativeSize; }
            set { RelativeSize = value; }
        }
        public void AddChildNode(IDashboardLayoutNode node) {
            // The node must be an XAFLayoutItemInfo, because its Parent is set before it is added
            // to Items.
            XAFLayoutItemInfo item = node as XAFLayoutItemInfo;
            item.Parent = this;
            Items.Add(node);
        }
        /// <summary>
        /// Collects every ID in the tree reachable from the root of the given group, then lets the
        /// generator pick a prefixed name for which the Contains check is false.
        /// </summary>
        string GenerateGroupID(XAFLayoutGroupInfo group) {
            XAFLayoutGroupInfo root = GetRoot(group);
            List<string> itemNames = new List<string>();
            if(root != null)
                itemNames.AddRange(GetNames(root));
            return groupNameGenerator.GenerateName(name => itemNames.Contains(name));
        }
        /// <summary>
        /// Pre-order walk that yields each node's own ID first, then recurses into the Items of
        /// tabbed groups and layout groups; plain items yield only their own ID.
        /// </summary>
        IEnumerable<string> GetNames(XAFLayoutItemInfo info) {
            yield return info.ID;
            ArrayList items = new ArrayList();
            XAFTabbedGroupInfo tabbedGroupInfo = info as XAFTabbedGroupInfo;
            if(tabbedGroupInfo != null) {
                items = tabbedGroupInfo.Items;
            }
            XAFLayoutGroupInfo groupInfo = info as XAFLayoutGroupInfo;
            if(groupInfo != null) {
                items = groupInfo.Items;
            }
            foreach(XAFLayoutItemInfo itemInfo in items) {
                foreach(string name in GetNames(itemInfo)) {
                    yield return name;
                }
            }
        }
        /// <summary>
        /// Follows Parent links up to the top. The result is cast to XAFLayoutGroupInfo, and it is
        /// null when the item is null.
        /// </summary>
        XAFLayoutGroupInfo GetRoot(XAFLayoutItemInfo item) {
            XAFLayoutItemInfo root = null;
            if(item != null) {
                root = item;
                while(root.Parent != null)
                    root = root.Parent;
            }
            return (XAFLayoutGroupInfo)root;
        }
        DashboardLayoutGroupOrientation? GetOrientation() {
            // Any LayoutType other than Vertical is reported as Horizontal.
            return LayoutType == XtraLayout.Utils.LayoutType.Vertical ? DashboardLayoutGroupOrientation.Vertical : DashboardLayoutGroupOrientation.Horizontal;
        }
        void SetLayoutType(DashboardLayoutGroupOrientation? orientation) {
            // Precondition: orientation must have a value, since reading .Value on a null
            // orientation throws InvalidOperationException.
            LayoutType = (orientation.Value == DashboardLayoutGroupOrientation.Vertical) ? LayoutType.Vertical : LayoutType.Horizontal;
        }
    }
}
