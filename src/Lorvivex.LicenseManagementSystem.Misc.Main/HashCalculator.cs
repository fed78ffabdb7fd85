/*
 * Hashes the UTF-8 bytes of a string with SHA-512 or MD5 and returns the digest as lower-case hex.
 * Each method creates and disposes its own algorithm instance, and both share one hex formatter.
 */
using System.Security.Cryptography;
using System.Text;

namespace Lorvivex.LicenseManagementSystem.Misc.Main
{
    public interface IHashCalculator
    {
        string CalculateStringHashSHA512(string value);
        string getMD5Hash(string value);
    }

    /// <summary>
    /// Hashes of UTF-8 text as lower-case hex: SHA-512 gives 128 characters, MD5 32.
    /// </summary>
    public class HashCalculator : IHashCalculator
    {
        public string CalculateStringHashSHA512(string value)
        {
            using (SHA512 sha = SHA512.Create())
                return ToHex(sha.ComputeHash(Encoding.UTF8.GetBytes(value)));
        }

        public string getMD5Hash(string value)
        {
            using (MD5 md5 = MD5.Create())
                return ToHex(md5.ComputeHash(Encoding.UTF8.GetBytes(value)));
        }

        private static string ToHex(byte[] hash)
        {
            StringBuilder sb = new StringBuilder();
            // Each byte becomes two hex digits through "x2", so a byte of 10 gives "0a" and 255
            // gives "ff". The string is therefore twice as long as the digest.
            foreach (byte b in hash)
                sb.Append(b.ToString("x2"));
            return sb.ToString();
        }
    }
}
