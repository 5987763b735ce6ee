/*
 * Lists pre-sales with Status_Pv 'A' for the selected program and date range. lnkGerar joins
 * PreVenda with PreVenda_IAdicio and PreVenda_PBM, filters by program code and date, loads the
 * reader into a DataTable and binds it to the grid.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using WsPBM.Gerenciadores;
namespace WsPBM
{
    public partial class WebEmAberto : System.Web.UI.Page
    {

        private Statica _statica;

        public WebEmAberto()
        {
            _statica = new Statica();
        }

        protected void Page_Load(object sender, EventArgs e)
        {

        }

        protected void lnkGerar_Click(object sender, EventArgs e)
        {
            DataTable tab = new DataTable();
            _Persistencia con = new _Persistencia();
            // From d1 and To d2 become between 'd1 00:00:00' AND 'd2 23:59:59', so the whole last
            // day is included. The filter on CodPrograma_Pbm drops any pre-sale with no
            // PreVenda_PBM row, despite the left join.
            tab.Load(con.ExeculteReader("select Numero_Pv,NumVendedor_Pv,NumCartao_Pbm as CPF,NomeCli_Pv,NSU_Pad  " +
                " from PreVenda left join PreVenda_IAdicio on NumeroPV_Pad = Numero_Pv " +
                " left join PreVenda_PBM on NumeroPv_Pbm = Numero_Pv " +
                " where CodPrograma_Pbm = " + DropDownList1.SelectedValue.Replace("'", "''") + " " +
                "and Status_Pv ='A' and Data_Pv between '" + txtDe.Text.Replace("'", "''") + " 00:00:00' AND '" + txtAte.Text.Replace("'", "''") +
                " 23:59:59'"));
            GridView1.DataSource = tab;
            GridView1.DataBind();
        }
    }
}
