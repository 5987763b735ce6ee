namespace WsPBM
{
    public partial class WebPesqBIGConc
    {
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.WebControls.Label Label2;
        protected System.Web.UI.WebControls.TextBox txtFiltro;
        protected System.Web.UI.WebControls.Label Label3;
        protected System.Web.UI.WebControls.DropDownList cmbEmpresa;
        protected System.Web.UI.WebControls.LinkButton lnkPesquisa;
        protected System.Web.UI.WebControls.LinkButton lnkCancela;
        protected System.Web.UI.WebControls.Repeater Repeater1;
        protected System.Web.UI.WebControls.LinkButton LinkButton2;
        protected System.Web.UI.WebControls.Label lblurl;
        protected System.Web.UI.WebControls.Label LblEmpId;
    }
}
