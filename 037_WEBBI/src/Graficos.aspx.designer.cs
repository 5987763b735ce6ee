namespace WEBBI
{
    public partial class Graficos
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.ImageButton btVoltar;

        protected global::System.Web.UI.WebControls.Label CodEmpresa;

        protected global::System.Web.UI.WebControls.Label DesEmpresa;

        protected global::System.Web.UI.WebControls.Label Mensagem;

        protected global::System.Web.UI.WebControls.LinkButton btRentaLoja;

        protected global::System.Web.UI.WebControls.LinkButton btRentTotal;

        protected global::System.Web.UI.WebControls.LinkButton btRentprec;

        protected global::System.Web.UI.WebControls.LinkButton btDescCompra;

        protected global::System.Web.UI.WebControls.LinkButton LinkButton1;

        protected global::System.Web.UI.WebControls.LinkButton LinkButton2;

        protected global::System.Web.UI.WebControls.LinkButton LinkButton3;
    }
}
