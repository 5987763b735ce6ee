// Stand-in for DevExpress.XtraPrinting and XtraPrintingLinks (print preview of a component): only
// the members fvp3 uses that XtraPrinting.cs does not hold; no preview engine.
namespace DevExpress.XtraPrinting
{
    public partial interface IPrintable { }

    public enum PrintingSystemCommand { ShowOptions, PageSettings, PrintSetup }

    public enum CommandVisibility { None, Toolbar, Menu, All }

    public partial class PrintingSystem
    {
        public void SetCommandVisibility(PrintingSystemCommand command, CommandVisibility visibility) { }
    }
}

namespace DevExpress.XtraPrintingLinks
{
    public partial class PrintableComponentLink : DevExpress.XtraPrinting.Link
    {
        public PrintableComponentLink(DevExpress.XtraPrinting.PrintingSystem printingSystem) : base(printingSystem) { }
        public DevExpress.XtraPrinting.IPrintable Component { get; set; }
    }
}
