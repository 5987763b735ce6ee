/*
 * SOAP client proxies built on SoapHttpClientProtocol. WsIntegrador sends SQL text to a remote
 * service and returns a DataTable, a single value or a success flag, each with a message in
 * mensagem; WsGeral sends a store number with SQL text and gets nothing back. Each constructor
 * takes its endpoint from application settings, and each method unpacks Invoke's result array by
 * position, so parameter and return shapes must match the service's.
 */
using System.ComponentModel;
using System.Data;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace EvveTia.WsInteg
{
    /// <summary>Client proxy of 039_WsPBM's WsIntegrador.asmx (SQL run at the central store).</summary>
    [WebServiceBinding(Name = "WsIntegradorSoap", Namespace = "http://tempuri.org/")]
    [DesignerCategory("code")]
    public class WsIntegrador : SoapHttpClientProtocol
    {
        /// <summary>
        /// The setting is copied into Url once per instance, so later changes to the setting don't
        /// move an existing proxy.
        /// </summary>
        public WsIntegrador() { Url = Properties.Settings.Default.WSIntegrador; }

        [SoapDocumentMethod("http://tempuri.org/ExecultReader", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/")]
        public DataTable ExecultReader(string sql, out string mensagem)
        {
            // Invoke returns the response parts in order: index 0 is the return value and index 1
            // the out value mensagem; the casts throw if the server answers with other types.
            object[] r = Invoke("ExecultReader", new object[] { sql });
            mensagem = (string)r[1];
            return (DataTable)r[0];
        }

        [SoapDocumentMethod("http://tempuri.org/ExecultScalar", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/")]
        public object ExecultScalar(string sql, out string mensagem)
        {
            object[] r = Invoke("ExecultScalar", new object[] { sql });
            mensagem = (string)r[1];
            return r[0];
        }

        [SoapDocumentMethod("http://tempuri.org/ExecultNoQuery", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/")]
        public bool ExecultNoQuery(string sql, out string mensagem)
        {
            object[] r = Invoke("ExecultNoQuery", new object[] { sql });
            mensagem = (string)r[1];
            return (bool)r[0];
        }
    }
}

namespace EvveTia.WsReplic
{
    /// <summary>Client proxy of the replication service WsGeral.asmx (commands replayed at other stores).</summary>
    [WebServiceBinding(Name = "WsGeralSoap", Namespace = "http://tempuri.org/")]
    [DesignerCategory("code")]
    public class WsGeral : SoapHttpClientProtocol
    {
        public WsGeral() { Url = Properties.Settings.Default.WSGeral; }

        [SoapDocumentMethod("http://tempuri.org/ExecultaComando", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/")]
        public void ExecultaComando(int Loja, string SQL)
        {
            Invoke("ExecultaComando", new object[] { Loja, SQL });
        }
    }
}
