// Stand-in for the document web service that 044 calls (LoginWebApi, CertificatesWebApi, SubirArchivoWebapi,
// FirmarArchivoWebapi, EnvioWebapiPDF), set in HKCU\Software\LorviVex\WebService\URLSERVICE. On http://127.0.0.1:<port>/:
// POST /login (form username, password) gives {"auth_token", "username"} to the one user it is started with;
// GET /api/certificates lists the certificates (*.pfx of <folder>/certificados; one self-signed is made when none);
// POST /saveDocument keeps the uploaded file under <folder>/<Folder>/<Filename>; POST /api/signcertified signs the
// PDF with the certificate whose serial is given (the first when none) through stubs/SignLib and keeps the result.
// Calls other than /login need the header "Authorization: <user> <token>".
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Generators;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Pkcs;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.X509;

namespace WebApi
{
    /// <summary>
    /// The service knows one user, the one given at start, and keeps login tokens only in memory
    /// with no expiry, so they are lost when the process stops. It signs only with the PFX files in
    /// its own certificates folder, making a self-signed one when there are none; with no serial
    /// given, it picks the first file in name order. Any exception while answering gives status 500
    /// with the exception's message. /saveDocument answers the bare JSON literal true, or false
    /// with status 409 when the file already exists.
    /// </summary>
    public class Servidor
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly ConcurrentDictionary<string, string> _tokens = new ConcurrentDictionary<string, string>();
        private readonly string _usuario, _clave;

        public string Url { get; }
        public string Carpeta { get; }
        public string CarpetaCertificados => Path.Combine(Carpeta, "certificados");

        public Servidor(int port, string carpeta, string usuario, string clave)
        {
            Url = "http://127.0.0.1:" + port + "/";
            Carpeta = Path.GetFullPath(carpeta);
            _usuario = usuario;
            _clave = clave;
            _listener.Prefixes.Add(Url);
        }

        public void Iniciar()
        {
            Directory.CreateDirectory(CarpetaCertificados);
            if (!Directory.GetFiles(CarpetaCertificados, "*.pfx").Any()) CrearCertificado("Certificado de firma del servicio");
            _listener.Start();
            new Thread(Atender) { IsBackground = true }.Start();
        }

        public void Detener() => _listener.Close();

        /// <summary>Makes a self-signed signing certificate with its key and keeps it as a PFX (no password).</summary>
        public void CrearCertificado(string nombre)
        {
            var keys = new RsaKeyPairGenerator();
            keys.Init(new KeyGenerationParameters(new SecureRandom(), 2048));
            AsymmetricCipherKeyPair pair = keys.GenerateKeyPair();
            var name = new X509Name("CN=" + nombre);
            var gen = new X509V3CertificateGenerator();
            gen.SetSerialNumber(BigInteger.ValueOf(DateTime.UtcNow.Ticks));
            gen.SetIssuerDN(name);
            gen.SetSubjectDN(name);
            gen.SetNotBefore(DateTime.UtcNow.AddDays(-1));
            gen.SetNotAfter(DateTime.UtcNow.AddYears(5));
            gen.SetPublicKey(pair.Public);
            var cert = gen.Generate(new Asn1SignatureFactory("SHA256WithRSA", pair.Private));
            var store = new Pkcs12StoreBuilder().Build();
            store.SetKeyEntry(nombre, new AsymmetricKeyEntry(pair.Private), new[] { new X509CertificateEntry(cert) });
            using (var file = File.Create(Path.Combine(CarpetaCertificados, cert.SerialNumber.ToString(16) + ".pfx")))
                store.Save(file, new char[0], new SecureRandom());
        }

        private X509Certificate2[] Certificados() =>
            Directory.GetFiles(CarpetaCertificados, "*.pfx").OrderBy(f => f)
                .Select(f => new X509Certificate2(f, "", X509KeyStorageFlags.Exportable)).ToArray();

        private void Atender()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); }
                catch (HttpListenerException) { return; }
                catch (ObjectDisposedException) { return; }
                int status = 200;
                object respuesta;
                try { respuesta = Responder(context.Request, ref status); }
                catch (Exception ex) { status = 500; respuesta = new { statusCode = 500, Message = ex.Message }; }
                Console.WriteLine(context.Request.HttpMethod + " " + context.Request.Url.AbsolutePath + " " + status);
                byte[] body = Encoding.UTF8.GetBytes(respuesta as string ?? JsonConvert.SerializeObject(respuesta));
                context.Response.StatusCode = status;
                context.Response.ContentType = "application/json";
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }
        }

        private object Responder(HttpListenerRequest request, ref int status)
        {
            var content = new StreamContent(request.InputStream);
            if (request.ContentType != null) content.Headers.TryAddWithoutValidation("Content-Type", request.ContentType);
            string ruta = request.Url.AbsolutePath.TrimEnd('/').ToLowerInvariant();
            if (ruta == "/login")
            {
                var form = content.ReadAsFormDataAsync().Result;
                if (form["username"] != _usuario || form["password"] != _clave)
                {
                    status = 401;
                    return new { statusCode = 401, Message = "Usuario o contraseña incorrectos" };
                }
                string token = Guid.NewGuid().ToString("N");
                _tokens[token] = _usuario;
                return new { auth_token = token, username = _usuario };
            }
            var auth = (request.Headers["Authorization"] ?? "").Split(' ');
            if (auth.Length != 2 || !_tokens.TryGetValue(auth[1], out var usuario) || usuario != auth[0])
            {
                status = 401;
                return new { statusCode = 401, Message = "No autorizado" };
            }
            if (ruta == "/api/certificates")
                return Certificados().Select(c => new { name = c.GetNameInfo(X509NameType.SimpleName, false), serial = c.SerialNumber }).ToArray();
            if (ruta != "/savedocument" && ruta != "/api/signcertified")
            {
                status = 404;
                return new { statusCode = 404, Message = "No encontrado" };
            }
            var partes = content.ReadAsMultipartAsync().Result.Contents;
            string Campo(string nombre) => partes.FirstOrDefault(p => p.Headers.ContentDisposition.Name.Trim('"') == nombre)?.ReadAsStringAsync().Result;
            var archivo = partes.First(p => p.Headers.ContentDisposition.Name.Trim('"') == "UploadedImage");
            string original = archivo.Headers.ContentDisposition.FileName.Trim('"');
            byte[] datos = archivo.ReadAsByteArrayAsync().Result;
            string carpeta = Path.Combine(Carpeta, Campo("Folder") ?? "");
            string nombreArchivo = Campo(ruta == "/savedocument" ? "Filename" : "name");
            string destino = Path.Combine(carpeta, string.IsNullOrEmpty(nombreArchivo) ? original : nombreArchivo + Path.GetExtension(original));
            bool existe = File.Exists(destino);
            if (ruta == "/savedocument")
            {
                if (existe) status = 409;
                else { Directory.CreateDirectory(carpeta); File.WriteAllBytes(destino, datos); }
                return existe ? "false" : "true";
            }
            if (existe)
            {
                status = 409;
                return new { statusCode = 409, Message = "El archivo ya existe" };
            }
            string serial = Campo("certificate");
            var certificado = Certificados().FirstOrDefault(c => string.IsNullOrEmpty(serial) || string.Equals(c.SerialNumber, serial, StringComparison.OrdinalIgnoreCase));
            if (certificado == null)
            {
                status = 404;
                return new { statusCode = 404, Message = "Certificado no encontrado" };
            }
            var firma = new SignLib.Pdf.PdfSignature("") { DigitalSignatureCertificate = certificado, SaveAsPdfA = Campo("pdfa") == "True" };
            firma.LoadPdfDocument(datos);
            Directory.CreateDirectory(carpeta);
            File.WriteAllBytes(Path.ChangeExtension(destino, ".pdf"), firma.ApplyDigitalSignature(null));
            return new { statusCode = 200, Message = "Documento firmado", folder = carpeta };
        }

        /// <summary>WebApi.exe [port] [folder] [user] [password] (defaults 8791, ./WebApi, usuario, clave).</summary>
        public static void Main(string[] args)
        {
            var servidor = new Servidor(args.Length > 0 ? int.Parse(args[0]) : 8791, args.Length > 1 ? args[1] : "WebApi",
                args.Length > 2 ? args[2] : "usuario", args.Length > 3 ? args[3] : "clave");
            servidor.Iniciar();
            Console.WriteLine("Servicio web en " + servidor.Url + " guardando en " + servidor.Carpeta);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
