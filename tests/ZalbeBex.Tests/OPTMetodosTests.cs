/*
 * Tests the OPTMetodos client of a loyalty service against StandIn, an HttpListener bound to
 * RedeAssociativaOPT.UrlServidor that answers from the query string. Posts to /v1/produto are
 * captured into a TaskCompletionSource and get 202. A numero or cpf of "404" or "204" sets that
 * status, /v3/cliente echoes the cnpj and numero it receives, and any other path returns a fixed
 * discount. Each test opens and disposes its own StandIn. Through it, the tests check how the
 * client strips punctuation from CNPJ and CPF, which Authorization header it sends, how it
 * serialises a sale, and which exception messages it gives for 404 and 204.
 */
using System;
using System.IO;
using System.Net;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;
using Xunit;
using ZalbeBex.Integradores.ObjectProTecnologia;

namespace ZalbeBex.Tests
{
    /// <summary>
    /// A stand-in of the loyalty service at the app setting ObjectProTec.Url that answers from the query it is sent;
    /// numero/cpf "404" and "204" make it answer with that status.
    /// </summary>
    public sealed class StandIn : IDisposable
    {
        /// <summary>
        /// HttpListener prefixes must end in a slash, hence the appended "/".
        /// </summary>
        private readonly HttpListener _listener = new HttpListener();
        /// <summary>
        /// Completed with the first body posted to /v1/produto; TrySetResult ignores any later
        /// post.
        /// </summary>
        public readonly TaskCompletionSource<JObject> Post = new TaskCompletionSource<JObject>();
        /// <summary>
        /// Holds the last Authorization header received; it is written by the accept loop and read
        /// after the awaited client call returns.
        /// </summary>
        public string Autorizacao;

        public StandIn()
        {
            _listener.Prefixes.Add(RedeAssociativaOPT.UrlServidor + "/");
            _listener.Start();
            // Listening has already started, so requests sent right after the constructor are
            // queued until the loop accepts them.
            Task.Run(Atender);
        }

        /// <summary>
        /// Serves one request at a time until Close, which makes GetContextAsync throw and ends the
        /// loop through the catch.
        /// </summary>
        private async Task Atender()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = await _listener.GetContextAsync(); } catch (Exception) { return; }
                var q = ctx.Request.QueryString;
                Autorizacao = ctx.Request.Headers["Authorization"];
                // numero (client lookups) or cpf (product lookups) doubles as the status switch.
                var status = q["numero"] ?? q["cpf"];
                var resposta = new JObject();
                // Product posts are handled before the status check: the body is parsed as JSON,
                // the reply is 202, and no body is written.
                if (ctx.Request.Url.AbsolutePath == "/v1/produto")
                {
                    ctx.Response.StatusCode = 202;
                    using (var leitor = new StreamReader(ctx.Request.InputStream))
                        Post.TrySetResult(JObject.Parse(leitor.ReadToEnd()));
                }
                else if (status == "404" || status == "204")
                    ctx.Response.StatusCode = int.Parse(status);
                else if (ctx.Request.Url.AbsolutePath == "/v3/cliente")
                    resposta = new JObject { ["cnpj"] = q["cnpj"], ["cpf"] = q["numero"], ["nome"] = "Cliente " + q["numero"] };
                else
                    resposta = new JObject { ["ean"] = q["ean"], ["desconto"] = 12.5m, ["origem"] = q["cpf"] };
                // HttpListener's default status is 200, so only lookups that were not switched get
                // the JSON body; 202, 204 and 404 are closed empty.
                if (ctx.Response.StatusCode == 200)
                {
                    var dados = System.Text.Encoding.UTF8.GetBytes(resposta.ToString());
                    ctx.Response.ContentType = "application/json";
                    ctx.Response.OutputStream.Write(dados, 0, dados.Length);
                }
                ctx.Response.Close();
            }
        }

        public void Dispose()
        {
            _listener.Close();
        }
    }

    public class OPTMetodosTests
    {
        [Fact]
        public async Task Consulta_cliente()
        {
            using (var servidor = new StandIn())
            {
                // The listener echoes its query, so "12.345.678/0001-90" coming back as
                // "12345678000190" and "123.456.789-00" as "12345678900" proves the client strips
                // the punctuation.
                var cliente = await new OPTMetodos().GetClienteAsync("12.345.678/0001-90", "123.456.789-00", RedeAssociativa.RedeOmega);
                Assert.Equal("12345678000190", cliente.cnpj);
                Assert.Equal("12345678900", cliente.cpf);
                // The Authorization value must be the bearer token exactly as the client sends it.
                Assert.Equal("Bearer YOUR_AUTHORIZATION_TOKEN", servidor.Autorizacao);
            }
        }

        [Fact]
        public async Task Consulta_desconto_do_produto()
        {
            using (new StandIn())
            {
                // cpf "111.222.333-44" returns as origem "11122233344"; ean is echoed and desconto
                // 12.5 is the listener's fixed value.
                var produto = await new OPTMetodos().GetProdutoFidelidadeRetornoDescontoAsync("12345678000190", "111.222.333-44", "7891234567895", RedeAssociativa.GrupoMultifarma);
                Assert.Equal("7891234567895", produto.ean);
                Assert.Equal(12.5m, produto.desconto);
                Assert.Equal("11122233344", produto.origem);
            }
        }

        [Fact]
        public async Task Grava_venda_com_desconto()
        {
            using (var servidor = new StandIn())
            {
                // The call is not awaited; the next line waits on the listener's Post, which
                // completes when the body reaches /v1/produto.
                new OPTMetodos().GravaVendaProdutoFidelidadeAsync(new ProdutoFidelidadeOPT { cnpj = "12345678000190", ean = "7891234567895", quant = 2, desco = 1.5m }, RedeAssociativa.RedeUsifarma);
                var corpo = await servidor.Post.Task;
                Assert.Equal("7891234567895", (string)corpo["ean"]);
                // desco must be serialised as the number 1.5.
                Assert.Equal(1.5m, (decimal)corpo["desco"]);
            }
        }

        [Fact]
        public async Task Erro_do_servico_vira_mensagem()
        {
            using (new StandIn())
            {
                // cpf "404" makes the listener reply 404; ThrowsAsync requires exactly Exception,
                // not a subclass, carrying this message.
                var erro = await Assert.ThrowsAsync<Exception>(() => new OPTMetodos().GetClienteAsync("1", "404", RedeAssociativa.RedeSomaDrogarias));
                Assert.Equal("Não encontrado, verifique a URL", erro.Message);
            }
        }

        [Fact]
        public async Task Produto_sem_conteudo_e_erro()
        {
            using (new StandIn())
            {
                // cpf "204" gives an empty 204 reply, which the client must also turn into an
                // Exception with its own message.
                var erro = await Assert.ThrowsAsync<Exception>(() => new OPTMetodos().GetProdutoFidelidadeRetornoDescontoAsync("1", "204", "1", RedeAssociativa.RedeOmega));
                Assert.Equal("Não existe conteúdo", erro.Message);
            }
        }
    }
}
