/*
 * Shows Convenio.SenhaDia in lblSenha, set only on the first request.
 */
using System;
using EvveTia.Classes.Convenio;

namespace WebConvenio.Adm
{
    public partial class WebSenhaDia : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                lblSenha.Text = Convenio.SenhaDia().ToString();
            }
        }
    }
}
