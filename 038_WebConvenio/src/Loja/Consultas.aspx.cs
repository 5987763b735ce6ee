/*
 * Serves a generic lookup list. It filters the shared Comunicacao.ReadConsulta table on the column
 * named by SourceMenber and hands the chosen value back through Comunicacao.RetornoConsulta.
 * Picking a row stores that value, and either cancel control stores "-1". A client script then
 * closes the dialog in each case.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using WebConvenio.Classes;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace WebConvenio.Loja {
    public partial class Consultas : System.Web.UI.Page
    {
        private DataView _dataView;

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack) Restart();
            // Set on every request, postbacks included, so code holding Comunicacao can call
            // Restart on the current instance.
            HttpContextHelper.Comunicacao.TelaConsulta = this;
        }

        public void Restart()
        {
            Comunicacao sistema = HttpContextHelper.Comunicacao; 
            _dataView = new DataView(sistema.ReadConsulta);
            GridView1.DataSource = _dataView;
            // SourceMenber is inserted as a bare column name. The typed text is quote-escaped and
            // matched whole, without a wildcard.
            _dataView.RowFilter = sistema.SourceMenber + " LIKE '" + TextBox1.Text.Replace("'", "''") + "'";
            GridView1.DataBind();
            // Keeps the bound grid control itself in session under "GridView".
            Session["GridView"] = GridView1;
        }

        protected void GridView1_SelectedIndexChanged(object sender, EventArgs e)
        {
            GridView sdr = (GridView)sender;
            int linha = sdr.SelectedIndex;
            // The result is the text of the second cell, always passed on as a string.
            HttpContextHelper.Comunicacao.RetornoConsulta = Convert.ToString(sdr.Rows[linha].Cells[1].Text);
            ScriptManager.RegisterStartupScript(this, this.GetType(), "ok", "FecharModal();", true);
        }

        protected void LinkButton1_Click(object sender, EventArgs e)
        {
            HttpContextHelper.Comunicacao.RetornoConsulta = "-1";
            ScriptManager.RegisterStartupScript(this, this.GetType(), "ok", "FecharModal();", true);
        }

        protected void GridView1_PreRender(object sender, EventArgs e)
        {
            if (GridView1.Rows.Count > 0)
            {
                GridView1.UseAccessibleHeader = true;
                GridView1.HeaderRow.TableSection = TableRowSection.TableHeader;

            }
        }

        protected void TextBox1_TextChanged(object sender, EventArgs e)
        {
            Comunicacao sistema = HttpContextHelper.Comunicacao;
            _dataView = new DataView(sistema.ReadConsulta);
            GridView1.DataSource = _dataView;
            // Works as a prefix match: the text "12" keeps the values 12, 120 and 1234.
            _dataView.RowFilter = sistema.SourceMenber + " LIKE '" + TextBox1.Text.Replace("'", "''") + "%'";
            GridView1.DataBind();
        }

        protected void ImageButton1_Click(object sender, ImageClickEventArgs e)
        {
            HttpContextHelper.Comunicacao.RetornoConsulta = "-1";
            // Unlike LinkButton1, this path calls the client function Close rather than
            // FecharModal.
            ScriptManager.RegisterStartupScript(this, this.GetType(), "ok", "Close();", true);
        }
    }
}
