namespace WebConvenio.Emp
{
    public partial class AdmEmpresa
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.ScriptManager ScriptManager1;
        protected global::System.Web.UI.WebControls.Label Label2;
        protected global::System.Web.UI.WebControls.Label Label7;
        protected global::System.Web.UI.WebControls.Label lblEmp;
        protected global::System.Web.UI.WebControls.Label Label3;
        protected global::System.Web.UI.WebControls.Label Label4;
        protected global::System.Web.UI.WebControls.Label Label5;
        protected global::System.Web.UI.WebControls.Label Label6;
        protected global::System.Web.UI.WebControls.Label Label9;
        protected global::System.Web.UI.WebControls.TextBox txtConv;
        protected global::System.Web.UI.WebControls.TextBox txtLimite;
        protected global::System.Web.UI.WebControls.TextBox txtCompras;
        protected global::System.Web.UI.WebControls.TextBox txtSaldo;
        protected global::System.Web.UI.WebControls.TextBox txtProxFat;
        protected global::System.Web.UI.WebControls.Label Label8;
        protected global::System.Web.UI.UpdatePanel UpdatePanel1;
        protected global::System.Web.UI.WebControls.GridView GridView1;
    }
}
