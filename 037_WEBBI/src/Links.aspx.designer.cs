namespace WEBBI
{
    public partial class Links
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.WebControls.ImageButton btVoltar;
        protected global::System.Web.UI.WebControls.Label CodEmpresa;
        protected global::System.Web.UI.WebControls.Label DesEmpresa;
        protected global::System.Web.UI.WebControls.Label Mensagem;
        protected global::System.Web.UI.WebControls.LinkButton btTotaisLojas;
        protected global::System.Web.UI.WebControls.LinkButton btFechaCaixa;
        protected global::System.Web.UI.WebControls.LinkButton btVendas;
        protected global::System.Web.UI.WebControls.LinkButton btRentVendedor;
        protected global::System.Web.UI.WebControls.LinkButton btComicao;
        protected global::System.Web.UI.WebControls.LinkButton btContasPagar;
        protected global::System.Web.UI.WebControls.LinkButton btContasReceber;
        protected global::System.Web.UI.WebControls.LinkButton btSangrias;
        protected global::System.Web.UI.WebControls.LinkButton btGraficos;
    }
}
