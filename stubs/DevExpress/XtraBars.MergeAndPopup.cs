// Stand-in for DevExpress.XtraBars (menu closing, merge order, popup container) as fvp3 uses it.
using System.ComponentModel;

namespace DevExpress.XtraBars
{
    public partial class BarManager
    {
        public void CloseMenus() { }
    }

    public partial class BarButtonItem
    {
        public int MergeOrder { get; set; }
    }

    public partial class PopupControlContainer
    {
        public PopupControlContainer() { }
        public PopupControlContainer(IContainer container) { container?.Add(this); }
    }
}
