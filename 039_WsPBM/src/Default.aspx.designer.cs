namespace WsPBM
{
    public partial class Default
    {
        protected System.Web.UI.WebControls.Label Label3;
        protected System.Web.UI.WebControls.ImageButton ImageButton5;
        protected System.Web.UI.WebControls.ImageButton ImageButton6;
        protected System.Web.UI.WebControls.Label Label2;
    }
}
