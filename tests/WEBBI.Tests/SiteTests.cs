/*
 * Site is a class fixture for the 037_WEBBI site. It serves the site on port 18371 from a fresh
 * temp folder holding a directory literally named C:\SOLDAREN, polls About.aspx until it answers,
 * and stops the server on Dispose. PostBack reproduces a WebForms postback: it loads the page,
 * scrapes its hidden inputs and posts them back with extra name/value pairs. The tests check four
 * things. Every page renders a form, and the store totals show the login box. Actions bound to the
 * database surface a SqlException or the page's unreachable-server message. The chart web methods
 * accept JSON and report the SqlException.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using EvveTia.Classes.Config;
using Xunit;

namespace WEBBI.Tests
{
    /// <summary>Serves 037 with .ci/serve-site.sh on 127.0.0.1, in a folder holding its C:\SOLDAREN sample.</summary>
    public sealed class Site : IDisposable
    {
        /// <summary>
        /// The fixed port must match the one passed to serve-site.sh below.
        /// </summary>
        public const string Url = "http://127.0.0.1:18371/";
        readonly Process server;
        /// <summary>
        /// HttpClient keeps cookies by default, so every test using this one client shares one
        /// server session. The timeout is 90 seconds because the database calls behind the pages
        /// can be slow to fail.
        /// </summary>
        public readonly HttpClient Http = new HttpClient { Timeout = TimeSpan.FromSeconds(90) };
        /// <summary>The folder the site runs in, holding C:\SOLDAREN\SitePBM.xml.</summary>
        public readonly string Run;

        public Site()
        {
            // The loop climbs from the build output until it finds Solution.slnx, so the script
            // runs from the repository root.
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "Solution.slnx"))) root = Path.GetDirectoryName(root);
            // File.Exists looks for "C:\SOLDAREN/SitePBM.xml": a file in a folder named C:\SOLDAREN.
            string run = Path.Combine(Path.GetTempPath(), "webbi-" + Guid.NewGuid().ToString("N"));
            // On Unix the backslash is an ordinary character, so mkdir -p makes one folder named
            // "C:\SOLDAREN" inside run.
            Process.Start("mkdir", "-p \"" + run + "/C:\\SOLDAREN\"").WaitForExit();
            Run = run;
            // The third argument makes the script serve the site from run, where the C:\SOLDAREN
            // folder sits.
            server = Process.Start(new ProcessStartInfo("setsid", "bash .ci/serve-site.sh 037_WEBBI/src 18371 " + run) { WorkingDirectory = root, UseShellExecute = false });
            for (int i = 0; i < 60; i++)
            {
                // .Result wraps connection failures in AggregateException, which here only means
                // the site is not up yet. After 60 one-second tries the constructor gives up.
                try { if (Http.GetAsync(Url + "About.aspx").Result.IsSuccessStatusCode) return; } catch (AggregateException) { }
                Thread.Sleep(1000);
            }
            throw new TimeoutException("037 was not served");
        }

        /// <summary>Loads the page, then posts it back with its hidden fields and the given fields.</summary>
        public string PostBack(string page, params string[] fields)
        {
            // This overload posts as the fixture's shared client and session.
            return PostBack(Http, page, fields);
        }

        /// <summary>The same through another client, which is another session.</summary>
        public string PostBack(HttpClient http, string page, params string[] fields)
        {
            // The page is fetched first by the same client, so the hidden fields (view state and
            // the like) belong to that client's session.
            string form = http.GetStringAsync(Url + page).Result;
            var data = new List<KeyValuePair<string, string>>();
            // The pattern only matches hidden inputs written with type, name, id and value in that
            // order and in double quotes. Values are HTML-decoded because FormUrlEncodedContent
            // encodes them again.
            foreach (Match m in Regex.Matches(form, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
                data.Add(new KeyValuePair<string, string>(m.Groups[1].Value, System.Net.WebUtility.HtmlDecode(m.Groups[2].Value)));
            // fields alternates names and values. For example, ("txtSenha", "abc", "Button1",
            // "Entrar") adds two pairs, and an odd count would index past the end.
            for (int i = 0; i < fields.Length; i += 2) data.Add(new KeyValuePair<string, string>(fields[i], fields[i + 1]));
            // The body is returned whatever the status code, so tests can look for error text in
            // server error pages.
            return http.PostAsync(Url + page, new FormUrlEncodedContent(data)).Result.Content.ReadAsStringAsync().Result;
        }

        public void Dispose()
        {
            Process.Start("kill", "-TERM " + server.Id).WaitForExit();
            server.WaitForExit(5000);
        }
    }

    public class SiteTests : IClassFixture<Site>
    {
        /// <summary>
        /// This is the exact text the report pages show when their database query fails.
        /// </summary>
        const string Unreachable = "O servidor não esta acessível. Tente novamente!";
        readonly Site site;
        public SiteTests(Site site) { this.site = site; }

        [Fact]
        public void EveryPageRendersItsForm()
        {
            // Each page must answer with a success status and contain a form element.
            foreach (string page in new[] { "Login", "Login2", "About", "menuresponsive", "TelaAguarde", "MensagemAguarde", "Links", "vendas",
                "RendiVendedor", "Fechacaixa", "comissoes", "Contasapagar", "ContasReceber", "sangrias", "Graficos", "GraficosTeste",
                "GraficoRentabilidadeLojaUni", "GraficoRentabilidadeLojaTotal", "GraficoRentabilidadeProPrecificacao",
                "GraficoDescontoMedioCompras", "GraficoVendasFaixaHoraria", "GraficoVendasLinha", "GraficoVendaVendedores" })
            {
                HttpResponseMessage answer = site.Http.GetAsync(Site.Url + page + ".aspx").Result;
                Assert.True(answer.IsSuccessStatusCode, page);
                Assert.Contains("<form ", answer.Content.ReadAsStringAsync().Result);
            }
            // RendiVendedor must also render its chrRenta control.
            Assert.Contains("id=\"chrRenta\"", site.Http.GetStringAsync(Site.Url + "RendiVendedor.aspx").Result);
        }

        [Fact]
        public void TheStoreTotalsNeedALogin()
        {
            // Both pages show the login field Cmbusuario when requested with no login done.
            Assert.Contains("id=\"Cmbusuario\"", site.Http.GetStringAsync(Site.Url + "Totaislojas.aspx").Result);
            Assert.Contains("id=\"Cmbusuario\"", site.Http.GetStringAsync(Site.Url + "Default.aspx").Result);
        }

        [Fact]
        public void LoginPostsItsPasswordHashToTheDatabase()
        {
            // A SqlException in the reply shows that the login went as far as querying the
            // database with the hash.
            Assert.Contains("SqlException", site.PostBack("Login.aspx", "txtSenha", "abc", "Button1", "Entrar"));
        }

        [Fact]
        public void TheLoginHashIsTheUpperCasePasswordsSha1()
        {
            // Login compares Usuario.Senha with CriptografarSHA1 of the upper-cased password: "abc" is sent as SHA-1("ABC").
            Assert.Equal("3C-01-BD-BB-26-F3-58-BA-B2-7F-26-79-24-AA-2C-9A-03-FC-FD-B8", Criptografia.CriptografarSHA1("abc".ToUpper()));
        }

        /// <summary>
        /// Each row names a report page, its store text box and its search image button. An image
        /// button click is posted as name.x and name.y coordinates, which is why both are sent.
        /// </summary>
        [Theory]
        [InlineData("vendas.aspx", "tbLoja", "ImageButton3")]
        [InlineData("RendiVendedor.aspx", "NumLoja", "ImageButton1")]
        [InlineData("Fechacaixa.aspx", "numLoja", "ImageButton1")]
        [InlineData("comissoes.aspx", "tbloja", "ImageButton4")]
        [InlineData("Contasapagar.aspx", "lojas", "ImageButton3")]
        [InlineData("ContasReceber.aspx", "tbloja", "ImageButton3")]
        [InlineData("sangrias.aspx", "numLoja", "ImageButton1")]
        public void ReportPagesReachTheDatabaseAndSayItIsUnreachable(string page, string store, string search)
        {
            // The store is set to "1" and the button coordinates to 1,1, so the page runs its
            // search and must report the unreachable server.
            Assert.Contains(Unreachable, site.PostBack(page, store, "1", search + ".x", "1", search + ".y", "1"));
        }

        [Fact]
        public void AConnectionStringEndingInItsCatalogStillReachesTheDatabase()
        {
            // Each new session builds its WEBBIDao from C:\SOLDAREN\SitePBM.xml, whose connection string
            // may end in "Initial Catalog=..." with no ';' after it. cp writes that file: under MONO_IOMAP
            // a path holding '\' would be written with '/'.
            string sample = Path.Combine(site.Run, "C:", "SOLDAREN", "SitePBM.xml");
            // The destination keeps the backslash inside one quoted argument, so cp writes into
            // the folder literally named C:\SOLDAREN.
            string config = "\"" + site.Run + "/C:\\SOLDAREN/SitePBM.xml\"";
            string changed = Path.GetTempFileName();
            // The Conexao element gets an encrypted connection string to port 1 that ends in
            // "Initial Catalog=DETNEW" with no trailing ';'.
            File.WriteAllText(changed, Regex.Replace(File.ReadAllText(sample), "<Conexao>[^<]*</Conexao>",
                "<Conexao>" + Criptografia.EncryptPassword("Data Source=127.0.0.1,1;User Id=sa;Password=x;Initial Catalog=DETNEW") + "</Conexao>"));
            try
            {
                // A fresh client means a new session, so the page reads the changed file instead
                // of reusing the shared client's.
                Process.Start("cp", "\"" + changed + "\" " + config).WaitForExit();
                using (var http = new HttpClient { Timeout = TimeSpan.FromSeconds(90) })
                    Assert.Contains(Unreachable, site.PostBack(http, "sangrias.aspx", "numLoja", "1", "ImageButton1.x", "1", "ImageButton1.y", "1"));
            }
            finally
            {
                // The sample is copied back in finally, so later sessions of the shared site read
                // the original connection string even if the assertion failed.
                Process.Start("cp", "\"" + sample + "\" " + config).WaitForExit();
                File.Delete(changed);
            }
        }

        /// <summary>
        /// Each row gives the page.aspx/Method path of a chart web method and a JSON fragment for
        /// its store argument. The store is a string in some rows, a number in others, and absent
        /// for GraficosTeste.
        /// </summary>
        [Theory]
        [InlineData("GraficoRentabilidadeLojaUni.aspx/graficoRentabilidadeLojaUni", "\"loja\":\"1\"")]
        [InlineData("GraficoRentabilidadeLojaTotal.aspx/graficoRentabilidadeLojaTotal", "\"tipo\":\"LUCRO\"")]
        [InlineData("GraficoRentabilidadeProPrecificacao.aspx/graficoRentabilidadeProPrecificacao", "\"loja\":\"1\"")]
        [InlineData("GraficoDescontoMedioCompras.aspx/graficoDescontoMedioCompra", "\"loja\":1")]
        [InlineData("GraficoVendasFaixaHoraria.aspx/graficoVendasFaixaHoraria", "\"loja\":\"1\"")]
        [InlineData("GraficoVendasLinha.aspx/graficoVendasLinha", "\"loja\":\"1\"")]
        [InlineData("GraficoVendaVendedores.aspx/graficoVendaVendedores", "\"loja\":1")]
        [InlineData("GraficosTeste.aspx/graficoDescontoMedioCompra", null)]
        public void ChartMethodsTakeTheirRequestAndQueryTheDatabase(string method, string store)
        {
            // For the store "\"loja\":1", the body becomes {"dataIni":"…","dataFim":"…","loja":1}.
            // With null, only the two dates are sent.
            string body = "{\"dataIni\":\"01/12/2026\",\"dataFim\":\"14/12/2026\"" + (store == null ? "" : "," + store) + "}";
            HttpResponseMessage answer = site.Http.PostAsync(Site.Url + method, new StringContent(body, Encoding.UTF8, "application/json")).Result;
            // The method's failure comes back as an ASP.NET JSON error whose ExceptionType field
            // names the SqlException.
            Assert.Contains("\"ExceptionType\":\"System.Data.SqlClient.SqlException\"", answer.Content.ReadAsStringAsync().Result);
        }
    }
}
