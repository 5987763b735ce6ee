namespace WEBBI
{
    public partial class MensagemAguarde
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
    }
}
