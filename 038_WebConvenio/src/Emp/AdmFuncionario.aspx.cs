/*
 * Lets a company manage one member, whose code is in Session["Funcionario"]: it shows the name and
 * limit, edits the limit inline, and blocks or releases the member. Blocking also loads the member
 * and the rows that AlterarStatus returns into a report, stores the report in the session's
 * Comunicacao and redirects to the report page. Releasing only updates the status.
 */
using System;
using System.Data;
using System.Web.UI.WebControls;
using WebConvenio.Classes;
using EvveTia.Classes.Convenio;
using EvveTia.Classes.Geral;

namespace WebConvenio.Emp
{
    public partial class AdmFuncionario : System.Web.UI.Page
    {
        Conveniados conv = new Conveniados();
        SaldoConvenio Sl = new SaldoConvenio();

        protected void Page_Load(object sender, EventArgs e)
        {
            if (IsPostBack)
                return;

            if (Session["Funcionario"] == null)
                return;

            Sl = HttpContextHelper.DAL.Conveniados.GetSaldo(Convert.ToInt32(Session["Funcionario"]));
            conv = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(Session["Funcionario"]));
            txtLimite.Text = Sl.Limite.ToString("F");
            lnlNome.Text = conv.BPessoa.Nome;
            // The button caption is the only record of the current state; cmdBloqueio_Click reads
            // it back to choose the new status.
            if (conv.Status == "B")
                cmdBloqueio.Text = "Solicitar Liberacao";

        }

        protected void cmdAlterar_Click(object sender, EventArgs e)
        {
            // Editing takes two steps: this click enables the box, and the TextChanged postback
            // saves the value and locks the box again.
            txtLimite.Enabled = true;
            txtLimite.BorderStyle = BorderStyle.NotSet;
            txtLimite.Focus();
        }

        protected void txtLimite_TextChanged(object sender, EventArgs e)
        {
            HttpContextHelper.DAL.Conveniados
                .AlterarLimite(Convert.ToInt32(Session["Funcionario"]), Convert.ToDouble(txtLimite.Text));
            txtLimite.Enabled = false;
            txtLimite.BorderStyle = BorderStyle.None;
            txtLimite.Focus();
        }

        protected void cmdBloqueio_Click(object sender, EventArgs e)
        {
            string Status = "B";
            if (cmdBloqueio.Text.Contains("Liberacao"))
                Status = "A";
            GerarRelatorio(Status);
        }

        private void GerarRelatorio(string Status)
        {
            var dtr = new CrystalDecisions.CrystalReports.Engine.ReportDocument();
            DtReports dt = new DtReports();
            var Comu = HttpContextHelper.Comunicacao;
            dt.Conveniados.Load(HttpContextHelper.DAL.Conveniados.BuscaCom(Convert.ToString(Session["Funcionario"])));
            if (Status != "A") {
                dt.Compras.Load(HttpContextHelper.DAL.Conveniados.AlterarStatus(
                    Convert.ToInt32(Session["Funcionario"]), Status));
                dtr.Load(Server.MapPath("~/Relatorios/ComprasConveniado.rpt"));
                // The dataset and report are stored in the session object so they survive the
                // redirect to the report page.
                Comu.DtRepot = dt;
                dtr.SetDataSource(dt);
                Comu.dtr = dtr;
                // Response.Redirect ends the current response here.
                Response.Redirect("~/Adm/WebRelatorio.aspx");
            }
            else
            {
                HttpContextHelper.DAL.Conveniados.AlterarStatus(Convert.ToInt32(Session["Funcionario"]), Status);
                
            }
        }

        protected void cmdExcluir_Click(object sender, EventArgs e)
        {
            
        }
    }
}
