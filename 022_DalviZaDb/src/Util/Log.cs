/*
 * Appends one line per logged exception to a file named for the current day, in a Log folder under
 * the program's base directory.
 */
using System;
using System.IO;

namespace DalviZa.Util
{
    /// <summary>Writes errors to Log\yyyyMMdd.txt beside the program.</summary>
    public static class Log
    {
        public static void GerarLog(Exception ex, string origem, string metodo)
        {
            // The folder is created if absent, and the full ex.ToString() is written with its
            // stack trace. I/O and permission failures are swallowed.
            try
            {
                var pasta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log");
                Directory.CreateDirectory(pasta);
                File.AppendAllText(Path.Combine(pasta, DateTime.Now.ToString("yyyyMMdd") + ".txt"),
                    $"{DateTime.Now:dd/MM/yyyy HH:mm:ss} {origem}.{metodo}: {ex}{Environment.NewLine}");
            }
            catch (IOException) { }
            catch (UnauthorizedAccessException) { }
        }
    }
}
