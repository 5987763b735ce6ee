namespace WebConvenio.Emp
{
    public partial class AdmFuncionario
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.ScriptManager ScriptManager1;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.Label lnlNome;
        protected global::System.Web.UI.WebControls.Label Label3;
        protected global::System.Web.UI.WebControls.TextBox txtLimite;
        protected global::System.Web.UI.WebControls.LinkButton cmdAlterar;
        protected global::System.Web.UI.WebControls.LinkButton cmdBloqueio;
        protected global::System.Web.UI.WebControls.LinkButton cmdExcluir;
        protected global::System.Web.UI.WebControls.Label Label4;
    }
}
