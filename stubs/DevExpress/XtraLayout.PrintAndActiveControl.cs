// Stand-in for DevExpress.XtraLayout: the printing calls 009 makes on a layout control, which (like the
// rest of the printing stand-in) produce nothing.
namespace DevExpress.XtraLayout
{
    public partial class LayoutControl
    {
        public void ShowRibbonPrintPreview() { }
        public void ExportToPdf(string path) { }
    }
}

namespace DevExpress.XtraLayout
{
    public partial class LayoutControl
    {
        /// <summary>The focused control inside the layout, as on a container control.</summary>
        public System.Windows.Forms.Control ActiveControl { get { var f = FindForm()?.ActiveControl; return f != null && Contains(f) ? f : null; } }
    }
}

namespace DevExpress.XtraBars.Docking
{
    public partial class ControlContainer { public DockPanel Panel { get { return Parent as DockPanel; } } }
}

namespace DevExpress.XtraBars.Docking
{
    public partial class DockPanel
    {
        /// <summary>The focused control inside the panel, as on a container control.</summary>
        public System.Windows.Forms.Control ActiveControl { get { var f = FindForm()?.ActiveControl; return f != null && Contains(f) ? f : null; } }
    }
}
