/*
 * Page code-behind whose load handler is empty, adding no server-side behavior.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace WEBBI
{
    public partial class menuresponsive : Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

        }
    }
}
