/*
 * Tests the startup configuration: the parametrization row kept in the local database in the
 * working folder, and the certificate check ConfigGeral runs before the main window. Parametrizar
 * replaces any stored row with a fixed company, the SQL Server address where nothing listens and
 * the given certificate and password. Validar then builds ConfigGeral, loads the certificate
 * through its private method and asks ValidarDados for the verdict. Validar deletes
 * InitConfig.json every time, so a file written by the SQL Server test does not change the outcome
 * of the others.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Max.Desktop.Dados;
using Max.Desktop.Forms;
using Max.Desktop.Utils;
using Xunit;

namespace Max.Tests
{
    public class ConfigGeralTests
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test runs with the pt-BR culture
        /// set.
        /// </summary>
        public ConfigGeralTests() => Ambiente.Iniciar();

        /// <summary>
        /// Delete before Insert leaves a single row. The connection string is stored encrypted, and
        /// Consulta hands it back in plain form, as the round-trip test checks.
        /// </summary>
        public static void Parametrizar(byte[] cert, string senha = "123")
        {
            Parametrizacao.Delete();
            Parametrizacao.Insert(new Parametrizacao
            {
                NumeroLoja = 1, CnpjEmpresa = "11222333000181", UltimoNsuRetSefaz = "0", TipoAmbiente = "2", UF = "SP", IntervaloImportacao = 3,
                StringConexaoLoja = DalviZa.Cripto.Encrypt(Ambiente.Conexao), Replicacao = "NAO", CertDig = cert, SenhaCertDig = senha
            });
        }

        /// <summary>ConfigGeral as Program builds it, then its certificate check (without a SQL Server the
        /// constructor stops before loading the certificate, so the test loads it as the constructor would).</summary>
        private static bool Validar()
        {
            File.Delete("InitConfig.json");
            var config = new ConfigGeral();
            // The private loader is called through reflection, doing the step the constructor
            // would reach with a reachable server.
            Ambiente.Chamar(config, "BuscaCertificadoDigital");
            return config.ValidarDados(false);
        }

        [Fact]
        public void ConfigLocal_GravaELeParametrizacaoNoSQLite()
        {
            var cert = Ambiente.Certificado(DateTime.Now.AddDays(-1), DateTime.Now.AddYears(1));
            Parametrizar(cert);
            // Only the NSU is updated; the read that follows must still return every other field
            // unchanged.
            Parametrizacao.UpdateUltimoNsuRetSefaz("000000000000123");
            var lida = Parametrizacao.Consulta();
            Assert.Equal("11222333000181", lida.CnpjEmpresa);
            Assert.Equal(Ambiente.Conexao, lida.StringConexaoLoja);
            Assert.Equal("000000000000123", lida.UltimoNsuRetSefaz);
            // The certificate bytes must come back identical to what was inserted.
            Assert.Equal(cert, lida.CertDig);
            // A freshly built ConfigGeral must read the same stored row.
            Assert.Equal(lida.CnpjEmpresa, new ConfigGeral().Parametrizacao.CnpjEmpresa);
        }

        [Fact]
        public void Certificado_ValidoAbreAJanelaPrincipal()
        {
            Parametrizar(Ambiente.Certificado(DateTime.Now.AddDays(-1), DateTime.Now.AddYears(1)));
            Assert.True(Validar());
        }

        [Fact]
        public void Certificado_AusenteVencidoOuSenhaErradaLevaAParametrizacao()
        {
            Parametrizacao.Delete();
            // With no row stored at all, the check fails before any certificate is looked at.
            Assert.False(new ConfigGeral().ValidarDados(false));
            Parametrizar(null);
            Assert.False(Validar());
            // The certificate ran from two years ago to yesterday, so it has expired.
            Parametrizar(Ambiente.Certificado(DateTime.Now.AddYears(-2), DateTime.Now.AddDays(-1)));
            Assert.False(Validar());
            // A valid certificate with a password that cannot open it must also fail.
            Parametrizar(Ambiente.Certificado(DateTime.Now.AddDays(-1), DateTime.Now.AddYears(1)), "errada");
            Assert.False(Validar());
        }

        [Fact]
        public void ComConexao_PassosDoSqlServerChegamAConexao()
        {
            Parametrizar(Ambiente.Certificado(DateTime.Now.AddDays(-1), DateTime.Now.AddYears(1)));
            // With InitConfig.json present, the constructor goes on to the SQL Server steps, which
            // Validar's tests skip by deleting the file.
            Max.Desktop.Utils.InitConfig.SerializarInitConfig(new Max.Desktop.Utils.InitConfig { NumeroLoja = 1, NumeroTerminal = 1, QtdRequisicao = 19, DuranteMinutos = 60, StringConexao = Ambiente.Conexao });
            // Port 1 with a one-second timeout makes the connection fail fast, and the error
            // dialog it raises is recorded and cancelled.
            var modais = Ambiente.ComModais(() => new ConfigGeral());
            // The constructor has already copied the connection string into DAL before the
            // connection fails.
            Assert.Equal(Ambiente.Conexao, EvveTia.Classes.AcessoDados.DAL.StringConnection);
            Assert.Contains(modais, m => m.Contains("Erro: "));
        }

        [Fact]
        public void FrmParametrizacao_GravaSoComCertificadoQueAbre()
        {
            Parametrizacao.Delete();
            var arquivo = Path.Combine(Ambiente.Pasta, "a1.pfx");
            File.WriteAllBytes(arquivo, Ambiente.Certificado(DateTime.Now.AddDays(-1), DateTime.Now.AddYears(1)));
            var frm = new FrmParametrizacao();
            frm.Show();
            Ambiente.Campo<TextBox>(frm, "txtCnpj").Text = "11222333000181";
            // The UF is typed in lowercase so that the stored "SP" shows the form upper-cases it.
            Ambiente.Campo<TextBox>(frm, "txtUF").Text = "sp";
            Ambiente.Campo<TextBox>(frm, "txtConexao").Text = Ambiente.Conexao;
            Ambiente.Campo<TextBox>(frm, "txtCertificado").Text = arquivo;
            Ambiente.Campo<TextBox>(frm, "txtSenha").Text = "errada";
            var salvar = Ambiente.Campo<Button>(frm, "btnSalvar");
            // A wrong password makes saving show at least one modal message, and no row is
            // written.
            Assert.NotEmpty(Ambiente.ComModais(salvar.PerformClick));
            Assert.Null(Parametrizacao.Consulta());

            Ambiente.Campo<TextBox>(frm, "txtSenha").Text = "123";
            // This click runs without the modal timer, so a successful save must finish without
            // opening a modal window.
            salvar.PerformClick();
            var lida = Parametrizacao.Consulta();
            Assert.Equal("SP", lida.UF);
            Assert.Equal(Ambiente.Conexao, lida.StringConexaoLoja);
            Assert.Equal(File.ReadAllBytes(arquivo), lida.CertDig);
        }
    }
}
