// Stand-in for DevExpress.XtraPrinting (printable component link, text export options, bricks): the
// members 009 uses; as in the rest of the printing stand-in, links build and export nothing.
using System;
using System.Drawing;

namespace DevExpress.XtraPrinting
{
    public partial class PrintableComponentLink : Link
    {
        public PrintableComponentLink() { }
        public PrintableComponentLink(PrintingSystem ps) : base(ps) { }
        public object Component { get; set; }
        public event EventHandler CreatePageForEachLink;
    }
    public partial class TextExportOptions
    {
        public TextExportOptions() { }
        public TextExportOptions(string separator, System.Text.Encoding encoding, TextExportMode mode) { Separator = separator; Encoding = encoding; TextExportMode = mode; }
    }
}
