/*
 * Home page whose only logic is ImageButton6. It sets Label3 to a progress text and runs an empty
 * try block. It then shows a success text, or the exception message if the block throws.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using WsPBM.Gerenciadores;

namespace WsPBM
{
    public partial class Default : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

        }

        protected void ImageButton6_Click(object sender, ImageClickEventArgs e)
        {
            Label3.Text = "Atualizando";
            try
            {
            }
            catch (Exception ex)
            {
                Label3.Text = ex.Message;
                
                return;
            }
            Label3.Text = "Atualizado com Sucesso";
        }
    }
}
