namespace WEBBI
{
    public partial class Totaislojas
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.WebControls.HiddenField hdColuna;
        protected global::System.Web.UI.WebControls.TextBox DataIni;
        protected global::System.Web.UI.WebControls.ImageButton BtDataini;
        protected global::System.Web.UI.WebControls.TextBox DataFim;
        protected global::System.Web.UI.WebControls.ImageButton ImageButton3;
        protected global::System.Web.UI.WebControls.ImageButton ImageButton4;
        protected global::System.Web.UI.WebControls.DropDownList DropDownList1;
        protected global::System.Web.UI.WebControls.ImageButton imgVenDinheiro;
        protected global::System.Web.UI.WebControls.Label Mensagem;
        protected global::System.Web.UI.WebControls.Calendar Calendar1;
        protected global::System.Web.UI.WebControls.GridView GridView1;
        protected global::System.Web.UI.WebControls.Panel Panel1;
        protected global::System.Web.UI.WebControls.Label lbltotalgeral;
        protected global::System.Web.UI.WebControls.Label lbltotaldeposito;
        protected global::System.Web.UI.WebControls.Label lbltotalboletos;
    }
}
