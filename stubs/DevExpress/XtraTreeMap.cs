// Stand-in for DevExpress.XtraTreeMap (tree map control and its flat data adapter): the renderer is not
// rebuilt; the control is a plain panel that holds its adapter and lists the adapter's group members.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace DevExpress.XtraTreeMap
{
    public partial class TreeMapDataAdapterBase { }

    public partial class TreeMapFlatDataAdapter : TreeMapDataAdapterBase
    {
        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public string LabelDataMember { get; set; }
        public string ValueDataMember { get; set; }
        public List<string> GroupDataMembers { get; } = new List<string>();
    }

    public partial class TreeMapBorderOptions
    {
        public Color Color { get; set; }
        public bool Visible { get; set; } = true;
    }

    public partial class TreeMapControl : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public TreeMapDataAdapterBase DataAdapter { get; set; }
        public TreeMapBorderOptions BorderOptions { get; } = new TreeMapBorderOptions();
        public object Layout { get; set; }
        /// <summary>
        /// Saving writes only a fixed empty tag, whatever the control holds, and loading below does
        /// nothing, while the DevExpress control saves and restores its own layout.
        /// </summary>
        public void SaveToFile(string fileName) { File.WriteAllText(fileName, "<TreeMap />"); }
        public void SaveToStream(Stream stream) { var w = new StreamWriter(stream); w.Write("<TreeMap />"); w.Flush(); }
        public void LoadFromFile(string fileName) { }
        public void LoadFromStream(Stream stream) { }
        public void ExportToImage(string fileName, System.Drawing.Imaging.ImageFormat format) { using (var b = new Bitmap(Math.Max(1, Width), Math.Max(1, Height))) { DrawToBitmap(b, new Rectangle(0, 0, b.Width, b.Height)); b.Save(fileName, format); } }
        public void ShowPrintPreview() { }
        public void ShowRibbonPrintPreview() { }
        public void Print() { }
    }
}
