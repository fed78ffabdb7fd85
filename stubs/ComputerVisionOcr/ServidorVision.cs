// Stand-in for the cloud Computer Vision OCR service (v3.2 "ocr" call) that zalvaLin posts images to: it
// answers from the text Tesseract reads in the image. Start: mono ComputerVisionOcr.exe [port], default 5101;
// the program's OCR endpoint setting then names http://127.0.0.1:5101/vision/v3.2.
using System;
using System.Drawing;
using System.Linq;
using System.Net;
using Newtonsoft.Json;

namespace ComputerVisionOcr
{
    public class ServidorVision : ServidorHttp
    {
        public ServidorVision(int puerto) : base(puerto) { }

        public static void Main(string[] args)
        {
            using (var servidor = new ServidorVision(args.Length > 0 ? int.Parse(args[0]) : 5101).Iniciar())
            {
                Console.WriteLine("Computer Vision OCR stand-in at " + servidor.Url);
                System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            }
        }

        private static string Caja(RectangleF r) => $"{(int)r.X},{(int)r.Y},{(int)r.Width},{(int)r.Height}";

        private static RectangleF Union(System.Collections.Generic.IEnumerable<PalabraLeida> ps) => ps.Select(p => p.Caja).Aggregate(RectangleF.Union);

        protected override void Atender(HttpListenerContext ctx)
        {
            var req = ctx.Request;
            if (req.HttpMethod != "POST" || !req.Url.AbsolutePath.EndsWith("/ocr"))
            {
                Responder(ctx, 404, "{\"error\":{\"code\":\"404\",\"message\":\"Resource not found\"}}");
                return;
            }
            if (string.IsNullOrEmpty(req.Headers["Ocp-Apim-Subscription-Key"]))
            {
                Responder(ctx, 401, "{\"error\":{\"code\":\"401\",\"message\":\"Access denied due to missing subscription key.\"}}");
                return;
            }
            byte[] cuerpo = Cuerpo(req);
            byte[] imagen = req.ContentType != null && req.ContentType.StartsWith("multipart/") ? ParteMultipart(req, cuerpo, null) : cuerpo;
            PaginaLeida pagina;
            try { pagina = LectorOcr.Leer(imagen).First(); }
            catch (Exception)
            {
                Responder(ctx, 400, "{\"error\":{\"code\":\"InvalidImageFormat\",\"message\":\"Input data is not a valid image.\"}}");
                return;
            }
            var regiones = pagina.Palabras.GroupBy(p => p.Bloque).Select(b => new
            {
                boundingBox = Caja(Union(b)),
                lines = b.GroupBy(p => p.Linea).Select(l => new
                {
                    boundingBox = Caja(Union(l)),
                    words = l.Select(p => new { boundingBox = Caja(p.Caja), text = p.Texto })
                })
            });
            Responder(ctx, 200, JsonConvert.SerializeObject(new { language = "es", textAngle = 0.0, orientation = "Up", regions = regiones }));
        }
    }
}
