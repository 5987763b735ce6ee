// Stand-in for DevExpress.Snap's editing control (used by 013's report designer window): keeps the
// document, its data source and the loaded template's file name; no report layout engine is rebuilt.
namespace DevExpress.Snap
{
    public partial class SnapFieldCollection
    {
        public void Update() { }
    }

    public partial class SnapDocument
    {
        public SnapFieldCollection Fields { get; } = new SnapFieldCollection();
    }

    public partial class SnapControl : System.Windows.Forms.Control
    {
        public SnapDocument Document { get; } = new SnapDocument();
        public object DataSource { get { return Document.DataSource; } set { Document.DataSource = value; } }
        public string TemplateFileName { get; private set; }
        public void LoadDocumentTemplate(string fileName) { TemplateFileName = fileName; }
    }
}
