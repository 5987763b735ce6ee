/*
 * Loads the store's settings and pushes them into static properties and into the data layers'
 * static connection settings, so other code can read them once a ConfigGeral has been built. The
 * constructor runs BuscarConfig. It stops at the first missing piece (the parametrisation, the
 * JSON config or its connection string). Otherwise it loads the NFe config, the store data and the
 * certificate, then clamps the download limits. ValidarDados checks the parametrisation and the
 * certificate, and Program uses its result to choose which form to open.
 */
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas.NFE;
using System;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using DalviZa;
using Max.Desktop.Dados;
using DalviZa.Db;

namespace Max.Desktop.Utils
{
    /// <summary>
    /// Classe encapsulada: Busca as configurações gerais do sistema.
    /// </summary>
    public class ConfigGeral
    {
        /// <summary>
        /// Retorna os valores da Configuração da Loja
        /// </summary>
        public static InitConfig Config { get; private set; }
        
        /// <summary>
        /// Configurações da NFE
        /// </summary>
        public static NFeConfig NFeConfig { get; private set; }

        /// <summary>
        /// Parametrização do cliente
        /// </summary>
        public Parametrizacao Parametrizacao { get; private set; }

        /// <summary>
        /// Configurações da Loja
        /// </summary>
        public static EmpresaNf Loja { get; private set; }

        /// <summary>
        /// Certificado digital válido
        /// </summary>
        public static X509Certificate2 CertificadoDigital { get; private set; }

        /// <summary>
        /// Everything loads here. The static properties keep the values from an earlier instance
        /// when a later load stops early.
        /// </summary>
        public ConfigGeral()
        {
            BuscarConfig();
        }

        /// <summary>
        /// Busca as configurações padrões do sistema
        /// </summary>
        private void BuscarConfig()
        {
            try
            {
                // Without a parametrisation nothing else loads, and ValidarDados then fails on its
                // first check.
                Parametrizacao = Parametrizacao.Consulta();
                if (Parametrizacao == null) return;

                Config = InitConfig.DeserializeInitConfig();
                if (Config == null) return;
                // A missing or empty connection string stops the load before any static connection
                // setting changes.
                if (string.IsNullOrEmpty(Config.StringConexao)) return;
                
                Geral.UsaReplicSiteConv = false;
                EvveTia.Classes.AcessoDados.DAL.StringConnection = Config.StringConexao;
                DataBaseHelper.UrlBanco = Config.StringConexao;
                DataBaseHelper._conexoesReplicacoes = ConexaoReplicacao.GetListConexaoReplic();

                EvveTia.Classes.Geral.Geral.NumeroLoja = Config.NumeroLoja;
                
                GerenciadorStatico.NumeroLoja = Config.NumeroLoja;
                NFeConfig = NFeConfig.Config(Config.NumeroLoja, Config.NumeroTerminal) ;
                Loja = EmpresaNf.GetFindEmpresa(Config.NumeroLoja);
                BuscaCertificadoDigital();

                // Errors while saving the corrected limits are ignored, and the corrected values
                // stay in memory.
                try
                {
                    // Out-of-range values fall back to the maximum: a QtdRequisicao of 0 or 25
                    // becomes 19 while 10 is kept, and a DuranteMinutos outside 1..60 becomes 60.
                    // Each change is written to the JSON file and to the config table.
                    if (Config.QtdRequisicao < 1 || Config.QtdRequisicao > 19)
                    {
                        Config.QtdRequisicao = 19;
                        InitConfig.SerializarInitConfig(Config);
                        DataBaseExtensoes.GravarConfigGeral("W_XML_DOWNLOAD_QTD", Config.QtdRequisicao.ToString());
                    }
                    if (Config.DuranteMinutos < 1 || Config.DuranteMinutos > 60)
                    {
                        Config.DuranteMinutos = 60;
                        InitConfig.SerializarInitConfig(Config);
                        DataBaseExtensoes.GravarConfigGeral("W_XML_DOWNLOAD_A_CADA_MINUTOS", Config.DuranteMinutos.ToString());
                    }
                }
                catch { }
            }
            catch (Exception ex)
            {
                // Any other failure is shown to the user, and the remaining steps are skipped.
                MessageBox.Show("Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        /// <summary>
        /// Valida se todas configurações necessárias foram preenchidas corretamente
        /// </summary>
        /// <returns></returns>
        public bool ValidarDados(bool exibirMensagem = true)
        {
            // The checks run in order and only the first failure is reported; with exibirMensagem
            // false the result comes back without a message box.
            if (Parametrizacao == null)
            {
                if (exibirMensagem)
                    MessageBox.Show("Parametrização não configurada!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }
            else if (CertificadoDigital == null)
            {
                if (exibirMensagem)
                    MessageBox.Show("Certificado não configurado!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }
            else if (CertificadoDigital.NotAfter < DateTime.Now)
            {
                // The certificate is loaded without an expiry check, so expiry is caught here by
                // comparing NotAfter with the current time.
                if (exibirMensagem)
                    MessageBox.Show($"Data de validade Certificado '{CertificadoDigital.NotAfter.ToString("dd/MM/yyyy")}' expirada!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Busca o certificado digital válido
        /// </summary>
        private void BuscaCertificadoDigital()
        {
            if (Parametrizacao == null)
            {
                CertificadoDigital = null;
                return;
            }

            // Passing false makes a broken file or a wrong password return null silently, which
            // ValidarDados then reports as a missing certificate.
            CertificadoDigital = Util.ValidaArquivoCertDigital(Parametrizacao.CertDig, Parametrizacao.SenhaCertDig, false);
        }
    }
}
