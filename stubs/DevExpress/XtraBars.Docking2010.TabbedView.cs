// Stand-in for DevExpress.XtraBars.Docking2010 (tabbed documents) as fvp3 uses it: closing goes
// through DocumentClosing, which may cancel it, then closes the document's form.
using System.Collections.Generic;
using DevExpress.Utils;

namespace DevExpress.XtraBars.Docking2010.Views
{
    public partial class BaseView
    {
        /// <summary>Closes the document unless a DocumentClosing handler cancels; true when closed.</summary>
        internal bool CloseDocument(BaseDocument document)
        {
            if (document == null) return false;
            var e = new DocumentCancelEventArgs(document);
            DocumentClosing?.Invoke(this, e);
            if (e.Cancel) return false;
            // an MDI child's document goes once its form has closed (see DocumentManager.MdiParent)
            var form = document.Control as System.Windows.Forms.Form;
            if (form != null && form.MdiParent != null) { form.Close(); return !Documents.Contains(document); }
            return Controller_Close(document);
        }
    }

    public static partial class DocumentCollectionExtensions
    {
        public static bool TryGetValue(this List<BaseDocument> documents, System.Windows.Forms.Control control, out BaseDocument document)
        {
            document = documents.Find(d => d.Control == control);
            return document != null;
        }
    }
}

namespace DevExpress.XtraBars.Docking2010.Views.Tabbed
{
    public partial interface IDocumentDefaultProperties
    {
        DefaultBoolean AllowFloat { get; set; }
        DefaultBoolean AllowTabReordering { get; set; }
        DefaultBoolean AllowClose { get; set; }
    }

    public partial class DocumentDefaultProperties : IDocumentDefaultProperties
    {
        public DefaultBoolean AllowFloat { get; set; }
        public DefaultBoolean AllowTabReordering { get; set; }
        public DefaultBoolean AllowClose { get; set; }
    }

    public partial class Document
    {
        /// <summary>
        /// These flags are only stored, and closing and tab handling here never read them, whereas
        /// in DevExpress AllowClose set to False removes the tab's close button and
        /// AllowTabReordering set to False stops tab dragging.
        /// </summary>
        public IDocumentDefaultProperties Properties { get; } = new DocumentDefaultProperties();
    }

    public partial class TabbedViewController
    {
        private readonly TabbedView view;
        public TabbedViewController(TabbedView view) { this.view = view; }
        public bool Close(BaseDocument document) { return view.CloseDocument(document); }
    }

    public partial class TabbedView
    {
        private TabbedViewController controller;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public TabbedViewController Controller { get { return controller ?? (controller = new TabbedViewController(this)); } }
    }
}
