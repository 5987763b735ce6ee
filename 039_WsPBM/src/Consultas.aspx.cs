/*
 * Shows the modal lookup grid over the DataTable a caller page left in the session Comunicacao,
 * and hands the picked value back through RetornoConsulta. Rows are filtered with a LIKE on the
 * column named in SourceMenber. Restart binds on the first load with the typed text as the whole
 * pattern, and TextBox1_TextChanged rebinds with a prefix pattern. Selecting a row or clicking the
 * cancel link sets the return value and runs the client function FecharModal.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
namespace WsPBM
{
    public partial class Consultas : System.Web.UI.Page
    {
       System.Data.DataView dv;
       System.Data.DataTable dt;
       System.Data.OleDb.OleDbDataReader datar;
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                Restart();
            }
            ((Comunicacao)Session["Comunicacao"]).TelaConsulta = this;
           
        }

        public void Restart()
        {
            dv = new System.Data.DataView(((Comunicacao)Session["Comunicacao"]).ReadConsulta);
            GridView1.DataSource = dv;
            // Quotes in the typed text are doubled so they stay inside the filter's string
            // literal. This pattern has no wildcard, unlike TextBox1_TextChanged, so it matches
            // the text exactly as typed.
            dv.RowFilter = ((Comunicacao)Session["Comunicacao"]).SourceMenber + " LIKE'" + TextBox1.Text.Replace("'", "''") + "'";
            GridView1.DataBind();
            Session["GridView"] = GridView1;
        }
        protected void GridView1_SelectedIndexChanged(object sender, EventArgs e)
        {
            ((Comunicacao)Session["Comunicacao"]).RetornoConsulta = Convert.ToString(((GridView)sender).Rows[((GridView)sender).SelectedIndex].Cells[1].Text);
            // The caller only learns of the choice when its own timer next sees RetornoConsulta
            // set. Cell 1 of the selected row is the value returned.
            ScriptManager.RegisterStartupScript(this, this.GetType(),
                "ok",
                "FecharModal();",
                 true);
            
        }
        protected void LinkButton1_Click(object sender, EventArgs e)
        {
            ((Comunicacao)Session["Comunicacao"]).RetornoConsulta ="-1";
            ScriptManager.RegisterStartupScript(this, this.GetType(),
                "ok",
                "FecharModal();",
                 true);
            
        }
        protected void GridView1_PreRender(object sender, EventArgs e)
        {
            
            // Indicate that GridView1 includes header row
            // content that should be rendered in a separate
            // thead section
            if (GridView1.Rows.Count > 0)
            {
                //Build table header markup
                GridView1.UseAccessibleHeader = true;
                //Add new thead section
                GridView1.HeaderRow.TableSection = TableRowSection.TableHeader;
                
            }
            
            
           

        }

        protected void TextBox1_TextChanged(object sender, EventArgs e)
        {
            dv = new System.Data.DataView(((Comunicacao)Session["Comunicacao"]).ReadConsulta);
            GridView1.DataSource = dv;
            // The trailing % makes this a prefix match. Example: with SourceMenber "Login" and
            // "ab" typed, the filter is Login LIKE'ab%', which keeps every login starting with ab.
            dv.RowFilter = ((Comunicacao)Session["Comunicacao"]).SourceMenber + " LIKE'" + TextBox1.Text.Replace("'", "''") + "%'";
            GridView1.DataBind();
        }


    }
}
