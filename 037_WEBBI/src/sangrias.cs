/*
 * Lists rows returned by Sangriaslojas for one store and one date in a grid, and shows the sum of
 * the grid's fourth column as currency. Page_Load pre-fills the date and store from session when
 * the session flag is "true", defaults the date to today otherwise, and loads the grid only on the
 * first request. Later loads come from ImageButton1. The DAO is read from Session["WEBBIDao"], so
 * an instance must already be stored there. The calendar writes straight into the date box and
 * replaces future picks with today.
 */
using System;
using System.Web.UI;
using EvveTia.Classes.Config;
using System.Data.SqlClient;
using System.Web.UI.WebControls;

namespace WEBBI
{
    public partial class sangrias : System.Web.UI.Page
    {
        /// <summary>
        /// A new page object is built for each request, so the sum starts at zero every time.
        /// </summary>
        private decimal totalsangrias = 0;
        Validacoes validacoes = new Validacoes();
        private string data = "";

        protected void Page_Load(object sender, EventArgs e)
        {
            if (Session["VeioDaTelaTotaisLoja"] != null && Session["VeioDaTelaTotaisLoja"].Equals("true"))
            {
                if (Session["Datain"] != null && DataIni.Text.Equals(""))
                {
                    string datain = Convert.ToString(Session["Datain"]);
                    data = validacoes.formataDataToDataTime(datain);
                    DataIni.Text = data;
                }
                // Only the start date and store are taken from session here; this page has no end
                // date.
                if (Session["Coempresa"] != null && Session["Coempresa"].ToString() != "" && numLoja.Text.Equals(""))
                {
                    numLoja.Text = (string)Session["Coempresa"];
                }
            }
            else
            {
                string data = "";
                if (DataIni.Text.Equals(""))
                {
                    data = DateTime.Now.ToString("dd/MM/yyyy");
                    DataIni.Text = data;
                    numLoja.Focus();
                }
            }
            Session["VeioDaTelaTotaisLoja"] = null;

            // The grid is filled only on first load; after a postback it is refilled through
            // ImageButton1_Click.
            if (!IsPostBack)
                this.carregagrid();

        }
        public void carregagrid()
        {
            try
            {
                // The date is validated before the store. Each failure shows a message, focuses
                // the field and returns before the query and the total update, so the total label
                // keeps its previous text.
                if (DataIni.Text == null || DataIni.Text == "" || DataIni.Text.IsDate() == false)
                {
                    // The rejected text is HTML-encoded so it is shown as plain text.
                    Mensagem.Text = "DATA INICIAL INVALIDA: " + Server.HtmlEncode(DataIni.Text);
                    Mensagem.Visible = true;
                    DataIni.Focus();
                    return;
                }
                if (numLoja.Text ==null || numLoja.Text== "" || !numLoja.Text.IsNumeric())
                {
                    Mensagem.Text = "LOJA INVALIDA: " + Server.HtmlEncode(numLoja.Text);
                    Mensagem.Visible = true;
                    numLoja.Focus();
                    return;
                }
 
                Mensagem.Visible = false;


                // The one date is passed as both date arguments. ToInt16 throws OverflowException
                // above 32767, which the general catch reports.
                GridView1.DataSource = ((WEBBIDao)Session["WEBBIDao"]).Sangriaslojas(
                    Convert.ToInt16(numLoja.Text), Convert.ToDateTime(DataIni.Text), Convert.ToDateTime(DataIni.Text));

                GridView1.DataBind();
            }
            catch (SqlException)
            {
                // Database errors show a server-unreachable message and any other exception a
                // generic one. In both cases execution continues to the total, which sums whatever
                // rows the grid still holds.
                Mensagem.Text = "O servidor não esta acessível. Tente novamente!";
                Mensagem.Visible = true;
            }
            catch (Exception )
            {
                Mensagem.Text = "Erro inesperado. Tente novamente!";
                Mensagem.Visible = true;
            }
            // Only data rows are counted, and column index 3 is parsed with the current culture.
            // For example, cells 10.50 and 4.50 sum to 15.00 before currency formatting.
            foreach (GridViewRow dr in GridView1.Rows)
            {
                if (dr.RowType == DataControlRowType.DataRow)
                {
                    if (!string.IsNullOrEmpty(dr.Cells[3].Text))
                        totalsangrias += decimal.Parse(dr.Cells[3].Text);
                }
            }
            lbltotalsangria.Text = "Totais em sangrias:" + totalsangrias.ToString("C2");

        }

        protected void ImageButton1_Click(object sender, ImageClickEventArgs e)
        {
            this.carregagrid();
        }

        /// <summary>
        /// Toggles the calendar without presetting its date from the text box.
        /// </summary>
        protected void ImageButton2_Click(object sender, ImageClickEventArgs e)
        {
            Mensagem.Visible = false;
            if (Calendar1.Visible)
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
            // A future pick closes the calendar, shows a message and resets the date box to today.
            if (Calendar1.SelectedDate > DateTime.Now)
            {
                Mensagem.Visible = true;
                Mensagem.Text = "Data com divergencia:" + Calendar1.SelectedDate.ToString("dd/MM/yyyy") + " Tem que ser menor que: " + DateTime.Now.ToString("dd/MM/yyyy");
                Calendar1.Visible = false;
                DataIni.Text = System.DateTime.Now.ToString("dd/MM/yyyy");
            }
            else
            {
                DataIni.Text = Calendar1.SelectedDate.ToString("dd/MM/yyyy");
                Calendar1.Visible = false;
            }
        }

        protected void ImageButton4_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("Links.aspx");
        }
    }
}
