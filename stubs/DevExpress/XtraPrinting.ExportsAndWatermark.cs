// Stand-in additions for DevExpress.XtraPrinting used by 013's exports: more export entry points, the
// trial watermark, command visibility and the composite link's list; nothing is rendered.
using System.Collections.Generic;

namespace DevExpress.XtraPrinting
{
    public partial class PrintingSystem
    {
        public bool ShowPrintStatusDialog { get; set; }
        public DevExpress.XtraPrinting.Drawing.Watermark Watermark { get; } = new DevExpress.XtraPrinting.Drawing.Watermark();
        public List<LinkBase> Links { get; } = new List<LinkBase>();
        public CommandVisibility GetCommandVisibility(PrintingSystemCommand command) { return CommandVisibility.All; }
    }

    public partial class ImageBrick
    {
        public float BorderWidth { get; set; }
    }

    public partial class ImageExportOptions
    {
        public ImageExportOptions() { }
        public ImageExportOptions(System.Drawing.Imaging.ImageFormat format) { Format = format; }
    }

    public partial class PrintableComponentLink
    {
        public void ExportToXls(string path) { }
        public void ExportToCsv(string path) { }
        public void ExportToText(string path) { }
    }
}

namespace DevExpress.XtraPrintingLinks
{
    public partial class CompositeLink
    {
        public void ExportToXls(string path) { }
        public void ExportToMht(string path) { }
        public void ExportToCsv(string path) { }
        public void ExportToText(string path) { }
    }
}
