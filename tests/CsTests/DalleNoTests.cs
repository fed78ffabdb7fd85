/*
 * Exercises the DalleNo client against a local document-digitizer server on port 5114, and the
 * LocalDatabase record store. A document passes through three calls in order. SendInvoice answers
 * 202 with a task id, and GetTask on that id answers 303 with a link to the result. GetDocument on
 * the link yields the reviewed Document, which ParseToDigifactinXmlModel turns into an XMLFACTURA
 * model. Failed calls come back as results (status 0, null or an Exception object) rather than
 * being thrown.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using CalteNix.DigifactinModels;
using DalleNo;
using DocDigitizer;
using Xunit;

namespace CsTests
{
    public class DalleNoTests : IDisposable
    {
        private readonly ServidorDocDigitizer servidor = new ServidorDocDigitizer(5114);
        private readonly string url;
        /// <summary>
        /// The base address is kept without its trailing slash. It is given to the client in this
        /// form and used as a prefix when the document links are checked.
        /// </summary>
        public DalleNoTests() { servidor.Iniciar(); url = servidor.Url.TrimEnd('/'); }
        public void Dispose() { servidor.Dispose(); }

        [Fact]
        public void SendPollFetch_AndConvertToTheInvoiceXml()
        {
            // This client takes the key first and the base address second, the reverse of the
            // CymeRix client's order.
            var com = new Communications("clave", url);
            var enviado = com.SendInvoice(CymeRixTests.FacturaJpeg()).Result;
            Assert.Equal(202, enviado.status);
            var tarea = com.GetTask(enviado.task.id).Result;
            Assert.Equal(303, tarea.status);
            // The link comes from the 303 task answer. Reading .Result blocks until the call has
            // finished.
            Document doc = com.GetDocument(tarea.task.links.Result).Result.Document;
            Assert.True(doc.Reviewed);

            var xml = new XmlDocument();
            using (var sw = new StringWriter())
            {
                // The model goes through XmlSerializer so that the XPath checks read the text
                // exactly as it would be written.
                new XmlSerializer(typeof(XMLFACTURA)).Serialize(sw, com.ParseToDigifactinXmlModel(doc));
                xml.LoadXml(sw.ToString());
            }
            Assert.Equal("B12345678", xml.SelectSingleNode("//FACTURA/EMISOR/NIF").InnerText);
            Assert.Equal("2024/0153", xml.SelectSingleNode("//FACTURA/NUMEROFACTURA").InnerText);
            // The total is written with two decimals, while the VAT rate is written as a whole
            // number.
            Assert.Equal("1210.00", xml.SelectSingleNode("//FACTURA/TOTAL").InnerText);
            Assert.Equal("21", xml.SelectSingleNode("//FACTURA/REGISTROIVA/TIPOIVA").InnerText);
            Assert.StartsWith("2024-03-15", xml.SelectSingleNode("//FACTURA/FECHA").InnerText);
            // PERIODO is the year and month of the conversion time without zero padding: March
            // 2024 gives "2024-3". The expected value is taken from the clock again here, so a run
            // that crosses a month end can see a different period.
            Assert.Equal($"{DateTime.Now.Year}-{DateTime.Now.Month}", xml.SelectSingleNode("//CABECERA/PERIODO").InnerText);

            // The result is typed loosely: it is a List<Document> on success, null on a refusal,
            // and the Exception itself when nothing answers. That is why it is cast here.
            var revisados = (List<Document>)com.GetReviewedDocuments(DateTime.Now.AddHours(-1)).Result;
            Assert.Contains(revisados, d => d.Id == doc.Id && d.Assets.originals[0].content_href.StartsWith(url));
            // A start time an hour ahead matches no document. The answer is then an empty list,
            // not null.
            Assert.Empty((List<Document>)com.GetReviewedDocuments(DateTime.Now.AddHours(1)).Result);
            // Each call closes its connection: none is left open for the stand-in's shutdown to answer unread.
            Assert.DoesNotContain(File.ReadAllLines("/proc/net/tcp").Select(l => l.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)),
                c => c[2].EndsWith(":" + new Uri(url).Port.ToString("X4")) && c[3] == "01");
        }

        [Fact]
        public void InvoiceXml_DateIsTheFechaText()
        {
            // Each element carries a tipointroduccion attribute beside its text, as in the written
            // invoice XML.
            const string texto = "<XMLFACTURA><FACTURA><FECHA tipointroduccion=\"1\">2024-03-15</FECHA><TOTAL tipointroduccion=\"1\">1210.00</TOTAL></FACTURA></XMLFACTURA>";
            var factura = (XMLFACTURA)new XmlSerializer(typeof(XMLFACTURA)).Deserialize(new StringReader(texto));
            // The date is parsed from the element text, so "2024-03-15" becomes midnight of that
            // day.
            Assert.Equal(new DateTime(2024, 3, 15), factura.FACTURA.FECHA.Value);
        }

        [Fact]
        public void GetReviewedDocuments_ErrorAnswers()
        {
            // A refusal has no document list; no answer at all comes back as the exception.
            Assert.Null(new Communications("", url).GetReviewedDocuments(DateTime.Now).Result);
            // With no server listening, the Exception object is returned as the result instead of
            // being thrown.
            Assert.IsAssignableFrom<Exception>(new Communications("clave", "http://127.0.0.1:9").GetReviewedDocuments(DateTime.Now).Result);
        }

        [Fact]
        public void SendInvoiceAndGetTask_NoAnswerIsAnErrorResult()
        {
            var com = new Communications("clave", "http://127.0.0.1:9");
            // Send and poll do not throw when nothing answers. Each returns a result with status
            // 0.
            Assert.Equal(0, com.SendInvoice(CymeRixTests.FacturaJpeg()).Result.status);
            Assert.Equal(0, com.GetTask("t1").Result.status);
        }

        [Fact]
        public void LocalDatabase_SavesFindsAndMarksDownloaded()
        {
            // A new file name for each run means records from earlier runs cannot appear in the
            // results.
            string bd = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".db");
            var db = new LocalDatabase();
            db.ConfigDatabase(bd);
            db.SaveDocumentDocDigitizer("/tmp/f1.tif", "t1", "d1");
            // This record has an empty document id, which makes it the only one
            // FindDocumentsWithoutDocumentId lists.
            db.SaveDocumentDocDigitizer("/tmp/f2.tif", "t2", "");
            Assert.Equal(new[] { "t2" }, db.FindDocumentsWithoutDocumentId().Select(d => d.TaskId));
            db.SetDocumentData("d1", "{\"id\":\"d1\"}");
            db.SetDocumentOriginalPath("d1", "/tmp/d1.pdf");
            var d1 = db.FindDocument("d1");
            // The d1 record keeps its task id and also carries the PDF path and JSON data set on
            // it afterwards.
            Assert.Equal(new[] { "t1", "/tmp/d1.pdf", "{\"id\":\"d1\"}" }, new[] { d1.TaskId, d1.PdfPath, d1.Data });
            Assert.False(d1.Descargado);

            db.SetDownloadedDocument("d1");
            Assert.True(db.FindDocument("d1").Descargado);
            // Once d1 is marked as downloaded, this call returns the t2 record.
            Assert.Equal("t2", db.GetLastDocumentDownloaded().TaskId);
            // An unknown id gives back a record whose Id is null, not a null record.
            Assert.Null(db.FindDocument("nada").Id);
            File.Delete(bd);
        }
    }
}
