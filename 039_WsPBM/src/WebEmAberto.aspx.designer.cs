namespace WsPBM
{
    public partial class WebEmAberto
    {
        protected System.Web.UI.ScriptManager ScriptManager1;
        protected System.Web.UI.WebControls.Label Label2;
        protected System.Web.UI.WebControls.DropDownList DropDownList1;
        protected System.Web.UI.WebControls.Label Label3;
        protected System.Web.UI.WebControls.TextBox txtDe;
        protected System.Web.UI.WebControls.Label Label4;
        protected System.Web.UI.WebControls.TextBox txtAte;
        protected System.Web.UI.WebControls.LinkButton lnkGerar;
        protected System.Web.UI.WebControls.GridView GridView1;
    }
}
