/*
 * Tests the main download window, whose Load starts an async loop that reaches SQL Server. Its
 * toolbar buttons stop the loop, hide the window to the tray, guard closing while work runs and
 * open the login and parametrization dialogs. Abrir installs a synchronization context that runs
 * posted continuations at once and keeps what they throw, so the loop's SqlException can be
 * asserted.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;
using Max.Desktop.Forms;
using Xunit;

namespace Max.Tests
{
    public class JanelaPrincipalTests
    {
        public JanelaPrincipalTests() => Ambiente.Iniciar();

        /// <summary>Records what the window's async void loop throws (Mono's Windows Forms context drops it).</summary>
        private sealed class Registro : SynchronizationContext
        {
            /// <summary>
            /// Collects the exceptions thrown by continuations posted through this context.
            /// </summary>
            public readonly List<Exception> Erros = new List<Exception>();
            public override void Post(SendOrPostCallback d, object estado)
            {
                // The callback runs inline on the posting thread instead of being queued, so its
                // exception is caught here.
                try { d(estado); } catch (Exception e) { Erros.Add(e); }
            }
        }

        /// <summary>Opens the main window; its Load starts the loop.</summary>
        private static FrmDownloadXmlNFe Abrir(List<Exception> erros)
        {
            var frm = new FrmDownloadXmlNFe();
            var registro = new Registro();
            // Set before Show, so the awaits started by Load capture this context.
            SynchronizationContext.SetSynchronizationContext(registro);
            frm.Show();
            // Pumps for up to 5 s, stopping at the first recorded error.
            Ambiente.Esperar(5000, () => registro.Erros.Count > 0);
            erros.AddRange(registro.Erros);
            return frm;
        }

        [Fact]
        public void IniciarEParar_OLacoChegaAoSqlServerEPara()
        {
            var erros = new List<Exception>();
            var frm = Abrir(erros);
            Assert.Contains(erros, e => e is System.Data.SqlClient.SqlException);
            // The loop's failure leaves the window marked active until the stop button clears the
            // flag.
            Assert.True(Ambiente.Campo<bool>(frm, "ativo"));
            Ambiente.Campo<ToolStripButton>(frm, "btnParar").PerformClick();
            Assert.False(Ambiente.Campo<bool>(frm, "ativo"));
        }

        [Fact]
        public void OcultarESair_VaiParaABandejaESoFechaParado()
        {
            var frm = Abrir(new List<Exception>());
            // Puts the window in Normal state before hiding it to the tray.
            frm.WindowState = FormWindowState.Normal;
            Ambiente.Campo<ToolStripButton>(frm, "btnOcultar").PerformClick();
            Assert.False(frm.Visible);
            Assert.True(Ambiente.Campo<NotifyIcon>(frm, "notifyIcon1").Visible);

            var sair = Ambiente.Campo<ToolStripButton>(frm, "btnFechar");
            // Exiting while the loop runs shows the "Clique em parar" message. After stopping,
            // exiting shows a different message and still leaves the window open.
            Assert.Contains(Ambiente.ComModais(sair.PerformClick), m => m.Contains("Clique em parar"));
            Ambiente.Campo<ToolStripButton>(frm, "btnParar").PerformClick();
            Assert.Contains(Ambiente.ComModais(sair.PerformClick), m => m.Contains("Aguarde o importador"));
            Assert.False(frm.IsDisposed);
        }

        [Fact]
        public void Configurar_AbreLoginDepoisParametrizacao()
        {
            var frm = Abrir(new List<Exception>());
            var modais = Ambiente.ComModais(Ambiente.Campo<ToolStripButton>(frm, "btnFrmConfig").PerformClick,
                f => f is FrmLoginSync ? DialogResult.OK : DialogResult.Cancel);
            Assert.StartsWith("FrmLoginSync", modais[0]);
            Assert.StartsWith("FrmParametrizacao", modais[1]);
            // On the second click the login is cancelled, so it is the only window opened.
            Assert.Single(Ambiente.ComModais(Ambiente.Campo<ToolStripButton>(frm, "btnFrmConfig").PerformClick));
        }
    }
}
