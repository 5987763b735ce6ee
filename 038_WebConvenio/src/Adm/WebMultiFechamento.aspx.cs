/*
 * Closes invoices for several companies at once and opens a combined report. Page_Load fills the
 * list of closing days. Choosing a day works out the next closing date from today and lists the
 * companies for that day and date. CheckBox1 ticks or clears every row. LinkButton2 closes the
 * invoice of each ticked company, gathers all their rows into one DtReports dataset, and opens it
 * in a popup.
 */
using CrystalDecisions.CrystalReports.Engine;
using EvveTia.Classes.Convenio;
using System;
using System.Drawing;
using System.Web.UI;
using WebConvenio.Classes;

namespace WebConvenio.Adm
{
    public partial class WebMultiFechamento : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
                CarregarFechamentos();
        }

        private void CarregarFechamentos()
        {
            cmbDataFecha.DataSource = HttpContextHelper.DAL.Convenio.BuscarFechamentos();
            cmbDataFecha.DataTextField = "Fechamento";
            cmbDataFecha.DataBind();
        }
        private void ListarEmpresas()
        {
            int Dia = DateTime.Now.Day;
            int Mes = DateTime.Now.Month;
            int Ano = DateTime.Now.Year;
            int Fecha = Convert.ToInt32(cmbDataFecha.Text);
            DateTime dt = DateTime.Now;

            // Once today is past the closing day, that month's closing has passed and the next
            // month is used, with December rolling over to January of the next year. For example,
            // on 20 March with closing day 10 the date becomes 10 April.
            if (Dia > Fecha)
            {
                if (Mes == 12)
                {
                    Mes = 1;
                    Ano++;
                }else{
                    Mes++;
                }
            }
            if (Dia == 0)
                Dia = 1;
            try
            {
                // A closing day that doesn't exist in the target month, such as 31 in a 30-day
                // month, is moved to that month's last day. Any other invalid day falls back to
                // today's date, which then drives both the listing and the closing date.
                dt = new DateTime(Ano, Mes, Math.Min(Fecha, DateTime.DaysInMonth(Ano, Mes)));
            } catch {
                dt = DateTime.Now;
            }
            txtDataFecha.Text = dt.ToString("dd/MM/yyyy");
            // The date is taken back from the text box, so the listing uses the same date the user
            // sees.
            grdCompras.DataSource = HttpContextHelper.DAL.Convenio.Listar(cmbDataFecha.Text,Convert.ToDateTime(txtDataFecha.Text));
            grdCompras.DataBind();
        }
        protected void cmbDataFecha_SelectedIndexChanged(object sender, EventArgs e)
        {
            ListarEmpresas();
        }

        private void AlterarSelecao()
        {
            for (int i = 0; i < grdCompras.Rows.Count; i++)
            {
                System.Web.UI.WebControls.CheckBox chk = (System.Web.UI.WebControls.CheckBox)grdCompras.Rows[i].FindControl("CheckBox2");
                // Copies the header checkbox state to the CheckBox2 control in each row.
                chk.Checked = CheckBox1.Checked;
            }
        }
        protected void CheckBox1_CheckedChanged(object sender, EventArgs e)
        {
            AlterarSelecao();
        }

        protected void LinkButton2_Click(object sender, EventArgs e)
        {
            ReportDocument oReport = new ReportDocument();
            DtReports dt = new DtReports();
            // The same dataset collects the company, members and closed purchases of every ticked
            // row, so the report covers all of them together.
            for (int i = 0; i < grdCompras.Rows.Count; i++)
            {
                if(((System.Web.UI.WebControls.CheckBox)grdCompras.Rows[i].FindControl("CheckBox2")).Checked){
                    try 
	                    {
                        // The first cell of each row holds the company code used by all three
                        // calls.
                        dt.Empresas.Load(HttpContextHelper.DAL.Convenio.Listar(Convert.ToInt32(grdCompras.Rows[i].Cells[0].Text)));
                        dt.Conveniados.Load(HttpContextHelper.DAL.Conveniados.BuscarCom(grdCompras.Rows[i].Cells[0].Text, 0));
                        dt.Compras.Load(HttpContextHelper.DAL.FaturasConvenio.FecharFatura(Convert.ToInt32(grdCompras.Rows[i].Cells[0].Text),Convert.ToDateTime(txtDataFecha.Text)));
                    }
                    catch
                    {
                        // A failing company is marked red and the loop moves on to the next row.
                        // Tables already loaded for that company stay in the dataset.
                        grdCompras.Rows[i].BackColor = Color.Red;
                    }
                }
            }
            Comunicacao oCom = HttpContextHelper.Comunicacao;
            // The message is shown after every run, whether or not any row failed.
            lblMensagem.Text = "Fechamento realizado. Linhas Vermelhas houve problemas fechar manual!";
            oReport.Load(Server.MapPath("~/Relatorios/ComprasConveniadoEmpresa.rpt"));
            // The dataset is kept on Comunicacao along with the report object.
            oCom.DtRepot = dt;
            oReport.SetDataSource(dt);
            oCom.dtr = oReport;
            ScriptManager.RegisterStartupScript(this, this.GetType(), "Ok", "AbrirJanela3('WebRelatorio.aspx','RelFatura" + DateTime.Now.ToString("ddMMyyyyHHmmss") + "',800,600);", true);
        }

    }
}
