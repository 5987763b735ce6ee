/*
 * Exposes StaticaIntegra's three SQL calls as web methods. Each request builds a new
 * StaticaIntegra, so the configuration lookup and connection-string rebuild run every time.
 * Results and the out message pass through unchanged, and an empty message means success.
 */
using System.Data;
using System.Web.Services;
using WsPBM.Gerenciadores;

namespace WsPBM.Ws
{
    [WebService(Namespace = "http://tempuri.org/")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    [System.ComponentModel.ToolboxItem(false)]
    public class WsIntegrador : WebService
    {
        [WebMethod]
        public DataTable ExecultReader(string sql, out string mensagem)
        {
            StaticaIntegra statica = new StaticaIntegra();
            return statica.ExecultQuery(sql, out mensagem);
        }

        [WebMethod]
        public object ExecultScalar(string sql, out string mensagem)
        {
            StaticaIntegra statica = new StaticaIntegra();
            return statica.ExecultScalar(sql, out mensagem);
        }

        [WebMethod]
        public bool ExecultNoQuery(string sql, out string mensagem)
        {
            StaticaIntegra statica = new StaticaIntegra();
            return statica.ExecultNoQuery(sql, out mensagem);
        }
    }
}
