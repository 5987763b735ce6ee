// Stand-in for the outside PBM integration library: the symmetric encryption it offers for the SQL
// that 039 stores for replication. A working pair (AES, key derived from a fixed phrase of this stand-in).
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace PBM
{
    public static class Criptografia
    {
        private static readonly byte[] Chave = new Rfc2898DeriveBytes("PBM.Criptografia", Encoding.UTF8.GetBytes("PBM-stand-in"), 1000).GetBytes(48);

        public static string EncryptPassword(string texto)
        {
            return Convert.ToBase64String(Transformar(Encoding.UTF8.GetBytes(texto), true));
        }

        public static string DecryptPassword(string texto)
        {
            return Encoding.UTF8.GetString(Transformar(Convert.FromBase64String(texto), false));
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
