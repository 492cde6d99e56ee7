using System.Security.Cryptography;
using System.Text;

namespace PRIMOGetWeb.Utils.Lib
{
    public class WInfoDefinition
    {
        /// <summary>
        /// Calcola l'hash MD5 della stringa in ingresso in formato esadecimale minuscolo.
        /// </summary>
        /// <param name="input">Stringa da codificare</param>
        /// <returns>Hash esadecimale</returns>
        public static string CalculateMD5Hash(string input)
        {
            MD5 md5 = MD5.Create();
            // Non-ASCII characters are turned into '?' before hashing, so such strings can share a
            // hash.
            byte[] inputBytes = Encoding.ASCII.GetBytes(input);
            byte[] hash = md5.ComputeHash(inputBytes);

            StringBuilder sb = new StringBuilder();
            foreach (byte b in hash)
            {
                // "x2" writes two lowercase hex digits per byte, so the 16-byte MD5 digest always
                // yields 32 characters.
                sb.Append(b.ToString("x2"));
            }
            return sb.ToString();
        }
    }
}
