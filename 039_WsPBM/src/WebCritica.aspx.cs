/*
 * Imports an uploaded spreadsheet of authorizations through _Excell, then shows RetornaCritica's
 * result for the chosen date range. Each grid row is colored by the numeric value in column 6. The
 * upload is saved under the site's Arquivos folder before the import, and both date boxes default
 * to today on the first load.
 */
using System;
using System.Data;
using System.IO;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using WsPBM.Gerenciadores;
namespace WsPBM
{
    public partial class WebCritica : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                // The dd/MM/yyyy text is later read back with Convert.ToDateTime, which parses it
                // with the current culture.
                dtDe.Text = DateTime.Now.ToString("dd/MM/yyyy");
                dtAte.Text = dtDe.Text;
            }
        }

        protected void tolProcessa_Click(object sender, ImageClickEventArgs e)
        {
            if (FileUpload1.HasFile)
            {
                string pasta = Path.GetFullPath(Server.MapPath("~\\Arquivos"));
                string nomeArquivo = Path.GetFileName(FileUpload1.FileName);
                string caminho = Path.GetFullPath(Path.Combine(pasta, nomeArquivo));
                // The trailing separator is ensured so that a sibling folder such as ArquivosX
                // does not pass the prefix test.
                string pastaBase = pasta.EndsWith(Path.DirectorySeparatorChar.ToString()) ? pasta : pasta + Path.DirectorySeparatorChar;
                // An empty file name, or a combined path that resolves outside the folder, ends
                // the handler with nothing saved.
                if (String.IsNullOrEmpty(nomeArquivo) || !caminho.StartsWith(pastaBase, StringComparison.OrdinalIgnoreCase))
                {
                    return;
                }
                FileUpload1.SaveAs(caminho);
                _Excell conn = new _Excell();
                conn.ImportarAutorizacoes(caminho);
                // A date box that does not parse throws FormatException here, after the import has
                // already run.
                GridView1.DataSource = conn.RetornaCritica( Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text));
                GridView1.DataBind();
            }
        }

        protected void tolSair_Click(object sender, ImageClickEventArgs e)
        {

        }

        protected void GridView1_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            GridViewRow row = e.Row;
            // Only data rows are styled; header, footer and pager rows keep their defaults.
            if (row.RowType == DataControlRowType.DataRow)
            {
                // Index 6 is the seventh column, and DataItem must be a DataRowView. Below 0 gives
                // orange, exactly 0 gives red, and above 0 gives lime green, all with white text.
                // Example: -1.5 is orange, 0 is red, 2 is green.
                double flag = Convert.ToDouble(((DataRowView)row.DataItem).Row.ItemArray.GetValue(6));
                if (flag < 0)
                {
                    row.ControlStyle.BackColor = System.Drawing.Color.Orange;
                    row.ControlStyle.ForeColor = System.Drawing.Color.White;
                }
                else if (flag == 0)
                {
                    row.ControlStyle.BackColor = System.Drawing.Color.Red;
                    row.ControlStyle.ForeColor = System.Drawing.Color.White;
                }
                else
                {
                    row.ControlStyle.BackColor = System.Drawing.Color.LimeGreen;
                    row.ControlStyle.ForeColor = System.Drawing.Color.White;
                }
            }
        }

    }
}
