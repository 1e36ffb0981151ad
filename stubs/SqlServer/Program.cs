// Stands in for SQL Server: the SQL Browser (UDP 127.0.0.1:1434) and the TDS listener on 127.0.0.1.
// Every statement a client sends is handed on to PostgreSQL (see Session.cs).
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        // Usage: SqlServer.exe <tds port> <Npgsql connection string of the PostgreSQL server>
        static void Main(string[] args)
        {
            int port = int.Parse(args[0]);
            string pg = args[1];
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            new Thread(() => Browser(port)) { IsBackground = true }.Start();
            Console.Error.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new Session(client, pg).Run()) { IsBackground = true }.Start();
            }
        }

        // SQL Browser: a client names an instance (0x04 + name, or 0x03 for all) and gets back its TCP port.
        static void Browser(int port)
        {
            using (var udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, 1434)))
            {
                while (true)
                {
                    var from = new IPEndPoint(IPAddress.Any, 0);
                    byte[] request;
                    try { request = udp.Receive(ref from); }
                    catch (SocketException) { continue; }
                    if (request.Length == 0 || (request[0] != 0x03 && request[0] != 0x04))
                        continue;
                    string instance = request[0] == 0x04 ? Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd('\0') : "SQLEXPRESS";
                    byte[] text = Encoding.ASCII.GetBytes("ServerName;" + Dns.GetHostName() + ";InstanceName;" + instance +
                        ";IsClustered;No;Version;10.50.1600.1;tcp;" + port + ";;");
                    byte[] reply = new byte[3 + text.Length];
                    reply[0] = 0x05;
                    reply[1] = (byte)text.Length;
                    reply[2] = (byte)(text.Length >> 8);
                    Buffer.BlockCopy(text, 0, reply, 3, text.Length);
                    udp.Send(reply, reply.Length, from);
                }
            }
        }
    }
}
