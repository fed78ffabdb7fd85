// Stand-in for the official SNTP time server (hora.roa.es) that 004 GalreTec's NTPClient asks: answers SNTP requests
// on UDP 127.0.0.1:<port> with this machine's clock (RFC 4330, server mode, stratum 1).
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SntpServer
{
    public class Servidor
    {
        private readonly UdpClient _socket;

        public Servidor(int port) => _socket = new UdpClient(new IPEndPoint(IPAddress.Loopback, port));

        public int Puerto => ((IPEndPoint)_socket.Client.LocalEndPoint).Port;

        public void Iniciar() => new Thread(Atender) { IsBackground = true }.Start();

        public void Detener() => _socket.Close();

        private void Atender()
        {
            while (true)
            {
                IPEndPoint client = null;
                byte[] request;
                try { request = _socket.Receive(ref client); }
                catch (Exception) { return; }
                if (request.Length < 48) continue;
                var answer = new byte[48];
                answer[0] = (byte)((request[0] & 0x38) | 4); // same version, mode 4 (server)
                answer[1] = 1; // stratum 1
                Array.Copy(request, 40, answer, 24, 8); // originate = client's transmit
                byte[] now = Timestamp(DateTime.UtcNow);
                Array.Copy(now, 0, answer, 32, 8); // receive
                Array.Copy(now, 0, answer, 40, 8); // transmit
                _socket.Send(answer, answer.Length, client);
            }
        }

        private static byte[] Timestamp(DateTime utc)
        {
            double seconds = (utc - new DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds;
            ulong whole = (ulong)Math.Floor(seconds);
            ulong fraction = (ulong)((seconds - whole) * 4294967296.0);
            var bytes = new byte[8];
            for (int i = 0; i < 4; i++)
            {
                bytes[3 - i] = (byte)(whole >> (8 * i));
                bytes[7 - i] = (byte)(fraction >> (8 * i));
            }
            return bytes;
        }

        /// <summary>Runs the server on the port given (default 123) until the process is stopped.</summary>
        public static void Main(string[] args)
        {
            var servidor = new Servidor(args.Length > 0 ? int.Parse(args[0]) : 123);
            servidor.Iniciar();
            Console.WriteLine("SNTP en 127.0.0.1:" + servidor.Puerto);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
