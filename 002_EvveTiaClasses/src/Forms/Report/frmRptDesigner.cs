using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.XtraReports.UI;

namespace EvveTia.Classes.Forms.Report
{
    /// <summary>
    /// Report layout editor: shows the layout XML of the report it opens; XmlReport() gives the text
    /// as edited.
    /// </summary>
    public class frmRptDesigner : Form
    {
        private readonly TextBox txtLayout = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Font = new Font("Courier New", 9) };

        public frmRptDesigner()
        {
            Text = "Layout do relatório";
            ClientSize = new Size(800, 600);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(txtLayout);
        }

        public void OpenReport(XtraReport report)
        {
            var stream = new MemoryStream();
            report.SaveLayoutToXml(stream);
            txtLayout.Text = System.Text.Encoding.UTF8.GetString(stream.ToArray());
        }

        public string XmlReport() => txtLayout.Text;
    }
}
