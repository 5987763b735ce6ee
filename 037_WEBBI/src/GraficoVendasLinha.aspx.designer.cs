namespace WEBBI
{
    public partial class GraficoVendasLinha
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.ImageButton ImageButton1;

        protected global::System.Web.UI.WebControls.TextBox DataIni;

        protected global::System.Web.UI.WebControls.ImageButton BtDataini;

        protected global::System.Web.UI.WebControls.TextBox DataFim;

        protected global::System.Web.UI.WebControls.ImageButton BtDataFim;

        protected global::System.Web.UI.WebControls.TextBox tbloja;

        protected global::System.Web.UI.WebControls.Label Mensagem;

        protected global::System.Web.UI.WebControls.Calendar Calendar1;
    }
}
