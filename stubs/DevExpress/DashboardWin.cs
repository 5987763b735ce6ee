// Stand-in for DevExpress.DashboardWin and DevExpress.DashboardCommon (dashboard viewer and designer, the
// dashboard model): a renderer is not rebuilt; the viewer and designer are plain panels that hold the
// dashboard, keep its XML and take the calls.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace DevExpress.DashboardCommon
{
    public partial class DashboardTitle
    {
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
    }

    public interface IDashboardDataSource
    {
        string Name { get; set; }
        string ComponentName { get; set; }
    }

    public partial class DataSourceCollection : List<IDashboardDataSource> { }

    /// <summary>Rows behind a dashboard item: the stand-in has none.</summary>
    public partial class DashboardUnderlyingDataSet : List<object>
    {
        public int RowCount { get { return Count; } }
    }

    public partial class DashboardItem
    {
        public string ComponentName { get; set; }
        public string Name { get; set; }
        public bool ShowCaption { get; set; } = true;
    }

    public partial class Dashboard : Component
    {
        string xml;
        public DashboardTitle Title { get; } = new DashboardTitle();
        public DataSourceCollection DataSources { get; } = new DataSourceCollection();
        public List<DashboardItem> Items { get; } = new List<DashboardItem>();
        public object Layout { get; set; }
        /// <summary>
        /// LoadFromXml here only keeps the file's text; unlike the library, it does not build
        /// Title, Items or DataSources from it, so those stay as they were.
        /// </summary>
        public void LoadFromXml(string fileName) { xml = File.ReadAllText(fileName); }
        public void LoadFromXml(Stream stream) { xml = new StreamReader(stream).ReadToEnd(); }
        /// <summary>
        /// Saves the kept text unchanged, or an empty Dashboard element if nothing was loaded,
        /// rather than the current Title and Items as the library does.
        /// </summary>
        public void SaveToXml(string fileName) { File.WriteAllText(fileName, xml ?? "<Dashboard />"); }
        public void SaveToXml(Stream stream) { var w = new StreamWriter(stream); w.Write(xml ?? "<Dashboard />"); w.Flush(); }
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }

    public partial class DashboardConfigureDataConnectionEventArgs : EventArgs
    {
        public string ConnectionName { get; set; }
        public string DataSourceName { get; set; }
        public DevExpress.DataAccess.ConnectionParameters.DataConnectionParametersBase ConnectionParameters { get; set; }
    }
    public delegate void DashboardConfigureDataConnectionEventHandler(object sender, DashboardConfigureDataConnectionEventArgs e);

    public partial class DashboardConnectionErrorEventArgs : DashboardConfigureDataConnectionEventArgs
    {
        public Exception Exception { get; set; }
        public bool Cancel { get; set; }
        public bool Handled { get; set; }
    }
    public delegate void DashboardConnectionErrorEventHandler(object sender, DashboardConnectionErrorEventArgs e);
}

namespace DevExpress.DataAccess
{
    public enum DocumentLoadingBehavior { Prompt, LoadAsIs, LoadSafely }
}

namespace DevExpress.DashboardWin
{
    using DevExpress.DashboardCommon;

    public enum DashboardArea { DashboardItem, DashboardItemCaption, DashboardItemData, DashboardTitle }

    public partial class DataSourceOptionsContainer
    {
        public DevExpress.DataAccess.DocumentLoadingBehavior ObjectDataSourceLoadingBehavior { get; set; }
    }

    public partial class DashboardItemControlEventArgs : EventArgs
    {
        public string DashboardItemName { get; set; }
        public DevExpress.XtraCharts.ChartControl ChartControl { get; set; }
        public DevExpress.XtraGrid.GridControl GridControl { get; set; }
    }
    public delegate void DashboardItemControlCreatedEventHandler(object sender, DashboardItemControlEventArgs e);

    public partial class DataLoadingEventArgs : EventArgs
    {
        public string DataSourceName { get; set; }
        public object Data { get; set; }
    }
    public delegate void DataLoadingEventHandler(object sender, DataLoadingEventArgs e);

    public partial class DashboardPopupMenuShowingEventArgs : EventArgs
    {
        /// <summary>
        /// Always empty in this stub; the library returns the rows behind the item the menu opened
        /// on.
        /// </summary>
        public DashboardUnderlyingDataSet GetUnderlyingData() { return new DashboardUnderlyingDataSet(); }
        public string DashboardItemName { get; set; }
        public DevExpress.XtraBars.PopupMenu Menu { get; set; }
        public bool Allow { get; set; } = true;
        public DashboardArea DashboardArea { get; set; }
    }
    public delegate void DashboardPopupMenuShowingEventHandler(object sender, DashboardPopupMenuShowingEventArgs e);

    /// <summary>Plain panel that holds a dashboard and shows its title.</summary>
    public partial class DashboardViewer : Panel, ISupportInitialize
    {
        Dashboard dashboard;
        public DashboardViewer() { }
        public DashboardViewer(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public Dashboard Dashboard { get { return dashboard; } set { dashboard = value; Text = value?.Title.Text; Invalidate(); DashboardChanged?.Invoke(this, EventArgs.Empty); } }
        public DataSourceOptionsContainer DataSourceOptions { get; } = new DataSourceOptionsContainer();
        public bool AllowPrintDashboardItems { get; set; }
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
        public Dashboard CreateCopy(Dashboard source) { var d = new Dashboard(); if (source != null) { d.Title.Text = source.Title.Text; d.DataSources.AddRange(source.DataSources); } return d; }
        public DashboardUnderlyingDataSet GetUnderlyingData(string dashboardItemName) { return new DashboardUnderlyingDataSet(); }
        public void ReloadData() { }
        public void ReloadData(bool suppressWaitForm) { }
        public void ExportToImage(string fileName) { using (var bmp = DrawPlain()) bmp.Save(fileName); }
        public void ExportToImage(Stream stream) { using (var bmp = DrawPlain()) bmp.Save(stream, System.Drawing.Imaging.ImageFormat.Png); }
        public void ExportToImage(Stream stream, object options) { ExportToImage(stream); }
        public void ExportToImage(string fileName, object options) { ExportToImage(fileName); }
        /// <summary>
        /// Writes nothing in this stub, whereas the library exports the dashboard as a PDF;
        /// ExportToImage above saves only the plain panel as drawn.
        /// </summary>
        public void ExportToPdf(string fileName) { }
        public void ExportToPdf(Stream stream) { }
        public void ShowPrintPreview() { }
        public void ShowRibbonPrintPreview() { }
        Bitmap DrawPlain() { var b = new Bitmap(Math.Max(1, Width), Math.Max(1, Height)); DrawToBitmap(b, new Rectangle(0, 0, b.Width, b.Height)); return b; }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (dashboard?.Title.Text != null) TextRenderer.DrawText(e.Graphics, dashboard.Title.Text, Font, new Point(4, 4), ForeColor);
        }
        /// <summary>
        /// Of these events only DashboardChanged is ever raised in this stub, from the Dashboard
        /// setter; the library raises the others while it loads data and builds items.
        /// </summary>
        public event DashboardItemControlCreatedEventHandler DashboardItemControlCreated;
        public event DashboardPopupMenuShowingEventHandler PopupMenuShowing;
        public event DashboardConfigureDataConnectionEventHandler ConfigureDataConnection;
        public event DashboardConnectionErrorEventHandler ConnectionError;
        public event EventHandler DashboardChanged;
        public event DataLoadingEventHandler DataLoading;
    }

    public partial class DashboardDesigner : DashboardViewer
    {
        public DashboardDesigner() { }
        public object MenuManager { get; set; }
        public void CreateRibbon() { }
        public void SaveDashboard(string fileName) { Dashboard?.SaveToXml(fileName); }
    }
}

namespace DevExpress.DashboardWin.Native
{
    public partial class DashboardLayoutControlGroup : DevExpress.XtraLayout.LayoutControlGroup
    {
        public object ItemDesigner { get; set; }
        public object ItemViewer { get; set; }
        public object Type { get; set; }
    }

    public partial class DashboardBarAndDockingController : DevExpress.XtraBars.BarAndDockingController
    {
        public DashboardBarAndDockingController() { }
        public DashboardBarAndDockingController(IContainer container) : base(container) { }
    }
}

namespace DevExpress.DashboardWin.Bars
{
    /// <summary>Holds the dashboard designer's bar items.</summary>
    public partial class DashboardBarController : Component, ISupportInitialize
    {
        public DashboardBarController() { }
        public DashboardBarController(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public DevExpress.XtraBars.BarItems BarItems { get; } = new DevExpress.XtraBars.BarItems();
        public object Control { get; set; }
    }
    public partial class DashboardPopupMenu : DevExpress.XtraBars.PopupMenu
    {
        public DashboardPopupMenu() { }
        public DashboardPopupMenu(IContainer container) : base(container) { }
    }
}
