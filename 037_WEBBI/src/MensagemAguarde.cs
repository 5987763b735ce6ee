/*
 * Page whose load handler is empty, adding no server logic.
 */
using System;
using System.Web;

namespace WEBBI
{
    public partial class MensagemAguarde : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

        }
    }
}
