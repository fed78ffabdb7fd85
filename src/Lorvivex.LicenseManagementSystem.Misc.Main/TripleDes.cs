/*
 * Wraps Triple DES encryption and decryption around a key and IV fixed for each instance.
 * Encripter builds one such instance with a key taken from an MD5 hex digest. Each call creates a
 * fresh provider and pushes the whole buffer through a CryptoStream into memory.
 */
using System.IO;
using System.Security.Cryptography;

namespace Lorvivex.LicenseManagementSystem.Misc.Main
{
    /// <summary>
    /// Triple DES (CBC, PKCS7) with the key and IV given.
    /// </summary>
    public class TripleDes
    {
        private readonly byte[] _Key;
        private readonly byte[] _IV;

        public TripleDes(byte[] key, byte[] iv)
        {
            _Key = key;
            _IV = iv;
        }

        public byte[] Encrypt(byte[] data)
        {
            using (TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider())
                return Transform(des.CreateEncryptor(_Key, _IV), data);
        }

        public byte[] Decrypt(byte[] data)
        {
            // A wrong key or IV, or damaged input, usually fails the padding check and throws
            // CryptographicException.
            using (TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider())
                return Transform(des.CreateDecryptor(_Key, _IV), data);
        }

        private static byte[] Transform(ICryptoTransform transform, byte[] data)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                // The CryptoStream is disposed before ToArray, which flushes the final padded
                // block into the memory stream. Reading the stream earlier would miss that block.
                using (CryptoStream cs = new CryptoStream(ms, transform, CryptoStreamMode.Write))
                    cs.Write(data, 0, data.Length);
                return ms.ToArray();
            }
        }
    }

    /// <summary>
    /// Encrypts the agent's own files (IdH.bin) with a key of its own.
    /// </summary>
    public class Encripter
    {
        /// <summary>
        /// The key is the first 24 hex characters of the MD5 digest, taken as 24 UTF-8 bytes, which
        /// is a valid 192-bit Triple DES key. The IV is 8 bytes, one block.
        /// </summary>
        private readonly TripleDes _Des = new TripleDes(
            new System.Text.UTF8Encoding().GetBytes(new HashCalculator().getMD5Hash("IDH_KEY_PLACEHOLDER").Substring(0, 24)),
            new byte[] { 8, 7, 6, 5, 4, 3, 2, 1 });

        public byte[] EncryptBytesArray(byte[] data)
        {
            return _Des.Encrypt(data);
        }

        public byte[] DecryptBytesArray(byte[] data)
        {
            return _Des.Decrypt(data);
        }
    }
}
