// Stand-in for the Lorvivex update server (updates list, additional-files list and setup files),
// which is in no part. It listens on 127.0.0.1 only and serves the files of one folder over HTTP
// GET/HEAD, by the path of the request. It also answers requests sent to it as an HTTP proxy
// ("GET http://host/path"), so a program whose proxy setting (http_proxy) points here reaches it
// under the host names its code holds; "/" answers 200, as a web site's home page does.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace UpdateServer
{
    public class UpdateServer
    {
        private readonly TcpListener _listener;
        private readonly string _root;

        public int Port => ((IPEndPoint)_listener.LocalEndpoint).Port;

        private UpdateServer(string root, int port)
        {
            _root = Path.GetFullPath(root);
            _listener = new TcpListener(IPAddress.Loopback, port);
        }

        /// <summary>Serves root on 127.0.0.1:port (0: any free port) until Stop.</summary>
        public static UpdateServer Start(string root, int port)
        {
            var server = new UpdateServer(root, port);
            server._listener.Start();
            new Thread(server.Accept) { IsBackground = true }.Start();
            return server;
        }

        public void Stop() => _listener.Stop();

        private void Accept()
        {
            try
            {
                while (true)
                {
                    var client = _listener.AcceptTcpClient();
                    ThreadPool.QueueUserWorkItem(_ => Serve(client));
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        private void Serve(TcpClient client)
        {
            using (client)
            using (var stream = client.GetStream())
            {
                var reader = new StreamReader(stream, Encoding.ASCII);
                var request = (reader.ReadLine() ?? string.Empty).Split(' ');
                while (!string.IsNullOrEmpty(reader.ReadLine())) { }
                if (request.Length < 2) return;
                var target = request[1];
                var path = Uri.TryCreate(target, UriKind.Absolute, out var uri) ? uri.AbsolutePath : target.Split('?')[0];
                var file = Path.GetFullPath(Path.Combine(_root, Uri.UnescapeDataString(path).TrimStart('/')));
                byte[] body = null;
                string status = "200 OK";
                if (path != "/")
                {
                    if (file.StartsWith(_root) && File.Exists(file)) body = File.ReadAllBytes(file);
                    else status = "404 Not Found";
                }
                Console.WriteLine(request[0] + " " + target + " " + status);
                var head = Encoding.ASCII.GetBytes("HTTP/1.1 " + status + "\r\nContent-Length: " + (body?.Length ?? 0) +
                                                   "\r\nContent-Type: application/octet-stream\r\nConnection: close\r\n\r\n");
                stream.Write(head, 0, head.Length);
                if (body != null && request[0] != "HEAD") stream.Write(body, 0, body.Length);
            }
        }

        /// <summary>UpdateServer.exe [folder] [port]: serves the folder (default: current) on 127.0.0.1.</summary>
        public static void Main(string[] args)
        {
            var server = Start(args.Length > 0 ? args[0] : ".", args.Length > 1 ? int.Parse(args[1]) : 8085);
            Console.WriteLine("Servidor de actualizaciones en http://127.0.0.1:" + server.Port + "/ sirviendo " + server._root);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
