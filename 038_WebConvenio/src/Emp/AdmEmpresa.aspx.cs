/*
 * Builds a company dashboard on the first request from the company code in Session["Empresa"]: its
 * member grid, limit, purchases, next invoice value, next closing date and member count. Clicking
 * a row's image button passes that member's code to AdmFuncionario through Session["Funcionario"]
 * and opens that page in a popup.
 */
using System;
using System.Web.UI;
using WebConvenio.Classes;
using EvveTia.Classes.Convenio;
using EvveTia.Classes.Geral;

namespace WebConvenio.Emp
{
    public partial class AdmEmpresa : System.Web.UI.Page
    {
        SaldoConvenio Sl = new SaldoConvenio();
        Convenio Emp = new Convenio();

        protected void Page_Load(object sender, EventArgs e)
        {
            if (IsPostBack)
                return;

            // Without a company in the session, the page renders with empty fields.
            if (Session["Empresa"] == null)
                return;
            Emp = HttpContextHelper.DAL.Convenio.Buscar(Convert.ToInt32(Session["Empresa"]));
            GridView1.DataSource = HttpContextHelper.DAL.Conveniados.BuscaComSite(Emp.CodConvenio.ToString());
            GridView1.DataBind();
            UpdatePanel1.Update();
            Sl = HttpContextHelper.DAL.Convenio.GetSaldo(Convert.ToInt32(Session["Empresa"]));
            // The closing date is looked up by Session["CodConv"], not by the company code that
            // the other calls use.
            txtProxFat.Text = EvveTia.Classes.Convenio.Convenio.GetDataProximoFechamento(Convert.ToInt32(Session["CodConv"])).ToString("dd/MM/yyyy");
            txtLimite.Text = Sl.Limite.ToString("F");
            txtCompras.Text = Sl.Compras.ToString("F");
            txtSaldo.Text = HttpContextHelper.DAL.Convenio.GetProxFatura(Convert.ToInt32(Session["Empresa"])).ToString("F");
            lblEmp.Text = Emp.BPessoa.Nome;
            txtConv.Text = HttpContextHelper.DAL.Convenio.GetTotFuncionario(Convert.ToInt32(Session["Empresa"])).ToString();
        }

        protected void ImageButton1_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            // The row's member code is carried in AlternateText, and a non-numeric value makes
            // Convert.ToInt32 throw.
            Session["Funcionario"] = Convert.ToInt32(((System.Web.UI.WebControls.ImageButton)sender).AlternateText);
            ScriptManager.RegisterStartupScript(this, this.GetType(), "ok", "AbrirJanela2('AdmFuncionario.aspx',250,500);", true);
        }
    }
}
