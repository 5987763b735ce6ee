// Stand-in for DevExpress.XtraPrinting (print preview of a component): only the members fvp3 uses
// that the other XtraPrinting files do not hold; no preview engine.
namespace DevExpress.XtraPrinting
{
    public partial interface IPrintable { }

    public enum PrintingSystemCommand { ShowOptions, PageSettings, PrintSetup, FindText, PageSetup, SearchText }

    public enum CommandVisibility { None, Toolbar, Menu, All }

    public partial class PrintingSystem
    {
        public void SetCommandVisibility(PrintingSystemCommand command, CommandVisibility visibility) { }
    }
}
