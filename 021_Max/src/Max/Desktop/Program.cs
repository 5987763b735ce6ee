using System;
using System.Windows.Forms;
using System.IO;
using Max.Desktop.Forms;
using Max.Desktop.Utils;
using System.Diagnostics;

namespace Max.Desktop
{
    /// <summary>
    /// Classe encapsulada: Ponto de entrada principal para o aplicativo.
    /// </summary>
    static class Program
    {
        /// <summary>
        /// Ponto de entrada principal para o aplicativo.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // Counts every running process with this executable's name, including this one, so a
            // second copy sees a length of 2 and stops before touching config or the database.
            var processName = Process.GetCurrentProcess().ProcessName;
            var processByName = Process.GetProcessesByName(processName);
            if(processByName.Length > 1 || OutraInstancia(Path.GetFileName(Application.ExecutablePath)))
            {
                MessageBox.Show("Não é possível abrir duas instâncias deste programa!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                Application.Exit();
            }
            else
            {
                
                // Resolved against the current working directory, the same relative path
                // InitConfig reads and writes, so launching from another folder looks for a
                // different file.
                if (!File.Exists("InitConfig.json"))
                {
                    MessageBox.Show("Arquivo de configuração não encontrado!", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    var frmCfgBanco = new Forms.FrmInitConfig();
                    frmCfgBanco.ShowDialog();
                }

                // Constructing ConfigGeral loads everything into static properties that later code
                // reads directly; it must run before either form opens.
                var config = new ConfigGeral();
                if (!config.ValidarDados(true))
                {
                    // Any failed check (no parametrization, no certificate, expired certificate)
                    // sends the user to the parametrization screen instead of the download screen.
                    Application.Run(new Forms.FrmParametrizacao());
                }
                else
                    Application.Run(new Forms.FrmDownloadXmlNFe(config));
            }
        }

        /// <summary>
        /// Under Mono every other process is named after the runtime ("mono-sgen"), so the name
        /// check above only finds this one: there another Mono process counts as a copy when its
        /// command line (/proc/&lt;id&gt;/cmdline, absent on Windows) names the same program file.
        /// </summary>
        internal static bool OutraInstancia(string arquivo)
        {
            var atual = Process.GetCurrentProcess().Id;
            foreach (var p in Process.GetProcesses())
            {
                try
                {
                    var cmd = "/proc/" + p.Id + "/cmdline";
                    var args = p.Id != atual && File.Exists(cmd) ? File.ReadAllText(cmd).Split('\0') : new string[1];
                    if (Path.GetFileName(args[0] ?? "").StartsWith("mono") && Array.Exists(args, a => Path.GetFileName(a) == arquivo))
                        return true;
                }
                catch { }
            }
            return false;
        }
    }
}
