// Stand-in for DevExpress.XtraLayout (layout control): a plain panel.
using System.Windows.Forms;

namespace DevExpress.XtraLayout
{
    public partial class LayoutControl : Panel { }
}
