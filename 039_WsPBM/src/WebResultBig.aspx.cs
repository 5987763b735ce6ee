/*
 * Clears buffered output, then writes the NumCartao query-string value HTML-encoded; a missing
 * value writes nothing.
 */
using System;

namespace WsPBM
{
    public partial class WebResultBig : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
                string v_NumCartao = Request.QueryString["NumCartao"];
                Response.Clear();
                Response.Write(Server.HtmlEncode(v_NumCartao));
        }

    }
}
