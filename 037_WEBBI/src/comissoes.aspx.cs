/*
 * Shows a commission summary for one store over a date range. Page_Load only fills the start date,
 * end date and store boxes, either from session values when a session flag equals "true" or with
 * today's date, and then clears that flag. It runs no query. The search button validates the boxes
 * and binds the DataTable from ProdPrecificacao.MontaComissaoSint to GridView1. One Calendar1
 * serves both dates, with Session["num"] holding the target box: 2 for start, 1 for end.
 */
using EvveTia.Classes.Config;
using EvveTia.Classes.Produtos;
using System;
using System.Data;
using System.Web;
using System.Web.Services;
using System.Web.UI;
using System.Web.UI.WebControls;



namespace WEBBI
{
    public partial class comissoes : System.Web.UI.Page
    {
        Validacoes validacoes = new Validacoes();
        String data = "";
        protected void Page_Load(object sender, EventArgs e)
        {
            
            // The flag is cleared at the end of this handler, so the prefill applies only to the
            // request where it was set, and only to boxes that are still empty.
            if ((Session["VeioDaTelaTotaisLoja"] != null) && (Session["VeioDaTelaTotaisLoja"].Equals("true")))
            {
                if ((Session["Datain"] != null) && (DataIni.Text.Equals("")))
                {
                    // Converting to string first accepts either a DateTime or text from the
                    // session before formataDataToDataTime formats it for the box.
                    string any = Convert.ToString(Session["Datain"]);
                    data = validacoes.formataDataToDataTime(any);
                    DataIni.Text = data;
                }

                if ((Session["DataFim"] != null) && (DataFim.Text.Equals("")))
                {
                    string any = Convert.ToString(Session["DataFim"]);
                    data = validacoes.formataDataToDataTime(any);
                    DataFim.Text = data;
                }
                if ((Session["Coempresa"] != null) && (Session["Coempresa"].ToString() != "") && (tbloja.Text.Equals("")))
                {
                    // A direct string cast, so the session value has to be a string, as the totals
                    // page stores it from a button's AlternateText.
                    tbloja.Text = (string)Session["Coempresa"];
                }
            }
            else
            {
                
                // Today fills both dates only when both boxes are empty; the store box gets focus
                // because it has no default.
                if (DataIni.Text.Equals("") && DataFim.Text.Equals(""))
                {
                    String hoje = DateTime.Now.ToString("dd/MM/yyyy");
                    
                    DataIni.Text = hoje;
                    DataFim.Text = hoje;
                    tbloja.Focus();
                }
            }
            Session["VeioDaTelaTotaisLoja"] = null;
        }
        /// <summary>
        /// Checks the start date, the end date, the store number and then the date order. It stops
        /// at the first failure with a message and focus on that box.
        /// </summary>
        protected void ImageButton3_Click(object sender, ImageClickEventArgs e)
        {
            try
            {
                if (((DataIni.Text == null) || (DataIni.Text == "")) || !DataIni.Text.IsDate())
                {
                    Mensagem.Text = "DATA INICIAL INVALIDA " + HttpUtility.HtmlEncode(DataIni.Text);
                    Mensagem.Visible = true;
                    DataIni.Focus();
                    return;
                }
                else if ((DataFim.Text == null) || (DataFim.Text == "") || !DataFim.Text.IsDate())
                {
                    Mensagem.Text = "DATA FINAL INVALIDA " + HttpUtility.HtmlEncode(DataFim.Text);
                    Mensagem.Visible = true;
                    DataFim.Focus();
                    return;
                }
                else if ((tbloja.Text == null) || (tbloja.Text == "") || !tbloja.Text.IsNumeric())
                {
                    Mensagem.Text = "LOJA INVALIDA " + HttpUtility.HtmlEncode(tbloja.Text);
                    Mensagem.Visible = true;
                    tbloja.Focus();
                    return;
                }
                else if(validacoes.isDataInicioMaiorQFinal(DataIni.Text, DataFim.Text))
                {
                    Mensagem.Text = "DATA INICIAL MAIOR QUE FINAL";
                    Mensagem.Visible = true;
                    DataIni.Focus();
                    return;
                }

                Mensagem.Visible = false;
                // For a store number beyond 32767, Convert.ToInt16 throws OverflowException, which
                // falls to the general catch as an unexpected error.
                DataTable tbcomissoes = ProdPrecificacao.MontaComissaoSint(Convert.ToInt16(tbloja.Text), Convert.ToDateTime(DataIni.Text), Convert.ToDateTime(DataFim.Text));
                GridView1.DataSource = tbcomissoes;
                GridView1.DataBind();
            }
            catch (System.Data.SqlClient.SqlException)
            {
                // SQL failures are reported as an unreachable server; this catch has to precede
                // the general one.
                Mensagem.Text = "O servidor não esta acessível. Tente novamente!";
                Mensagem.Visible = true;
            }
            catch (Exception)
            {
                Mensagem.Text = "Erro inesperado. Tente novamente!";
                Mensagem.Visible = true;
            }
        }
        /// <summary>
        /// Toggles the shared calendar, preselecting the start date when it parses, and sets num to
        /// 2 so the selection goes to DataIni.
        /// </summary>
        protected void BtDataini_Click(object sender, ImageClickEventArgs e)
        {
            if (!DataIni.Text.Equals("") && (DataIni.Text.IsDate()))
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
            Session["num"] = Convert.ToInt16(2);
        }
        /// <summary>
        /// Same toggle for the end date, with num set to 1.
        /// </summary>
        protected void BtDataFim_Click(object sender, ImageClickEventArgs e)
        {
            if (!DataFim.Text.Equals("") && (DataFim.Text.IsDate()))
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
            Session["num"] = Convert.ToInt16(1);
        }
        /// <summary>
        /// Without a prior date-button click, num converts to 0 and nothing is written. A date
        /// later than DateTime.Now is refused, while today's midnight date is earlier than now and
        /// is accepted. The calendar hides either way.
        /// </summary>
        protected void Calendar1_SelectionChanged2(object sender, EventArgs e)
        {
            //botao da data inicial
            if (Convert.ToInt16(Session["num"]) == 2)
            {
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
            //botao da data final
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
        /// <summary>
        /// Goes back to Links.aspx without saving the boxes to session.
        /// </summary>
        protected void ImageButton4_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("Links.aspx");
        } 
    }
}
