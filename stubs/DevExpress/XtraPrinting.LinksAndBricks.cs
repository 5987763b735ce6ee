// Stand-in for DevExpress.XtraPrinting (printable component link, text export options, bricks): the
// members 009 uses; a grid's printable link gives the grid's rows to the HTML and xlsx exports.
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
        internal override System.Collections.Generic.IEnumerable<(bool Table, System.Collections.Generic.List<string[]> Rows)> Content()
        {
            return Component is DevExpress.XtraGrid.GridControl grid ? new[] { (true, grid.ShownRows()) } : base.Content();
        }
    }
    public partial class TextExportOptions
    {
        public TextExportOptions() { }
        public TextExportOptions(string separator, System.Text.Encoding encoding, TextExportMode mode) { Separator = separator; Encoding = encoding; TextExportMode = mode; }
    }
}

namespace DevExpress.XtraPrinting
{
    public enum XlsxExportMode { SingleFile, SingleFilePageByPage, DifferentFiles }
    public partial class PaddingInfo
    {
        public PaddingInfo(int left, int right, int top, int bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public int Left { get; set; } public int Right { get; set; } public int Top { get; set; } public int Bottom { get; set; }
    }
    public partial class XlDocumentOptions
    {
        public string Title { get; set; } public string Author { get; set; } public string Application { get; set; } public string Company { get; set; }
        public string Subject { get; set; } public string Category { get; set; } public string Comments { get; set; } public string Tags { get; set; }
    }
    public partial class XlsExportOptionsEx { public XlDocumentOptions DocumentOptions { get; } = new XlDocumentOptions(); }
    public partial class XlsxExportOptionsEx
    {
        public XlDocumentOptions DocumentOptions { get; } = new XlDocumentOptions();
        public XlsxExportMode ExportMode { get; set; }
        public DevExpress.Export.UnboundExpressionExportMode UnboundExpressionExportMode { get; set; }
    }
    public partial class DocxExportOptions { public XlDocumentOptions DocumentOptions { get; } = new XlDocumentOptions(); }
    public partial class CsvExportOptionsEx { public bool WritePreamble { get; set; } }
    public partial class TextBrick
    {
        public string AnchorName { get; set; }
        public float BorderWidth { get; set; }
        public DevExpress.Utils.HorzAlignment HorzAlignment { get; set; }
        public PaddingInfo Padding { get; set; }
    }
    public partial class BrickGraphics
    {
        public PrintingSystem PrintingSystem { get; set; }
        public Brick DrawBrick(Brick brick) { return Add(brick); }
    }
    public partial class PrintingSystem : IDisposable
    {
        public Brick CreateBrick(string typeName) { return typeName == "TextBrick" ? new TextBrick() : new Brick(); }
        public void PrintDlg() { }
        public event EventHandler Disposed;
        public void Dispose() { Disposed?.Invoke(this, EventArgs.Empty); }
    }
}

namespace DevExpress.Export { public enum UnboundExpressionExportMode { AsFormula, AsValue } }

namespace DevExpress.XtraPrintingLinks
{
    using DevExpress.XtraPrinting;
    public partial class CompositeLink
    {
        public void ExportToRtf(string path, ExportOptionsBase options) { }
        public void ExportToPdf(string path, ExportOptionsBase options) { }
        public void ExportToDocx(string path, ExportOptionsBase options) { }
        public void ExportToText(string path, ExportOptionsBase options) { }
    }
}

namespace DevExpress.XtraPrinting
{
    public partial class BrickGraphics { public System.Drawing.SizeF MeasureString(string text, System.Drawing.Font font) { return System.Windows.Forms.TextRenderer.MeasureText(text ?? "", font); } }
}
