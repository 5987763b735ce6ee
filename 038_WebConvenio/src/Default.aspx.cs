/*
 * Serves an empty page; Page_Load does nothing, so only the markup renders.
 */
using System;
using WebConvenio.Classes;
using EvveTia.Classes.Convenio.DTO;
using EvveTia.Classes.Convenio;


namespace WebConvenio
{
    public partial class WebDefault : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

        }

    }
}
