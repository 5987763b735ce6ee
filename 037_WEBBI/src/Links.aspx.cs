/*
 * Builds the menu page for the store in Session["Coempresa"]. It shows the store code and a name
 * looked up through the WEBBIDao object kept in session. When Datain, DataFim and Coempresa are
 * all set, it writes period totals into the link button captions. Each handler that redirects to a
 * page other than Totaislojas.aspx first sets Session["VeioDaTelaTotaisLoja"] to "true". The
 * target pages take that flag as the signal to prefill their boxes from those same session values.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using EvveTia.Classes.Config;
using EvveTia.Classes.Caixa;
using System.Linq;

namespace WEBBI
{
    public partial class Links : System.Web.UI.Page
    {
        /// <summary>
        /// These fields belong to the page instance, so each request has its own values.
        /// </summary>
        public String codigoEmpresa;
        public String descricaoEmpresa;
        Validacoes validacoes = new Validacoes();
        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                

                // object.Equals against an empty string lets the block run for any non-null value
                // except the empty string.
                if (Session["Coempresa"] != null && !Session["Coempresa"].Equals(""))
                {

                    CodEmpresa.Visible = true;
                    DesEmpresa.Visible = true;

                    codigoEmpresa = Session["Coempresa"].ToString();
                    // The DAO is read from session by cast, and the name it returns is also stored
                    // in Session["Desempresa"].
                    descricaoEmpresa = ((WEBBIDao)Session["WEBBIDao"]).buscarRasaoSocial(Extension.ToInt32(codigoEmpresa));

                    DesEmpresa.Text = descricaoEmpresa;

                    Session["Desempresa"] = descricaoEmpresa;

                    CodEmpresa.Text = codigoEmpresa + " : " + descricaoEmpresa;

                }



                // Coempresa is required again here, so the first block has already run and
                // codigoEmpresa is set before it is converted below.
                if (Session["Datain"] != null && !Session["Datain"].Equals("")
                    && Session["DataFim"] != null && !Session["DataFim"].Equals("")
                    && Session["Coempresa"] != null && !Session["Coempresa"].Equals(""))
                {
                    DateTime datain = Convert.ToDateTime(Session["Datain"]);
                    DateTime datafim = Convert.ToDateTime(Session["DataFim"]);
                    // The code goes through Int16 and is widened to Int32. A code above 32767
                    // throws OverflowException before any caption is written.
                    Int32 coempresa = Convert.ToInt16(codigoEmpresa);
                  

                    CodEmpresa.Visible = true;
                    DesEmpresa.Visible = true;

                        btVendas.Text = "Total Venda - " + ((WEBBIDao)Session["WEBBIDao"]).totalVendas(coempresa, datain, datafim).ToString();
                    btRentVendedor.Text = "Rent Vendedor - " + ((WEBBIDao)Session["WEBBIDao"]).totalRentabilidade(coempresa, datain, datafim).ToString(); 
                        // The closing value receives both dates. The deposit part sums Valor for
                        // Codigo 1 entries of the start date only, the same sum Fechacaixa shows
                        // for that day.
                        btFechaCaixa.Text = "Fecha Caixa - " + ((WEBBIDao)Session["WEBBIDao"]).fechacaixa(coempresa, datain, datafim).ToString() +
                        " Deposito - " + Movimentacao.BuscarMovOperador(Convert.ToInt16(coempresa), 0, Convert.ToDateTime(datain)).FindAll(i => i.Codigo == 1).Sum(b => b.Valor).ToString();
                    btComicao.Text = "Comissões - " + ((WEBBIDao)Session["WEBBIDao"]).totalComicao(coempresa, datain, datafim).ToString();
                 
                    // Receivable and payable totals are fetched only when isDataInicioIgualQFinal
                    // returns false for the two dates; otherwise those captions are left as they
                    // were.
                    if (!validacoes.isDataInicioIgualQFinal(datain.ToString(), datafim.ToString()))
                    {

                        btContasReceber.Text = "Contas a receber " + ((WEBBIDao)Session["WEBBIDao"]).totalContasAReceber(coempresa, datain, datafim).ToString();
                        btContasPagar.Text = "Contas a pagar " + ((WEBBIDao)Session["WEBBIDao"]).totalContasAPagar(coempresa, datain, datafim).ToString();
                    }

                   
                   
                }

                
              
             
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                // Captions set before the SQL failure keep their new text, and the message label
                // reports the server as unreachable.
                Mensagem.Text = "O servidor não esta acessível. Tente novamente!";
                Mensagem.Visible = (true);
            }
            catch (Exception ex)
            {
            }
             
    }

        protected void btTotaisLojas_Click(object sender, EventArgs e)
        {
            // Goes to Totaislojas.aspx without setting the flag.
            Response.Redirect("Totaislojas.aspx");
        }

        protected void btComicao_Click(object sender, EventArgs e)
        {
          // The flag must be set before Response.Redirect, because that call ends the current
          // response. Contasapagar, ContasReceber and Fechacaixa read the flag on arrival and
          // clear it.
          Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("comissoes.aspx");
        }

        protected void btContasPagar_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("Contasapagar.aspx");
        }

        protected void btVendas_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("vendas.aspx");
        }

        protected void btContasReceber_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("ContasReceber.aspx");
        }


        protected void btRentVendedor_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("RendiVendedor.aspx");

         }

        protected void btFechaCaixa_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("Fechacaixa.aspx");
        }

        protected void btTotaisLojas_Click1(object sender, EventArgs e)
        {
            Response.Redirect("Totaislojas.aspx");
        }

        protected void ImageButton4_Click(object sender, ImageClickEventArgs e)
        {
            // Also goes to Totaislojas.aspx, without the flag.
            Response.Redirect("Totaislojas.aspx");
        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            
        }

        protected void btSangrias_Click(object sender, EventArgs e)
            {
                // Sets the same flag before redirecting, like the other detail-page buttons.
                Session["VeioDaTelaTotaisLoja"] = "true";
                Response.Redirect("sangrias.aspx");
            }

        protected void btGraficos_Click(object sender, EventArgs e)
        {
            Session["VeioDaTelaTotaisLoja"] = "true";
            Response.Redirect("Graficos.aspx");
        }
    }
    }
