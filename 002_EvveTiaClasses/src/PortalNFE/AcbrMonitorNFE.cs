/*
 * Sends commands to an external monitor through files. A command is written as one line to
 * ENTNFE.TXT in a configured folder; the code then polls for SAINFE.TXT, reads it, deletes it and
 * judges it by marker text. Every public method follows this same write, wait, read, delete
 * sequence on the same two file names, so one command must finish before the next is written. On
 * failure the reply text is shown with Geral.Geral.Message.Show and false is returned.
 */
using System.IO;
using System.Threading;
using EvveTia.Classes.Geral;
using DalviZa.Util;

namespace EvveTia.Classes.PortalNFE
{
    public class AcbrMonitorNFE
    {
        /// <summary>
        /// Read once, when the class is first initialized. A later change to the configured folder
        /// does not reach the methods below.
        /// </summary>
        private static string DirAcbr = ConfiguracaoGeral.W_DIRETORIOACBR;

        /// <summary>
        /// Unlike the other methods, success here needs the first reply line to contain "OK:". A
        /// reply without the marker fails even if it contains no "ERRO:".
        /// </summary>
        public static bool TestaServico()
        {
            StreamWriter wr;
            wr = new StreamWriter(DirAcbr + @"\ENTNFE.TXT");
            wr.WriteLine("NFe.SetAmbiente(1)");
            wr.Close();
            // The wait's result is not checked. If no reply arrives in time, the StreamReader
            // constructor on the next line throws FileNotFoundException.
            AguardarResposta(DirAcbr + @"\SAINFE.TXT");
            StreamReader rd = new StreamReader(DirAcbr + @"\SAINFE.TXT");
            var msg = rd.ReadLine();
            rd.Close();
            // The reply file is deleted after reading. Because AguardarResposta only tests whether
            // the file exists, a leftover SAINFE.TXT would be taken as the reply to the next
            // command.
            File.Delete(DirAcbr + @"\SAINFE.TXT");
            // ReadLine returns null for an empty reply file, and Contains then throws
            // NullReferenceException.
            if (msg.Contains("OK:"))
                return true;
            else
            {
                Geral.Geral.Message.Show(msg);
                return false;
            }
        }

        public static bool EnviaXml(string Arquivo)
        {
            StreamWriter wr;
            wr = new StreamWriter(DirAcbr + @"\ENTNFE.TXT");
            wr.WriteLine("NFE.EnviarNFe(" + Arquivo + ",1,0,1)");
            wr.Close();
            AguardarResposta(DirAcbr + @"\SAINFE.TXT");
            StreamReader rd = new StreamReader(DirAcbr + @"\SAINFE.TXT");
            // The whole reply is read, so the markers below are found on any line, not just the
            // first.
            var msg = rd.ReadToEnd();
            rd.Close();
            File.Delete(DirAcbr + @"\SAINFE.TXT");
            // Success here means the reply contains neither "ERRO:" nor "REJEICAO:", the latter
            // compared in upper case so any casing of the word counts.
            if (!msg.ToUpper().Contains("REJEICAO:") && !msg.Contains("ERRO:"))
                return true;
            else
            {
                Geral.Geral.Message.Show(msg);
                return false;
            }
        }
        /// <summary>
        /// The path is placed between the parentheses as it is. The whole reply is searched, and
        /// any "ERRO:" makes the result false.
        /// </summary>
        public static bool AssinaXml(string Arquivo)
        {
            StreamWriter wr;
            wr = new StreamWriter(DirAcbr + @"\ENTNFE.TXT");
            wr.WriteLine("NFE.ASSINARNFE(" + Arquivo + ")");
            wr.Close();
            AguardarResposta(DirAcbr + @"\SAINFE.TXT");
            StreamReader rd = new StreamReader(DirAcbr + @"\SAINFE.TXT");
            var msg = rd.ReadToEnd();
            rd.Close();
            File.Delete(DirAcbr + @"\SAINFE.TXT");
            if (!msg.Contains("ERRO:"))
                return true;
            else
            {
                Geral.Geral.Message.Show(msg);
                return false;
            }
        }

        public static bool ValidaXml(string Arquivo)
        {
            StreamWriter wr;
            wr = new StreamWriter(DirAcbr + @"\ENTNFE.TXT");
            wr.WriteLine("NFE.VALIDARNFE(" + Arquivo + ")");
            wr.Close();
            AguardarResposta(DirAcbr + @"\SAINFE.TXT");
            StreamReader rd = new StreamReader(DirAcbr + @"\SAINFE.TXT");
            var msg = rd.ReadToEnd();
            rd.Close();
            File.Delete(DirAcbr + @"\SAINFE.TXT");
            if (!msg.Contains("ERRO:"))
                return true;
            else
            {
                Geral.Geral.Message.Show(msg);
                return false;
            }
        }

        public static bool ConsultaXml(string Chave)
        {
            StreamWriter wr;
            wr = new StreamWriter(DirAcbr + @"\ENTNFE.TXT");
            // Sends the status query for the key; only the first reply line is checked.
            wr.WriteLine("NFE.CONSULTARNFE(" + Chave + ")");
            wr.Close();
            AguardarResposta(DirAcbr + @"\SAINFE.TXT");
            StreamReader rd = new StreamReader(DirAcbr + @"\SAINFE.TXT");
            var msg = rd.ReadLine();
            rd.Close();
            File.Delete(DirAcbr + @"\SAINFE.TXT");
            if (!msg.Contains("ERRO:"))
                return true;
            else
            {
                Geral.Geral.Message.Show(msg);
                return false;
            }
        }

        public static bool CancelaXml(string Chave)
        {
            StreamWriter wr;
            wr = new StreamWriter(DirAcbr + @"\ENTNFE.TXT");
            wr.WriteLine("NFE.CANCELARNFE(" + Chave + ")");
            wr.Close();
            AguardarResposta(DirAcbr + @"\SAINFE.TXT");
            StreamReader rd = new StreamReader(DirAcbr + @"\SAINFE.TXT");
            // Only the first reply line is read here. An "ERRO:" that appears on a later line is
            // not seen and the call returns true.
            var msg = rd.ReadLine();
            rd.Close();
            File.Delete(DirAcbr + @"\SAINFE.TXT");
            if (!msg.Contains("ERRO:"))
                return true;
            else
            {
                Geral.Geral.Message.Show(msg);
                return false;
            }
        }

        public static bool EnviaEmail(string Email, string Arquivo)
        {
            StreamWriter wr;
            wr = new StreamWriter(DirAcbr + @"\ENTNFE.TXT");
            wr.WriteLine("NFE.EnviarEmail(" + Email + "," + Arquivo + ",1)");
            wr.Close();
            AguardarResposta(DirAcbr + @"\SAINFE.TXT");
            StreamReader rd = new StreamReader(DirAcbr + @"\SAINFE.TXT");
            // The address and file path are joined with a comma inside the command. The full reply
            // is scanned for "ERRO:".
            var msg = rd.ReadToEnd();
            rd.Close();
            File.Delete(DirAcbr + @"\SAINFE.TXT");
            if (!msg.Contains("ERRO:"))
                return true;
            else
            {
                Geral.Geral.Message.Show(msg);
                return false;
            }
        }

        /// <summary>
        /// Makes up to 361 existence checks (h from 0 to 360) one second apart, so it gives up
        /// after about six minutes and returns false.
        /// </summary>
        private static bool AguardarResposta(string NomeArq)
        {
            
            for (int h = 0; h <= 360; h++)
            {
                if (File.Exists(NomeArq))
                {
                    // The file can appear before the monitor has finished writing it, so the code
                    // waits one more second before the caller opens it.
                    Thread.Sleep(1000); //Aguarda o termino s de escrita
                    return true;
                }
                Thread.Sleep(1000);

            }
            return false;
        }
    }
}
