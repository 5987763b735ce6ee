/*
 * Shows a store's movement for a date range by binding, in a grid, the second table that
 * Contas.BuscaMovimentacaoPeriodo fills. The page has two date boxes, a store box and one pop-up
 * calendar. Page_Load prefills the boxes, either from the Datain, DataFim and Coempresa session
 * values when the VeioDaTelaTotaisLoja flag is "true" or with today's date. It then calls
 * carregagrid on every request; carregagrid validates the three boxes before it queries. The two
 * calendar buttons write 1 or 2 to Session["num"], which tells Calendar1_SelectionChanged2 which
 * box receives the picked date.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using EvveTia.Classes.Financeiro;
using System.Data;
using EvveTia.Classes.Config;
using EvveTia.Classes.Caixa;

namespace WEBBI
{
    public partial class ContasReceber : System.Web.UI.Page
    {
        /// <summary>
        /// Used only in Page_Load, to turn the session date values into the text written to the
        /// date boxes.
        /// </summary>
        Validacoes validacoes = new Validacoes();
        string data = "";
        protected void Page_Load(object sender, EventArgs e)
        {
            // The flag is compared with the string "true", so it matches only when that string was
            // stored. The flag is cleared further down, so only the first load after arriving this
            // way takes this branch.
            if (Session["VeioDaTelaTotaisLoja"] != null && Session["VeioDaTelaTotaisLoja"].Equals("true"))
        {
            
            // Each box is filled only while it is empty, so text the user typed and posted back is
            // not replaced by the session value.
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
            if (Session["Coempresa"] != null && !Session["Coempresa"].ToString().Equals("") && tbloja.Text.Equals(""))
            {
                tbloja.Text = (string)Session["Coempresa"];
            }
        }
        else
        {
            String data1 = "";
            // Both boxes get today's date only when both are empty. On postbacks the posted text
            // keeps them filled, so the user's dates survive.
            if (DataIni.Text.Equals("") && DataFim.Text.Equals(""))
            {
                data1 = DateTime.Now.ToString("dd/MM/yyyy");
                DataIni.Text = data1;
                DataFim.Text = data1;
                 tbloja.Focus();
            }
            }
            // Clearing the flag here makes later postbacks of this page use the default branch
            // instead of reloading the session values.
            Session["VeioDaTelaTotaisLoja"] = null;
            // Runs on the first load and on every postback. ASP.NET raises button and calendar
            // events only after Page_Load, so this call sees the boxes as they were posted.
            this.carregagrid();
        }

        /// <summary>
        /// Checks the start date, the end date and the store, in that order. It stops at the first
        /// failure, echoing the bad text HTML-encoded and focusing that box; otherwise it queries
        /// and binds the grid.
        /// </summary>
        public void carregagrid()
        {
            try
            {
                if (DataIni.Text == null || DataIni.Text == "" || !DataIni.Text.IsDate())
                {
                    this.Mensagem.Text = "DATA INICIAL INVALIDA " + HttpUtility.HtmlEncode(DataIni.Text);
                    Mensagem.Visible = true;
                    DataIni.Focus();
                    return;
                }

                if (DataFim.Text == null || DataFim.Text == "" || !DataFim.Text.IsDate())
                {
                    this.Mensagem.Text = "DATA FINAL INVALIDA " + HttpUtility.HtmlEncode(DataFim.Text);
                    Mensagem.Visible = true;
                    DataFim.Focus();
                    return;
                }

                // If the store text passes the numeric check but does not fit an Int16, for
                // example 70000, Convert.ToInt16 below throws OverflowException. The general catch
                // then shows the unexpected-error message.
                if (tbloja.Text == null || tbloja.Text == "" || !tbloja.Text.IsNumeric())
                {
                    this.Mensagem.Text = "LOJA INVALIDA " + HttpUtility.HtmlEncode(tbloja.Text);
                    Mensagem.Visible = true;
                    tbloja.Focus();
                    return;
                }

                 // Hides any earlier error so a successful search does not keep showing it.
                 Mensagem.Visible = false;
                DataTable retorno = new DataTable();
                DataTable receber = new DataTable();
                List<String> datas = new List<string>();
                // The range list comes from the parsed start and end dates and is passed with both
                // dates to the query below.
                datas = Function.RetornaDataIntervalo(Convert.ToDateTime(DataIni.Text), Convert.ToDateTime(DataFim.Text));

                // BuscaMovimentacaoPeriodo fills both tables through ref; this page binds receber,
                // the second one.
                Contas.BuscaMovimentacaoPeriodo(Convert.ToInt16(tbloja.Text), datas, 0, Convert.ToDateTime(DataIni.Text),
                Convert.ToDateTime(DataFim.Text), ref retorno, ref receber);
                GridView1.DataSource = receber;
                GridView1.DataBind();
                return;

            }
            catch (System.Data.SqlClient.SqlException e)
            {
                // SQL errors get a server-unreachable message. Any other exception, including the
                // Int16 overflow above, reaches the next handler and gets a generic message.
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
            // On this postback Page_Load has already built the grid from the posted boxes, and
            // this runs the same load again.
            carregagrid();
        }

        protected void ImageButton1_Click(object sender, ImageClickEventArgs e)
        {
            // Preselects the current start date so the calendar opens on it; invalid or empty text
            // leaves the previous selection.
            if (!DataIni.Text.Equals("") && DataIni.Text.IsDate())
            {
                Calendar1.SelectedDate = Convert.ToDateTime(DataIni.Text);
            }

            Mensagem.Visible = false;

            // Both date buttons toggle the one calendar, so a second click on either closes it.
            if (Calendar1.Visible == true)
            {
                Calendar1.Visible = false;
            }
            else
            {
                Calendar1.Visible = true;
            }
            // Marks the start box as the target of the next calendar pick; ImageButton2 writes 2
            // for the end box.
            Session["num"] = Convert.ToInt16(1);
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

        public void Visivel()
        {
        }



        protected void Calendar1_SelectionChanged2(object sender, EventArgs e)
        {
            // If Session["num"] was never set, Convert.ToInt16(null) gives 0, neither branch runs
            // and the calendar stays open.
            if (Convert.ToInt16(Session["num"]) == 1)
            {
                // SelectedDate has no time part, so picking today compares below DateTime.Now and
                // is accepted; only later days are rejected.
                if (Calendar1.SelectedDate > DateTime.Now)
                {
                    Mensagem.Visible = (true);
                    Mensagem.Text = "Data invalida:" + Calendar1.SelectedDate.ToString("dd/MM/yyyy") + " Tem que ser menor que: " + DateTime.Now.ToString("dd/MM/yyyy");
                    Calendar1.Visible = false;
                }
                else
                {
                    // Page_Load has already queried with the old value on this postback, so the
                    // grid reflects the new date only after the next postback.
                    DataIni.Text = Calendar1.SelectedDate.ToString("dd/MM/yyyy");
                    Calendar1.Visible = false;
                }
            }
            if (Convert.ToInt16(Session["num"]) == 2)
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
