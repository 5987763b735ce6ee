// Stand-in additions for DevExpress.XtraBars.Docking2010 used by 013: document images and header
// appearance, and finding the document of a form.
using System.Windows.Forms;

namespace DevExpress.XtraBars.Docking2010.Views
{
    public partial class BaseDocument
    {
        public System.Drawing.Image Image { get { return ImageOptions.Image; } set { ImageOptions.Image = value; } }
    }
}

namespace DevExpress.XtraBars.Docking2010.Views.Tabbed
{
    public partial class DocumentAppearance
    {
        /// <summary>
        /// These appearances are only stored, and nothing here paints a tab header with them,
        /// unlike DevExpress, which styles the document's tab.
        /// </summary>
        public DevExpress.Utils.AppearanceObject Header { get; } = new DevExpress.Utils.AppearanceObject();
        public DevExpress.Utils.AppearanceObject HeaderActive { get; } = new DevExpress.Utils.AppearanceObject();
    }

    public partial class Document
    {
        public DocumentAppearance Appearance { get; } = new DocumentAppearance();
    }
}

namespace DevExpress.XtraBars.Docking2010
{
    public partial class DocumentManager
    {
        public Views.BaseDocument GetDocument(Control control) { return View?.Documents.Find(d => d.Control == control); }
    }
}

namespace DevExpress.XtraBars
{
    public partial class BarAndDockingControllerPropertiesRibbon
    {
        public bool ScaleGalleryItems { get; set; }
    }
}
