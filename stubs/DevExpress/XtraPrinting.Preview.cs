// Stand-in for DevExpress.XtraPrinting.Preview (document viewer): a plain panel holding its document
// source; it renders nothing.
using System.Windows.Forms;

namespace DevExpress.XtraPrinting.Preview
{
    public partial class DocumentViewer : Panel
    {
        public object DocumentSource { get; set; }
    }
}
