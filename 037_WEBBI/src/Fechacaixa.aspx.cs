/*
 * Shows, for one store and one day, a grid from Pdv.FechamentoOperador and two summed values from
 * Movimentacao.BuscarMovOperador. Page_Load fills the date and store boxes from session when the
 * VeioDaTelaTotaisLoja flag is "true", and otherwise defaults the date to today. It then calls
 * carregagrid on every request. The calendar writes straight to the date box, and a future pick is
 * replaced by today.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using EvveTia.Classes.Caixa;
using EvveTia.Classes.Config;

namespace WEBBI
{
    public partial class Fechacaixa : System.Web.UI.Page
    {
        Validacoes validacoes = new Validacoes();
    WEBBIDao wEBBIDao = new WEBBIDao();
        string data = "";
        protected void Page_Load(object sender, EventArgs e)
        {
            // Only the start date and the store are taken from session, because this page works on
            // a single day.
            if (Session["VeioDaTelaTotaisLoja"] != null && Session["VeioDaTelaTotaisLoja"].Equals("true"))
            {
                if (Session["Datain"] != null && DataIni.Text.Equals(""))
                {
                    String data = Session["Datain"].ToString();
                    String novadata = validacoes.formataDataToDataTime(data);
                    DataIni.Text = novadata;
                }


                if (Session["Coempresa"] != null && !Session["Coempresa"].ToString().Equals("") && numLoja.Text.Equals(""))
                {
                    numLoja.Text = (string)Session["Coempresa"];
                }
            }
            else
            {
                String data1 = "";
                // Defaults to today only when the box is empty, so a posted date is kept.
                if (DataIni.Text.Equals(""))
                {
                    data1 = DateTime.Now.ToString("dd/MM/yyyy");
                    DataIni.Text = data1;
                    numLoja.Focus();
                }
            }
            // Cleared so later postbacks do not reload the session values.
            Session["VeioDaTelaTotaisLoja"] = null;
            // Runs before any button or calendar handler, because ASP.NET raises control events
            // after Page_Load.
            this.carregagrid();
        }

        /// <summary>
        /// Validates the date and then the store, stopping at the first failure. If both pass, it
        /// fills the grid and the two total labels.
        /// </summary>
        public void carregagrid()
        {
            try
            {
                if (DataIni.Text == null || DataIni.Text == "" || !DataIni.Text.IsDate())
                {
                    this.Mensagem.Text = "DATA INICIAL INVALIDA: " + HttpUtility.HtmlEncode(DataIni.Text);
                    Mensagem.Visible = true;
                    DataIni.Focus();
                    return;
                }

                
                
                // A numeric text beyond the Int16 range, for example 70000, makes Convert.ToInt16
                // throw OverflowException and ends in the generic error message.
                if (numLoja.Text == null || numLoja.Text == "" || !numLoja.Text.IsNumeric() )
                {
                    this.Mensagem.Text = "LOJA INVALIDA: " + HttpUtility.HtmlEncode(numLoja.Text);
                    Mensagem.Visible = true;
                    numLoja.Focus();
                    return;
                }
               
                // Label8 is made visible only after both checks pass; a validation failure leaves
                // it unchanged.
                Label8.Visible = true;
                
                Mensagem.Visible = false;

                // The typed date is parsed and rewritten as dd/MM/yyyy, so the query always
                // receives that form.
                GridView1.DataSource = Pdv.FechamentoOperador(Convert.ToInt16(numLoja.Text), 0, Convert.ToDateTime(DataIni.Text).ToString("dd/MM/yyyy"), false);
                GridView1.DataBind();


                // Sums Valor over entries with Codigo 1, and Sum gives 0 when none match. The next
                // line calls BuscarMovOperador again to sum Codigo 5.
                Label7.Text = Movimentacao.BuscarMovOperador(Convert.ToInt16(numLoja.Text), 0, Convert.ToDateTime(DataIni.Text)).FindAll(i => i.Codigo == 1).Sum(b=> b.Valor).ToString();
                Label9.Text = "Devolução " + Movimentacao.BuscarMovOperador(Convert.ToInt16(numLoja.Text), 0, Convert.ToDateTime(DataIni.Text)).FindAll(i => i.Codigo == 5).Sum(b => b.Valor).ToString();
                return;

            }
            catch (System.Data.SqlClient.SqlException e)
            {
                // SQL errors show a server-unreachable message; every other exception shows the
                // generic one.
                Mensagem.Text = "O servidor não esta acessível. Tente novamente!";
                Mensagem.Visible = (true);
            }
            catch (Exception e)
            {
                Mensagem.Text = "Erro inesperado. Tente novamente!";
                Mensagem.Visible = (true);
            }

        }

        protected void ImageButton1_Click(object sender, ImageClickEventArgs e)
        {
            // On a postback Page_Load has already loaded the grid, so this reloads it with the
            // same values.
            carregagrid();
        }

        protected void ImageButton2_Click(object sender, ImageClickEventArgs e)
        {
            

            // Toggles the calendar without preselecting the current date, unlike the two range
            // pages.
            Mensagem.Visible = false;

            if (Calendar1.Visible == true)
            {
                Calendar1.Visible = false;
            }
            else
            {
                Calendar1.Visible = true;
            }
        }

        protected void Calendar1_SelectionChanged(object sender, EventArgs e)
        {
            // SelectedDate is at midnight, so today passes. A later day shows the message and
            // resets the box to today.
            if (Calendar1.SelectedDate > DateTime.Now)
            {
                Mensagem.Visible = (true);
                Mensagem.Text = "Data com divergencia:" + Calendar1.SelectedDate.ToString("dd/MM/yyyy") + " Tem que ser menor que: " + DateTime.Now.ToString("dd/MM/yyyy");
                Calendar1.Visible = false;
                DataIni.Text = DateTime.Now.ToString("dd/MM/yyyy");
            }
            else
            {
                DataIni.Text = Calendar1.SelectedDate.ToString("dd/MM/yyyy");
                Calendar1.Visible = false;
            }
        }

        protected void ImageButton4_Click(object sender, ImageClickEventArgs e)
        {
            // Returns to the Links menu page.
            Response.Redirect("Links.aspx");
        }
    }
}
