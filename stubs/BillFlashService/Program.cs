// Stand-in for the BillFlash billing service: a SOAP-over-HTTP server on 127.0.0.1 that refuses
// every sign-in (no one is enrolled) and keeps every payment unpaid. Usage: mono BillFlashService.exe PORT
using System;
using System.Threading;

namespace BillFlashService
{
	static class Program
	{
		static int Main(string[] args)
		{
			if (args.Length != 1 || !int.TryParse(args[0], out int port))
			{
				Console.Error.WriteLine("usage: mono BillFlashService.exe PORT");
				return 2;
			}
			using (new Server(port))
			{
				Console.WriteLine("BillFlash service stand-in on http://127.0.0.1:" + port + "/ (no one enrolled, nothing paid)");
				Thread.Sleep(Timeout.Infinite);
			}
			return 0;
		}
	}
}
