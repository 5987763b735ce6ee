/*
 * Each integration is pointed at a local listener. Servico answers HTTP on a free loopback port
 * and keeps the last body, Authorization header and query string it received, while Correio talks
 * line by line as an SMTP or POP3 server and keeps every line. The tests assert both on the parsed
 * reply and on what the client sent, including that ampersands and plus signs inside values
 * survive form encoding. Static client URLs and the shared store number are changed along the way,
 * so the class belongs to the non-parallel Other collection.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using DalviZa.Db;
using EvveTia.Classes.App;
using EvveTia.Classes.Email;
using EvveTia.Classes.iMendes;
using EvveTia.Classes.Integracoes;
using EvveTia.Classes.Integracoes.ClienteMelhorCompra;
using EvveTia.Classes.Recarga;
using EvveTia.Classes.Ws.ABCFarma;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>Each integration sends its request to a stand-in on 127.0.0.1 and reads the answer.</summary>
    [Collection("Other")]
    public class OtherIntegracoesTests
    {
        /// <summary>An HTTP stand-in on 127.0.0.1 that answers every request with resposta(what was sent).</summary>
        private sealed class Servico : IDisposable
        {
            private readonly HttpListener http = new HttpListener();
            public readonly string Url;
            /// <summary>
            /// Overwritten on each request, so after a call they hold only the last one.
            /// </summary>
            public string Recebido, Autorizacao, Consulta;

            public Servico(Func<string, string> resposta)
            {
                // The port comes from PortaLivre, which releases it just before this listener
                // claims it.
                var porta = PortaLivre();
                Url = $"http://127.0.0.1:{porta}/";
                http.Prefixes.Add(Url);
                http.Start();
                // Serves requests one at a time until Dispose closes the listener. Closing makes
                // GetContext throw one of the two caught exceptions, which ends the thread.
                new Thread(() =>
                {
                    try
                    {
                        while (true)
                        {
                            var c = http.GetContext();
                            // Recebido keeps the raw, still form-encoded body, while resposta gets
                            // the URL-decoded text.
                            Recebido = new StreamReader(c.Request.InputStream, Encoding.UTF8).ReadToEnd();
                            Autorizacao = c.Request.Headers["Authorization"];
                            Consulta = c.Request.Url.Query;
                            var b = Encoding.UTF8.GetBytes(resposta(WebUtility.UrlDecode(Recebido)));
                            c.Response.ContentType = "application/json";
                            c.Response.OutputStream.Write(b, 0, b.Length);
                            c.Response.Close();
                        }
                    }
                    catch (HttpListenerException) { }
                    catch (ObjectDisposedException) { }
                }) { IsBackground = true }.Start();
            }

            public void Dispose() => http.Close();
        }

        private static int PortaLivre()
        {
            // Port 0 lets the system pick an unused port, which is read back before the listener
            // is stopped.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            var p = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return p;
        }

        /// <summary>One field of a form-encoded body, decoded the way a form reader decodes it.</summary>
        private static string Campo(string corpo, string nome)
        {
            // Splits on every ampersand, so a value's own ampersands must arrive encoded for the
            // whole value to come back. The first matching name wins, and null means the field is
            // absent.
            foreach (var par in corpo.Split('&'))
                if (par.StartsWith(nome + "=")) return WebUtility.UrlDecode(par.Substring(nome.Length + 1));
            return null;
        }

        /// <summary>
        /// A line-based mail stand-in (SMTP or POP3) on 127.0.0.1: greets with saudacao and answers
        /// each command line with resposta(line); everything received is kept in Recebido.
        /// </summary>
        private sealed class Correio : IDisposable
        {
            /// <summary>
            /// Port 0 again. Porta reads the assigned port, which is valid once the constructor has
            /// started the listener.
            /// </summary>
            private readonly TcpListener tcp = new TcpListener(IPAddress.Loopback, 0);
            public int Porta => ((IPEndPoint)tcp.LocalEndpoint).Port;
            public readonly StringBuilder Recebido = new StringBuilder();

            public Correio(string saudacao, Func<string, string> resposta)
            {
                tcp.Start();
                new Thread(() =>
                {
                    try
                    {
                        // Accepts a single connection; later clients are not served.
                        using (var c = tcp.AcceptTcpClient())
                        {
                            var r = new StreamReader(c.GetStream());
                            var w = new StreamWriter(c.GetStream()) { AutoFlush = true, NewLine = "\r\n" };
                            w.WriteLine(saudacao);
                            bool dados = false;
                            string linha;
                            while ((linha = r.ReadLine()) != null)
                            {
                                lock (Recebido) Recebido.AppendLine(linha);
                                // After DATA the message lines are only recorded, and the lone dot
                                // that ends them gets 250 OK.
                                if (dados) { if (linha == ".") { dados = false; w.WriteLine("250 OK"); } continue; }
                                // DATA itself still gets its reply from resposta, because dados
                                // takes effect only from the next line.
                                if (linha == "DATA") dados = true;
                                w.WriteLine(resposta(linha));
                                // QUIT is answered first and then ends the session.
                                if (linha == "QUIT") break;
                            }
                        }
                    }
                    catch (IOException) { }
                    catch (SocketException) { }
                }) { IsBackground = true }.Start();
            }

            public void Dispose() => tcp.Stop();
        }

        [Fact]
        public void PrecoBaixo_envia_o_fechamento_e_le_a_mensagem()
        {
            // The reply text carries 7 only when the decoded body contains "loja":7, so the
            // message shows the object was sent as JSON.
            using (var s = new Servico(d => "{\"status\":1,\"mensagem\":\"recebido " + (d.Contains("\"loja\":7") ? "7" : "?") + "\"}"))
            {
                var r = Internet.PostPrecoBaixo(s.Url + "rmd/importa.php", new { loja = 7 });
                Assert.Equal("recebido 7", r.mensagem);
                // The JSON travels as the dados form field.
                Assert.StartsWith("dados=", s.Recebido);
            }
        }

        [Fact]
        public void MelhorCompra_envia_as_vendas_com_o_token()
        {
            using (var s = new Servico(d => "{\"token\":\"t2\",\"mensage\":\"ok\"}"))
            {
                var vendas = new List<MelhorCompra> { new MelhorCompra { sale_id = "15", value = "9.90" } };
                // Token t1 is passed in and must come back as a Bearer header. Status is 200 even
                // though the reply JSON has no status, so it comes from the HTTP response.
                var r = Internet.PostClienteMelhorCompra(s.Url + "releases", vendas, "", "", "t1");
                Assert.Equal(200, r.status);
                Assert.Equal("ok", r.mensage);
                Assert.Equal("Bearer t1", s.Autorizacao);
                Assert.StartsWith("{\"releases\" : [{", s.Recebido);
            }
        }

        [Fact]
        public void MelhorCompra_pede_senha_antes_de_buscar_o_token()
        {
            // The empty password is reported by message, with the URL pointing at port 1 where
            // nothing listens.
            Assert.Equal("Senha deve ser preenchido para buscar token",
                Internet.PostClienteMelhorCompra<object>("http://127.0.0.1:1/auth/signin", null, "123", "").mensage);
        }

        [Fact]
        public void PrecoBaixo_envia_os_dados_inteiros_com_e_comercial()
        {
            using (var s = new Servico(d => "{\"status\":1,\"mensagem\":\"ok\"}"))
            {
                Internet.PostPrecoBaixo(s.Url + "rmd/importa.php", new { produto = "CREME P&G 1+1" });
                // Worked case: an unencoded ampersand would make Campo cut the value after "CREME
                // P", and an unencoded + would come back as a space. The assertion needs the full
                // JSON back.
                Assert.Equal("{\"produto\":\"CREME P&G 1+1\"}", Campo(s.Recebido, "dados"));
            }
        }

        [Fact]
        public void MelhorCompra_envia_a_senha_inteira_ao_buscar_o_token()
        {
            using (var s = new Servico(d => "{\"token\":\"t3\"}"))
            {
                var r = Internet.PostClienteMelhorCompra<object>(s.Url + "auth/signin", null, "12345678000190", "farma&2024+");
                Assert.Equal("t3", r.token);
                // Same check for the password field: & and + have to be encoded to come back
                // intact.
                Assert.Equal("farma&2024+", Campo(s.Recebido, "password"));
            }
        }

        [Fact]
        public void Pedidos_do_app_localizam_o_cep()
        {
            using (var s = new Servico(d => "{\"results\":[{\"geometry\":{\"location\":{\"lat\":-23.5,\"lng\":-46.6}}}],\"status\":\"OK\"}"))
            {
                // The geocode URL is static and stays changed after the test.
                Pedidos.UrlGeocode = s.Url + "geocode/json";
                var loc = Pedidos.ConverterLocalizacao("01001000");
                // The result maps latitude to longitude, with one entry for the one result.
                Assert.Equal(-23.5, Assert.Single(loc).Key);
                Assert.Equal(-46.6, loc[-23.5]);
                Assert.StartsWith("?address=01001000&key=", s.Consulta);
            }
        }

        [Fact]
        public void Pedidos_do_app_com_cep_nao_localizado_ficam_sem_localizacao()
        {
            using (var s = new Servico(d => "{\"results\":[],\"status\":\"ZERO_RESULTS\"}"))
            {
                Pedidos.UrlGeocode = s.Url + "geocode/json";
                // ZERO_RESULTS with an empty list gives an empty map rather than an exception.
                Assert.Empty(Pedidos.ConverterLocalizacao("99999999"));
            }
        }

        [Fact]
        public void ABCFarma_consulta_uma_pagina_da_tabela()
        {
            // Only a decoded body containing pagina=2 gets the success reply, so a null erro shows
            // the page number was sent.
            using (var s = new Servico(d => d.Contains("pagina=2")
                       ? "{\"sucesso\":{\"total_paginas\":3,\"pagina\":2,\"data\":[{\"EAN\":\"789\",\"NOME\":\"DIPIRONA\"}]}}"
                       : "{\"erro\":{\"error_code\":\"1\",\"error_message\":\"pagina\"}}"))
            {
                WsABCFarma.Url = s.Url;
                var r = new WsABCFarma("11222333000181", "s", "83210229000188").Consultar(2);
                Assert.Null(r.erro);
                Assert.Equal("DIPIRONA", Assert.Single(r.sucesso.data).NOME);
                Assert.Contains("cnpj_cpf=11222333000181", s.Recebido);
            }
        }

        [Fact]
        public void Recarga_consulta_o_limite_no_servico()
        {
            using (var s = new Servico(d => "<cellcard><codigoTransacao>9</codigoTransacao><limite_disponivel>150.5</limite_disponivel></cellcard>"))
            {
                // The posted text arrives unchanged in Recebido, and the XML limit 150.5, written
                // with a dot, parses as 150.5m.
                var c = cellcard.Deserialize(Comunicacao.RealizaSolicitacao(s.Url, "codigo_transacao=9&loja_primaria=1"));
                Assert.Equal(9, c.codigoTransacao);
                Assert.Equal(150.5m, c.limite_disponivel);
                Assert.Equal("codigo_transacao=9&loja_primaria=1", s.Recebido);
            }
        }

        [Fact]
        public void IMendes_le_a_empresa_antes_de_enviar()
        {
            DataBaseHelper.UrlBanco = OtherDadosTests.SemServidor;
            // With a store number set, the sender reads the company from the database first and
            // fails there.
            Classes.Geral.Geral.NumeroLoja = 1;
            Assert.Throws<SqlException>(() => new EnvioDeJsonParaIMendes().EnviarJsonParaIMendes<object>(new Classes.iMendes.Servicos.HistoricoAcesso.HistoricoAcesso("11222333000181")));
            // With store number 0 the call ends with ValidacaoImendesException instead.
            Classes.Geral.Geral.NumeroLoja = 0;
            Assert.Throws<ValidacaoImendesException>(() => new EnvioDeJsonParaIMendes().EnviarJsonParaIMendes<object>(new Classes.iMendes.Servicos.HistoricoAcesso.HistoricoAcesso("11222333000181")));
        }

        [Fact]
        public void Email_envia_por_smtp_e_le_a_caixa_por_pop3()
        {
            // SMTP replies: 354 to DATA, 221 to QUIT and 250 OK to every other command.
            using (var smtp = new Correio("220 teste", l => l.StartsWith("DATA") ? "354 envie" : l == "QUIT" ? "221 tchau" : "250 OK"))
            {
                var email = new Email();
                email.SetarConfig("loja@teste.local", "x", "127.0.0.1", smtp.Porta);
                // The recipient list ends with a semicolon; the test checks only that the one
                // address appears in RCPT TO.
                email.EnviarEmail("cliente@teste.local;", "Cotacao 12", "Segue a cotacao", "");
                string recebido;
                // Locked because the listener thread may still be appending.
                lock (smtp.Recebido) recebido = smtp.Recebido.ToString();
                Assert.Contains("RCPT TO:<cliente@teste.local>", recebido);
                Assert.Contains("Subject: Cotacao 12", recebido);
            }
            // POP3 replies +OK to everything, with STAT reporting 2 messages and 320 octets, which
            // GetMessageCount returns as 2.
            using (var pop = new Correio("+OK pronto", l => l == "STAT" ? "+OK 2 320" : "+OK"))
            {
                var config = new MailParametrizacao { HostName = "127.0.0.1", Port = pop.Porta, UserName = "loja", Password = "x" };
                var cliente = SoldarenMail.ReceiveMailOpen(config);
                Assert.Equal(2, cliente.GetMessageCount());
                cliente.Disconnect();
                Assert.Contains("USER loja", pop.Recebido.ToString());
            }
        }
    }
}
