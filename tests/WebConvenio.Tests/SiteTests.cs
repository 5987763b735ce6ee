/*
 * Site is a class fixture for the 038_WebConvenio site. It serves the site on port 18381 from a
 * fresh temp folder holding a directory named C:\SOLDAREN, polls Default.aspx until it answers,
 * and stops the server on Dispose. PostBack posts a page back with its scraped hidden fields.
 * Given names that match a hidden field replace its value; other names are prefixed with the
 * master page's content naming when the form uses it. The tests cover pages that render on first
 * load and pages that query the database on first load. They also cover saves that reach the
 * database, postbacks without session or calling page, and how the login pages hash passwords.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.Http;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

namespace WebConvenio.Tests
{
    /// <summary>Serves 038 with .ci/serve-site.sh on 127.0.0.1, in a folder holding its C:\SOLDAREN sample.</summary>
    public sealed class Site : IDisposable
    {
        /// <summary>
        /// The fixed port must match the one passed to serve-site.sh below.
        /// </summary>
        public const string Url = "http://127.0.0.1:18381/";
        readonly Process server;
        /// <summary>
        /// One client keeps one cookie container, so tests using it share a server session. Tests
        /// that need another session make their own client.
        /// </summary>
        public readonly HttpClient Http = new HttpClient { Timeout = TimeSpan.FromSeconds(90) };

        public Site()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "Solution.slnx"))) root = Path.GetDirectoryName(root);
            // File.Exists looks for "C:\SOLDAREN/SitePBM.xml": a file in a folder named C:\SOLDAREN.
            string run = Path.Combine(Path.GetTempPath(), "webconvenio-" + Guid.NewGuid().ToString("N"));
            // On Unix the backslash is an ordinary character, so mkdir -p makes one folder named
            // "C:\SOLDAREN" inside run.
            Process.Start("mkdir", "-p \"" + run + "/C:\\SOLDAREN\"").WaitForExit();
            server = Process.Start(new ProcessStartInfo("setsid", "bash .ci/serve-site.sh 038_WebConvenio/src 18381 " + run) { WorkingDirectory = root, UseShellExecute = false });
            for (int i = 0; i < 60; i++)
            {
                // A failed request during startup surfaces from .Result as AggregateException.
                // After 60 one-second tries the constructor gives up.
                try { if (Http.GetAsync(Url + "Default.aspx").Result.IsSuccessStatusCode) return; } catch (AggregateException) { }
                Thread.Sleep(1000);
            }
            throw new TimeoutException("038 was not served");
        }

        /// <summary>Loads the page, then posts it back with its hidden fields and the given fields (names inside the master's content).</summary>
        public string PostBack(string page, params string[] fields)
        {
            // The form comes from a GET by the shared client, so its hidden fields belong to that
            // client's session.
            return PostBack(Http, Http.GetStringAsync(Url + page).Result, page, fields);
        }

        /// <summary>Posts the page back from the given form, as the given client.</summary>
        public string PostBack(HttpClient http, string form, string page, params string[] fields)
        {
            // Controls inside the master page's content are posted under
            // "ctl00$ContentPlaceHolder1$". When the form shows that naming, a given "txtUsr" is
            // sent as "ctl00$ContentPlaceHolder1$txtUsr". Pages without it get names as given.
            string prefix = form.Contains("ctl00$ContentPlaceHolder1$") ? "ctl00$ContentPlaceHolder1$" : "";
            var data = new List<KeyValuePair<string, string>>();
            // Only hidden inputs written with type, name, id and value in that order match. Values
            // are HTML-decoded since the form encoding encodes them again.
            foreach (Match m in Regex.Matches(form, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
                data.Add(new KeyValuePair<string, string>(m.Groups[1].Value, System.Net.WebUtility.HtmlDecode(m.Groups[2].Value)));
            for (int i = 0; i < fields.Length; i += 2)
            {
                // A field that the page holds hidden (such as __EVENTTARGET) takes the given value.
                int hidden = data.FindIndex(f => f.Key == fields[i]);
                // A match on a hidden name replaces that entry in place, so the field is sent once
                // and with no prefix. Hidden names must therefore be given in full, such as the
                // timer's target below.
                if (hidden >= 0) data[hidden] = new KeyValuePair<string, string>(fields[i], fields[i + 1]);
                else data.Add(new KeyValuePair<string, string>(prefix + fields[i], fields[i + 1]));
            }
            // The body is returned whatever the status code, so error pages can be asserted on.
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
        readonly Site site;
        public SiteTests(Site site) { this.site = site; }

        [Theory]
        [InlineData("Default.aspx", "id=\"ctl00_form1\"")]
        [InlineData("Adm/WebAltSenha.aspx", "id=\"ctl00_ContentPlaceHolder1_txtUsr\"")]
        [InlineData("Telas/WebCadLogin.aspx", "id=\"ctl00_ContentPlaceHolder1_BtnGravar\"")]
        [InlineData("Emp/AdmEmpresa.aspx", "id=\"txtProxFat\"")]
        [InlineData("Emp/AdmFuncionario.aspx", "id=\"txtLimite\"")]
        [InlineData("Loja/PagConveniado.aspx", "id=\"txtCodConv\"")]
        [InlineData("Adm/WebSenhaDia.aspx", "id=\"ctl00_ContentPlaceHolder1_lblSenha\"")]
        public void PagesWithoutAQueryOnFirstLoadRender(string page, string control)
        {
            // Controls inside the master page's content carry the ctl00_ContentPlaceHolder1_ id
            // prefix. Pages whose expected id has no prefix are checked by their bare id.
            Assert.Contains(control, site.Http.GetStringAsync(Site.Url + page).Result);
        }

        [Theory]
        [InlineData("Adm/WebCadCliente.aspx")]
        [InlineData("Adm/WebCadEmpresa.aspx")]
        [InlineData("Adm/WebCompras.aspx")]
        [InlineData("Adm/WebComprasDetalhes.aspx")]
        [InlineData("Adm/WebGerarRel.aspx")]
        [InlineData("Adm/WebMultiFechamento.aspx")]
        [InlineData("Adm/WebPagamentos.aspx")]
        [InlineData("Cli/ConsultaSaldo.aspx")]
        [InlineData("Loja/ConsConveniados.aspx")]
        [InlineData("Loja/WebComprasDetalhes.aspx")]
        public void PagesThatQueryOnFirstLoadReachTheDatabase(string page)
        {
            // GetAsync is used instead of GetStringAsync because these pages answer with an error
            // status, and GetStringAsync throws on a non-success status.
            Assert.Contains("System.Data.SqlClient.SqlException", site.Http.GetAsync(Site.Url + page).Result.Content.ReadAsStringAsync().Result);
        }

        [Fact]
        public void TheLookupAndReportWindowsNeedWhatTheCallingPageLeaves()
        {
            // Consultas opened with no calling page must fail with a SyntaxErrorException in its
            // output. WebRelatorio must still render its viewer control.
            Assert.Contains("SyntaxErrorException", site.Http.GetAsync(Site.Url + "Loja/Consultas.aspx").Result.Content.ReadAsStringAsync().Result);
            Assert.Contains("id=\"CrystalReportViewer1\"", site.Http.GetAsync(Site.Url + "Adm/WebRelatorio.aspx").Result.Content.ReadAsStringAsync().Result);
        }

        [Fact]
        public void SavingAUserAndChangingAPasswordReachTheDatabase()
        {
            // Posting a button's name, even with an empty value, counts as clicking it, so the
            // save runs and reaches the database.
            Assert.Contains("SqlException", site.PostBack("Telas/WebCadLogin.aspx", "txtUsr", "ana", "txtSenha", "abc", "BtnGravar", ""));
            Assert.Contains("SqlException", site.PostBack("Adm/WebAltSenha.aspx", "txtUsr", "ana", "txtSenha", "abc", "TolGravar.x", "1", "TolGravar.y", "1"));
        }

        [Fact]
        public void LeavingTheLoginPageGoesToTheHomePage()
        {
            // The exit button must land on the home page's form, with no login controls left on
            // it.
            string page = site.PostBack("Telas/WebCadLogin.aspx", "BtnSair", "");
            Assert.Contains("id=\"ctl00_form1\"", page);
            Assert.DoesNotContain("BtnGravar", page);
        }

        [Fact]
        public void AMembersOpenPurchasesAreQueried()
        {
            // Loading member code "7" through the search button must query the member's purchases.
            Assert.Contains("SqlException", site.PostBack("Loja/PagConveniado.aspx", "txtCodConv", "7", "ImageButton1.x", "1", "ImageButton1.y", "1"));
        }

        [Fact]
        public void SavingAPaymentBeforeAMemberIsLoadedLeavesThePageAsItIs()
        {
            // A link button posts back by naming itself in __EVENTTARGET, so the hidden field is
            // overwritten with lnkGravar. With no member loaded, the page must come back unchanged
            // and without an exception.
            string page = site.PostBack("Loja/PagConveniado.aspx", "__EVENTTARGET", "lnkGravar");
            Assert.DoesNotContain("Exception", page);
            Assert.Contains("id=\"txtCodConv\"", page);
        }

        [Fact]
        public void TheReportGeneratorPostedBackWithoutASessionRendersAgain()
        {
            // A client whose session is gone: no session cookie, and the page posted back.
            using (var client = new HttpClient())
            {
                // An empty __VIEWSTATE alone makes the request a postback, and the new client
                // sends no session cookie.
                var form = new FormUrlEncodedContent(new[] { new KeyValuePair<string, string>("__VIEWSTATE", "") });
                string page = client.PostAsync(Site.Url + "Adm/WebGerarRel.aspx", form).Result.Content.ReadAsStringAsync().Result;
                Assert.DoesNotContain("NullReferenceException", page);
                Assert.Contains("id=\"ctl00_ContentPlaceHolder1_cmdGerar\"", page);
            }
        }

        [Fact]
        public void ALookupCancelledByAnotherUserIsNotTakenAsThisUsersAnswer()
        {
            using (var other = new HttpClient())
            {
                // Another user cancels the lookup window (posted with no state: it opens only from a calling page).
                var empty = new FormUrlEncodedContent(new[] { new KeyValuePair<string, string>("__VIEWSTATE", "") });
                // The other client's postback returns a form whose hidden fields belong to that
                // client's session.
                string form = other.PostAsync(Site.Url + "Loja/Consultas.aspx", empty).Result.Content.ReadAsStringAsync().Result;
                // The other user then clicks the window's ImageButton1 through its own session.
                site.PostBack(other, form, "Loja/Consultas.aspx", "ImageButton1.x", "1", "ImageButton1.y", "1");
            }
            // This user's login page then polls for the answer of its own lookup.
            string page = site.PostBack("Telas/WebCadLogin.aspx", "__EVENTTARGET", "ctl00$ContentPlaceHolder1$Timer1");
            // "ctl00$ContentPlaceHolder1$Timer1" matches no hidden field, so it is added as
            // __EVENTTARGET would not be. The page must still render the login form.
            Assert.Contains("id=\"ctl00_ContentPlaceHolder1_txtUsr\"", page);
            // After the timer tick, the page must carry no value of "-1".
            Assert.DoesNotContain("value=\"-1\"", page);
        }

        [Theory]
        [InlineData(typeof(WebConvenio.Telas.WebCadLogin))]
        [InlineData(typeof(WebConvenio.Adm.WebAltSenha))]
        public void PasswordsAreStoredAsTheSha1OfTheTextAsTyped(Type page)
        {
            // Unlike 037's login, these pages do not upper-case the password first.
            MethodInfo hash = page.GetMethod("Criptografar", BindingFlags.NonPublic | BindingFlags.Instance);
            // Criptografar is a private instance method, so it is found by reflection and called
            // on a new page instance. Its result must be this hyphen-separated upper-case hex
            // string for the input "abc".
            Assert.Equal("A9-99-3E-36-47-06-81-6A-BA-3E-25-71-78-50-C2-6C-9C-D0-D8-9D", hash.Invoke(Activator.CreateInstance(page), new object[] { "abc" }));
        }
    }
}
