/*
 * Checks the CymeRix client against a local form-recognizer server. An invoice JPEG is sent, the
 * returned analysis is mapped onto invoice fields and the model is written out as JSON and XML.
 * Failures reach the caller as thrown Exceptions whose wording comes from the client. xUnit builds
 * a new instance for each test, so every test starts its own server on port 5112 in the
 * constructor and stops it in Dispose.
 */
using System;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using FormRecognizer;
using Xunit;

namespace CsTests
{
    public class CymeRixTests : IDisposable
    {
        private readonly ServidorFormRecognizer servidor = new ServidorFormRecognizer(5112);
        public CymeRixTests() { servidor.Iniciar(); }
        public void Dispose() { servidor.Dispose(); }

        /// <summary>
        /// Also used by DalleNoTests as its invoice payload. The fixture bitmap is disposed once it
        /// is encoded, and the JPEG bytes are copied out of the stream.
        /// </summary>
        public static byte[] FacturaJpeg()
        {
            using (var bmp = TorneTraFixture.Factura())
            using (var ms = new MemoryStream())
            {
                bmp.Save(ms, ImageFormat.Jpeg);
                return ms.ToArray();
            }
        }

        [Fact]
        public void SendInvoice_MapsTheAnalysis_AndSavesJsonAndXml()
        {
            // This client takes the endpoint first and the key second.
            var modelo = new CymeRix.Communications(servidor.Url, "clave").SendInvoice(FacturaJpeg());
            Assert.Equal("B12345678", modelo.VendorTaxId);
            Assert.Equal("2024/0153", modelo.InvoiceId);
            Assert.Equal(new DateTime(2024, 3, 15), modelo.InvoiceDate);
            Assert.Equal(1210.0, modelo.InvoiceTotal);
            Assert.Contains(modelo.FormRecognizerJsonParrafos, p => p.Content == "NIF B12345678");
            // The analysis holds a single page carrying five text lines.
            Assert.Equal(5, modelo.FormRecognizerJsonPaginas.Single().Lines.Count);

            string json = Path.GetTempFileName(), xml = Path.GetTempFileName();
            modelo.SerializeToJson(json);
            modelo.SerializeToXml(xml);
            Assert.Contains("\"InvoiceId\":\"2024/0153\"", File.ReadAllText(json));
            Assert.Contains("<VendorTaxId>B12345678</VendorTaxId>", File.ReadAllText(xml));
            File.Delete(json);
            File.Delete(xml);
        }

        [Fact]
        public void SendInvoice_Errors_AreWordedByTheClient()
        {
            // Appending "otro" to the endpoint makes the call fail. The client rewords that
            // failure as a connection message naming the full endpoint it was given.
            var ex = Assert.Throws<Exception>(() => new CymeRix.Communications(servidor.Url + "otro", "clave").SendInvoice(FacturaJpeg()));
            Assert.Equal("No se ha podido conectar con el extremo " + servidor.Url + "otro. Revise los datos de configuración.", ex.Message);
            // No server is expected to answer at this address. The message shows the client
            // retried four times and then reported error 500.
            ex = Assert.Throws<Exception>(() => new CymeRix.Communications("http://127.0.0.1:9/", "clave").SendInvoice(FacturaJpeg()));
            Assert.StartsWith("Error 500: Retry failed after 4 tries.", ex.Message);
        }
    }
}
