// Stand-in for the Mensajero SOAP service (contract IntnMensajero over BasicHttpBinding) that 044's MessageSender
// and 050's scheduler call. It listens on http://127.0.0.1:<port>/, writes every message it receives to a folder
// (one XML file each) and answers the three operations: EnviarMensaje (one-way), EnviarMensajeSync (true once the
// message is written) and Enviar_y_Recibir, whose answer carries in XMLData the document totals kept for the
// client in <folder>/totales/<ClientIdUnique>.xml (<RESPUESTA><totalEscaneados/><totalRegistrados/></RESPUESTA>);
// with no totals file for the client the answer has no XMLData, so the caller checks no limit. It also answers
// requests sent to it as an HTTP proxy ("POST http://host/path"), so a program whose proxy setting (http_proxy)
// points here reaches it under the service addresses its code holds (050's reports).
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml;

namespace Mensajero
{
    public class Servidor
    {
        private const string Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        private const string Contrato = "http://tempuri.org/";
        private const string Datos = "http://schemas.datacontract.org/2004/07/Lorvivex.obmezaMensajero.Interface";
        private readonly TcpListener _listener;
        private readonly string _carpeta;

        public Servidor(int port, string carpeta)
        {
            _carpeta = carpeta;
            Directory.CreateDirectory(Path.Combine(carpeta, "totales"));
            _listener = new TcpListener(IPAddress.Loopback, port);
        }

        public void Iniciar()
        {
            _listener.Start();
            new Thread(Atender) { IsBackground = true }.Start();
        }

        public void Detener() => _listener.Stop();

        private void Atender()
        {
            while (true)
            {
                TcpClient cliente;
                try { cliente = _listener.AcceptTcpClient(); }
                catch (Exception) { return; }
                using (cliente)
                using (NetworkStream ctx = cliente.GetStream())
                {
                    try { Responder(ctx, Leer(ctx)); }
                    catch (Exception ex)
                    {
                        Escribir(ctx, Sobre($"<s:Fault><faultcode>s:Server</faultcode><faultstring>{Escapar(ex.Message)}</faultstring></s:Fault>"), "500 Internal Server Error");
                    }
                }
            }
        }

        // The body of the request: its headers up to the blank line (the request line may name this server's path or,
        // through a proxy, the service's whole address: either is answered), then Content-Length bytes.
        private static Stream Leer(NetworkStream ctx)
        {
            var cabecera = new StringBuilder();
            while (!cabecera.ToString().EndsWith("\r\n\r\n"))
            {
                int b = ctx.ReadByte();
                if (b < 0) break;
                cabecera.Append((char)b);
            }
            if (Regex.IsMatch(cabecera.ToString(), @"^Expect:\s*100-continue", RegexOptions.IgnoreCase | RegexOptions.Multiline))
                Enviar(ctx, "HTTP/1.1 100 Continue\r\n\r\n", new byte[0]);
            Match largo = Regex.Match(cabecera.ToString(), @"^Content-Length:\s*(\d+)", RegexOptions.IgnoreCase | RegexOptions.Multiline);
            var cuerpo = new byte[largo.Success ? int.Parse(largo.Groups[1].Value) : 0];
            for (int leidos = 0, n; leidos < cuerpo.Length && (n = ctx.Read(cuerpo, leidos, cuerpo.Length - leidos)) > 0; leidos += n) { }
            return new MemoryStream(cuerpo);
        }

        private void Responder(NetworkStream ctx, Stream cuerpo)
        {
            var peticion = new XmlDocument();
            peticion.Load(cuerpo);
            var ns = new XmlNamespaceManager(peticion.NameTable);
            ns.AddNamespace("s", Soap);
            ns.AddNamespace("c", Contrato);
            ns.AddNamespace("a", Datos);
            XmlElement operacion = (XmlElement)peticion.SelectSingleNode("/s:Envelope/s:Body/*", ns);
            XmlNode mensaje = operacion.SelectSingleNode("c:mensaje", ns);
            Guardar(operacion.LocalName, mensaje);
            switch (operacion.LocalName)
            {
                case "EnviarMensaje":
                    Enviar(ctx, "HTTP/1.1 202 Accepted\r\nContent-Length: 0\r\nConnection: close\r\n\r\n", new byte[0]);
                    return;
                case "EnviarMensajeSync":
                    Escribir(ctx, Sobre("<EnviarMensajeSyncResponse xmlns=\"" + Contrato + "\"><EnviarMensajeSyncResult>true</EnviarMensajeSyncResult></EnviarMensajeSyncResponse>"));
                    return;
                case "Enviar_y_Recibir":
                    string tipo = mensaje?.SelectSingleNode("a:TipoMensaje", ns)?.InnerText ?? "";
                    string texto = mensaje?.SelectSingleNode("a:TextData", ns)?.InnerText ?? "";
                    string totales = Totales(texto);
                    Escribir(ctx, Sobre("<Enviar_y_RecibirResponse xmlns=\"" + Contrato + "\"><Enviar_y_RecibirResult xmlns:a=\"" + Datos +
                        "\" xmlns:i=\"http://www.w3.org/2001/XMLSchema-instance\"><a:AccessToken i:nil=\"true\"/><a:BinaryData i:nil=\"true\"/><a:TextData i:nil=\"true\"/><a:TipoMensaje>" +
                        Escapar(tipo) + "</a:TipoMensaje>" + (totales == null ? "<a:XMLData i:nil=\"true\"/>" : "<a:XMLData>" + Escapar(totales) + "</a:XMLData>") +
                        "</Enviar_y_RecibirResult></Enviar_y_RecibirResponse>"));
                    return;
                default:
                    throw new InvalidOperationException("Operación desconocida: " + operacion.LocalName);
            }
        }

        // The totals kept for the client named by ClientIdUnique in the message's JSON text, or null.
        private string Totales(string texto)
        {
            Match m = Regex.Match(texto, "\"ClientIdUnique\"\\s*:\\s*\"([^\"]*)\"");
            if (!m.Success) return null;
            string archivo = Path.Combine(_carpeta, "totales", string.Concat(m.Groups[1].Value.Split(Path.GetInvalidFileNameChars())) + ".xml");
            return File.Exists(archivo) ? File.ReadAllText(archivo) : null;
        }

        private void Guardar(string operacion, XmlNode mensaje)
        {
            string nombre = $"{DateTime.Now:yyyyMMddHHmmssfff}_{operacion}_{Guid.NewGuid():N}.xml";
            File.WriteAllText(Path.Combine(_carpeta, nombre), mensaje?.OuterXml ?? "");
        }

        private static string Sobre(string cuerpo) => "<s:Envelope xmlns:s=\"" + Soap + "\"><s:Body>" + cuerpo + "</s:Body></s:Envelope>";

        private static string Escapar(string s) => System.Security.SecurityElement.Escape(s);

        private static void Escribir(NetworkStream ctx, string xml, string estado = "200 OK")
        {
            byte[] bytes = Encoding.UTF8.GetBytes(xml);
            Enviar(ctx, "HTTP/1.1 " + estado + "\r\nContent-Type: text/xml; charset=utf-8\r\nContent-Length: " + bytes.Length + "\r\nConnection: close\r\n\r\n", bytes);
        }

        private static void Enviar(NetworkStream ctx, string cabecera, byte[] cuerpo)
        {
            byte[] head = Encoding.ASCII.GetBytes(cabecera);
            ctx.Write(head, 0, head.Length);
            ctx.Write(cuerpo, 0, cuerpo.Length);
        }

        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 5105;
            string carpeta = args.Length > 1 ? args[1] : Path.Combine(Path.GetTempPath(), "Mensajero");
            var servidor = new Servidor(port, carpeta);
            servidor.Iniciar();
            Console.WriteLine($"Mensajero en http://127.0.0.1:{port}/ (mensajes en {carpeta})");
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
