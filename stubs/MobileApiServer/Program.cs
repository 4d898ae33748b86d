// Stand-in for the mobile API server program: starts the server on 127.0.0.1.
// Usage: mono MobileApiServer.exe [DATA_FILE [PORT]] (defaults: the settings DataFile and Port).
using System;
using System.Configuration;
using System.IO;
using System.Threading;

namespace MobileApiServer
{
	static class Program
	{
		static int Main(string[] args)
		{
			string dataFile = args.Length > 0 ? args[0] : ConfigurationManager.AppSettings["DataFile"] ?? "mobile.xml";
			string portText = args.Length > 1 ? args[1] : ConfigurationManager.AppSettings["Port"] ?? "1945";
			if (!int.TryParse(portText, out int port))
			{
				Console.Error.WriteLine("usage: mono MobileApiServer.exe [DATA_FILE [PORT]]");
				return 2;
			}
			dataFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dataFile);
			using (new Server(dataFile, port))
			{
				Console.WriteLine("Mobile API server stand-in on 127.0.0.1:" + port + " (data: " + dataFile + ")");
				Thread.Sleep(Timeout.Infinite);
			}
			return 0;
		}
	}
}
