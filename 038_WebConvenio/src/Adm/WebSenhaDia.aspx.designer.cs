namespace WebConvenio.Adm
{
    public partial class WebSenhaDia
    {
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.Label lblSenha;
    }
}
