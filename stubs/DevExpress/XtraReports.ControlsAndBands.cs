// Stand-in for DevExpress.XtraReports.UI report controls and bands: only the members that
// 002_EvveTiaClasses uses. Controls are plain holders of their layout values; no renderer.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using DevExpress.Utils;
using DevExpress.XtraPrinting;

namespace DevExpress.Utils
{
    public partial struct PointFloat
    {
        public PointFloat(float x, float y) { X = x; Y = y; }
        public float X { get; set; }
        public float Y { get; set; }
    }
}

namespace DevExpress.XtraPrinting
{

    public enum TextAlignment { TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight }

    public partial class PrintingSystem
    {
        public int PageCount { get; set; }
    }
}

namespace DevExpress.XtraPrinting.Drawing
{
    public partial class Watermark
    {
        public string Text { get; set; }
    }
}

namespace DevExpress.XtraReports.UI
{
    public partial class XRControlCollection : List<XRControl>
    {
        public void AddRange(XRControl[] controls) { base.AddRange(controls); }
    }

    public partial class XRControl : Component
    {
        public string Name { get; set; }
        public virtual string Text { get; set; }
        public Font Font { get; set; }
        public Color ForeColor { get; set; }
        public Color BackColor { get; set; }
        public BorderSide Borders { get; set; }
        public TextAlignment TextAlignment { get; set; }
        public bool Visible { get; set; } = true;
        public float WidthF { get; set; }
        public float HeightF { get; set; }
        public float TopF { get; set; }
        public float LeftF { get; set; }
        public PointFloat LocationFloat { get; set; }
        public XRControlCollection Controls { get; } = new XRControlCollection();
        public object Tag { get; set; }
        public event System.Drawing.Printing.PrintEventHandler BeforePrint;
        public event EventHandler AfterPrint;
    }

    public partial class XRLabel : XRControl { }
    public partial class XRLine : XRControl { }
    public partial class XRPageInfo : XRControl { }
    public partial class XRPictureBox : XRControl
    {
        public Image Image { get; set; }
    }
    public partial class XRTableCell : XRControl
    {
        public double Weight { get; set; }
    }
    public partial class XRTableRow : XRControl
    {
        public List<XRTableCell> Cells { get; } = new List<XRTableCell>();
    }
    public partial class XRTable : XRControl
    {
        public List<XRTableRow> Rows { get; } = new List<XRTableRow>();
    }

    public partial class Band : XRControl { }
    public partial class BandCollection : List<Band>
    {
        public void AddRange(Band[] bands) { base.AddRange(bands); }
    }
    public partial class DetailBand : Band { }
    public partial class PageHeaderBand : Band { }
    public partial class PageFooterBand : Band { }
    public partial class TopMarginBand : Band { }
    public partial class BottomMarginBand : Band { }
    public partial class ReportHeaderBand : Band { }
    public partial class GroupHeaderBand : Band { }

    public partial class FormattingRule : Component
    {
        public string Name { get; set; }
        public string Condition { get; set; }
    }

    public partial class XtraReport
    {
        public BandCollection Bands { get; } = new BandCollection();
        public object DataSource { get; set; }
        public bool Landscape { get; set; }
        public System.Drawing.Printing.Margins Margins { get; set; } = new System.Drawing.Printing.Margins(100, 100, 100, 100);
        /// <summary>
        /// This stub fixes the width at 850, or 1100 in landscape; the real report works it out
        /// from its paper size and units.
        /// </summary>
        public int PageWidth => Landscape ? 1100 : 850;
        public PrintingSystem PrintingSystem { get; } = new PrintingSystem();
        public DevExpress.XtraPrinting.Drawing.Watermark Watermark { get; } = new DevExpress.XtraPrinting.Drawing.Watermark();
        /// <summary>
        /// The stub never raises BeforePrint or AfterPrint because nothing prints; the real report
        /// raises them while it builds its document.
        /// </summary>
        public event System.Drawing.Printing.PrintEventHandler BeforePrint;
        public event EventHandler AfterPrint;
        private byte[] layoutXml = new byte[0];

        /// <summary>Keeps the layout XML as given (no report engine reads it).</summary>
        public void LoadLayoutFromXml(Stream stream)
        {
            var copia = new MemoryStream();
            stream.CopyTo(copia);
            layoutXml = copia.ToArray();
        }

        /// <summary>
        /// Writes back only the bytes last given to LoadLayoutFromXml, or nothing before that. The
        /// real method serializes the report's current bands and controls.
        /// </summary>
        public void SaveLayoutToXml(Stream stream) { stream.Write(layoutXml, 0, layoutXml.Length); }
    }
}
