/*
 * Sends the report that another page left in the shared Comunicacao object back as a PDF, on the
 * first request only. With no stored report, the page renders its own markup.
 */
using System;
using EvveTia.Classes.Convenio;
using EvveTia.Classes.Convenio.DAL;
using EvveTia.Classes.Convenio.DTO;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using WebConvenio.Classes;

namespace WebConvenio.Adm
{
    public partial class WebRelatorio : System.Web.UI.Page
    {
        ReportDocument Rpt = new ReportDocument();

        protected void Page_Load(object sender, EventArgs e)
        {
            if (IsPostBack)
                return;

            if (Classes.HttpContextHelper.Comunicacao.dtr == null)
                return;

            Rpt = (ReportDocument)Classes.HttpContextHelper.Comunicacao.dtr;
            ExportarPdf();
        }

        private void ExportarPdf()
        {
            Comunicacao com = Classes.HttpContextHelper.Comunicacao;

            // The report is exported whole to memory, then its bytes replace any buffered page
            // output.
            System.IO.MemoryStream stream = (System.IO.MemoryStream)Rpt.ExportToStream(ExportFormatType.PortableDocFormat);

            Response.Clear();
            Response.Buffer = true;
            Response.ContentType = "application/pdf";

            Response.BinaryWrite(stream.ToArray());

            Rpt.Close();
            Rpt.Dispose();
            // The stored report is cleared before Response.End because Response.End stops the
            // request, so no code after it runs.
            com.dtr = null;

            Response.End();

        }

        protected void CrystalReportViewer1_Init(object sender, EventArgs e)
        {

        }
    }
}
