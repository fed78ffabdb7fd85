// Stand-in for the cloud Form Recognizer service ("prebuilt-invoice" analysis, API 2023-07-31) that CymeRix
// calls through Azure.AI.FormRecognizer: the posted image or PDF is read (ComputerVisionOcr.LectorOcr), the
// analysis is kept under an id (202 + Operation-Location) and its result built from the text: pages, words, lines,
// paragraphs, and the invoice fields that DatosFactura finds (vendor, tax ids, number, date, amounts); the rest empty.
// Start: mono FormRecognizer.exe [port], default 5102; the program's Form Recognizer endpoint setting then names
// http://127.0.0.1:5102/.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using ComputerVisionOcr;
using Newtonsoft.Json;

namespace FormRecognizer
{
    public class ServidorFormRecognizer : ServidorHttp
    {
        private const string Api = "2023-07-31";
        private readonly ConcurrentDictionary<string, string> _resultados = new ConcurrentDictionary<string, string>();

        public ServidorFormRecognizer(int puerto) : base(puerto) { }

        public static void Main(string[] args)
        {
            using (var servidor = new ServidorFormRecognizer(args.Length > 0 ? int.Parse(args[0]) : 5102).Iniciar())
            {
                Console.WriteLine("Form Recognizer stand-in at " + servidor.Url);
                System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            }
        }

        protected override void Atender(HttpListenerContext ctx)
        {
            var req = ctx.Request;
            if (string.IsNullOrEmpty(req.Headers["Ocp-Apim-Subscription-Key"]))
            {
                Responder(ctx, 401, "{\"error\":{\"code\":\"401\",\"message\":\"Access denied due to invalid subscription key.\"}}");
                return;
            }
            string ruta = req.Url.AbsolutePath;
            if (req.HttpMethod == "POST" && ruta.StartsWith("/formrecognizer/documentModels/") && ruta.EndsWith(":analyze"))
            {
                string id = Guid.NewGuid().ToString();
                string modelo = ruta.Substring(ruta.LastIndexOf('/') + 1).Replace(":analyze", "");
                _resultados[id] = Analizar(Cuerpo(req), modelo, req.QueryString["pages"]);
                ctx.Response.Headers["Operation-Location"] = Url + "formrecognizer/documentModels/" + modelo + "/analyzeResults/" + id + "?api-version=" + Api;
                ctx.Response.Headers["apim-request-id"] = id;
                Responder(ctx, 202, "");
            }
            else if (req.HttpMethod == "GET" && ruta.StartsWith("/formrecognizer/documentModels/") && ruta.Contains("/analyzeResults/") && _resultados.TryGetValue(ruta.Substring(ruta.LastIndexOf('/') + 1), out string resultado))
                Responder(ctx, 200, resultado);
            else
                Responder(ctx, 404, "{\"error\":{\"code\":\"NotFound\",\"message\":\"Resource not found.\"}}");
        }

        private static double[] Poligono(System.Drawing.RectangleF r) => new double[] { r.Left, r.Top, r.Right, r.Top, r.Right, r.Bottom, r.Left, r.Bottom };

        private static string Analizar(byte[] datos, string modelo, string paginasPedidas)
        {
            var paginas = LectorOcr.Leer(datos);
            if (!string.IsNullOrEmpty(paginasPedidas))
            {
                var pedidas = new HashSet<int>(paginasPedidas.Split(',').SelectMany(p =>
                {
                    var partes = p.Split('-').Select(int.Parse).ToArray();
                    return Enumerable.Range(partes[0], partes[partes.Length - 1] - partes[0] + 1);
                }));
                paginas = paginas.Where(p => pedidas.Contains(p.Numero)).ToList();
            }
            var contenido = new System.Text.StringBuilder();
            var paginasJson = new List<object>();
            var parrafos = new List<object>();
            foreach (PaginaLeida pagina in paginas)
            {
                int inicioPagina = contenido.Length;
                var palabras = new List<object>();
                var lineas = new List<object>();
                foreach (var linea in pagina.Lineas)
                {
                    if (contenido.Length > 0) contenido.Append('\n');
                    int inicioLinea = contenido.Length;
                    foreach (PalabraLeida p in linea)
                    {
                        if (contenido.Length > inicioLinea) contenido.Append(' ');
                        palabras.Add(new { content = p.Texto, polygon = Poligono(p.Caja), confidence = p.Confianza, span = new { offset = contenido.Length, length = p.Texto.Length } });
                        contenido.Append(p.Texto);
                    }
                    var caja = linea.Select(p => p.Caja).Aggregate(System.Drawing.RectangleF.Union);
                    var spans = new[] { new { offset = inicioLinea, length = contenido.Length - inicioLinea } };
                    string textoLinea = contenido.ToString(inicioLinea, contenido.Length - inicioLinea);
                    lineas.Add(new { content = textoLinea, polygon = Poligono(caja), spans });
                    parrafos.Add(new { content = textoLinea, boundingRegions = new[] { new { pageNumber = pagina.Numero, polygon = Poligono(caja) } }, spans });
                }
                paginasJson.Add(new
                {
                    pageNumber = pagina.Numero, angle = 0.0, width = pagina.Ancho, height = pagina.Alto, unit = pagina.Unidad,
                    spans = new[] { new { offset = inicioPagina, length = contenido.Length - inicioPagina } },
                    words = palabras, selectionMarks = new object[0], lines = lineas
                });
            }
            string texto = contenido.ToString();
            var factura = DatosFactura.Extraer(texto);
            var campos = new Dictionary<string, object>();
            if (factura.Proveedor != null) campos["VendorName"] = Cadena(factura.Proveedor);
            if (factura.NifProveedor != null) campos["VendorTaxId"] = Cadena(factura.NifProveedor);
            if (factura.NifCliente != null) campos["CustomerTaxId"] = Cadena(factura.NifCliente);
            if (factura.Numero != null) campos["InvoiceId"] = Cadena(factura.Numero);
            if (factura.Fecha != null) campos["InvoiceDate"] = new { type = "date", valueDate = factura.Fecha.Value.ToString("yyyy-MM-dd"), confidence = 0.9 };
            if (factura.Base != null) campos["SubTotal"] = Moneda(factura.Base.Value);
            if (factura.Iva != null) campos["TotalTax"] = Moneda(factura.Iva.Value);
            if (factura.Total != null) campos["InvoiceTotal"] = Moneda(factura.Total.Value);
            var resultado = new
            {
                apiVersion = Api, modelId = modelo, stringIndexType = "utf16CodeUnit", content = texto,
                pages = paginasJson, paragraphs = parrafos, tables = new object[0], keyValuePairs = new object[0], styles = new object[0],
                documents = modelo == "prebuilt-invoice"
                    ? new object[] { new { docType = "invoice", boundingRegions = new object[0], fields = campos, confidence = 0.9, spans = new[] { new { offset = 0, length = texto.Length } } } }
                    : new object[0]
            };
            string ahora = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ");
            return JsonConvert.SerializeObject(new { status = "succeeded", createdDateTime = ahora, lastUpdatedDateTime = ahora, analyzeResult = resultado });
        }

        private static object Cadena(string valor) => new { type = "string", valueString = valor, content = valor, confidence = 0.9 };

        private static object Moneda(double valor) => new { type = "currency", valueCurrency = new { amount = valor, currencyCode = "EUR", currencySymbol = "€" }, confidence = 0.9 };
    }
}
