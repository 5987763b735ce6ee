namespace WsPBM
{
    public partial class WebResultBig
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
    }
}
