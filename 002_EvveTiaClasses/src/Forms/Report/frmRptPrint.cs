/*
 * Fills the form with one docked PrintControl exposed as a public field, so a caller sets its
 * printing source before showing the form centered on its owner.
 */
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraPrinting.Control;

namespace EvveTia.Classes.Forms.Report
{
    /// <summary>Print preview of a report view.</summary>
    public class frmRptPrint : Form
    {
        public PrintControl printControlReport = new PrintControl { Dock = DockStyle.Fill };

        public frmRptPrint()
        {
            ClientSize = new Size(900, 650);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(printControlReport);
        }
    }
}
