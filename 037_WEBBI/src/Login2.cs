/*
 * Page with an empty load handler and no server-side behavior.
 */
using System;
using System.Web;
using System.Web.Security;
namespace WEBBI
{
    public partial class Login2 : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

        }
    }
}
