namespace WEBBI
{
    public partial class menuresponsive
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form2;
    }
}
