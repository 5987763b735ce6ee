/*
 * Each call creates and disposes its own hash object, so calls share no state; the 20-byte digest
 * yields 40 characters.
 */
using System.Text;

namespace fvp3.Lic
{
    public static class HashUtils
    {
        /// <summary>Hex SHA-1 of the UTF-8 text.</summary>
        public static string SHA1(string text)
        {
            using (var sha = System.Security.Cryptography.SHA1.Create())
            {
                var sb = new StringBuilder();
                // X2 writes two upper-case digits per byte, so 10 becomes 0A.
                foreach (byte b in sha.ComputeHash(Encoding.UTF8.GetBytes(text))) sb.Append(b.ToString("X2"));
                return sb.ToString();
            }
        }
    }
}
