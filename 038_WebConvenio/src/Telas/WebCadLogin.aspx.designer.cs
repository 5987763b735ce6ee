namespace WebConvenio.Telas
{
    public partial class WebCadLogin
    {
        protected global::DevExpress.Web.ASPxButton BtnGravar;
        protected global::DevExpress.Web.ASPxButton BtnExcluir;
        protected global::DevExpress.Web.ASPxButton BtnPesquisar;
        protected global::DevExpress.Web.ASPxButton BtnSair;
        protected global::System.Web.UI.UpdatePanel UpdatePanel1;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.TextBox txtUsr;
        protected global::System.Web.UI.WebControls.Label Label2;
        protected global::System.Web.UI.WebControls.TextBox txtSenha;
        protected global::System.Web.UI.Timer Timer1;
    }
}
