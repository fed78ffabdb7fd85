// Stand-in for the DocDigitizer service that DalleNo calls: a document sent for "financial-document"
// annotation is read (ComputerVisionOcr.LectorOcr), annotated with what DatosFactura finds and kept in memory as
// reviewed; its task answers 303 with the document's link, and the document list filters on created_after. The
// original file is served back under the document. Start: mono DocDigitizer.exe [port], default 5103; the
// program's DocDigitizer URL setting then names http://127.0.0.1:5103.
using System;
using System.Collections.Concurrent;
using System.Globalization;
using System.Linq;
using System.Net;
using ComputerVisionOcr;
using Newtonsoft.Json;

namespace DocDigitizer
{
    public class ServidorDocDigitizer : ServidorHttp
    {
        private class Guardado
        {
            public string Id, TaskId, ContentType;
            public DateTime Creado;
            public byte[] Original;
            public DatosFactura Datos;
        }

        private readonly ConcurrentDictionary<string, Guardado> _documentos = new ConcurrentDictionary<string, Guardado>();

        public ServidorDocDigitizer(int puerto) : base(puerto) { }

        public static void Main(string[] args)
        {
            using (var servidor = new ServidorDocDigitizer(args.Length > 0 ? int.Parse(args[0]) : 5103).Iniciar())
            {
                Console.WriteLine("DocDigitizer stand-in at " + servidor.Url);
                System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            }
        }

        protected override void Atender(HttpListenerContext ctx)
        {
            var req = ctx.Request;
            string ruta = req.Url.AbsolutePath.TrimEnd('/');
            string auth = req.Headers["Authorization"] ?? "";
            // The original's link (content_href) is fetched without the key, as the program does.
            if (!ruta.EndsWith("/original") && (!auth.StartsWith("API_KEY ") || auth.Length <= 8))
            {
                Responder(ctx, 401, "{\"status\":401,\"detail\":\"Invalid API key\"}");
                return;
            }
            if (req.HttpMethod == "POST" && ruta == "/api/v1/documents/annotate:financial-document")
            {
                byte[] original = ParteMultipart(req, Cuerpo(req), "files");
                var doc = new Guardado
                {
                    Id = Guid.NewGuid().ToString(), TaskId = Guid.NewGuid().ToString(), Creado = DateTime.Now, Original = original,
                    ContentType = LectorOcr.EsPdf(original) ? "application/pdf" : "image/tiff",
                    Datos = DatosFactura.Extraer(string.Join("\n", LectorOcr.Leer(original).Select(p => p.Texto)))
                };
                _documentos[doc.Id] = doc;
                Responder(ctx, 202, JsonConvert.SerializeObject(new { status = 202, detail = "Accepted", task = new { status = "PENDING", created = doc.Creado, id = doc.TaskId, links = new { self = "/api/v1/tasks/" + doc.TaskId } } }));
                return;
            }
            if (req.HttpMethod == "GET" && ruta.StartsWith("/api/v1/tasks/"))
            {
                var doc = _documentos.Values.FirstOrDefault(d => d.TaskId == ruta.Substring(14));
                if (doc == null) Responder(ctx, 404, "{\"status\":404,\"detail\":\"Task not found\"}");
                else Responder(ctx, 200, JsonConvert.SerializeObject(new { status = 303, task = new { id = doc.TaskId, status = "DONE", created = doc.Creado, links = new { result = "/api/v1/documents/" + doc.Id } } }));
                return;
            }
            if (req.HttpMethod == "GET" && ruta == "/api/v1/documents")
            {
                DateTime desde = DateTime.ParseExact(req.QueryString["created_after"] ?? "0001-01-01 00:00:00", "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                var lista = _documentos.Values.Where(d => d.Creado > desde).OrderBy(d => d.Creado).Take(int.Parse(req.QueryString["maxRetrieve"] ?? "1000"));
                Responder(ctx, 200, JsonConvert.SerializeObject(new { status = 200, documents = lista.Select(Documento) }));
                return;
            }
            if (req.HttpMethod == "GET" && ruta.StartsWith("/api/v1/documents/") && _documentos.TryGetValue(ruta.Substring(18).Split('/')[0], out Guardado guardado))
            {
                if (ruta.EndsWith("/original"))
                    Responder(ctx, 200, null, guardado.ContentType, guardado.Original);
                else
                    Responder(ctx, 200, JsonConvert.SerializeObject(new { document = Documento(guardado) }));
                return;
            }
            Responder(ctx, 404, "{\"status\":404,\"detail\":\"Not found\"}");
        }

        private object Documento(Guardado d)
        {
            string propio = "/api/v1/documents/" + d.Id;
            string Importe(double? v) => v?.ToString("0.00", CultureInfo.InvariantCulture);
            var datos = new System.Collections.Generic.Dictionary<string, object>
            {
                ["document:class"] = "financial-document",
                ["document:financial-document:document_identifier"] = d.Datos.Numero,
                ["document:financial-document:issue_date"] = d.Datos.Fecha,
                ["document:financial-document:supplier_name"] = d.Datos.Proveedor,
                ["document:financial-document:supplier_tax_number"] = d.Datos.NifProveedor ?? "",
                ["document:financial-document:recipient_tax_number"] = d.Datos.NifCliente,
                ["document:financial-document:amount_base_total"] = Importe(d.Datos.Base),
                ["document:financial-document:amount_tax_total"] = Importe(d.Datos.Iva),
                ["document:financial-document:amount_total"] = Importe(d.Datos.Total),
                ["document:financial-document:currency"] = "EUR",
                ["document:financial-document:line_items"] = new object[0],
            };
            return new
            {
                id = d.Id, created = d.Creado, reviewed = true, review_date = d.Creado, annotation_status = "DONE", rejected = false, duplicated = false,
                links = new { self = propio, result = propio },
                assets = new { originals = new[] { new { content_href = Url.TrimEnd('/') + propio + "/original", name = "invoice", size_bytes = d.Original.Length, content_type = d.ContentType } } },
                annotations = new { links = new { self = propio + "/annotations" }, data = datos }
            };
        }
    }
}
