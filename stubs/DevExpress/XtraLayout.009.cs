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
