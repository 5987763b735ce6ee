// Stand-in additions used by 013: layout hit testing and focus, tooltip hints, chart cache, the chart
// wizard/designer windows, SQL data source filling (through the ADO.NET provider that its connection string
// names), the editor's popup menu, repository-item options, dashboard viewer options and the backup zip
// archive. Plain: no designer UI or renderer is rebuilt.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.Common;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace DevExpress.XtraLayout
{
    public partial class LayoutFocusHelper
    {
        public void FocusElement(BaseLayoutItem item, bool expand) { (item as LayoutControlItem)?.Control?.Focus(); }
    }

    public partial class LayoutControl
    {
        public LayoutFocusHelper FocusHelper { get; } = new LayoutFocusHelper();
        public HitInfo.BaseLayoutItemHitInfo CalcHitInfo(Point pt) { return new HitInfo.BaseLayoutItemHitInfo(); }
    }
}

namespace DevExpress.Utils
{
    public partial class ToolTipController
    {
        public void ShowHint(string text) { }
    }
}

namespace DevExpress.XtraCharts
{
    public partial class ChartControl
    {
        public void ClearCache() { Invalidate(); }
    }
}

namespace DevExpress.XtraCharts.Wizard
{
    public partial class ChartWizard
    {
        public ChartWizard(object chart) { Chart = chart; }
        public object Chart { get; }
        public DialogResult ShowDialog() { return DialogResult.Cancel; }
    }
}

namespace DevExpress.XtraCharts.Designer
{
    public partial class ChartDesigner
    {
        public ChartDesigner(object chart) { Chart = chart; }
        public object Chart { get; }
        public DialogResult ShowDialog() { return DialogResult.Cancel; }
    }
}

namespace DevExpress.DataAccess.Sql
{
    /// <summary>Filled, the data source lists one table of rows per query, named as the query (as a DataSet does).</summary>
    public partial class SqlDataSource : IListSource
    {
        readonly DataSet result = new DataSet();
        public DevExpress.DataAccess.ConnectionParameters.DataConnectionParametersBase ConnectionParameters { get { return Connection.ConnectionParameters; } set { Connection.ConnectionParameters = value; } }

        /// <summary>ADO.NET connection classes for the XpoProvider that a connection string names (SQL Server when it names none).</summary>
        static readonly Dictionary<string, string> Providers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "SQLite", "System.Data.SQLite.SQLiteConnection, System.Data.SQLite" },
            { "MySql", "MySql.Data.MySqlClient.MySqlConnection, MySql.Data" },
            { "MSSqlServer", typeof(System.Data.SqlClient.SqlConnection).AssemblyQualifiedName },
        };

        /// <summary>Runs each SQL query on the connection that the connection string names and keeps its rows.</summary>
        public void Fill()
        {
            var cs = new DbConnectionStringBuilder { ConnectionString = (ConnectionParameters as DevExpress.DataAccess.ConnectionParameters.CustomStringConnectionParameters)?.ConnectionString };
            var provider = cs.TryGetValue("XpoProvider", out var p) ? (string)p : "MSSqlServer";
            cs.Remove("XpoProvider");
            if (!Providers.TryGetValue(provider, out var typeName)) throw new NotSupportedException("Unknown XpoProvider: " + provider);
            using (var con = (DbConnection)Activator.CreateInstance(Type.GetType(typeName, true)))
            {
                con.ConnectionString = cs.ConnectionString;
                con.Open();
                result.Tables.Clear();
                foreach (var q in Queries)
                    using (var cmd = con.CreateCommand())
                    {
                        cmd.CommandText = q.Sql;
                        using (var r = cmd.ExecuteReader()) result.Tables.Add(q.Name).Load(r);
                    }
            }
        }
        bool IListSource.ContainsListCollection { get { return true; } }
        System.Collections.IList IListSource.GetList() { return ((IListSource)result).GetList(); }
    }
}

namespace DevExpress.XtraBars
{
    public partial class BarManager
    {
        /// <summary>A right-click in the control shows the menu's items in place of the control's own menu.</summary>
        public void SetPopupContextMenu(Control control, PopupMenuBase menu)
        {
            var strip = new ContextMenuStrip();
            strip.Opening += (s, e) => { strip.Items.Clear(); menu.FillToolStrip(strip.Items); e.Cancel = strip.Items.Count == 0; };
            control.ContextMenuStrip = strip;
            // Mono's text box shows a menu of its own in place of the strip: a blank one stands there, and the click shows the strip.
            control.ContextMenu = new ContextMenu();
            control.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) strip.Show(control, e.Location); };
        }
    }
}

namespace DevExpress.XtraEditors.Repository
{
    public partial class RepositoryItemComboBox
    {
        public DevExpress.Utils.DefaultBoolean AllowDropDownWhenReadOnly { get; set; }
    }

    public partial class RepositoryItemCheckedComboBoxEdit
    {
        public DevExpress.XtraEditors.Controls.CheckedListBoxItemCollection GetItems { get { return Items; } }
    }
}

namespace DevExpress.XtraEditors
{
    public partial class NavigatorCustomButton
    {
        public int Index { get; set; }
    }
}

namespace DevExpress.DashboardWin
{
    public partial class DashboardViewer
    {
        public DevExpress.Utils.AppearanceObject Appearance { get; } = new DevExpress.Utils.AppearanceObject();
        public System.Drawing.SizeF AutoScaleDimensions { get; set; }
        public bool EnableWaitForm { get; set; }
        public void ExportToPdf(string fileName, DevExpress.XtraPrinting.PdfExportOptions options) { ExportToPdf(fileName); }
    }
}

namespace DevExpress.DashboardCommon
{
    public partial class DataSourceCollection
    {
        /// <summary>The data source with that component name (or name), if any.</summary>
        public object this[string name] { get { return Find(d => d.ComponentName == name) ?? Find(d => d.Name == name); } }
    }

    /// <summary>A dashboard data source over a DataTable or DataSet.</summary>
    public partial class DataSource : IDashboardDataSource
    {
        public DataSource(object data) { Data = data; }
        public object Data { get; set; }
        public string Name { get; set; }
        public string ComponentName { get; set; }
    }
}

namespace DevExpress.Compression
{
    /// <summary>A zip file built from added files; entries are stored uncompressed.</summary>
    public partial class ZipArchive : IDisposable
    {
        readonly List<string> files = new List<string>();
        public void AddFile(string fileName) { if (!File.Exists(fileName)) throw new FileNotFoundException("File not found.", fileName); files.Add(fileName); }
        public void Save(string fileName)
        {
            using (var w = new BinaryWriter(File.Create(fileName)))
            {
                var central = new MemoryStream();
                var c = new BinaryWriter(central);
                foreach (var f in files)
                {
                    var data = File.ReadAllBytes(f);
                    var name = System.Text.Encoding.UTF8.GetBytes(Path.GetFileName(f));
                    uint crc = Crc32(data), offset = (uint)w.BaseStream.Position;
                    w.Write(0x04034b50u); w.Write((ushort)20); w.Write((ushort)0x800); w.Write((ushort)0); w.Write(0u);
                    w.Write(crc); w.Write((uint)data.Length); w.Write((uint)data.Length); w.Write((ushort)name.Length); w.Write((ushort)0);
                    w.Write(name); w.Write(data);
                    c.Write(0x02014b50u); c.Write((ushort)20); c.Write((ushort)20); c.Write((ushort)0x800); c.Write((ushort)0); c.Write(0u);
                    c.Write(crc); c.Write((uint)data.Length); c.Write((uint)data.Length); c.Write((ushort)name.Length);
                    c.Write((ushort)0); c.Write((ushort)0); c.Write((ushort)0); c.Write((ushort)0); c.Write(0u); c.Write(offset); c.Write(name);
                }
                uint start = (uint)w.BaseStream.Position;
                w.Write(central.ToArray());
                w.Write(0x06054b50u); w.Write((ushort)0); w.Write((ushort)0); w.Write((ushort)files.Count); w.Write((ushort)files.Count);
                w.Write((uint)central.Length); w.Write(start); w.Write((ushort)0);
            }
        }
        static uint Crc32(byte[] data)
        {
            uint crc = 0xFFFFFFFF;
            foreach (var b in data) { crc ^= b; for (int k = 0; k < 8; k++) crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1; }
            return ~crc;
        }
        public void Dispose() { }
    }
}

namespace DevExpress.XtraBars.Helpers
{
    /// <summary>Fills ribbon galleries with the available skins and palettes (the stand-in has one of each).</summary>
    public static partial class SkinHelper
    {
        public static void InitSkinGallery(DevExpress.XtraBars.RibbonGalleryBarItem galleryItem, bool useDefaultCustomization, bool useDefaultEventHandler) { }
        public static void InitSkinPaletteGallery(DevExpress.XtraBars.RibbonGalleryBarItem galleryItem, bool useDefaultCustomization, bool useDefaultEventHandler) { }
    }
}

namespace DevExpress.XtraPrinting.Drawing
{
    public partial class Watermark
    {
        public int TextTransparency { get; set; }
        public bool ShowBehind { get; set; }
    }
}
