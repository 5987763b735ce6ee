// Stand-in for DevExpress.Snap (report document server): keeps the loaded file name and the data source;
// no report layout engine is rebuilt, so printing links built from it stay empty.
namespace DevExpress.Snap
{
    public partial class SnapDocument
    {
        public object DataSource { get; set; }
        public string DataMember { get; set; }
    }

    public partial class SnapDocumentServer : System.IDisposable, DevExpress.XtraPrinting.IPrintable
    {
        public SnapDocument Document { get; } = new SnapDocument();
        public string FileName { get; private set; }
        public void LoadDocument(string fileName) { FileName = fileName; }
        public void LoadDocument(System.IO.Stream stream) { }
        public void SaveDocument(string fileName) { }
        public void Dispose() { }
    }
}
