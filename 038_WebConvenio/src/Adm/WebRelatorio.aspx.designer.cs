namespace WebConvenio.Adm
{
    public partial class WebRelatorio
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::CrystalDecisions.Web.CrystalReportViewer CrystalReportViewer1;
    }
}
