/*
 * Shows a store's movement for a date range by binding, in a grid, the first table that
 * Contas.BuscaMovimentacaoPeriodo fills. Page_Load prefills the two date boxes and the store box.
 * It takes them from the Datain, DataFim and Coempresa session values when the
 * VeioDaTelaTotaisLoja flag is "true", and otherwise uses today's date. It queries only on
 * postbacks. Calendar buttons write 1 or 2 to Session["num"], which Calendar1_SelectionChanged2
 * reads to choose the box that receives the picked date.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using EvveTia.Classes.Config;
using EvveTia.Classes.Financeiro;
using EvveTia.Classes.Caixa;

namespace WEBBI
{
    public partial class Contasapagar : System.Web.UI.Page
    {
        /// <summary>
        /// Used only in Page_Load, to turn the session dates into the text shown in the date boxes.
        /// </summary>
        Validacoes validacoes = new Validacoes();
        string data = "";
        protected void Page_Load(object sender, EventArgs e)
        {
            // Matches only when the string "true" was stored. The flag is cleared below, so just
            // the first arrival from the menu takes this branch.
            if (Session["VeioDaTelaTotaisLoja"] != null && Session["VeioDaTelaTotaisLoja"].Equals("true"))
        {
            // Each box is filled only while empty, so posted user text is never replaced by the
            // session value.
            if (Session["Datain"] != null && DataIni.Text.Equals(""))
            {
                String data = Session["Datain"].ToString();
                String novadata = validacoes.formataDataToDataTime(data);
                DataIni.Text = novadata;
            }

            if (Session["DataFim"] != null && DataFim.Text.Equals(""))
            {
                String data = Session["DataFim"].ToString();
                String novadata = validacoes.formataDataToDataTime(data);
                DataFim.Text = novadata;
            }

            // Coempresa must be non-null and non-empty text before it is cast to string and copied
            // into the store box.
            if (Session["Coempresa"] != null && !Session["Coempresa"].ToString().Equals("") && lojas.Text.Equals(""))
            {
                lojas.Text = (string)Session["Coempresa"];
            }
        }
        else
        {
            String data1 = "";
            // Today's date is used only when both boxes are empty; on postbacks the posted text
            // keeps the user's dates.
            if (DataIni.Text.Equals("") && DataFim.Text.Equals(""))
            {
                data1 = DateTime.Now.ToString("dd/MM/yyyy");
                DataIni.Text = data1;
                DataFim.Text = data1;
                 lojas.Focus();
            }
        }
        // Clearing the flag makes later postbacks use the default branch instead of reloading
        // session values.
        Session["VeioDaTelaTotaisLoja"] = null;
            // The first render has no grid data, even with prefilled session values, until a
            // button or calendar pick posts back.
            if (this.IsPostBack)
            {
                carregargrid (); 
            }
        
    }

        /// <summary>
        /// Checks the start date, end date and store in order and stops at the first failure with
        /// its HTML-encoded text. Unlike the receivables page, it does not move focus.
        /// </summary>
        public void carregargrid()
        {
            try
            {
                if (DataIni.Text == null || DataIni.Text == "" || !DataIni.Text.IsDate())
                {
                    this.Mensagem.Text = "DATA INICIAL INVALIDA " + HttpUtility.HtmlEncode(DataIni.Text);
                    Mensagem.Visible = true;

                    return;
                }

                if (DataFim.Text == null || DataFim.Text == "" || !DataFim.Text.IsDate())
                {
                    this.Mensagem.Text = "DATA FINAL INVALIDA " + HttpUtility.HtmlEncode(DataFim.Text);
                    Mensagem.Visible = true;

                    return;
                }

                // Text that passes the numeric check but exceeds the Int16 range, such as 70000,
                // makes Convert.ToInt16 below throw OverflowException. That exception lands in the
                // general catch.
                if (lojas.Text == null || lojas.Text == "" || !lojas.Text.IsNumeric())
                {
                    this.Mensagem.Text = "LOJA INVALIDA " + HttpUtility.HtmlEncode(lojas.Text);
                    Mensagem.Visible = true;

                    return;
                }
            
            Mensagem.Visible = false;
            DataTable retorno = new DataTable();
            DataTable pagar = new DataTable();
            List<String> datas = new List<string>();
            // The day list is built from the parsed start and end dates and is passed along with
            // them to the query.
            datas = Function.RetornaDataIntervalo(Convert.ToDateTime(DataIni.Text), Convert.ToDateTime(DataFim.Text));

            Contas.BuscaMovimentacaoPeriodo(Convert.ToInt16(lojas.Text), datas, 0, Convert.ToDateTime(DataIni.Text),
            Convert.ToDateTime(DataFim.Text), ref retorno, ref pagar);
            // retorno, the first ref table, is the one bound here; ContasReceber binds the second
            // table from the same call.
            GridView1.DataSource = retorno;
            GridView1.DataBind();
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

        protected void ImageButton3_Click(object sender, ImageClickEventArgs e)
        {
            // Page_Load has already run carregargrid on this postback, so the click runs it a
            // second time with the same values.
            carregargrid();
        }

        protected void ImageButton1_Click(object sender, ImageClickEventArgs e)
        {
            // Opens the calendar on the current start date when that text is a valid date.
            if(!DataIni.Text.Equals("") && DataIni.Text.IsDate())
            {
                Calendar1.SelectedDate = Convert.ToDateTime(DataIni.Text) ;
            }

            Mensagem.Visible = false;

            // Both date buttons toggle the same calendar, so clicking either one again hides it.
            if (Calendar1.Visible == true)
            {
                Calendar1.Visible = false;
            }
            else
            {
                Calendar1.Visible = true;
            }
            // Records the start box as the target of the next pick; ImageButton2 stores 2 for the
            // end box.
            Session["num"]= Convert.ToInt16(1);
        }

        protected void ImageButton2_Click(object sender, ImageClickEventArgs e)
        {

            if (!DataFim.Text.Equals("") && DataFim.Text.IsDate())
            {
                Calendar1.SelectedDate = Convert.ToDateTime(DataFim.Text);
            }
            Mensagem.Visible = false;

            if (Calendar1.Visible == true)
            {
                Calendar1.Visible = false;
            }
            else
            {
                Calendar1.Visible = true;
            }
            Session["num"] = Convert.ToInt16(2);
        }

        protected void Calendar1_SelectionChanged2(object sender, EventArgs e)
        {
            // If Session["num"] is missing, Convert.ToInt16(null) is 0, neither branch runs and
            // the calendar stays visible.
            if(Convert.ToInt16(Session["num"]) == 1)
            { 
            // SelectedDate is at midnight, so today is below DateTime.Now and accepted; any later
            // day is refused.
            if (Calendar1.SelectedDate > DateTime.Now)
            {
                Mensagem.Visible = (true);
                Mensagem.Text = "Data invalida:" + Calendar1.SelectedDate.ToString("dd/MM/yyyy") + " Tem que ser menor que: " + DateTime.Now.ToString("dd/MM/yyyy");
                Calendar1.Visible = false;
            }
            else
            {
                // The query already ran in Page_Load with the old value, so the grid shows the new
                // date only on the next postback.
                DataIni.Text = Calendar1.SelectedDate.ToString("dd/MM/yyyy");
                Calendar1.Visible = false;
                }
            }
            if(Convert.ToInt16(Session["num"]) == 2)
            {
                if (Calendar1.SelectedDate > DateTime.Now)
                {
                    Mensagem.Visible = (true);
                    Mensagem.Text = "Data invalida:" + Calendar1.SelectedDate.ToString("dd/MM/yyyy") + " Tem que ser menor que:" + DateTime.Now.ToString("dd/MM/yyyy");
                    Calendar1.Visible = false;

                }
                else
                {
                    DataFim.Text = Calendar1.SelectedDate.ToString("dd/MM/yyyy");
                    Calendar1.Visible = false;
                }
            }
         }

        protected void ImageButton4_Click(object sender, ImageClickEventArgs e)
        {
            // Returns to the Links menu page.
            Response.Redirect("Links.aspx");
        }
    }
}
