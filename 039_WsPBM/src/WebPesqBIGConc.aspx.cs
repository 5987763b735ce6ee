/*
 * Searches cards through _BigConnecta by a filter text and a company chosen from a dropdown.
 * Results go to a repeater whose links are built by RetoraURL. Companies are loaded only on the
 * first GET, with a leading TODAS entry of code 0, and the list is also kept in
 * Session["lstConv"].
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using WsPBM.Gerenciadores;
using PBM;
namespace WsPBM
{
    public partial class WebPesqBIGConc : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                CarregarEmpresas();
            }
        }

        private void CarregarEmpresas()
        {
            // Each method makes its own _BigConnecta; only the session list persists between
            // postbacks.
            PBM.Gerenciadores._BigConnecta Conn = new PBM.Gerenciadores._BigConnecta();
            List<Convenio> lista = Conn.BuscaConvenios();
            List<Convenio> lstconv = new List<Convenio>();
            // Code 0 comes first, so it is the default selection and is passed to ConsultarCartao
            // like any other code.
            lstconv.Add(new Convenio { Codigo = "0", Descricao = "TODAS" });
            lstconv.AddRange(lista);
            Session["lstConv"] = lstconv;
            cmbEmpresa.DataSource = lstconv.ToList();
            cmbEmpresa.DataValueField = "Codigo";
            cmbEmpresa.DataTextField = "Descricao";
            cmbEmpresa.DataBind();
            string user, rede, senha;
            Conn.RetornaDadosConexao(out user, out senha, out rede);
            // Only the user and network are shown, joined by ';'; the password out value is not
            // displayed.
            lblurl.Text = user + ";" + rede;
        }

        protected void lnkPesquisa_Click(object sender, EventArgs e)
        {
            PBM.Gerenciadores._BigConnecta Conn = new PBM.Gerenciadores._BigConnecta();
            List<tCartao> lstrcard = Conn.ConsultarCartao(txtFiltro.Text, Convert.ToString(cmbEmpresa.SelectedValue));

            Repeater1.DataSource = lstrcard;
            Repeater1.DataBind();
        }

        protected void lnkCancela_Click(object sender, EventArgs e)
        {
            // Cancel sends card number 0 in the same format that RetoraURL builds.
            Response.Redirect("/WebResultBig.aspx?NumCartao=0|");
        }

        public string RetoraURL(string NumCartao)
        {
            // A '|' always follows the number. Example: card 123 gives
            // /WebResultBig.aspx?NumCartao=123|.
            return "/WebResultBig.aspx?NumCartao=" + NumCartao + "|";
        }

        protected void LinkButton2_Click(object sender, EventArgs e)
        {
            lblurl.Text = Convert.ToString(cmbEmpresa.SelectedValue);
        }

        protected void cmbEmpresa_SelectedIndexChanged(object sender, EventArgs e)
        {
            LblEmpId.Text = Convert.ToString(cmbEmpresa.SelectedValue);
        }
    }
}
