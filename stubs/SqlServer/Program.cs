// Stand-in for Microsoft SQL Server: the server program. Listens on 127.0.0.1 only.
// Usage: mono SqlServer.exe PORT DATA_FOLDER   (each database is DATA_FOLDER/<name>.db)
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length != 2 || !int.TryParse(args[0], out int port))
            {
                Console.Error.WriteLine("usage: mono SqlServer.exe PORT DATA_FOLDER");
                return 2;
            }
            string folder = Path.GetFullPath(args[1]);
            Directory.CreateDirectory(folder);
            Functions.Register();
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine($"SQL Server stand-in on 127.0.0.1,{port}, databases in {folder}");
            while (true)
            {
                TcpClient c = listener.AcceptTcpClient();
                new Thread(() => new Session(c, folder).Run()) { IsBackground = true }.Start();
            }
        }
    }
}
