using System.Configuration;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace SolraRex.WsMaximus
{
    /// <summary>
    /// Client proxy of the licence service. Its address is the app setting "SolraRex.WsMaximus.Url".
    /// </summary>
    [WebServiceBinding(Name = "ServicosSoap", Namespace = "http://tempuri.org/")]
    public class Servicos : SoapHttpClientProtocol
    {
        public Servicos()
        {
            // Read from the exe configuration: under Mono the base constructor switches AppSettings to System.Web's.
            Url = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings["SolraRex.WsMaximus.Url"]?.Value;
        }

        [SoapDocumentMethod("http://tempuri.org/VerificarCliente")]
        public string[] VerificarCliente(string[] lstCnpj, string cnpj)
        {
            return (string[])Invoke("VerificarCliente", new object[] { lstCnpj, cnpj })[0];
        }

        [SoapDocumentMethod("http://tempuri.org/VerificarSistema")]
        public int VerificarSistema(string cnpj)
        {
            return (int)Invoke("VerificarSistema", new object[] { cnpj })[0];
        }
    }
}
