/*
 * Exposes a JSON page method that returns graficoDescontoMedioCompra data for a date range with
 * the store fixed; the load and button handlers do nothing.
 */
using System;
using System.Web;
using System.Web.Services;

namespace WEBBI
{
    public partial class GraficosTeste : System.Web.UI.Page
    {
        private static WEBBIDao wEBBIDao = new WEBBIDao();

        protected void Page_Load(object sender, EventArgs e)
        {
         

        }

        protected void btCarregar_Click(object sender, EventArgs e)
        {

        }

        [WebMethod]
        [System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
        public static object[] graficoDescontoMedioCompra(string dataIni, string dataFim)
        {
            // The store is hard-coded to 1; both dates are parsed with the server culture.
            return wEBBIDao.graficoDescontoMedioCompra(1, Convert.ToDateTime(dataIni), Convert.ToDateTime(dataFim));
        }
    }
}
