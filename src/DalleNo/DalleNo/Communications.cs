/*
 * Talks to a remote document-annotation API through RestSharp and maps its results into an XML
 * invoice model. SendInvoice uploads a file and returns a task result, GetTask reads a task by id,
 * GetDocument fetches one extracted document by URL, and GetReviewedDocuments lists documents
 * created after a given time. Every request carries the constructor's key as an "API_KEY <key>"
 * Authorization header. Each call builds its own client on the constructor's base URL and disposes
 * it, so calls share no connection state. ParseToDigifactinXmlModel sends nothing and only reads a
 * Document the caller has already fetched.
 */
using RestSharpDoc = RestSharp;
using RestSharp;
using System;
using System.Threading.Tasks;
using System.Text.Json;
using static CalteNix.TaskResponse;
using System.Net;
using System.Text.Json.Serialization;
using CalteNix.DigifactinModels;

namespace DalleNo
{
    /// <summary>
    /// Third party communications
    /// </summary>
    public class Communications
    {
        /// <summary>
        /// Document Digitizer Apikey
        /// </summary>
        string _apiKeyDocDigitizer = "YOUR_DOCDIGITIZER_API_KEY";

        /// <summary>
        /// Document Digitizer URL
        /// </summary>
        string _urlDocDigitizer = "https://api.docdigitizer.com";
        
        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="apikey">api key</param>
        /// <param name="url">API base URI</param>
        public Communications(string apikey, string url)
        {
            // Replaces the field defaults, so each instance works with one base URL and one key.
            _apiKeyDocDigitizer = apikey;
            _urlDocDigitizer = url;
        }

        /// <summary>
        /// Send a file and receive a task.
        /// </summary>
        /// <param name="file">PDF bytes</param>
        /// <returns>Result with the task</returns>
        public async Task<Result> SendInvoice(byte[] file)
        {
            // This client is local to the call, so the default header added below goes only with
            // this upload.
            RestSharpDoc.RestClient client = new RestSharpDoc.RestClient(_urlDocDigitizer);

            Result res = new Result();

            var callback_url = "https://invoice-callback.example/api/docdigitizer/callback";

            // The callback address is a fixed literal, sent as a header on every upload.
            client.AddDefaultHeader("callback_url",callback_url);

            // Prepare the request
            var request = new RestSharp.RestRequest("/api/v1/documents/annotate:financial-document", RestSharp.Method.Post);

            request.AddHeader("Authorization", "API_KEY " + _apiKeyDocDigitizer);
            request.AddHeader("Content-Type", "multipart/form-data");
            // The bytes go as a multipart part named "files" with the file name "invoice".
            request.AddFile("files", file, "invoice");

            // Execute the request
            var response = client.Execute(request);
            // The response is already read, so the client can be disposed before the body is
            // inspected.
            client.Dispose();

            // The body, when there is one, gives the result; the codes below are then set over its
            // status. A request that fails with no body keeps status 0.
            if (!string.IsNullOrEmpty(response.Content))
                res = JsonSerializer.Deserialize<Result>(response.Content);

            // These checks run after parsing, so a 401, 404 or 500 reply reports that code even
            // when its body held another status. Any other code, 403 for example, keeps whatever
            // status the body gave.
            if (response.StatusCode.Equals(HttpStatusCode.Unauthorized))
                res.status = 401;

            if (response.StatusCode.Equals(HttpStatusCode.NotFound))
                res.status = 404;

            if (response.StatusCode.Equals(HttpStatusCode.InternalServerError))
                res.status = 500;

            return res;
        }

        /// <summary>
        /// Get the current status of a task
        /// </summary>
        /// <param name="idTask">ID task</param>
        /// <returns>Result with the task</returns>
        public async Task<Result> GetTask(string idTask)
        {
            // Prepare the request
            var request = new RestSharp.RestRequest("/api/v1/tasks/" + idTask, RestSharp.Method.Get);
            // The header is built the same way as in the other requests.
            request.Method = RestSharp.Method.Get;
            request.AddHeader("Authorization", "API_KEY " + _apiKeyDocDigitizer);
            
            // Execute the request
            RestSharpDoc.RestClient clientLess = new RestSharpDoc.RestClient(new RestSharpDoc.RestClientOptions(_urlDocDigitizer) { FollowRedirects = false });
            var response = await clientLess.ExecuteAsync(request);
            clientLess.Dispose();

            // With no body (the request failed) the task is returned as not done, status 0.
            return string.IsNullOrEmpty(response.Content) ? new Result() : JsonSerializer.Deserialize<Result>(response.Content);
        }

        /// <summary>
        /// Get the result of task extraction
        /// </summary>
        /// <param name="urlDocument">Document URL</param>
        /// <returns>Result with a document</returns>
        public async Task<DocDigitizerDocument> GetDocument(string urlDocument)
        {
            // Prepare the request
            var request = new RestSharp.RestRequest(urlDocument ?? "", RestSharp.Method.Get);

            request.Method = RestSharp.Method.Get;
            request.AddHeader("Authorization", "API_KEY " + _apiKeyDocDigitizer);
            
            // Execute the request
            RestSharpDoc.RestClient clientLess = new RestSharpDoc.RestClient(new RestSharpDoc.RestClientOptions(_urlDocDigitizer) { FollowRedirects = false });
            var response = await clientLess.ExecuteAsync(request);
            clientLess.Dispose();

            // The body is read as a wrapper whose "document" property holds the Document.
            return JsonSerializer.Deserialize<DocDigitizerDocument>(response.Content);
        }

        /// <summary>
        /// Returns object. On success this is the List&lt;Document&gt; from the reply, and on any
        /// exception it is the exception itself, so callers must check the runtime type.
        /// </summary>
        public async Task<object> GetReviewedDocuments(DateTime after)
        {

            try
            {
                // Prepare the request
                var request = new RestSharp.RestRequest("/api/v1/documents", RestSharp.Method.Get);

                request.Method = RestSharp.Method.Get;
                request.AddHeader("Authorization", "API_KEY " + _apiKeyDocDigitizer);
                // On a GET, RestSharp sends these parameters in the query string, with encoding
                // turned on by the third argument.
                request.AddParameter("reviewed", "also", true);
                request.AddParameter("assets", "true", true);
                // The lower bound sent is one second after `after`, at second precision. For
                // example, 10:15:30 goes out as 10:15:31 on the same day. The format string is
                // applied with the current culture.
                request.AddParameter("created_after", after.AddSeconds(1).ToString("yyyy-MM-dd HH:mm:ss"),  true);
                // At most 1000 documents are asked for in one call.
                request.AddParameter("maxRetrieve", "1000",  true);
                
                // Execute the request
                RestSharpDoc.RestClient clientLess = new RestSharpDoc.RestClient(new RestSharpDoc.RestClientOptions(_urlDocDigitizer) { FollowRedirects = false });
                var response = await clientLess.ExecuteAsync(request);
                clientLess.Dispose();

                // IncludeFields lets public fields be read as well as properties. A body without
                // "documents" leaves the list null.
                var documents = JsonSerializer.Deserialize<DocDigitizerListDocuments>(response.Content, new JsonSerializerOptions() {IncludeFields = true});

                return documents.Documents;
            }
            catch (System.Exception exception)
            {
                // Network, parse and null-body failures all end here and come back as the
                // exception object rather than being thrown.
                return exception;
            }
            
        }

        /// <summary>
        /// Parse DocDigitizer Document to Digifactoin Ir model
        /// </summary>
        public XMLFACTURA ParseToDigifactinXmlModel(Document document)
        {
            
            // Reads document.Annotations.Data throughout, so Annotations and Data must be set. The
            // supplier tax number and the line-item list must be non-null too, or Replace and
            // Count throw NullReferenceException.
            XMLFACTURA ir = new XMLFACTURA();
            
            ir.CABECERA = new XMLFACTURACABECERA();
            ir.CABECERA.RECEPTOR = document.Annotations.Data.DocumentFinancialDocumentRecipientTaxNumber;
            ir.CABECERA.FECHA_DIGITALIZACION = document.Created;
            // The registration time is the moment of mapping, not a date from the document.
            ir.CABECERA.FECHA_REGISTRO = DateTime.Now;
            ir.CABECERA.PERIODO = new XMLFACTURACABECERAPERIODO();
            // The month is not padded, so a year Y with month 3 gives "Y-3".
            ir.CABECERA.PERIODO.Value = $"{ir.CABECERA.FECHA_REGISTRO.Year}-{ir.CABECERA.FECHA_REGISTRO.Month}";
            ir.CABECERA.VERIFICADA = "TRUE";

            ir.FACTURA = new XMLFACTURAFACTURA();
            ir.FACTURA.NUMEROFACTURA = new XMLFACTURAFACTURANUMEROFACTURA();
            ir.FACTURA.NUMEROFACTURA.Value = document.Annotations.Data.DocumentFinancialDocumentDocumentIdentifier;
            ir.FACTURA.EMISOR = new XMLFACTURAFACTURAEMISOR();
            ir.FACTURA.EMISOR.NOMBRE = document.Annotations.Data.DocumentFinancialDocumentSupplierTaxNumber;
            // Hyphens and backslashes are removed, so "A-12\34" becomes "A1234".
            ir.FACTURA.EMISOR.NIF = document.Annotations.Data.DocumentFinancialDocumentSupplierTaxNumber.Replace("-","").Replace("\\","");
            ir.FACTURA.FECHA = new XMLFACTURAFACTURAFECHA();
            ir.FACTURA.FECHA.Value = document.Annotations.Data.DocumentFinancialDocumentIssueDate;
            ir.FACTURA.TOTAL = new XMLFACTURAFACTURATOTAL();
            ir.FACTURA.TOTAL.Value = document.Annotations.Data.DocumentFinancialDocumentAmountTotal;
            // Exactly one VAT record is written, with the rate string "21" and the document-level
            // base and tax totals.
            ir.FACTURA.REGISTROIVA = new XMLFACTURAFACTURAREGISTROIVA[1];
            ir.FACTURA.REGISTROIVA[0] = new XMLFACTURAFACTURAREGISTROIVA();
            ir.FACTURA.REGISTROIVA[0].TIPOIVA = (21).ToString();
            ir.FACTURA.REGISTROIVA[0].BASEIMPONIBLE = new XMLFACTURAFACTURAREGISTROIVABASEIMPONIBLE();
            ir.FACTURA.REGISTROIVA[0].BASEIMPONIBLE.Value = document.Annotations.Data.DocumentFinancialDocumentAmountBaseTotal;
            ir.FACTURA.REGISTROIVA[0].IMPORTEIVA = new XMLFACTURAFACTURAREGISTROIVAIMPORTEIVA();
            ir.FACTURA.REGISTROIVA[0].IMPORTEIVA.Value = document.Annotations.Data.DocumentFinancialDocumentAmountTaxTotal;
            // The array is sized to the line-item count and filled in list order through index.
            ir.FACTURA.LINEADETALLE = new XMLFACTURAFACTURALINEADETALLE[document.Annotations.Data.DocumentFinancialDocumentLineItems.Count];

            int index = 0;
            foreach (var item in document.Annotations.Data.DocumentFinancialDocumentLineItems)
            {
                ir.FACTURA.LINEADETALLE[index] = new XMLFACTURAFACTURALINEADETALLE();
                ir.FACTURA.LINEADETALLE[index].CODIGOPRODUCTO = item.ItemCode;
                ir.FACTURA.LINEADETALLE[index].DESCRIPCION = item.ItemDescription;
                
                // An empty or missing unit defaults to "1". Empty quantity, amount, tax and total
                // values default to "0".
                ir.FACTURA.LINEADETALLE[index].UNIDADES =  string.IsNullOrEmpty(item.ItemUnit) ? "1": item.ItemUnit;
                // Every line gets the same value, today's date as dd-MM-yyyy, not the invoice
                // date.
                ir.FACTURA.LINEADETALLE[index].FECHA = DateTime.Now.ToString("dd-MM-yyyy");
                ir.FACTURA.LINEADETALLE[index].CANTIDAD = string.IsNullOrEmpty(item.ItemQuantity) ? "0" : item.ItemQuantity; 
                ir.FACTURA.LINEADETALLE[index].IMPORTEUNITARIO = string.IsNullOrEmpty(item.ItemAmount) ? "0" :item.ItemAmount;
                ir.FACTURA.LINEADETALLE[index].IMPORTEIVA = string.IsNullOrEmpty(item.ItemTax) ? "0" : item.ItemTax;
                ir.FACTURA.LINEADETALLE[index].TOTAL = string.IsNullOrEmpty(item.ItemAmountTotal) ? "0" : item.ItemAmountTotal;

                index = index + 1;
            }

            return ir;

        }
    }
}
