// Stand-in for the outside SMTP server of 022 EnviarLogs and 044: listens on 127.0.0.1 and writes
// each mail it receives to <folder>\<n>.eml. It accepts any sender, recipient and login.
// Run: SmtpServer.exe <port> <folder>, or from a test: new SmtpServer.Servidor(port, folder).Iniciar().
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SmtpServer
{
    public class Servidor
    {
        private readonly TcpListener listener;
        private readonly string carpeta;

        public Servidor(int puerto, string carpeta)
        {
            this.carpeta = carpeta;
            Directory.CreateDirectory(carpeta);
            listener = new TcpListener(IPAddress.Loopback, puerto);
        }

        public int Puerto => ((IPEndPoint)listener.LocalEndpoint).Port;

        public Servidor Iniciar()
        {
            listener.Start();
            new Thread(() =>
            {
                try { while (true) { var c = listener.AcceptTcpClient(); new Thread(() => Atender(c)) { IsBackground = true }.Start(); } }
                catch (SocketException) { }
            }) { IsBackground = true }.Start();
            return this;
        }

        public void Detener() => listener.Stop();

        private void Atender(TcpClient cliente)
        {
            using (cliente)
            using (var stream = cliente.GetStream())
            using (var lector = new StreamReader(stream, Encoding.ASCII))
            using (var escritor = new StreamWriter(stream, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true })
            {
                escritor.WriteLine("220 localhost SMTP");
                string linea;
                while ((linea = lector.ReadLine()) != null)
                {
                    string orden = linea.Length >= 4 ? linea.Substring(0, 4).ToUpperInvariant() : linea.ToUpperInvariant();
                    switch (orden)
                    {
                        case "EHLO": escritor.WriteLine("250-localhost"); escritor.WriteLine("250 AUTH LOGIN PLAIN"); break;
                        // Credentials are never checked, and AUTH PLAIN sent without its initial
                        // response gets 235 at once, where an RFC 4954 server answers 334 and
                        // reads them on the next line.
                        case "AUTH":
                            // Every login is accepted: a LOGIN exchange asks for the user and the password.
                            if (linea.ToUpperInvariant().StartsWith("AUTH LOGIN"))
                            {
                                if (linea.Trim().Length == 10) { escritor.WriteLine("334 VXNlcm5hbWU6"); lector.ReadLine(); }
                                escritor.WriteLine("334 UGFzc3dvcmQ6"); lector.ReadLine();
                            }
                            escritor.WriteLine("235 OK"); break;
                        case "DATA":
                            escritor.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                            var correo = new StringBuilder();
                            while ((linea = lector.ReadLine()) != null && linea != ".")
                                correo.AppendLine(linea.StartsWith("..") ? linea.Substring(1) : linea);
                            lock (carpeta)
                                File.WriteAllText(Path.Combine(carpeta, (Directory.GetFiles(carpeta, "*.eml").Length + 1) + ".eml"), correo.ToString());
                            escritor.WriteLine("250 OK");
                            break;
                        case "QUIT": escritor.WriteLine("221 Bye"); return;
                        // Any other command, unknown ones included, gets 250 here, where an SMTP
                        // server answers an unrecognised command with a 500 error.
                        default: escritor.WriteLine("250 OK"); break;
                    }
                }
            }
        }

        public static void Main(string[] args)
        {
            var s = new Servidor(args.Length > 0 ? int.Parse(args[0]) : 2525, args.Length > 1 ? args[1] : "Correos").Iniciar();
            Console.WriteLine("SMTP en 127.0.0.1:" + s.Puerto);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
