namespace WsPBM
{
    public partial class WebCadVend
    {
        protected System.Web.UI.ScriptManager ScriptManager1;
        protected System.Web.UI.WebControls.ImageButton ImageButton1;
        protected System.Web.UI.WebControls.ImageButton TolGravar;
        protected System.Web.UI.WebControls.ImageButton TolExcluir;
        protected System.Web.UI.WebControls.ImageButton TolPesquisar;
        protected System.Web.UI.WebControls.ImageButton tolSair;
        protected System.Web.UI.UpdatePanel UpdatePanel1;
        protected System.Web.UI.WebControls.Label Label1;
        protected System.Web.UI.WebControls.TextBox txtCpf;
        protected System.Web.UI.WebControls.Label Label3;
        protected System.Web.UI.WebControls.TextBox txtNome;
        protected System.Web.UI.WebControls.Label Label2;
        protected System.Web.UI.WebControls.TextBox txtSenha;
        protected System.Web.UI.Timer Timer1;
    }
}
