using System;
using System.Diagnostics;
using System.IO;
using System.Net.Http;
using System.Text;
using System.Threading;
using Xunit;

namespace WsPBM.Tests
{
    /// <summary>Serves 039 with .ci/serve-site.sh on 127.0.0.1 for the tests of this class.</summary>
    public sealed class Site : IDisposable
    {
        public const string Url = "http://127.0.0.1:18391/";
        readonly Process server;
        public readonly HttpClient Http = new HttpClient { Timeout = TimeSpan.FromSeconds(90) };

        public Site()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "Solution.slnx"))) root = Path.GetDirectoryName(root);
            server = Process.Start(new ProcessStartInfo("setsid", "bash .ci/serve-site.sh 039_WsPBM/src 18391") { WorkingDirectory = root, UseShellExecute = false });
            for (int i = 0; i < 60; i++)
            {
                try { if (Http.GetAsync(Url + "Default.aspx").Result.IsSuccessStatusCode) return; } catch (AggregateException) { }
                Thread.Sleep(1000);
            }
            throw new TimeoutException("039 was not served");
        }

        public string Soap(string service, string method, string body, out bool ok)
        {
            var content = new StringContent("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                + $"<{method} xmlns=\"http://tempuri.org/\">{body}</{method}></soap:Body></soap:Envelope>", Encoding.UTF8, "text/xml");
            content.Headers.Add("SOAPAction", $"\"http://tempuri.org/{method}\"");
            HttpResponseMessage answer = Http.PostAsync(Url + "Ws/" + service, content).Result;
            ok = answer.IsSuccessStatusCode;
            return answer.Content.ReadAsStringAsync().Result;
        }

        public void Dispose()
        {
            Process.Start("kill", "-TERM " + server.Id).WaitForExit();
            server.WaitForExit(5000);
        }
    }

    public class SiteTests : IClassFixture<Site>
    {
        readonly Site site;
        public SiteTests(Site site) { this.site = site; }

        [Fact]
        public void BothServicesServeTheirWsdl()
        {
            Assert.Contains("SolicitaAutorizacao", site.Http.GetStringAsync(Site.Url + "Ws/Service1.asmx?wsdl").Result);
            Assert.Contains("ExecultScalar", site.Http.GetStringAsync(Site.Url + "Ws/WsIntegrador.asmx?wsdl").Result);
        }

        [Fact]
        public void AuthorisationGoesToTheProgrammesAuthoriserAndAnswersItsRefusal()
        {
            bool ok;
            string answer = site.Soap("Service1.asmx", "SolicitaAutorizacao", "<Convenio>1</Convenio><Aut><Numero>0</Numero><NumCartao>123</NumCartao></Aut>", out ok);
            Assert.True(ok, answer);
            Assert.Contains("<Mensagem>Autorizador indisponível</Mensagem>", answer);
            Assert.Contains("<Autorizada>false</Autorizada>", answer);
        }

        [Fact]
        public void AnUnknownProgrammeIsAFault()
        {
            bool ok;
            string answer = site.Soap("Service1.asmx", "SolicitaAutorizacao", "<Convenio>42</Convenio><Aut><Numero>0</Numero></Aut>", out ok);
            Assert.False(ok);
            Assert.Contains("NullReferenceException", answer);
        }

        [Fact]
        public void DatabaseMethodsReachTheConnection()
        {
            bool ok;
            string answer = site.Soap("Service1.asmx", "ValidaUsuario", "<Login>A</Login><Senha>B</Senha>", out ok);
            Assert.False(ok);
            Assert.Contains("OleDb", answer);
        }

        [Fact]
        public void PagesRender()
        {
            Assert.Contains("id=\"txtLogin\"", site.Http.GetStringAsync(Site.Url + "WebAdmBig.aspx").Result);
            Assert.Contains("id=\"ctl00_ContentPlaceHolder1_FileUpload1\"", site.Http.GetStringAsync(Site.Url + "WebCritica.aspx").Result);
            HttpResponseMessage login = site.Http.GetAsync(Site.Url + "ADM/WebLogin.aspx").Result;
            Assert.Contains("OleDb", login.Content.ReadAsStringAsync().Result);
        }
    }
}
