using System;
using iTextSharp.text.pdf;

namespace PrileZo
{
    public partial class SecureDoc
    {
        /// <summary>
        /// Comprueba si un documento PDF tiene aplicado el SecureToken: its Info entry decrypts (same key and IV as
        /// SecurePDF) to a text that ends with this class's token.
        /// </summary>
        /// <param name="Pdf">Bytes del PDF a comprobar</param>
        /// <returns>True si tiene el SecureToken</returns>
        public bool IsSetSecureToken(byte[] Pdf, string pass = "")
        {
            var reader = new PdfReader(Pdf, System.Text.Encoding.ASCII.GetBytes(pass));
            string token = reader.Info.TryGetValue("SecureToken", out var value) ? value : null;
            reader.Close();
            if (string.IsNullOrEmpty(token))
                return false;
            try
            {
                return FenbeNia.M_Encriptar.Decriptar(token, Key, IV).EndsWith(SecureToken, StringComparison.Ordinal);
            }
            catch (System.Security.Cryptography.CryptographicException)
            {
                return false;
            }
            catch (FormatException)
            {
                return false;
            }
        }
    }
}
