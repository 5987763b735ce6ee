using System;
using System.Security.Cryptography;
using System.Text;

namespace FormModeler_Dotnet.Secret
{
    /// <summary>Device key: an MD5 of this machine's name, processor count and OS, as hex.</summary>
    class GenerateHWID
    {
        public static string generateKey()
        {
            string id = Environment.MachineName + "|" + Environment.ProcessorCount + "|" + Environment.OSVersion;
            using (MD5 md5 = MD5.Create())
            {
                return BitConverter.ToString(md5.ComputeHash(Encoding.UTF8.GetBytes(id))).Replace("-", "");
            }
        }
    }
}
