namespace WebConvenio.Cli
{
    public partial class ConsultaSaldo
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.WebControls.Label Label2;
        protected global::System.Web.UI.WebControls.Label Label3;
        protected global::System.Web.UI.WebControls.DataList DataList1;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.TextBox txtLimite;
        protected global::System.Web.UI.WebControls.TextBox txtCompras;
        protected global::System.Web.UI.WebControls.TextBox txtSaldo;
    }
}
