/*
 * Serves an hourly sales chart page for one store; a static JSON page method forwards the store
 * code and two dates to WEBBIDao.graficoVendasFaixaHoraria. On load, when the menu has set
 * Session["VeioDaTelaTotaisLoja"], empty boxes are prefilled from Session["Datain"],
 * Session["DataFim"] (via Validacoes) and Session["Coempresa"]. Otherwise both dates default to
 * today and the store box takes focus. The start and end buttons share Calendar1, storing 2 or 1
 * in Session["num"] so the selection handler knows which box to fill. The flag is reset at the end
 * of each load.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using EvveTia.Classes.Config;

namespace WEBBI
{
    public partial class GraficoVendasFaixaHoraria : System.Web.UI.Page
    {
        /// <summary>
        /// Being static, one instance serves all requests and the static page method.
        /// </summary>
        static WEBBIDao wEBBIDao = new WEBBIDao();
        Validacoes validacoes = new Validacoes();
        /// <summary>
        /// Scratch value for the formatted start date, later overwritten by the formatted end date.
        /// </summary>
        string data = "";

        protected void Page_Load(object sender, EventArgs e)
        {
            if (Session["VeioDaTelaTotaisLoja"] != null && Session["VeioDaTelaTotaisLoja"].Equals("true"))
            {
                // The blank-box checks matter because this runs on postbacks too; they keep dates
                // the user typed.
                if (Session["Datain"] != null && DataIni.Text.Equals(""))
                {
                    string SesDataIni = Convert.ToString(Session["Datain"]);
                    data = validacoes.formataDataToDataTime(SesDataIni);

                    DataIni.Text = data;
                }

                if (Session["DataFim"] != null && DataFim.Text.Equals(""))
                {
                    string SesDataFim = Convert.ToString(Session["DataFim"]);
                    data = validacoes.formataDataToDataTime(SesDataFim);

                    DataFim.Text = data;
                }

                // The store code is cast from session and must be a string; a null or empty value
                // leaves the box as it is.
                if (Session["Coempresa"] != null && (Session["Coempresa"].ToString() != "") && tbloja.Text.Equals(""))
                {
                    tbloja.Text = (string)Session["Coempresa"];
                }
            }
            else
            {
                string Data = "";
                // Also reached on postbacks after the first request, where it does nothing unless
                // both date boxes are empty.
                if (DataIni.Text.Equals("") && DataFim.Text.Equals(""))
                {
                    Data = DateTime.Now.ToString("dd/MM/yyyy");

                    DataIni.Text = Data;
                    DataFim.Text = Data;
                    // Focus goes to the store box only alongside the today defaults.
                    tbloja.Focus();
                }
            }

            // Only the first load after the menu page sets the flag reads session.
            Session["VeioDaTelaTotaisLoja"] = null;
        }

        [System.Web.Services.WebMethod]
        [System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
        public static object[] graficoVendasFaixaHoraria(string dataIni, string dataFim, string loja)
        {
            return wEBBIDao.graficoVendasFaixaHoraria(loja, Convert.ToDateTime(dataIni), Convert.ToDateTime(dataFim));
        }

        /// <summary>
        /// Uses the typed start date as the calendar's selection when IsDate accepts it, then
        /// toggles the calendar, so a click while it is open hides it.
        /// </summary>
        protected void BtDataini_Click(object sender, ImageClickEventArgs e)
        {
            if (!DataIni.Text.Equals("") && DataIni.Text.IsDate())
            {
                Calendar1.SelectedDate = Convert.ToDateTime(DataIni.Text);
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

            // 2 means the next pick fills the start box.
            Session["num"] = Convert.ToInt16("2");
        }

        protected void BtDataFim_Click(object sender, ImageClickEventArgs e)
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

            // 1 means the next pick fills the end box.
            Session["num"] = Convert.ToInt16("1");
        }

        protected void Calendar1_SelectionChanged2(object sender, EventArgs e)
        {
            // Convert.ToInt16 turns a missing Session["num"] into 0, so neither branch matches.
            if (Convert.ToInt16(Session["num"]) == 2)
            {
                // With SelectedDate at midnight, today passes the check and later days are
                // rejected with a message; the calendar closes either way.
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
            // Goes back to the menu page without the flag.
            Response.Redirect("Graficos.aspx");
        }
    }
}
