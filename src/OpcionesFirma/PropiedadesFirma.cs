/*
 * Option bag with no behaviour of its own: clients fill the public fields, and TestServer copies
 * them one by one into its SignPDF argument list.
 */
using System.Runtime.Serialization;

namespace OpcionesFirma
{
    /// <summary>
    /// PDF signing options handed to SignPdf.SignPDF; crosses the WCF channel of the signing server,
    /// hence the data contract.
    /// </summary>
    [DataContract]
    public class PropiedadesFirma
    {
        /// <summary>
        /// The string.Empty defaults apply only to objects made with new; DataContractSerializer
        /// does not run field initializers when it rebuilds an instance.
        /// </summary>
        [DataMember] public string pdf_pass = string.Empty;
        [DataMember] public string sha = string.Empty;
        [DataMember] public bool textoPersonalizado;
        [DataMember] public string txt_textoPersonalizado = string.Empty;
        [DataMember] public bool convertirPDFA;
        [DataMember] public bool sincROA;
        [DataMember] public bool encriptar;
        [DataMember] public string encriptarAdministador = string.Empty;
        [DataMember] public string encriptarUsuario = string.Empty;
        [DataMember] public bool firmavisible;
        [DataMember] public bool agnadirmetadatos;
        [DataMember] public int pagFirmaVisible;
        [DataMember] public bool selladoTiempo;
        [DataMember] public string url_selladoTiempo = string.Empty;
        [DataMember] public string user_selladoTiempo = string.Empty;
        [DataMember] public string password_selladoTiempo = string.Empty;
        [DataMember] public bool IncluirInfoVisibleTodasPags;
        [DataMember] public bool posicionFirmaVisible;
        /// <summary>
        /// The coordinates and the width and height are forwarded to SignPDF unchanged, with no
        /// conversion or check in TestServer.
        /// </summary>
        [DataMember] public double coordVFV;
        [DataMember] public double coordHFV;
        [DataMember] public int anchoFV;
        [DataMember] public int altoFV;
        [DataMember] public string rutaImagenFV = string.Empty;
        [DataMember] public bool crearTIF;
        [DataMember] public bool ocultarInfoValidez;
        [DataMember] public string rutaIniMetadatos = string.Empty;
    }
}
