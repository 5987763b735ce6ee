namespace WsPBM
{
    public partial class WebCritica
    {
        protected System.Web.UI.ScriptManager ScriptManager1;
        protected System.Web.UI.WebControls.ImageButton tolProcessar;
        protected System.Web.UI.WebControls.ImageButton tolSair;
        protected System.Web.UI.WebControls.Label Label5;
        protected System.Web.UI.WebControls.TextBox dtDe;
        protected System.Web.UI.WebControls.Label Label6;
        protected System.Web.UI.WebControls.TextBox dtAte;
        protected System.Web.UI.WebControls.Label Label2;
        protected System.Web.UI.WebControls.FileUpload FileUpload1;
        protected System.Web.UI.WebControls.GridView GridView1;
    }
}
