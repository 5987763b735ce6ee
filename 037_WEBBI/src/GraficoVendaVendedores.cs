/*
 * Backs a chart page for seller sales over a date range and a store, with the same session
 * pre-fill, shared calendar and return button as the other chart pages. Its JSON page method calls
 * Vendedor.BuscarRentabilidade and reshapes the returned table into an array of two-element
 * arrays, value first and then seller name, for client-side charting.
 * Session["VeioDaTelaTotaisLoja"] set to "true" makes Page_Load copy the start date, end date and
 * store from session into empty fields, and the flag is cleared afterwards. Session["num"] links
 * each date button to the box that the next calendar selection fills.
 */
using System;
using System.Web;
using System.Web.Services;
using System.Data;
using System.Web.Services;
using System.Web.UI;
using EvveTia.Classes.Geral;
using System.Web.UI.WebControls;
using EvveTia.Classes.Config;

namespace WEBBI
{
    public partial class GraficoVendaVendedores : System.Web.UI.Page
    {

        /// <summary>
        /// Normalizes session date strings longer than 10 characters to dd/MM/yyyy before they are
        /// shown.
        /// </summary>
        Validacoes validacoes = new Validacoes();
        private string data = "";
        /// <summary>
        /// Static so it can be reached from the static page method; it is shared by all requests.
        /// </summary>
        private static WEBBIDao wEBBIDao = new WEBBIDao();

        protected void Page_Load(object sender, EventArgs e)
        {
            // Only a stored string "true" matches, and fields are filled only while empty, so
            // typed values are kept on postback.
            if (Session["VeioDaTelaTotaisLoja"] != null && Session["VeioDaTelaTotaisLoja"].Equals("true"))
            {
                if (Session["Datain"] != null && DataIni.Text.Equals(""))
                {
                    string datain = Convert.ToString(Session["Datain"]);
                    data = validacoes.formataDataToDataTime(datain);
                    DataIni.Text = data;
                }
                if (Session["DataFim"] != null && DataFim.Text.Equals(""))
                {
                    string dataFim = Convert.ToString(Session["DataFim"]);
                    data = validacoes.formataDataToDataTime(dataFim);
                    DataFim.Text = data;
                }
                if (Session["Coempresa"] != null && Session["Coempresa"].ToString() != "" && tbloja.Text.Equals(""))
                {
                    // Coempresa must hold a string, because the cast does not convert.
                    tbloja.Text = (string)Session["Coempresa"];
                }
            }
            else
            {
                string data = "";
                // On a fresh load without the flag, both dates default to today and focus moves to
                // the store box.
                if (DataIni.Text.Equals("") && DataFim.Text.Equals(""))
                {
                    data = DateTime.Now.ToString("dd/MM/yyyy");
                    DataIni.Text = data;
                    DataFim.Text = data;
                    tbloja.Focus();
                }
            }
            // Clearing the flag here means a later visit falls back to the today defaults.
            Session["VeioDaTelaTotaisLoja"] = null;
        }
        [WebMethod]
        [System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]   
        public static object[] graficoVendaVendedores(string dataIni, string dataFim, int loja)
        {
            // Both dates are parsed with the server culture, so malformed text throws before the
            // query runs; the final false argument is passed through unchanged.
            DataTable dataTableGraficoVendaVendedores = Vendedor.BuscarRentabilidade(loja, Convert.ToDateTime(dataIni), Convert.ToDateTime(dataFim), false);
            // One slot per row, so an empty table yields an empty JSON array.
            object[] lines = new object[dataTableGraficoVendaVendedores.Rows.Count];
            for (int i = 0; i < dataTableGraficoVendaVendedores.Rows.Count; i++)
            {
                // Each entry is an inner array ordered ValorTotal then NomeVendedor; the client
                // must read that order, and a row with those values yields [value, name].
                lines[i] = new object[] {
                    dataTableGraficoVendaVendedores.Rows[i]["ValorTotal"], dataTableGraficoVendaVendedores.Rows[i]["NomeVendedor"]
                };
            }
            return lines;
        }

        protected void BtDataini_Click(object sender, ImageClickEventArgs e)
        {
            // The calendar is preset from the text box only when it holds a valid date.
            if (!DataIni.Text.Equals("") && DataIni.Text.IsDate())
            {
                Calendar1.SelectedDate = Convert.ToDateTime(DataIni.Text);
            }
            Mensagem.Visible = false;
            if (Calendar1.Visible)
            {
                Calendar1.Visible = false;
            }
            else
            {
                Calendar1.Visible = true;
            }

            // 2 tells Calendar1_SelectionChanged2 to write the start date, and 1 the end date.
            Session["num"] = Convert.ToInt16(2);
        }

        protected void BtDataFim_Click(object sender, ImageClickEventArgs e)
        {
            if (!DataFim.Text.Equals("") && DataFim.Text.IsDate())
            {
                Calendar1.SelectedDate = Convert.ToDateTime(DataFim.Text);
            }
            Mensagem.Visible = false;
            if (Calendar1.Visible)
            {
                Calendar1.Visible = false;
            }
            else
            {
                Calendar1.Visible = true;
            }

            Session["num"] = Convert.ToInt16(1);
        }

        protected void Calendar1_SelectionChanged2(object sender, EventArgs e)
        {
            // A missing "num" converts to 0, so a selection made without a button click changes
            // nothing.
            if (Convert.ToInt16(Session["num"]) == 2)
            {
                // Any day after today fails this check because SelectedDate is midnight; the
                // calendar closes and the message shows the rejected day.
                if (Calendar1.SelectedDate > DateTime.Now)
                {
                    Mensagem.Visible = true;
                    Mensagem.Text = "Data invalida:" + Calendar1.SelectedDate.ToString("dd/MM/yyyy") + " Tem que ser menor que: " + DateTime.Now.ToString("dd/MM/yyyy");
                    Calendar1.Visible = false;
                }
                else
                {
                    DataIni.Text = Calendar1.SelectedDate.ToString("dd/MM/yyyy");
                    Calendar1.Visible = false;
                }
            }

            if (Convert.ToInt16(Session["num"]) == 1)
            {
                if (Calendar1.SelectedDate > DateTime.Now)
                {
                    Mensagem.Visible = true;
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
            Response.Redirect("Graficos.aspx");
        }
    }
}
