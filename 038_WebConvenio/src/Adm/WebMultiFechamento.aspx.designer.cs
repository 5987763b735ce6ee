namespace WebConvenio.Adm
{
    public partial class WebMultiFechamento
    {
        protected global::System.Web.UI.UpdatePanel UpdatePanel1;
        protected global::System.Web.UI.WebControls.Label lblMensagem;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.DropDownList cmbDataFecha;
        protected global::System.Web.UI.WebControls.TextBox txtDataFecha;
        protected global::System.Web.UI.WebControls.CheckBox CheckBox1;
        protected global::System.Web.UI.WebControls.GridView grdCompras;
        protected global::System.Web.UI.WebControls.LinkButton LinkButton2;
    }
}
