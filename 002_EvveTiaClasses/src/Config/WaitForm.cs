/*
 * Shows a frmWait dialog on its own background thread, so the calling thread can keep working.
 * Calls go in this order: construct, WaitStart, optionally set Title, then WaitStop. Title needs
 * the form created after WaitStart and passes the text to the dialog's thread through Invoke;
 * WaitStop aborts that thread.
 */
using System;
using System.Threading;
using System.Windows.Forms;

namespace EvveTia.Classes.Config
{
    public class WaitForm
    {
        private readonly Thread tFrmAguarde;

        private frmWait frmTemp;

        public WaitForm()
        {
            Application.DoEvents();
            // As a background thread it does not keep the process alive if WaitStop is never
            // called.
            tFrmAguarde = new Thread(CarregaFormAguarde)
            {
                IsBackground = true
            };
        }

        public void WaitStart()
        {
            tFrmAguarde.Start();
            // The one-second pause gives the new thread time to create frmTemp before Title is
            // set.
            Thread.Sleep(1000);
        }
        public void WaitStop()
        {
            tFrmAguarde.Abort();
        }
        public string Title
        {
            set
            {
                try
                {
                    frmTemp.Invoke(new MethodInvoker(delegate
                    {
                        frmTemp.lblTexto.Text = value;

                        frmTemp.Refresh();
                    }));
                }
                catch (Exception ex)
                {
                    frmTemp.Close();
                    frmTemp.Dispose();
                    MessageBox.Show("Erro ao Executar!!! Descrição do Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        private void CarregaFormAguarde()
        {
            try
            {
                frmTemp = new frmWait();
                frmTemp.ShowDialog();
            }
            catch
            {
            }
        }

    }
}
