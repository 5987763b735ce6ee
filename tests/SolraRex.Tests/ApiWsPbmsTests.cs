/*
 * Site039 is an xUnit class fixture. Before any test runs, it starts the 039_WsPBM site with
 * .ci/serve-site.sh on port 18396 and waits until its WSDL answers, and Dispose stops it. The
 * tests call the Service1 SOAP proxy against that site and check its replies: the authoriser's
 * message in the Autorizacao passed by ref, false from FechaDia, and a SoapException mentioning
 * OleDb from BuscaGerente.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Threading;
using System.Web.Services.Protocols;
using PBM;
using SolraRex.ApiWsPbms;
using Xunit;

namespace SolraRex.Tests
{
    /// <summary>Serves 039_WsPBM with .ci/serve-site.sh on 127.0.0.1:18396 (App.config) and stops it after the tests.</summary>
    public sealed class Site039 : IDisposable
    {
        private readonly Process _servidor;

        public Site039()
        {
            // The loop climbs from the build output through parent folders until one holds
            // Solution.slnx, because the script path and site folder are given relative to that
            // root.
            string raiz = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(raiz, "Solution.slnx"))) raiz = Path.GetDirectoryName(raiz);
            // setsid runs the script in a new session. Dispose later signals it by this process's
            // id.
            _servidor = Process.Start(new ProcessStartInfo("setsid", "bash .ci/serve-site.sh 039_WsPBM/src 18396") { WorkingDirectory = raiz, UseShellExecute = false });
            for (int i = 0; i < 60; i++)
            {
                // The loop returns as soon as the WSDL downloads. A WebException means the site is
                // not up yet, and after 60 one-second tries the constructor gives up.
                try { new WebClient().DownloadString("http://127.0.0.1:18396/Ws/Service1.asmx?wsdl"); return; } catch (WebException) { }
                Thread.Sleep(1000);
            }
            throw new TimeoutException("039 was not served");
        }

        public void Dispose()
        {
            // The kill command is waited for, then the server is given up to 5 seconds to exit.
            Process.Start("kill", "-TERM " + _servidor.Id).WaitForExit();
            _servidor.WaitForExit(5000);
        }
    }

    public class ApiWsPbmsTests : IClassFixture<Site039>
    {
        [Fact]
        public void ConsultaAutorizacaoVoltaComAMensagemDoAutorizador()
        {
            var aut = new Autorizacao { Numero = 5, NumCartao = "123" };
            // The card number must come back unchanged in the ref object alongside the message.
            new Service1().ConsultaAutorizacao(1, ref aut);
            Assert.Equal("Autorizador indisponível", aut.Mensagem);
            Assert.Equal("123", aut.NumCartao);
        }

        [Fact]
        public void FechaDiaRecusadoPeloAutorizador()
        {
            Assert.False(new Service1().FechaDia(1));
        }

        [Fact]
        public void BuscaGerenteChegaAoBancoDo039()
        {
            var erro = Assert.Throws<SoapException>(() => new Service1().BuscaGerente(1));
            Assert.Contains("OleDb", erro.Message);
        }
    }
}
