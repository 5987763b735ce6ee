using System.Windows.Forms;
using DevExpress.XtraPrinting.Preview;
using DevExpress.XtraReports.UI;

namespace MeldeVo
{
    /// <summary>
    /// Report window: loads the layout named by its argument, fills the layout's parameters by position
    /// from Program.parametro1..parametro10 and shows the report. An empty argument opens an empty viewer.
    /// </summary>
    public partial class Form1 : Form
    {
        public readonly string caminho;
        public readonly XtraReport report;

        public Form1(string caminho)
        {
            this.caminho = caminho;
            Text = "MeldeVo - " + caminho;
            var viewer = new DocumentViewer { Dock = DockStyle.Fill };
            Controls.Add(viewer);
            if (caminho == "")
            {
                return;
            }
            report = XtraReport.FromFile(caminho, true);
            string[] valores = { Program.parametro1, Program.parametro2, Program.parametro3, Program.parametro4, Program.parametro5,
                Program.parametro6, Program.parametro7, Program.parametro8, Program.parametro9, Program.parametro10 };
            for (int i = 0; i < valores.Length && i < report.Parameters.Count; i++)
            {
                report.Parameters[i].Value = valores[i];
                report.Parameters[i].Visible = false;
            }
            report.RequestParameters = false;
            viewer.DocumentSource = report;
            report.CreateDocument();
        }
    }
}
