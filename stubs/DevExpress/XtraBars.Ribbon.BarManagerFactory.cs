// Stand-in for DevExpress.XtraBars.Ribbon: the ribbon's bar-manager factory, which 009 overrides.
namespace DevExpress.XtraBars.Ribbon
{
    public partial class RibbonControl
    {
        protected virtual RibbonBarManager CreateBarManager() { return new RibbonBarManager(this); }
    }
}
