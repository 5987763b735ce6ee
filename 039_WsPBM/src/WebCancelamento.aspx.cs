/*
 * Builds and sends the cancellation of an authorization. Two session slots carry the work between
 * postbacks: AutorTemp holds the Autorizacao being cancelled, and Prods holds the product list
 * shown in dgProdutos. Entering an NSU looks up the linked pre-sale number and loads that
 * pre-sale. If one is found, its coupon and products fill the form; otherwise the slots are reset
 * so products can be added by EAN and quantity. cmdOK builds the authorization from the form when
 * Numero is 0, then passes it by ref to CancelaAutorizacao and shows the returned Mensagem.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using WsPBM.Ws;
using WsPBM.Gerenciadores;
using PBM;
namespace WsPBM
{
    public partial class WebCancelamento : System.Web.UI.Page
    {

        private readonly Service1 Ws = new Service1();
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                
                    // Both slots are created only on the first GET, and every handler casts them
                    // directly.
                    Session["Prods"] = new List<ProdAutorizacao>();
                    Session["AutorTemp"] = new Autorizacao();
            }
        }


        protected void Carregar()
        {
            // A Numero above 0 is treated as a found pre-sale.
            if (((Autorizacao)Session["AutorTemp"]).Numero > 0)
            {
                Label5.Text = "Prevenda encontrada \n Número :" + ((Autorizacao)Session["AutorTemp"]).Numero.ToString();

                txtNumCupom.Text = ((Autorizacao)Session["AutorTemp"]).NumCupom.ToString();
                // A new list receives a copy of Produtos, so later inserts and removals change
                // this list and not the Autorizacao's own list.
                Session["Prods"] = new List<ProdAutorizacao>();
                ((List<ProdAutorizacao>)Session["Prods"]).AddRange(((Autorizacao)Session["AutorTemp"]).Produtos);
            }
            else
            {
                Session["Prods"] = new List<ProdAutorizacao>();
                Session["AutorTemp"] = new Autorizacao();
                Label5.Text = "Prevenda não encontrada \n Insira os produtos para cancelar";
                txtNumCupom.Text = "";

            }
            CarregarProdutos();
        }

        private void CarregarProdutos()
        {
            dgProdutos.DataSource = null;
            dgProdutos.DataSource = Session["Prods"];
            dgProdutos.DataBind();
        }

        protected void Limpar()
        {
            Session["AutorTemp"] = new Autorizacao();
            Session["Prods"] = new List<ProdAutorizacao>();
            txtNsu.Text = "";
            txtNumCupom.Text = "";
            dgProdutos.DataSource = null;
        }

        protected void btnInserir_Click(object sender, ImageClickEventArgs e)
        {
            ProdAutorizacao prod = new ProdAutorizacao();
            _Produtos ProdutoWs = new _Produtos();
            // prod is replaced by the lookup result. Its quantity then comes from the box, and a
            // non-numeric quantity throws FormatException.
            prod = ProdutoWs.BuscaProduto(txtEan.Text);
            prod.Quantidade = Convert.ToInt32(txtQuant.Text);
            ((List<ProdAutorizacao>)Session["Prods"]).Add(prod);
            txtEan.Text = "";
            txtQuant.Text = "";
            CarregarProdutos();
        }

        protected void txtCpf_TextChanged(object sender, EventArgs e)
        {
            _Persistencia conn = new _Persistencia();
            _PreVenda prevenda = new _PreVenda();
            // COALESCE turns a null NumPrevenda into 0. Quotes in the NSU are doubled inside the
            // literal, so an NSU of 12'3 becomes nsu ='12''3'.
            int numprev = Convert.ToInt32(conn.ExeculteScalar("SELECT COALESCE(NumPrevenda,0) from prevendaiadicio where nsu ='" + txtNsu.Text.Replace("'", "''") + "'"));
            // The lookup result replaces AutorTemp, and Carregar then branches on its Numero.
            Session["AutorTemp"] = prevenda.BuscarPreVenda(numprev);
            Carregar();
        }

        protected void cmdOK_Click1(object sender, ImageClickEventArgs e)
        {
            // Numero 0 means no pre-sale was loaded, so the authorization is built from the form:
            // the product list, the NSU, and a coupon that must parse as an int, or the method
            // stops with a prompt.
            if (((Autorizacao)Session["AutorTemp"]).Numero == 0)
            {
                ((Autorizacao)Session["AutorTemp"]).Produtos = (List<ProdAutorizacao>)Session["Prods"];
                ((Autorizacao)Session["AutorTemp"]).NSU = txtNsu.Text;
                int numCupom;
                if (!int.TryParse(txtNumCupom.Text, out numCupom))
                {
                    Label5.Text = "Informe o número do cupom";
                    return;
                }
                ((Autorizacao)Session["AutorTemp"]).NumCupom = numCupom;
            }

            Autorizacao aut = (Autorizacao)Session["AutorTemp"];
            // aut is passed by ref, so whatever object the call leaves in it becomes AutorTemp,
            // and its Mensagem is shown.
            this.Ws.CancelaAutorizacao(1, ref aut);
            Session["AutorTemp"] = aut;
            Label5.Text = ((Autorizacao)Session["AutorTemp"]).Mensagem;
        }

        protected void btnExcluir_Click(object sender, ImageClickEventArgs e)
        {
            ((List<ProdAutorizacao>)Session["Prods"]).RemoveAll(i => i.Ean == txtEan.Text);
            txtEan.Text = "";
            txtQuant.Text = "";
            CarregarProdutos();
        }

        protected void cmdCancela_Click(object sender, ImageClickEventArgs e)
        {

        }
    }
}
