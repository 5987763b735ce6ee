/*
 * Encrypts and decrypts strings with AES and carries the result as Base64 text. Each call rebuilds
 * the algorithm through Algoritmo, and Decrypt reverses Encrypt because both derive the same key
 * and IV. Null or empty input comes back unchanged from both.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace DalviZa
{
    /// <summary>Encrypts the connection strings the program stores (AES, Base64 text).</summary>
    public static class Cripto
    {
        private static readonly byte[] Sal = Encoding.ASCII.GetBytes("DalviZa.Cripto");

        private static SymmetricAlgorithm Algoritmo()
        {
            var aes = Aes.Create();
            // Key and IV come from one PBKDF2 stream read in order: the first 32 bytes are the key
            // (AES-256) and the next 16 are the IV.
            var chave = new Rfc2898DeriveBytes("DalviZa.Db", Sal, 1000);
            aes.Key = chave.GetBytes(32);
            aes.IV = chave.GetBytes(16);
            return aes;
        }

        public static string Encrypt(string texto)
        {
            if (string.IsNullOrEmpty(texto)) return texto;
            using (var aes = Algoritmo())
            using (var enc = aes.CreateEncryptor())
            {
                var dados = Encoding.UTF8.GetBytes(texto);
                return Convert.ToBase64String(enc.TransformFinalBlock(dados, 0, dados.Length));
            }
        }

        public static string Decrypt(string texto)
        {
            if (string.IsNullOrEmpty(texto)) return texto;
            using (var aes = Algoritmo())
            using (var dec = aes.CreateDecryptor())
            {
                // FromBase64String throws FormatException on text that is not Base64.
                var dados = Convert.FromBase64String(texto);
                return Encoding.UTF8.GetString(dec.TransformFinalBlock(dados, 0, dados.Length));
            }
        }
    }
}
