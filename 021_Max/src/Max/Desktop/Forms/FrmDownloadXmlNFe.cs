/*
 * Runs a tray window that downloads NF-e XML documents on a repeating schedule and imports them.
 * Loading the form starts btnIniciarBusca_Click, which loops while ativo is true: it waits out any
 * recorded block and the spacing since the last run, calls Importar, stores the run time, then
 * sleeps. Importar gathers keys from the database and from the NFe Destinadas webservice and
 * passes each list to DownloadXml, which fetches and stores every key not yet imported. The flags
 * ativo and podeFechar decide when the loop stops and when the form may close, and SetarInfoLista
 * reports progress on lblInfo.
 */
using EvveTia.Classes.Geral;
using EvveTia.Classes.Notas;
using EvveTia.Classes.Produtos;
using DalviZa.Db;
using Max.Desktop.Dados;
using Max.Desktop.Processos;
using Max.Desktop.Properties;
using Max.Desktop.Utils;
using Max.Desktop.Utils.Cartao;
using NFeLib.NFE.BaseNF;
using NFeLib.NFE.BaseNF.Servicos.DistribuicaoDFe;
using NFeLib.NFE.Utils;
using NFeLib.NFE.WebServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows.Forms;
using ParamDowXmlNFe = NFeLib.NFE.Utils.ParamDowXmlNFe;

namespace Max.Desktop.Forms
{
    public partial class FrmDownloadXmlNFe : Form
    {

        /// <summary>
        /// Static, so every instance shares it; Importar replaces it at the start of each run, and
        /// the config dialog replaces it after editing.
        /// </summary>
        private static ConfigGeral _configGeral;
        /// <summary>
        /// FormClosing cancels every close while this is false; it becomes true when the loop ends,
        /// during a block, or after an error.
        /// </summary>
        private bool podeFechar = false;
        /// <summary>
        /// Checked only at the top of the loop, so clearing it takes effect after the current
        /// import and the trailing wait finish.
        /// </summary>
        private bool ativo = true;

        public FrmDownloadXmlNFe()
        {
            InitializeComponent();
        }


        public FrmDownloadXmlNFe(ConfigGeral configGeral)
        {
            InitializeComponent();
            var frmLogin = new FrmLoginSync();
            // The login is never shown here, so its result is always None; under Mono an Exit before
            // Application.Run ends the coming message loop at once, so it only runs while a loop runs.
            if (frmLogin.DialogResult != DialogResult.OK && Application.MessageLoop) Application.Exit();
            // Used only until the first Importar, which builds a new ConfigGeral before reading
            // it.
            _configGeral = configGeral;
        }

        #region EVENTOS

        private void FrmDownloadXmlNFe_Load(object sender, EventArgs e)
        {
            // The ?. covers a null entry assembly, which leaves only the prefix text in the title.
            var loadVersion = Assembly.GetEntryAssembly()?.GetName().Version.ToString();
            Text = "Download Xml NF-e - " + loadVersion;
            // Calling the async void handler directly starts the scheduler; Load returns at the
            // handler's first await.
            btnIniciarBusca_Click(btnIniciarBusca, null);
        }

        private void FrmDownloadXmlNFe_Resize(object sender, EventArgs e)
        {
            // Minimizing hides the window so that only the tray icon remains; double-clicking the
            // icon brings the window back.
            if (WindowState != FormWindowState.Minimized) return;
            Hide();
            notifyIcon1.Visible = true;
        }

        private void NotifyIcon1_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            try
            {
                Show();
                WindowState = FormWindowState.Normal;
                notifyIcon1.Visible = false;
            }
            catch (Exception exception)
            {
                var msgErro = exception.Message;
            }
        }

        #endregion

        #region IMP/EXP XML (SEFAZ)

        private async Task Importar()
        {
            try
            {
                // Rebuilt on each run so that settings saved from the config dialog apply without
                // a restart.
                _configGeral = new ConfigGeral();

                if (_configGeral.ValidarDados(false))
                {
                    // Keys stored locally are retried first; keys already imported are skipped
                    // inside DownloadXml.
                    List<string> lstChavesNFe = new NotaDestinadaServico(_configGeral.Parametrizacao.NumeroLoja).NFeDestinadasUltimos90Dias();
                    if (lstChavesNFe.Count > 0)
                    {
                        await DownloadXml(lstChavesNFe,"Banco de Dados");
                    }

                    var lstNFeDestinadas = DownloadNFeDestinadas();

                    // The ?. makes a null result (an error or an empty reply) compare as false, so
                    // nothing is downloaded.
                    if (lstNFeDestinadas?.Count > 0)
                    {
                       // Only summaries whose cSitNFe is "1" are downloaded.
                       await  DownloadXml(lstNFeDestinadas.Where(x => x.cSitNFe == "1").Select(x => x.chNFe).ToList(), "Webservice NFe Destinadas");
                    }
                }
            }
            catch (Exception ex)
            {
                LogErros.GravarLogErros("Importar", ex.Message);
            }
        }

        private List<resNFe> DownloadNFeDestinadas()
        {
            SetarInfoLista("Aguarde Conectando ao Webservice NFeDestinadas...");
            var msgErro = string.Empty;
            // The query starts from the last NSU saved, so each call asks only for documents after
            // the previous reply.
            var oImportarNFeDestinadas = new ImportarNFeDestinadas(_configGeral.Parametrizacao, ConfigGeral.CertificadoDigital, _configGeral.Parametrizacao.UltimoNsuRetSefaz);
            oImportarNFeDestinadas.Importar();
            if (oImportarNFeDestinadas.GetErros.Length > 0)
            {
                LogErros.GravarLogErros("0", msgErro);
                return null;
            }

            if (oImportarNFeDestinadas.ListaNFeDest == null || oImportarNFeDestinadas.ListaNFeDest.Count == 0) return null;
            SetarInfoLista("Gravando NFe Destinadas...");
            var servNotaDestinada = new NotaDestinadaServico(_configGeral.Parametrizacao.NumeroLoja);
            // Saving comes before the NSU update, so if Gravar throws, the NSU stays where it was
            // and the same documents are requested again next run.
            servNotaDestinada.Gravar(oImportarNFeDestinadas.ListaNFeDest, _configGeral.Parametrizacao.Replicacao);
            Parametrizacao.UpdateUltimoNsuRetSefaz(oImportarNFeDestinadas.GetUltimoNsuRetornado);
            return oImportarNFeDestinadas.ListaNFeDest;
        }

        private async Task DownloadXml(List<string> lstChaveNFe,string tipo)
        {
            NFeEntradaServico servicoNFeEntrada;
            try
            {
                // The product barcodes and the CFOP table are loaded once per key list; if loading
                // fails, nothing in the list is downloaded.
                var cadProdutos = Produto.GetListCodBarra();
                var cadCfop = CfopVinculoNF.GetCadCFOP();
                servicoNFeEntrada = new NFeEntradaServico(cadProdutos, cadCfop);
                cadProdutos = null;
                cadCfop = null;
            }
            catch (Exception ex)
            {
                LogErros.GravarLogErros("DownloadCarregarCad", ex.Message);
                return;
            }

            var iQtdDownload = 0;
            // The first two digits of the store's city code are parsed as an Estado value; for
            // example, a code 1234567 gives "12", and that member's name becomes CodigoUf.
            var codUF = ((Estado)Enum.Parse(typeof(Estado), ConfigGeral.Loja.CodCidade.ToString().Substring(0, 2))).ToString();
            foreach (var chaveNFe in lstChaveNFe)
            {
                // Counted before the already-imported check, so skipped keys still advance the "x
                // de y" progress.
                iQtdDownload++;
                SetarInfoLista(tipo + " - Download Xml NFe " + iQtdDownload + " de " + lstChaveNFe.Count);

                //Verifica Se a Nota Ja foi Importada
                if (NfEntradaCab.GetExistChaveNfe(chaveNFe)) continue;
                var paramDowXmlNFe = new ParamDowXmlNFe { ChaveNFe = chaveNFe, CnpjEmpresa = ConfigGeral.Loja.Cnpj, CodigoUf = codUF, TipoAmbiente = ConfigGeral.NFeConfig.TipoAmbiente, CertificadoDigital = ConfigGeral.CertificadoDigital };
                var oDowloadXmlNFe = new DownloadXmlNFe(paramDowXmlNFe);

                await oDowloadXmlNFe.Download();

                // After the status is updated for 650 or 653, the key still goes on to the XML
                // check below.
                if (oDowloadXmlNFe.Status == 650 || oDowloadXmlNFe?.Status == 653)
                {
                    NotaDestinadaServico.AtualizarStatusNFe(chaveNFe);
                }
                else if (oDowloadXmlNFe.Status == 656)
                {
                    // Saving the time of the 656 reply makes the scheduler hold off the next run;
                    // the remaining keys in this list are abandoned.
                    DataBaseExtensoes.GravarConfigGeral("W_XML_DOWNLOAD_BLOQUEADO_DATA", DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"));
                    return;
                }
                else if (oDowloadXmlNFe.GetErros.Length > 0)
                {
                    LogErros.GravarLogErros(chaveNFe, oDowloadXmlNFe.GetErros);
                    continue;
                }

                if (oDowloadXmlNFe.XmlRetornoSefaz == null) continue;
                try
                {
                    // The database record is written before the file; a failure in either is
                    // logged and the loop moves on to the next key.
                    servicoNFeEntrada.Gravar(oDowloadXmlNFe.XmlRetornoSefaz);
                    string nomeRetornoNFe = chaveNFe + "-procNFe.xml";
                    Util.SalvarXmlDisco(oDowloadXmlNFe.XmlRetornoSefaz, nomeRetornoNFe);
                }
                catch (Exception ex)
                {
                    LogErros.GravarLogErros(chaveNFe, ex.Message);
                }
                paramDowXmlNFe = null;
            }
            SetarInfoLista("EM ESPERA...");
        }

        #endregion

        private async void btnIniciarBusca_Click(object sender, EventArgs e)
        {
            // TryParse leaves 0 when a setting is missing or not a number, which triggers the
            // defaults below.
            int.TryParse(DataBaseExtensoes.GetConfiguracaoGeral("W_XML_DOWNLOAD_QTD"), out int qtdDownloadConfigurado);
            int.TryParse(DataBaseExtensoes.GetConfiguracaoGeral("W_XML_DOWNLOAD_A_CADA_MINUTOS"), out int downloadACadaMinutos);
            string dataUltDownload = DataBaseExtensoes.GetConfiguracaoGeral("W_XML_DATA_ULT_DOWNLOAD");
            if (qtdDownloadConfigurado==0)
            {
                qtdDownloadConfigurado =19 ;
                DataBaseExtensoes.GravarConfigGeral("W_XML_DOWNLOAD_QTD", qtdDownloadConfigurado.ToString());
            }
            // With the interval at least equal to the quantity, the integer delay below is at
            // least 1 minute.
            if (downloadACadaMinutos == 0 || downloadACadaMinutos < qtdDownloadConfigurado)
            {
                downloadACadaMinutos = 60;
                DataBaseExtensoes.GravarConfigGeral("W_XML_DOWNLOAD_A_CADA_MINUTOS", downloadACadaMinutos.ToString());
            }
            try
            {
                ativo = true;
                podeFechar = false;
                while (ativo)
                {
                    // Once a block time is stored, it parses on every pass; the wait only happens
                    // within 61 minutes of it.
                    bool isBloqueado = DateTime.TryParse(DataBaseExtensoes.GetConfiguracaoGeral("W_XML_DOWNLOAD_BLOQUEADO_DATA"), out DateTime dataUltBloquerio);
                    if (isBloqueado)
                    {
                        btnIniciarBusca.Enabled = false;
                        btnFechar.Enabled = true;
                        btnFrmConfig.Enabled = true;
                        podeFechar = true;
                        var timeSpan = DateTime.Now.Subtract(dataUltBloquerio);
                        var tempoBloqueio = 3660000; // 61 Minutos passados em Milessegundos
                        if (timeSpan.TotalMilliseconds < tempoBloqueio)
                        {
                            // Minutes is the minutes component only, so a remainder of 30.5
                            // minutes shows 30.
                            SetarInfoLista("BLOQUEADO POR CONSUMO INDEVIDO... AGUARDE: " + TimeSpan.FromMilliseconds(tempoBloqueio - timeSpan.TotalMilliseconds).Minutes.ToString() + " Minutos(Inicia Automaticamente)");
                            await Task.Delay(TimeSpan.FromMilliseconds(tempoBloqueio - timeSpan.TotalMilliseconds));
                        }
                    }
                    // Integer division: 60 minutes over 19 downloads gives a pause of 3 minutes.
                    var delay = downloadACadaMinutos/ qtdDownloadConfigurado;
                    
                    // dataUltDownload is updated after each run, so in practice this catch-up wait
                    // only matters on the first pass; for example, with the last run 1 minute ago
                    // and a delay of 3, it waits 2 minutes.
                    bool isDataUltDownload = DateTime.TryParse(dataUltDownload, out DateTime dataUltDown);
                    if (isDataUltDownload)
                    {
                        var timeSpan = DateTime.Now.Subtract(dataUltDown);
                        var delayMillisegundos = delay * 60 * 1000;
                        if (timeSpan.TotalMilliseconds < delayMillisegundos)
                        {
                            await Task.Delay(TimeSpan.FromMilliseconds(delayMillisegundos - timeSpan.TotalMilliseconds));
                        }
                    }
                    // The buttons stay disabled across all passes and come back only when the loop
                    // ends or a block is found.
                    btnIniciarBusca.Enabled = false;
                    btnFechar.Enabled = false;
                    btnFrmConfig.Enabled = false;
                    await Importar();
                    dataUltDownload = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss");
                    DataBaseExtensoes.GravarConfigGeral("W_XML_DATA_ULT_DOWNLOAD", dataUltDownload);
                    SetarInfoLista("AGUARDANDO...");
                    await Task.Delay(TimeSpan.FromMinutes(delay));
                }
                btnIniciarBusca.Enabled = true;
                btnFechar.Enabled = true;
                btnFrmConfig.Enabled = true;
                podeFechar = true;
            }
            catch (Exception ex)
            {
                btnIniciarBusca.Enabled = true;
                SetarInfoLista(ex.Message);
                LogErros.GravarLogErros("0", ex.Message);
                // Setting ativo back to true means the restart below runs even if Parar had been
                // pressed.
                ativo = true;
                podeFechar = true;
                await Task.Delay(60000);
                // After one minute, a fresh handler call restarts the whole schedule and rereads
                // the settings.
                btnIniciarBusca_Click(btnIniciarBusca, null);
            }
        }

        /// <summary>
        /// Disables the whole form and shows a wait cursor when bloquear is true, and restores both
        /// when it is false.
        /// </summary>
        private void BloquearTela(bool bloquear)
        {
            var desbloquear = !bloquear;
            Enabled = desbloquear;
            Cursor = !desbloquear ? Cursors.WaitCursor : Cursors.Default;
            Focus();
            Refresh();
        }

        private void btnFrmConfig_Click(object sender, EventArgs e)
        {
            try
            {
                var frmLogin = new FrmLoginSync();
                // Parameters can only be edited after a successful login.
                if (frmLogin.ShowDialog() != DialogResult.OK) return;
                var frmParm = new FrmParametrizacao();
                frmParm.ShowDialog();

                // Reloaded so the form holds the values just saved.
                _configGeral = new ConfigGeral();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Erro " + ex.Message, @"Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void btnOcultar_Click(object sender, EventArgs e)
        {
            // Minimizing triggers the Resize handler, which hides the window to the tray.
            this.WindowState = FormWindowState.Minimized;

        }

        public void SetarInfoLista(string valor)
        {
            // Invoke runs the update on the thread that owns the form and waits for it to finish,
            // so the label is updated correctly from any thread.
            Invoke((MethodInvoker)delegate ()
            {
                lblInfo.Text = valor;
                lblInfo.Refresh();
            });
        }

        private void btnParar_Click(object sender, EventArgs e)
        {
            // Only clears the flag; the buttons and podeFechar come back once the loop notices,
            // which can take up to one full delay.
            ativo = false;
        }

        private void btnFechar_Click(object sender, EventArgs e)
        {
            // Three states are handled: running; stopped but the loop has not yet exited
            // (podeFechar is still false); and finished.
            if (ativo)
            {
                MessageBox.Show(@"Clique em parar para desativar o importador antes de fechar.", @"Atenção", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else
            {
                if (!podeFechar)
                {
                    MessageBox.Show(@"Aguarde o importador terminar seu trabalhos. Pode demorar alguns minutos. Não force seu fechamento.", @"Atenção", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                else
                {
                    Close();
                } 
            }
        }

        private void FrmDownloadXmlNFe_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The close is cancelled whatever its reason, including the form's own Close call,
            // until podeFechar is true.
            if (!podeFechar)
            {
                e.Cancel = true;
            }
        }
    } 
}
