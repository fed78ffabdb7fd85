/*
 * Describes one device's PDF output settings: the encryption password, the certificate, the PDF
 * producer and application metadata, and the Windows user. All of these are public string fields
 * that start empty. The two read-only flags come from whether the password field or the
 * certificate field holds text, and HotFolderConfig.ValidarConfiguracion relies on them.
 */
using System.Xml.Serialization;

namespace Lorvivex.DigiFactIn.HotFolder.Config
{
    public class Dispositivo
    {
        public string PassWordEncriptacion;
        public string Certificado;
        public string MetadatoProductorPdf;
        public string MetadatoAplicacionPdf;
        public string UsuarioDispositivo;

        public Dispositivo()
        {
            this.PassWordEncriptacion = string.Empty;
            this.Certificado = string.Empty;
            this.MetadatoProductorPdf = string.Empty;
            this.MetadatoAplicacionPdf = string.Empty;
            this.UsuarioDispositivo = string.Empty;
        }

        /// <summary>
        ///     Indica si el documento quedara Encriptado.
        /// </summary>
        public bool EstaEncriptado
        {
            get
            {
                // Null and empty both count as no password, so a newly constructed device is never
                // encrypted.
                if ((string.IsNullOrEmpty(this.PassWordEncriptacion)))
                {
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        ///     Indica si el documento quedara firmado con un Certificado Digital.
        /// </summary>
        public bool EstaCertificado
        {
            get
            {
                // The same rule applies here: null or empty means no certificate.
                if ((string.IsNullOrEmpty(this.Certificado)))
                {
                    return false;
                }
                return true;
            }
        }
    }
}
