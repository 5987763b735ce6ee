/*
 * Appends one tab-separated line (time, action, user, screen, code, description) to a daily file
 * in a Log folder under the program's base directory, creating the folder first if needed.
 */
using System;
using System.IO;

namespace EvveTia
{
    /// <summary>Log of user actions: one line per action in Log\Sistema_yyyyMMdd.txt beside the program.</summary>
    public static class LogSistema
    {
        public static void GravaLog(string acao, string usuario, string tela, string descricao, int codigo)
        {
            // I/O and permission errors are swallowed, so a failed log write does not reach the
            // caller.
            try
            {
                var pasta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log");
                Directory.CreateDirectory(pasta);
                File.AppendAllText(Path.Combine(pasta, "Sistema_" + DateTime.Now.ToString("yyyyMMdd") + ".txt"),
                    $"{DateTime.Now:dd/MM/yyyy HH:mm:ss}\t{acao}\t{usuario}\t{tela}\t{codigo}\t{descricao}{Environment.NewLine}");
            }
            catch (IOException) { }
            catch (UnauthorizedAccessException) { }
        }
    }
}
