/*
 * On the first request only, loads the balance for the member code in Session["CodConv"] and shows
 * the limit, the purchases and the remaining balance.
 */
using System;
using WebConvenio.Classes;
using EvveTia.Classes.Geral;

namespace WebConvenio.Cli
{
    public partial class ConsultaSaldo : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (IsPostBack)
                return;
            var CodConv = Convert.ToInt32(Session["CodConv"]);
            SaldoConvenio Sal = HttpContextHelper.DAL.Convenio.GetSaldo(CodConv);
            DataList1.DataSource = null;
            DataList1.DataBind();
            txtLimite.Text = Sal.Limite.ToString("F");
            txtCompras.Text = Sal.Compras.ToString("F");
            // The remaining balance is limit minus purchases, e.g. 500.00 - 120.50 = 379.50.
            txtSaldo.Text = (Sal.Limite - Sal.Compras).ToString("F");
        }
    }
}
