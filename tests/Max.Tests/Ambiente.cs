using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Max.Tests
{
    /// <summary>
    /// One working folder for the run (the program keeps NFeDb.db and InitConfig.json in the
    /// working directory), a SQL Server address where nothing listens, test certificates, and
    /// a timer that records and closes the modal windows the code opens.
    /// </summary>
    public static class Ambiente
    {
        public const string Conexao = "Data Source=127.0.0.1,1;Initial Catalog=SoldarenNew;User ID=sa;Password=x;Connect Timeout=1";
        public static readonly string SefazUrl = "http://127.0.0.1:" + PortaLivre() + "/ws/";
        public static readonly string Pasta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pasta-teste");

        static Ambiente()
        {
            if (Directory.Exists(Pasta)) Directory.Delete(Pasta, true);
            Directory.CreateDirectory(Pasta);
            Directory.SetCurrentDirectory(Pasta);
            DalviZa.Db.DataBaseHelper.UrlBanco = Conexao;
            EvveTia.Classes.AcessoDados.DAL.StringConnection = Conexao;
            // The services' addresses (NFe.{UF}.{ambiente}.{modelo}.{servico}, read by the NF-e library):
            // once the library's settings load, Mono serves the test host's appSettings, so they are set here.
            var ajustes = System.Configuration.ConfigurationManager.AppSettings;
            typeof(System.Collections.Specialized.NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(ajustes, false);
            foreach (var servico in new[] { "DistribuicaoDFe", "RecepcaoEvento" })
                ajustes["NFe.AN.2.55." + servico] = SefazUrl;
        }

        private static int PortaLivre()
        {
            var l = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            l.Start();
            try { return ((System.Net.IPEndPoint)l.LocalEndpoint).Port; } finally { l.Stop(); }
        }

        /// <summary>The program formats and parses dates as dd/MM/yyyy: it runs in pt-BR.</summary>
        public static void Iniciar() => System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("pt-BR");

        /// <summary>A PFX (password "123") valid from de to ate.</summary>
        public static byte[] Certificado(DateTime de, DateTime ate)
        {
            var rsa = new RSACryptoServiceProvider(2048);
            var b = new Mono.Security.X509.X509CertificateBuilder(3) { SerialNumber = new byte[] { 1 }, IssuerName = "CN=Teste", SubjectName = "CN=Teste", NotBefore = de, NotAfter = ate, SubjectPublicKey = rsa };
            var p12 = new Mono.Security.X509.PKCS12 { Password = "123" };
            p12.AddCertificate(new Mono.Security.X509.X509Certificate(b.Sign(rsa)));
            p12.AddPkcs8ShroudedKeyBag(rsa);
            return p12.GetBytes();
        }

        /// <summary>
        /// Runs acao while a timer answers every modal window: resposta gives its DialogResult
        /// (Cancel when null). Returns the titles/types of the windows in the order they opened.
        /// </summary>
        public static List<string> ComModais(Action acao, Func<Form, DialogResult?> resposta = null)
        {
            var vistos = new List<string>();
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                {
                    vistos.Add(f.GetType().Name + ":" + f.Text + ":" + f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic)?.GetValue(f));
                    f.DialogResult = resposta?.Invoke(f) ?? DialogResult.Cancel;
                }
            };
            timer.Start();
            try { acao(); }
            finally { timer.Stop(); timer.Dispose(); }
            return vistos;
        }

        /// <summary>Pumps messages for ms milliseconds or until feito holds.</summary>
        public static void Esperar(int ms, Func<bool> feito = null)
        {
            var fim = DateTime.Now.AddMilliseconds(ms);
            while (DateTime.Now < fim && !(feito?.Invoke() ?? false)) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
        }

        public static T Campo<T>(object obj, string nome) =>
            (T)obj.GetType().GetField(nome, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Static).GetValue(obj);

        public static object Chamar(object obj, string nome, params object[] args) =>
            obj.GetType().GetMethod(nome, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(obj, args);
    }
}
