// Stand-in for DevExpress.XtraEditors: the list box control's item collection with BeginUpdate/EndUpdate,
// as 009 uses it. It forwards to the underlying ListBox's items.
using System.Collections;
using System.Windows.Forms;

namespace DevExpress.XtraEditors.Controls
{
    public partial class ListBoxItemCollection : IList
    {
        readonly ListBox owner;
        public ListBoxItemCollection(ListBox owner) { this.owner = owner; }
        ListBox.ObjectCollection Inner { get { return owner.Items; } }
        public void BeginUpdate() { owner.BeginUpdate(); }
        public void EndUpdate() { owner.EndUpdate(); }
        public int Add(object item) { return Inner.Add(item); }
        public void AddRange(object[] items) { Inner.AddRange(items); }
        public void Clear() { Inner.Clear(); }
        public bool Contains(object item) { return Inner.Contains(item); }
        public int IndexOf(object item) { return Inner.IndexOf(item); }
        public void Insert(int index, object item) { Inner.Insert(index, item); }
        public void Remove(object item) { Inner.Remove(item); }
        public void RemoveAt(int index) { Inner.RemoveAt(index); }
        public object this[int index] { get { return Inner[index]; } set { Inner[index] = value; } }
        public int Count { get { return Inner.Count; } }
        public bool IsReadOnly { get { return false; } }
        public bool IsFixedSize { get { return false; } }
        public object SyncRoot { get { return this; } }
        public bool IsSynchronized { get { return false; } }
        public void CopyTo(System.Array array, int index) { ((ICollection)Inner).CopyTo(array, index); }
        public IEnumerator GetEnumerator() { return Inner.GetEnumerator(); }
    }
}

namespace DevExpress.XtraEditors
{
    public partial class ListBoxControl
    {
        DevExpress.XtraEditors.Controls.ListBoxItemCollection items;
        public new DevExpress.XtraEditors.Controls.ListBoxItemCollection Items { get { return items ?? (items = new DevExpress.XtraEditors.Controls.ListBoxItemCollection(this)); } }
    }
}
