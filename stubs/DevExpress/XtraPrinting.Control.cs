// Stand-in for DevExpress.XtraPrinting.Control (print preview control): only the members that
// 002_EvveTiaClasses uses; a plain panel, no preview engine.
using System.Windows.Forms;

namespace DevExpress.XtraPrinting.Control
{
    public partial class PrintControl : Panel
    {
        public DevExpress.XtraPrinting.PrintingSystem PrintingSystem { get; set; }
    }
}
