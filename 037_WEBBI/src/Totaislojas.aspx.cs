/*
 * Lists sales totals per store for a date range to a logged-in session and sums three grid columns
 * into labels. The first load defaults both dates to today and runs caregagrid; on postbacks
 * Page_Load does nothing, so only the search and toggle buttons query again. caregagrid chooses
 * one of two queries on the session's WEBBIDao according to the TotalDin flag and caches the
 * result in Session["GridViewDataSource"]. The sort handlers reorder that cached table without
 * querying. Clicking a store button saves the dates and the button's AlternateText as the chosen
 * store in session, then moves to Links.aspx.
 */
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Services;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace WEBBI
{
    public partial class Totaislojas : System.Web.UI.Page
    {
        Validacoes validacoes = new Validacoes();
        /// <summary>
        /// Column totals for the three labels; they start at zero on every request because a new
        /// page object is built each time.
        /// </summary>
        decimal ValorTotaldep = 0;
        decimal ValorTotalgeral = 0;
        decimal ValorTotalbole = 0;
        protected void Page_Load(object sender, EventArgs e)
        {
            // A missing logon value converts to 0, so a session that never logged in is sent to
            // Login.aspx.
            if (Convert.ToInt16(Session["logon"]) != 1)
            {
                Response.Redirect("Login.aspx");
                return;
            }
            else
            {
                // Returning on postback keeps the grid and labels from view state and leaves any
                // further query to the clicked control's handler.
                if (IsPostBack) return;
                if (DataIni.Text.Equals("") && DataFim.Text.Equals(""))
                {
                    String hoje = DateTime.Now.ToString("dd/MM/yyyy");
                    DataIni.Text = hoje;
                    DataFim.Text = hoje;
                    // Strings are stored here, while ImageButton1_Click and caregagrid store
                    // DateTime values under the same keys; the readers convert with
                    // Convert.ToString, which accepts either.
                    Session["Datain"] = hoje;
                    Session["DataFim"] = hoje;
                }
                caregagrid();
            }
        }

        protected void ImageButton1_Click(object sender, ImageClickEventArgs e)
        {
            Session["Datain"] = Convert.ToDateTime(DataIni.Text);
            Session["DataFim"] = Convert.ToDateTime(DataFim.Text);
            // The clicked button's AlternateText carries the store code, so each store button has
            // to set it; the receiving pages cast it back to string.
            Session["Coempresa"] = ((ImageButton)sender).AlternateText;
            Response.Redirect("Links.aspx");
        }

        /// <summary>
        /// Validates the two dates and their order with no store check, then queries and binds. An
        /// invalid input returns early, which also skips the totals loop, so the labels keep their
        /// previous text.
        /// </summary>
        protected void caregagrid()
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
                else if (validacoes.isDataInicioMaiorQFinal(DataIni.Text, DataFim.Text))
                {
                    Mensagem.Text = "DATA INICIAL MAIOR QUE FINAL";
                    Mensagem.Visible = true;
                    DataIni.Focus();
                    return;
                }

                Mensagem.Visible = false;
                Session["Datain"] = Convert.ToDateTime(DataIni.Text);
                Session["DataFim"] = Convert.ToDateTime(DataFim.Text);
                // TotalDin defaults to false, so the plain sales query runs until imgVenDinheiro
                // flips it.
                if (Session["TotalDin"] == null)
                    Session["TotalDin"] = false;
                if ((bool)Session["TotalDin"])
                {
                    // The WEBBIDao comes from the session, where Global's Session_Start puts one.
                    // The result is cached in session so sorting can reuse it.
                    Session["GridViewDataSource"] = ((WEBBIDao)Session["WEBBIDao"]).BuscarVendasLojasDINHEIRO(Convert.ToDateTime(DataIni.Text), Convert.ToDateTime(DataFim.Text));
                        GridView1.DataSource = Session["GridViewDataSource"];


                        
                }
                else
                {
                    Session["GridViewDataSource"] = ((WEBBIDao)Session["WEBBIDao"]).BuscarVendasLojas(Convert.ToDateTime(DataIni.Text), Convert.ToDateTime(DataFim.Text));
                    GridView1.DataSource = Session["GridViewDataSource"];
                }
                GridView1.DataBind();
            }
            catch (System.Data.SqlClient.SqlException)
            {
                Mensagem.Text = "O servidor não esta acessível. Tente novamente!";
                Mensagem.Visible = true;
            }
            catch (Exception)
            {
                Mensagem.Text = "Erro inesperado. Tente novamente!";
                Mensagem.Visible = true;
            }
            // This loop sits after the try, so it also runs when an exception was caught and then
            // sums whatever rows the grid still holds. Cells 3, 4 and 5 feed the store, deposit
            // and boleto totals; empty cells render as &nbsp; and are skipped. Decimal.Parse reads
            // each cell with the current culture. For example, in a comma-decimal culture, cells
            // 100,50 and 20,00 add up to 120,50.
            foreach (GridViewRow row in GridView1.Rows)
            {
                if (row.RowType == DataControlRowType.DataRow)
                {
                    if ((!string.IsNullOrEmpty(row.Cells[4].Text.Trim())) && row.Cells[4].Text != "&nbsp;")
                        ValorTotaldep += Decimal.Parse(row.Cells[4].Text.Trim());
                    if ((!string.IsNullOrEmpty(row.Cells[3].Text.Trim())) && row.Cells[3].Text != "&nbsp;")
                        ValorTotalgeral += Decimal.Parse(row.Cells[3].Text.Trim());
                    if ((!string.IsNullOrEmpty(row.Cells[5].Text.Trim())) && row.Cells[5].Text != "&nbsp;")
                        ValorTotalbole += Decimal.Parse(row.Cells[5].Text.Trim());
                }
            }

            // C2 uses the current culture's currency symbol with two decimals.
            lbltotaldeposito.Text = "Tot. Deposito: " + ValorTotaldep.ToString("C2");
            lbltotalgeral.Text = "Tot. lojas: " + ValorTotalgeral.ToString("C2");
            lbltotalboletos.Text = "Tot. Boleto: " + ValorTotalbole.ToString("C2");
        }

        

        

        /// <summary>
        /// Toggles the calendar for the start date and sets num to 2. On this page 2 means start
        /// and 1 means end, and Calendar1_SelectionChanged2 below uses the same mapping.
        /// </summary>
        protected void BtDataini_Click(object sender, ImageClickEventArgs e)
        {
            if (!DataIni.Equals("") && (DataIni.Text.IsDate()))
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
        /// Same toggle for the end date, setting num to 1.
        /// </summary>
        protected void ImageButton3_Click(object sender, ImageClickEventArgs e)
        {
            if (!DataFim.Equals("") && (DataFim.Text.IsDate()))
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
        /// Search: validates the current boxes and queries again.
        /// </summary>
        protected void ImageButton4_Click(object sender, ImageClickEventArgs e)
        {
            caregagrid();
        }

        /// <summary>
        /// A missing num converts to 0 and no box changes. Dates after DateTime.Now are refused,
        /// while today at midnight compares as earlier than now and is accepted.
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
        /// Sorts the cached table through a DataView, so no query runs. If the cache holds anything
        /// other than a DataTable, the as-cast yields null and the grid stays as it is. The sort
        /// string is the column plus a direction, for example "ValorTotal DESC".
        /// </summary>
        protected void GridView1_Sorting(object sender, GridViewSortEventArgs e)
        {
            try
            {
                DataTable dataTable = Session["GridViewDataSource"] as DataTable;
                if (dataTable != null)
                {
                    DataView dataView = new DataView(dataTable);
                    dataView.Sort = e.SortExpression + " " + getSortDirectionString(e.SortDirection);
                    GridView1.DataSource = dataView;
                    GridView1.DataBind();
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Any value other than Ascending maps to DESC.
        /// </summary>
        private string getSortDirectionString(SortDirection sortDirection)
        {
            string newSortDirection = String.Empty;
            if (sortDirection == SortDirection.Ascending)
            {
                newSortDirection = "ASC";
            }
            else
            {
                newSortDirection = "DESC";
            }
            return newSortDirection;
        }

        protected void DropDownList1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A drop-down value of "0" sorts ValorTotal ascending, and any other value sorts it
            // descending, by calling the grid's sort handler directly.
            GridView1_Sorting(GridView1, new GridViewSortEventArgs("ValorTotal", DropDownList1.SelectedValue == "0" ? SortDirection.Ascending : SortDirection.Descending));
        }

        protected void GridView1_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// The null check is needed because unboxing a null session value to bool would throw.
        /// After it, the flag flips and the grid reloads with the other query.
        /// </summary>
        protected void imgVenDinheiro_Click(object sender, ImageClickEventArgs e)
        {
            if (Session["TotalDin"] == null)
                Session["TotalDin"] = false;
            Session["TotalDin"] = !(bool)Session["TotalDin"];


            caregagrid();
        }
    }
}
