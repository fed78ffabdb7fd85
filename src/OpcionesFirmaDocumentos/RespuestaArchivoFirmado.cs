/*
 * Outcome of a signing request: id, error code, message, output path.
 */
namespace OpcionesFirmaDocumentos
{
    public class RespuestaArchivoFirmado
    {
        public int Id;
        public int IdError;
        public string Error = "";
        public string RutaArchivoFirmado = "";
    }
}
