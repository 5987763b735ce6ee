// Stand-in for DevExpress.XtraCharts (chart control, series, titles, chart printer): the chart renderer is
// not rebuilt; the control is a plain panel that holds its data source, series and titles and shows the titles.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraCharts
{
    public enum ChartAnimationMode { OnLoad, OnDataChanged, OnLoadAndDataChanged }
    public enum ViewType { Bar, StackedBar, Line, Area, Pie, Doughnut, Point, Spline }

    public partial class ChartTitle
    {
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
        public Font Font { get; set; }
    }
    public partial class ChartTitleCollection : List<ChartTitle>
    {
        public void AddRange(params ChartTitle[] titles) { base.AddRange(titles); }
    }

    public partial class DataFilterCollection : List<object> { }

    public partial class SeriesBase
    {
        public string ArgumentDataMember { get; set; }
        public List<string> ValueDataMembers { get; } = new List<string>();
        public string ToolTipHintDataMember { get; set; }
        public DataFilterCollection DataFilters { get; } = new DataFilterCollection();
        public object View { get; set; }
    }

    public partial class Series : SeriesBase
    {
        public Series() { }
        /// <summary>
        /// The view type is ignored here, so View stays null; in DevExpress this constructor
        /// creates a series view of the given type.
        /// </summary>
        public Series(string name, ViewType viewType) { Name = name; }
        public string Name { get; set; }
        public bool Visible { get; set; } = true;
        public object DataSource { get; set; }
    }
    public partial class SeriesCollection : List<Series>
    {
        public void AddRange(params Series[] series) { base.AddRange(series); }
    }

    public partial class CrosshairOptions
    {
        public bool ShowArgumentLabels { get; set; }
        public bool ShowArgumentLine { get; set; }
        public bool ShowValueLabels { get; set; }
        public bool ShowValueLine { get; set; }
        public bool ShowCrosshairLabels { get; set; } = true;
        public bool HighlightPoints { get; set; } = true;
    }
    public partial class Legend
    {
        public string Name { get; set; }
        public DefaultBoolean Visibility { get; set; }
    }
    public partial class ChartOptionsPrint
    {
        public Printing.PrintImageFormat ImageFormat { get; set; }
        public Printing.PrintSizeMode SizeMode { get; set; }
    }
    public partial class EmptyChartText
    {
        public string Text { get; set; }
    }

    /// <summary>Plain panel holding the chart's data source, series and titles.</summary>
    public partial class ChartControl : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public object DataSource { get; set; }
        public string SeriesDataMember { get; set; }
        public SeriesBase SeriesTemplate { get; } = new SeriesBase();
        public SeriesCollection Series { get; } = new SeriesCollection();
        public Series[] SeriesSerializable { get { return Series.ToArray(); } set { Series.Clear(); if (value != null) Series.AddRange(value); } }
        public ChartTitleCollection Titles { get; } = new ChartTitleCollection();
        public CrosshairOptions CrosshairOptions { get; } = new CrosshairOptions();
        public Legend Legend { get; } = new Legend();
        public ChartOptionsPrint OptionsPrint { get; } = new ChartOptionsPrint();
        public EmptyChartText EmptyChartText { get; } = new EmptyChartText();
        public ChartAnimationMode AnimationStartMode { get; set; }
        public bool UseDirectXPaint { get; set; }
        public object Diagram { get; set; }
        /// <summary>
        /// Only repaints the panel in this stub; DevExpress also reloads the series points from the
        /// data source.
        /// </summary>
        public void RefreshData() { Invalidate(); }
        public new void ResetText() { }
        public void ResetSummaryFunctions() { }
        public void ResetLegendTextPattern() { }
        public void ExportToImage(string fileName, System.Drawing.Imaging.ImageFormat format) { using (var s = File.Create(fileName)) ExportToImage(s, format); }
        /// <summary>
        /// The image is the panel as OnPaint draws it, so it shows the visible titles but no
        /// series, unlike a DevExpress chart export.
        /// </summary>
        public void ExportToImage(Stream stream, System.Drawing.Imaging.ImageFormat format) { using (var b = Draw()) b.Save(stream, format); }
        /// <summary>
        /// Writes no file in this stub, unlike DevExpress, which exports the chart to PDF.
        /// </summary>
        public void ExportToPdf(string fileName) { }
        /// <summary>
        /// Saves only a fixed empty chart element, and LoadFromFile and LoadFromStream read
        /// nothing, so no layout survives a save and load here, unlike DevExpress.
        /// </summary>
        public void SaveToFile(string fileName) { File.WriteAllText(fileName, "<Chart />"); }
        public void SaveToStream(Stream stream) { var w = new StreamWriter(stream); w.Write("<Chart />"); w.Flush(); }
        public void LoadFromFile(string fileName) { }
        public void LoadFromStream(Stream stream) { }
        public void ShowPrintPreview() { }
        public void ShowRibbonPrintPreview() { }
        public void Print() { }
        Bitmap Draw() { var b = new Bitmap(Math.Max(1, Width), Math.Max(1, Height)); DrawToBitmap(b, new Rectangle(0, 0, b.Width, b.Height)); return b; }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int y = 4;
            foreach (var t in Titles) if (t.Visible && t.Text != null) { TextRenderer.DrawText(e.Graphics, t.Text, Font, new Point(4, y), ForeColor); y += Font.Height + 2; }
        }
    }
}

namespace DevExpress.XtraCharts.Printing
{
    public enum PrintImageFormat { Bitmap, Metafile }
    public enum PrintSizeMode { None, Stretch, Zoom }

    public partial class ChartPrinter
    {
        public ChartPrinter(ChartControl chart) { Chart = chart; }
        public ChartControl Chart { get; }
        public PrintSizeMode SizeMode { get; set; }
        public PrintImageFormat ImageFormat { get; set; }
        public void Initialize(DevExpress.XtraPrinting.PrintingSystem ps, DevExpress.XtraPrinting.Link link) { }
        public void Release() { }
        public void CreateDetail(DevExpress.XtraPrinting.BrickGraphics graph) { }
    }
}
