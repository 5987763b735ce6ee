// Stand-in for DevExpress.XtraEditors, what FormModeler_Dotnet adds: CheckedListBoxControl's items
// typed as CheckedListBoxItem, whose CheckState and Enabled reach the list's check boxes, and the
// designer's BeginInit/EndInit on GroupControl and CheckedListBoxControl.
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors
{
    public partial class GroupControl : System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    public partial class CheckedListBoxControl : System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private bool syncing;

        public new CheckedItemCollection Items { get { return new CheckedItemCollection(this); } }

        public sealed class CheckedItemCollection
        {
            private readonly CheckedListBoxControl list;
            internal CheckedItemCollection(CheckedListBoxControl list) { this.list = list; }
            private CheckedListBox.ObjectCollection Inner { get { return ((CheckedListBox)list).Items; } }
            public int Count { get { return Inner.Count; } }
            public void AddRange(params object[] items) { Inner.AddRange(items); }
            public void Add(object item) { Inner.Add(item); }

            // An item's state is set after it is read here, so the check boxes follow once this event is done.
            public CheckedListBoxItem this[int index]
            {
                get
                {
                    if (list.IsHandleCreated) list.BeginInvoke((MethodInvoker)list.SyncChecks);
                    return Inner[index] as CheckedListBoxItem;
                }
            }
        }

        private void SyncChecks()
        {
            syncing = true;
            for (int i = 0; i < base.Items.Count; i++)
            {
                if (base.Items[i] is CheckedListBoxItem c) SetItemCheckState(i, c.CheckState);
            }
            syncing = false;
        }

        protected override void OnHandleCreated(System.EventArgs e)
        {
            base.OnHandleCreated(e);
            SyncChecks();
        }

        protected override void OnItemCheck(ItemCheckEventArgs ice)
        {
            if (!syncing && base.Items[ice.Index] is CheckedListBoxItem c)
            {
                if (c.Enabled) c.CheckState = ice.NewValue; else ice.NewValue = ice.CurrentValue;
            }
            base.OnItemCheck(ice);
        }
    }
}
