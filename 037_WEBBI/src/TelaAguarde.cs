/*
 * Page with an empty load handler and no server behavior.
 */
using System;

namespace WEBBI
{
    public partial class TelaAguarde : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
        
        }
    }
}
