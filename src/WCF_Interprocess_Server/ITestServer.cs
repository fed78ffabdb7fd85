using System.ServiceModel;
using OpcionesFirma;

namespace WCF_Interprocess_Common
{
    /// <summary>
    /// Contract of the DigiSignDocs sign service (046 hosts it; 037 and 057 call it): sign a PDF by path or the stored
    /// pages merged, store a page, clear and count the stored pages, quit. Sessionful, so the page list lives as long
    /// as the client's channel.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface ITestServer
    {
        [OperationContract]
        int FirmarPdfRuta(string pdf_path, string outputpath, string cert, PropiedadesFirma opcionesFV);

        [OperationContract]
        int FirmarDocumento(byte[] pdf, string outputPath, string cert, PropiedadesFirma opcionesFV);

        [OperationContract]
        int GuardarImagenEnLista(byte[] pag, int num);

        [OperationContract]
        bool GuardarTiff(System.IO.Stream pagStream);

        [OperationContract]
        void LimpiarLista();

        [OperationContract]
        int getListaCount();

        [OperationContract]
        void Quit();
    }
}
