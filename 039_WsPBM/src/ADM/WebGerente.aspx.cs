/*
 * Lets a signed-in user review SolicitaLiberacao rows whose Status is 'P' and set one of them to
 * 'A' or 'N'. Session carries the state between postbacks. WebLogin supplies Login and Tipo,
 * CarregarGrid stores the loaded rows as TableSource, and ImageButton1_Click stores the chosen Id
 * as IdSolicita. The expected order is: load the grid, pick a row (which switches MultiView1 to
 * view 1), then authorize or deny, which returns to view 0.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.OleDb;
using WsPBM.Gerenciadores;



namespace WsPBM.ADM
{
    public partial class WebGerente : System.Web.UI.Page
    {
        private _Persistencia _persistencia;
        protected WebGerente()
        {
            _persistencia = new _Persistencia();
        }


        protected void Page_Load(object sender, EventArgs e)
        {

            if (!IsPostBack)
            {
                if (string.IsNullOrEmpty(Convert.ToString(Session["Login"])))
                {

                    int emp;
                    // The EMP query value is kept only when it parses as an integer, and the raw
                    // string is stored, not the parsed number. For example, EMP=12 stores "12",
                    // while EMP=abc or a missing EMP stores null.
                    Session["CodEmpresa"] = int.TryParse(Request.QueryString["EMP"], out emp) ? Request.QueryString["EMP"] : null;
                    Response.Redirect("WebLogin.aspx");

                    if(string.IsNullOrEmpty(Convert.ToString(Session["CodEmpresa"])))
                    {
                        Session["CodEmpresa"] = Statica.CodEmpresa;
                    }

           


                }
                else
                {

                    lblUsuario.Text = "USUARIO LOGADO.: " + Session["Login"]?.ToString();

                    // Falls back to Statica.CodEmpresa, because the update statements filter by
                    // this session value.
                    if (string.IsNullOrEmpty(Convert.ToString(Session["CodEmpresa"])))
                    {
                        Session["CodEmpresa"] = Statica.CodEmpresa;
                    }


                }
            }
        }

        protected void btnAutoriza_Click(object sender, EventArgs e)
        {
            // Reads IdSolicita and CodEmpresa from session, so ImageButton1_Click must have run
            // first; quotes in the login are doubled before it is embedded.
            _persistencia.ExeculteNoQuery("UPDATE Historico..SolicitaLiberacao SET Status ='A',UsrResponsavel ='" + Session["Login"]?.ToString().Replace("'", "''") + "',TipoUsr ='" + Session["Tipo"]?.ToString() + "'  where Id=" + Session["IdSolicita"]?.ToString() + " and CodEmpresa =" + Session["CodEmpresa"]?.ToString() );
            MultiView1.ActiveViewIndex = 0;

        }

        private void CarregarGrid()
        {


            // Kept in session so ImageButton1_Click can index rows on a later postback. Columns
            // are read by position: column 0 is Id and column 4 is Obs, so the SELECT order
            // matters.
            Session["TableSource"] = new DataTable();

            ((DataTable)Session["TableSource"]).Load(_persistencia.ExeculteReader("SELECT Id,CodEmpresa,Tela,Funcao,Obs,Status FROM Historico..SolicitaLiberacao where Status ='P'"));

            GridView1.DataSource = Session["TableSource"];
            GridView1.DataBind();

        }

        protected void ImageButton2_Click(object sender, ImageClickEventArgs e)
        {

            CarregarGrid();


        }

        protected void btnNegar_Click(object sender, EventArgs e)
        {
            _persistencia.ExeculteNoQuery("UPDATE Historico..SolicitaLiberacao SET Status ='N',UsrResponsavel ='" + Session["Login"]?.ToString().Replace("'", "''") + "',TipoUsr ='" + Session["Tipo"]?.ToString() + "' where Id=" + Session["IdSolicita"]?.ToString() + " and CodEmpresa =" + Session["CodEmpresa"]?.ToString());
            MultiView1.ActiveViewIndex = 0;
        }

        protected void ImageButton1_Click(object sender, ImageClickEventArgs e)
        {
            // The ToolTip holds the row index written in GridView1_RowDataBound, so a tooltip of
            // "2" reads Rows[2] of TableSource; this depends on grid rows matching table order.
            int id = Convert.ToInt32(((ImageButton)sender).ToolTip);


            Session["IdSolicita"] = Convert.ToInt32(((DataTable)Session["TableSource"]).Rows[id].ItemArray.GetValue(0));
            lblObs.Text = Convert.ToString(((DataTable)Session["TableSource"]).Rows[id].ItemArray.GetValue(4));

            MultiView1.ActiveViewIndex = 1;

        }

        protected void GridView1_RowDataBound(object sender, GridViewRowEventArgs e)
        {

            // Header and footer rows have RowIndex -1, so only data rows get an index.
            if (e.Row.RowIndex >= 0)
            {

                ImageButton imBt = (ImageButton)e.Row.FindControl("ImageButton1");
                imBt.ToolTip = Convert.ToString(e.Row.RowIndex);

            }

        }
    }
}
