/*
 * Master page code-behind: ImageButton2 through ImageButton7 each send the browser to one fixed
 * .aspx page, and Page_Load does no work.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace WsPBM
{
    public partial class WebPrincipal : System.Web.UI.MasterPage
    {
        protected void Page_Load(object sender, EventArgs e)
        {

        }


        /// <summary>
        /// Response.Redirect with a single argument ends the current response, so any code placed
        /// after it in these handlers would not run.
        /// </summary>
        protected void ImageButton2_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("WebCadLogin.aspx");
        }

        protected void ImageButton3_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("WebCadVend.aspx");
        }

        protected void ImageButton4_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("WebProdFp.aspx");
        }

        protected void ImageButton5_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("WebCritica.aspx");

        }

        protected void ImageButton6_Click(object sender, ImageClickEventArgs e)
        {
            this.Response.Redirect("WebEmAberto.aspx");

        }

        protected void ImageButton7_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("WebCancelamento.aspx");
        }


    }
}
