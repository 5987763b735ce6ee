namespace WebConvenio.Adm
{
    public partial class WebComprasDetalhes
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.TreeView treeView1;
    }
}
