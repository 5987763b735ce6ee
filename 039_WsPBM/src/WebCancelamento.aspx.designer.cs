namespace WsPBM
{
    public partial class WebCancelamento
    {
        protected System.Web.UI.ScriptManager ScriptManager1;
        protected System.Web.UI.WebControls.ImageButton ImageButton1;
        protected System.Web.UI.UpdatePanel UpdatePanel1;
        protected System.Web.UI.WebControls.TextBox txtNsu;
        protected System.Web.UI.WebControls.Label Label5;
        protected System.Web.UI.WebControls.Label Label3;
        protected System.Web.UI.WebControls.TextBox txtNumCupom;
        protected System.Web.UI.WebControls.Panel Panel1;
        protected System.Web.UI.WebControls.Label Label4;
        protected System.Web.UI.WebControls.TextBox txtEan;
        protected System.Web.UI.WebControls.Label Label2;
        protected System.Web.UI.WebControls.TextBox txtQuant;
        protected System.Web.UI.WebControls.ImageButton btnInserir;
        protected System.Web.UI.WebControls.ImageButton btnExcluir;
        protected System.Web.UI.WebControls.GridView dgProdutos;
        protected System.Web.UI.WebControls.ImageButton cmdOK;
        protected System.Web.UI.WebControls.ImageButton cmdCancela;
    }
}
