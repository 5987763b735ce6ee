using System.Drawing;
using System.Windows.Forms;
using EvveTia.Classes.Report;

namespace EvveTia.Forms.Report
{
    /// <summary>Shows the fields of a report view (name, SQL, parameters) for editing in place.</summary>
    public class FrmReportFacil : Form
    {
        public FrmReportFacil(ReportView rptView)
        {
            Text = rptView?.NomeRelatorio ?? "Relatório";
            ClientSize = new Size(700, 500);
            var grid = new PropertyGrid { Dock = DockStyle.Fill, SelectedObject = rptView };
            Controls.Add(grid);
        }
    }
}
