/*
 * Holds the options for one document signing request as public fields, covering the source file,
 * certificate, output folder and name, hash choice and visible signature settings. Most text
 * fields start empty and most flags start set, so a caller only assigns what differs from those
 * defaults.
 */
using System.ComponentModel.DataAnnotations;

namespace OpcionesFirmaDocumentos
{
    public class Atributos
    {

        /// <summary>
        /// Marked required together with Archivo below; no other field carries the attribute.
        /// </summary>
        [Required]
        public string ExtensionArchivoOrigen = string.Empty;

        public string NumSerieCertificado = string.Empty;
        public string Password = string.Empty;
        public bool Firmar = true;
        public string RutaCertificado = string.Empty;
        public string CarpetaDestino = string.Empty;
        public string NombreDoc = string.Empty;
        /// <summary>
        /// The hash choice is kept as text rather than a number and defaults to "256".
        /// </summary>
        public string SHA = "256";
        public string ImagenFirma = string.Empty;
        public bool OcultarInformacionFirmaVisible = true;
        public bool IncluirInformacionTodasPaginas = true;
        /// <summary>
        /// The visible signature height and width both default to 100.
        /// </summary>
        public double altofv = 100;
        public double anchofv = 100;
        public string textoPersonalizado = string.Empty;
        public string e_usuario = string.Empty;
        public string e_administrador = string.Empty;
        public string st_URL = string.Empty;
        public string st_User = string.Empty;
        public string st_password = string.Empty;
        public int PaginaFirmaVisible = 1;

        /// <summary>
        /// Fields from here on have no initializer, so they start as null, false or zero.
        /// </summary>
        [Required]
        public byte[] Archivo;
        public string StringArchivo;
        public bool CrearTiff;
        public bool FirmaVisible;
        public bool Metadatos;
        public bool MetadatosENI;
        public bool ptpfv;
        public double cvfv;
        public double chfv;
        public bool incluitTextoPersonalizado;
        public bool encriptar;
        public bool IncluirSelladoTiempo;
        public bool ROA;
        public int pdfa;
        public bool fvp;
        public bool fvpp;
        public bool fvup;

    }
}
