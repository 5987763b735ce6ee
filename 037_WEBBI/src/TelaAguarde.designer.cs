namespace WEBBI
{
    public partial class TelaAguarde
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
    }
}
