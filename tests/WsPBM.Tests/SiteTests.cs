/*
 * Runs the site's pages and SOAP services under a local web server started by a shell script, and
 * checks what they answer over HTTP. The Site fixture is shared by every test in SiteTests through
 * IClassFixture. It finds the solution root, starts the server, polls Default.aspx until it
 * responds, and signals the process on disposal. Tests go through its HttpClient: Soap wraps one
 * method call in a SOAP 1.1 envelope and posts it to an .asmx service, and PostBack replays a
 * WebForms page's hidden fields with chosen inputs. Assertions look for fixed text in raw response
 * bodies, including exception names and stack frames where a method reaches the database layer.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

namespace WsPBM.Tests
{
    /// <summary>Serves 039 with .ci/serve-site.sh on 127.0.0.1 for the tests of this class.</summary>
    public sealed class Site : IDisposable
    {
        /// <summary>
        /// Port 18391 must match the port passed to the script in the constructor, and every
        /// request in the tests is built from this base.
        /// </summary>
        public const string Url = "http://127.0.0.1:18391/";
        readonly Process server;
        /// <summary>
        /// A request slower than 90 seconds fails with a timeout instead of blocking the test.
        /// </summary>
        public readonly HttpClient Http = new HttpClient { Timeout = TimeSpan.FromSeconds(90) };

        public Site()
        {
            // Walks up from the test binary's folder until one holds Solution.slnx, so the script
            // path and site folder resolve against that root; at the file system root
            // GetDirectoryName returns null and Path.Combine then throws.
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "Solution.slnx"))) root = Path.GetDirectoryName(root);
            // The script gets the site folder and port as arguments; the process handle is kept so
            // Dispose can signal it by id.
            server = Process.Start(new ProcessStartInfo("setsid", "bash .ci/serve-site.sh 039_WsPBM/src 18391") { WorkingDirectory = root, UseShellExecute = false });
            // Up to 60 attempts one second apart, so startup has roughly a minute before the
            // constructor gives up.
            for (int i = 0; i < 60; i++)
            {
                // A refused connection surfaces from .Result as AggregateException and, like a
                // non-success status, just means not ready yet; the first success returns.
                try { if (Http.GetAsync(Url + "Default.aspx").Result.IsSuccessStatusCode) return; } catch (AggregateException) { }
                Thread.Sleep(1000);
            }
            // If this throws, xunit fails every test in the class because the fixture cannot be
            // built.
            throw new TimeoutException("039 was not served");
        }

        public string Soap(string service, string method, string body, out bool ok)
        {
            // body is inserted verbatim, so callers must pass well-formed, already escaped XML.
            var content = new StringContent("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                + $"<{method} xmlns=\"http://tempuri.org/\">{body}</{method}></soap:Body></soap:Envelope>", Encoding.UTF8, "text/xml");
            // The SOAPAction header names the same method in the tempuri.org namespace, which
            // ASP.NET web services use to pick the method.
            content.Headers.Add("SOAPAction", $"\"http://tempuri.org/{method}\"");
            HttpResponseMessage answer = Http.PostAsync(Url + "Ws/" + service, content).Result;
            ok = answer.IsSuccessStatusCode;
            return answer.Content.ReadAsStringAsync().Result;
        }

        /// <summary>Loads the page, then posts it back (multipart) with its hidden fields and the given fields (names inside
        /// the master's content); FileUpload1's value is sent as a file of that name and content.</summary>
        public string PostBack(string page, params string[] fields)
        {
            // The first GET supplies the current hidden fields, such as view state, that the
            // postback must send back.
            string form = Http.GetStringAsync(Url + page).Result;
            // Pages built on the master render control names with this prefix; for example
            // "txtNumCupom" is sent as "ctl00$ContentPlaceHolder1$txtNumCupom", while a page
            // without the prefix gets names as given.
            string prefix = form.Contains("ctl00$ContentPlaceHolder1$") ? "ctl00$ContentPlaceHolder1$" : "";
            var data = new MultipartFormDataContent();
            // Only hidden inputs whose attributes appear in the order type, name, id, value are
            // matched. Their values are HTML-decoded because the page renders them as encoded
            // attributes.
            foreach (Match m in Regex.Matches(form, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
                data.Add(new StringContent(WebUtility.HtmlDecode(m.Groups[2].Value)), m.Groups[1].Value);
            // fields alternates name and value, so an odd count makes fields[i + 1] throw
            // IndexOutOfRangeException.
            for (int i = 0; i < fields.Length; i += 2)
                if (fields[i] == "FileUpload1") data.Add(new StringContent(fields[i + 1]), prefix + fields[i], fields[i + 1]);
                else data.Add(new StringContent(fields[i + 1]), prefix + fields[i]);
            // Posts to the same page URL and reads the body without checking the status, so error
            // pages can be asserted on too.
            return Http.PostAsync(Url + page, data).Result.Content.ReadAsStringAsync().Result;
        }

        /// <summary>
        /// Sends SIGTERM through kill and waits for kill itself, then gives the server up to five
        /// seconds; Dispose returns even if the server is still running.
        /// </summary>
        public void Dispose()
        {
            Process.Start("kill", "-TERM " + server.Id).WaitForExit();
            server.WaitForExit(5000);
        }
    }

    /// <summary>
    /// Shares one Site instance across the class, so the server is started once for all these
    /// tests.
    /// </summary>
    public class SiteTests : IClassFixture<Site>
    {
        readonly Site site;
        public SiteTests(Site site) { this.site = site; }

        [Fact]
        public void BothServicesServeTheirWsdl()
        {
            // Each WSDL must name a method of its own service, which shows that both .asmx
            // endpoints are served.
            Assert.Contains("SolicitaAutorizacao", site.Http.GetStringAsync(Site.Url + "Ws/Service1.asmx?wsdl").Result);
            Assert.Contains("ExecultScalar", site.Http.GetStringAsync(Site.Url + "Ws/WsIntegrador.asmx?wsdl").Result);
        }

        /// <summary>
        /// Card block reused by the Aut-based rows below.
        /// </summary>
        const string Aut = "<Aut><Numero>0</Numero><NumCartao>123</NumCartao></Aut>";

        /// <summary>
        /// Each row pairs a Service1 method and request body with text that the successful response
        /// must contain.
        /// </summary>
        [Theory]
        [InlineData("ConsultaAutorizacao", "<Convenio>2</Convenio>" + Aut, "<Mensagem>Autorizador indisponível</Mensagem>")]
        [InlineData("SolicitaAutorizacao", "<Convenio>1</Convenio>" + Aut, "<Mensagem>Autorizador indisponível</Mensagem>")]
        [InlineData("CancelaAutorizacao", "<Convenio>9</Convenio>" + Aut, "<Mensagem>Autorizador indisponível</Mensagem>")]
        [InlineData("Inicializa", "<Convenio>6</Convenio>", "<InicializaResult>false</InicializaResult>")]
        [InlineData("FechaDia", "<Convenio>7</Convenio>", "<FechaDiaResult>false</FechaDiaResult>")]
        [InlineData("ListaConvenios", "<Convenio>8</Convenio>", "<ListaConveniosResult />")]
        [InlineData("HouveAtualizacao", "<DtProd>2026-01-01T00:00:00</DtProd>", "<HouveAtualizacaoResult>true</HouveAtualizacaoResult>")]
        public void MethodsOutsideTheDatabaseAnswerWhatTheCodeAnswersForARefusal(string method, string body, string expected)
        {
            bool ok;
            string answer = site.Soap("Service1.asmx", method, body, out ok);
            // Passing the answer as the message prints the response body when the status is not
            // 2xx.
            Assert.True(ok, answer);
            Assert.Contains(expected, answer);
        }

        [Fact]
        public void AnUnknownProgrammeIsAFault()
        {
            bool ok;
            // Convenio 42 with an Aut lacking NumCartao; the expected answer is a non-success
            // status whose body names NullReferenceException.
            string answer = site.Soap("Service1.asmx", "SolicitaAutorizacao", "<Convenio>42</Convenio><Aut><Numero>0</Numero></Aut>", out ok);
            Assert.False(ok);
            Assert.Contains("NullReferenceException", answer);
        }

        /// <summary>
        /// Every row must fail with a non-success status whose body holds the "OleDb is not
        /// implemented" message and a stack frame inside the named method, showing that the call
        /// got as far as the connection.
        /// </summary>
        [Theory]
        [InlineData("Service1", "ListaProdutos", "")]
        [InlineData("Service1", "BuscaProduto", "")]
        [InlineData("Service1", "BuscaAutorizacao", "")]
        [InlineData("Service1", "ValidaUsuario", "<Login>A</Login><Senha>B</Senha>")]
        [InlineData("Service1", "RetornaUsuarios", "")]
        [InlineData("Service1", "PesquisaPreVendas", "")]
        [InlineData("Service1", "PesquisaVendas", "")]
        [InlineData("Service1", "ListaPreVendas", "")]
        [InlineData("Service1", "GravaPreVendas", "")]
        [InlineData("Service1", "GravaEntrega", "")]
        [InlineData("Service1", "GravaDevolucao", "")]
        [InlineData("Service1", "GravaProdPreVenda", "")]
        [InlineData("Service1", "GravaFechamento", "")]
        [InlineData("Service1", "GetProxTrans", "")]
        [InlineData("Service1", "SetarGerente", "")]
        [InlineData("Service1", "BuscaGerente", "")]
        [InlineData("Service1", "ConnectionString", "")]
        [InlineData("Service1", "ConfirmaAutorizacao", "<Convenio>3</Convenio>" + Aut)]
        [InlineData("Service1", "ConfirmaImpAutorizacao", "<Convenio>4</Convenio>" + Aut)]
        [InlineData("WsIntegrador", "ExecultReader", "<sql>select 1</sql>")]
        [InlineData("WsIntegrador", "ExecultScalar", "<sql>select 1</sql>")]
        [InlineData("WsIntegrador", "ExecultNoQuery", "<sql>select 1</sql>")]
        public void DatabaseMethodsReachTheConnection(string service, string method, string body)
        {
            bool ok;
            string answer = site.Soap(service + ".asmx", method, body, out ok);
            Assert.False(ok);
            Assert.Contains("OleDb is not implemented", answer);
            // The trailing " (" keeps a method name from matching a longer frame name that merely
            // begins with it.
            Assert.Contains("at WsPBM.Ws." + service + "." + method + " (", answer);
        }

        /// <summary>
        /// Each page must answer with the given text in any status: a rendered control id, echoed
        /// query text, or an exception message.
        /// </summary>
        [Theory]
        [InlineData("Default.aspx", "id=\"ctl00_ContentPlaceHolder1_ImageButton6\"")]
        [InlineData("WebProdFp.aspx", "id=\"ctl00_ContentPlaceHolder1_txtCodProd\"")]
        [InlineData("WebCancelamento.aspx", "id=\"ctl00_ContentPlaceHolder1_cmdOK\"")]
        [InlineData("WebCritica.aspx", "id=\"ctl00_ContentPlaceHolder1_FileUpload1\"")]
        [InlineData("WebAdmBig.aspx", "id=\"txtLogin\"")]
        [InlineData("WebPesqBIGConc.aspx", "id=\"txtFiltro\"")]
        [InlineData("WebResultBig.aspx?NumCartao=77", "77<!DOCTYPE html>")]
        [InlineData("Consultas.aspx", "SyntaxErrorException")]
        [InlineData("WebCadLogin.aspx", "OleDb is not implemented")]
        [InlineData("WebCadVend.aspx", "OleDb is not implemented")]
        [InlineData("WebEmAberto.aspx", "OleDb is not implemented")]
        [InlineData("ADM/WebLogin.aspx", "OleDb is not implemented")]
        [InlineData("ADM/WebGerente.aspx", "OleDb is not implemented")]
        public void EveryPageAnswers(string page, string expected)
        {
            // GetAsync is used instead of GetStringAsync, which throws on a non-success status, so
            // error bodies can still be read.
            Assert.Contains(expected, site.Http.GetAsync(Site.Url + page).Result.Content.ReadAsStringAsync().Result);
        }

        [Fact]
        public void CancellingByCouponGoesToTheFarmaciaPopularAuthoriser()
        {
            // An image button posts its click as name.x and name.y, so sending cmdOK.x and cmdOK.y
            // with coupon 5 fires cmdOK's handler; Label5 must then show the authoriser's refusal.
            Assert.Contains("id=\"ctl00_ContentPlaceHolder1_Label5\">Autorizador indisponível<", site.PostBack("WebCancelamento.aspx", "txtNumCupom", "5", "cmdOK.x", "1", "cmdOK.y", "1"));
        }

        [Fact]
        public void CancellingWithNoCouponNumberAsksForIt()
        {
            // Same click with an empty coupon number; Label5 must ask for the number instead.
            Assert.Contains("id=\"ctl00_ContentPlaceHolder1_Label5\">Informe o número do cupom<", site.PostBack("WebCancelamento.aspx", "txtNumCupom", "", "cmdOK.x", "1", "cmdOK.y", "1"));
        }

        [Fact]
        public void SavingAProgrammeProductBeforeOneIsLoadedLeavesThePageAsItIs()
        {
            // The save click on TolGravar with no product loaded must still render the page with
            // its txtCodProd box.
            Assert.Contains("id=\"ctl00_ContentPlaceHolder1_txtCodProd\"", site.PostBack("WebProdFp.aspx", "txtUn", "CX", "txtQtdA", "30", "txtPreco", "9,90", "TolGravar.x", "1", "TolGravar.y", "1"));
        }

        /// <summary>
        /// FileUpload1 is sent as a file named aut.xlsx whose content is that same text; the test
        /// only needs a stack frame in tolProcessa_Click, so either failure described below passes
        /// it.
        /// </summary>
        [Fact]
        public void TheCriticismTakesTheUploadedSheet()
        {
            // Mono's MapPath leaves "~\Arquivos" as "\Arquivos" (/Arquivos): the save or, where that folder exists, the import's connection fails.
            Assert.Contains("at WsPBM.WebCritica.tolProcessa_Click (", site.PostBack("WebCritica.aspx", "dtDe", "01/12/2026", "dtAte", "14/12/2026",
                "FileUpload1", "aut.xlsx", "tolProcessar.x", "1", "tolProcessar.y", "1"));
        }
    }
}
