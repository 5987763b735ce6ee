using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace EvveTia.Classes.Config
{
    /// <summary>
    /// Symmetric encryption of the SQL sent for replication and of stored settings (AES, key derived
    /// from a fixed phrase of this class), and the SHA-1 of passwords as the Usuario table holds them.
    /// </summary>
    public static class Criptografia
    {
        private static readonly byte[] Chave = new Rfc2898DeriveBytes("EvveTia.Criptografia", Encoding.UTF8.GetBytes("EvveTia-Config"), 1000).GetBytes(48);

        public static string EncryptPassword(string texto) => Convert.ToBase64String(Transformar(Encoding.UTF8.GetBytes(texto ?? ""), true));

        public static string DecryptPassword(string texto) => Encoding.UTF8.GetString(Transformar(Convert.FromBase64String(texto ?? ""), false));

        /// <summary>SHA-1 of the UTF-8 text as dash-separated hex pairs ("A9-4A-...").</summary>
        public static string CriptografarSHA1(string senha)
        {
            using (var sha = SHA1.Create())
                return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(senha ?? "")));
        }

        private static byte[] Transformar(byte[] dados, bool cifrar)
        {
            using (Aes aes = Aes.Create())
            {
                aes.Key = Chave.Take(32).ToArray();
                aes.IV = Chave.Skip(32).ToArray();
                using (ICryptoTransform t = cifrar ? aes.CreateEncryptor() : aes.CreateDecryptor())
                    return t.TransformFinalBlock(dados, 0, dados.Length);
            }
        }
    }
}
