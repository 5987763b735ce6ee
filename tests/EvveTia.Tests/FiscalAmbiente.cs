using System;
using System.Data.SqlClient;
using System.Globalization;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Threading;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>The fiscal tests set the data layers' static connection strings: they run on their own, after the parallel ones.</summary>
    [CollectionDefinition("Fiscal", DisableParallelization = true)]
    public class FiscalColecao { }

    /// <summary>
    /// What the fiscal tests share: a SQL Server address on 127.0.0.1 where nothing listens (read by
    /// DAL and by DalviZa's DataBaseHelper), the pt-BR culture the program runs in, and a test
    /// certificate.
    /// </summary>
    public static class FiscalAmbiente
    {
        public const string Conexao = "Data Source=127.0.0.1,1;Initial Catalog=SoldarenNEW;User ID=sa;Password=x;Connect Timeout=1";

        /// <summary>Points both data layers at the closed port and sets pt-BR on this thread.</summary>
        public static void Iniciar()
        {
            EvveTia.Classes.AcessoDados.DAL.StringConnection = Conexao;
            DalviZa.Db.DataBaseHelper.UrlBanco = Conexao;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("pt-BR");
        }

        /// <summary>The (first line of the) message SqlClient gives when it cannot reach the server.</summary>
        public static string ErroConexao()
        {
            try { using (var c = new SqlConnection(Conexao)) c.Open(); }
            catch (SqlException ex) { return ex.Message.Split('\n')[0]; }
            throw new InvalidOperationException("a SQL Server answered on " + Conexao);
        }

        /// <summary>A PFX (password "123") holding a self-signed RSA certificate valid for a year.</summary>
        public static byte[] Pfx()
        {
            var rsa = new RSACryptoServiceProvider(2048);
            // Mono's PKCS#12 import loses a private key one of whose parameters starts with a zero byte, so such a key is drawn again.
            for (var k = rsa.ExportParameters(true); Array.Exists(new[] { k.D, k.P, k.Q, k.DP, k.DQ, k.InverseQ }, a => a[0] == 0); k = rsa.ExportParameters(true))
                rsa = new RSACryptoServiceProvider(2048);
            var b = new Mono.Security.X509.X509CertificateBuilder(3)
            {
                SerialNumber = new byte[] { 7 }, IssuerName = "CN=Teste Fiscal", SubjectName = "CN=Teste Fiscal:11222333000181",
                NotBefore = DateTime.Now.AddDays(-1), NotAfter = DateTime.Now.AddYears(1), SubjectPublicKey = rsa
            };
            var p12 = new Mono.Security.X509.PKCS12 { Password = "123" };
            p12.AddCertificate(new Mono.Security.X509.X509Certificate(b.Sign(rsa)));
            p12.AddPkcs8ShroudedKeyBag(rsa);
            return p12.GetBytes();
        }

        public static X509Certificate2 Certificado() => new X509Certificate2(Pfx(), "123", X509KeyStorageFlags.Exportable);
    }
}
