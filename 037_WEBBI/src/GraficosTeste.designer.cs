namespace WEBBI
{
    public partial class GraficosTeste
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.WebControls.TextBox dataIni;
        protected global::System.Web.UI.WebControls.TextBox dataFim;
    }
}
