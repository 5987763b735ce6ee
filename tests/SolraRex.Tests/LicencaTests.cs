using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using System.Web.Services.Protocols;
using SolraRex.WsMaximus;
using Xunit;

namespace SolraRex.Tests
{
    /// <summary>The licence server's stand-in on 127.0.0.1:18397 (App.config): it refuses every call with a SOAP fault.</summary>
    public sealed class LicencaRecusa : IDisposable
    {
        private readonly HttpListener _http = new HttpListener();
        public string Pedido;

        public LicencaRecusa()
        {
            _http.Prefixes.Add("http://127.0.0.1:18397/");
            _http.Start();
            // The accept loop runs on a pool thread. It ends when GetContextAsync throws, which
            // happens once Dispose has closed the listener.
            Task.Run(async () =>
            {
                while (_http.IsListening)
                {
                    HttpListenerContext ctx;
                    try { ctx = await _http.GetContextAsync(); } catch (Exception) { return; }
                    // Each request overwrites Pedido, so it holds only the latest body. The test
                    // reads it after the call has returned.
                    using (var leitor = new StreamReader(ctx.Request.InputStream)) Pedido = leitor.ReadToEnd();
                    var falha = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                        + "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>Cliente não autorizado</faultstring></soap:Fault></soap:Body></soap:Envelope>");
                    // Status 500 with an XML SOAP fault is how SOAP 1.1 reports a failure, which
                    // lets the client proxy raise a SoapException.
                    ctx.Response.StatusCode = 500;
                    ctx.Response.ContentType = "text/xml; charset=utf-8";
                    ctx.Response.OutputStream.Write(falha, 0, falha.Length);
                    ctx.Response.Close();
                }
            });
        }

        public void Dispose() => _http.Close();
    }

    public class LicencaTests
    {
        [Fact]
        public void VerificarClienteEnviaOsCnpjsEERecusado()
        {
            using (var licenca = new LicencaRecusa())
            {
                // ThrowsAny also accepts exceptions derived from SoapException.
                var erro = Assert.ThrowsAny<SoapException>(() => new Servicos().VerificarCliente(new[] { "12345678000190", "98765432000110" }, "12345678000190"));
                Assert.Equal("Cliente não autorizado", erro.Message);
                // The first CNPJ must appear as a cnpj element. The second is only checked as text
                // anywhere in the body.
                Assert.Contains("<cnpj>12345678000190</cnpj>", licenca.Pedido);
                Assert.Contains("98765432000110", licenca.Pedido);
            }
        }
    }
}
