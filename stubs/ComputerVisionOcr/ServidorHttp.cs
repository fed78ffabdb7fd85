// Part of the OCR stand-ins: a small HTTP server on 127.0.0.1 that hands each request to Atender.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;

namespace ComputerVisionOcr
{
    public abstract class ServidorHttp : IDisposable
    {
        private readonly HttpListener _listener = new HttpListener();
        public string Url { get; }

        protected ServidorHttp(int puerto)
        {
            Url = "http://127.0.0.1:" + puerto + "/";
            _listener.Prefixes.Add(Url);
        }

        public ServidorHttp Iniciar()
        {
            _listener.Start();
            new Thread(() =>
            {
                while (_listener.IsListening)
                {
                    HttpListenerContext ctx;
                    try { ctx = _listener.GetContext(); } catch (Exception) { return; }
                    ThreadPool.QueueUserWorkItem(_ =>
                    {
                        try { Atender(ctx); }
                        catch (Exception ex) { Responder(ctx, 500, "{\"error\":{\"code\":\"InternalServerError\",\"message\":" + Newtonsoft.Json.JsonConvert.ToString(ex.Message) + "}}"); }
                    });
                }
            }) { IsBackground = true }.Start();
            return this;
        }

        protected abstract void Atender(HttpListenerContext ctx);

        protected static byte[] Cuerpo(HttpListenerRequest req)
        {
            using (var ms = new MemoryStream()) { req.InputStream.CopyTo(ms); return ms.ToArray(); }
        }

        /// <summary>The content of the multipart/form-data part with the given name (or the first part).</summary>
        protected static byte[] ParteMultipart(HttpListenerRequest req, byte[] cuerpo, string nombre)
        {
            string limite = "--" + req.ContentType.Split(';').Select(p => p.Trim()).First(p => p.StartsWith("boundary=")).Substring(9).Trim('"');
            string texto = Encoding.GetEncoding("ISO-8859-1").GetString(cuerpo);
            foreach (string parte in texto.Split(new[] { limite }, StringSplitOptions.None))
            {
                int fin = parte.IndexOf("\r\n\r\n");
                if (fin < 0) continue;
                string cabeceras = parte.Substring(0, fin);
                if (nombre != null && !cabeceras.Contains("name=\"" + nombre + "\"") && !cabeceras.Contains("name=" + nombre)) continue;
                string contenido = parte.Substring(fin + 4);
                if (contenido.EndsWith("\r\n")) contenido = contenido.Substring(0, contenido.Length - 2);
                return Encoding.GetEncoding("ISO-8859-1").GetBytes(contenido);
            }
            return null;
        }

        protected static void Responder(HttpListenerContext ctx, int estado, string json, string contentType = "application/json", byte[] binario = null)
        {
            byte[] bytes = binario ?? Encoding.UTF8.GetBytes(json ?? "");
            ctx.Response.StatusCode = estado;
            ctx.Response.ContentType = contentType;
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        public void Dispose()
        {
            _listener.Stop();
            _listener.Close();
        }
    }
}
