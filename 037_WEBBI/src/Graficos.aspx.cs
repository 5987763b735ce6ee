/*
 * Menu page for the chart pages: most buttons set Session["VeioDaTelaTotaisLoja"] to "true" and
 * then redirect, so the target page prefills its date and store boxes from session on its first
 * load.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace WEBBI
{
    public partial class Graficos : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {           
        }

        protected void btFechaCaixa_Click(object sender, EventArgs e)
        {
            // The flag is written before Redirect, which by default ends the current response.
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("GraficoRentabilidadeLojaUni.aspx");
        }

        /// <summary>
        /// Empty body, so this click only causes a postback.
        /// </summary>
        protected void btComicao_Click(object sender, EventArgs e)
        {
        }

        protected void btRentprec_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("GraficoRentabilidadeProPrecificacao.aspx");
        }

        protected void btVendas_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("GraficoRentabilidadeLojaTotal.aspx");
        }

        protected void ImageButton4_Click(object sender, ImageClickEventArgs e)
        {
            // Goes to Links.aspx without setting the flag.
            Response.Redirect("Links.aspx");
        }

        protected void btDescCompra_Click(object sender, EventArgs e)
        {
            // Each chart button follows the same order: set the flag, then redirect.
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("GraficoDescontoMedioCompras.aspx");
        }

        protected void LinkButton1_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("GraficoVendasFaixaHoraria.aspx");
        }

        protected void LinkButton2_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("GraficoVendasLinha.aspx");
        }

        protected void LinkButton3_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("GraficoVendaVendedores.aspx");
        }
    }
}
