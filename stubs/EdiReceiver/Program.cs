// Stand-in for the clearing house (EDI receiver) of the 270 eligibility requests: an HTTP server on
// 127.0.0.1 that answers each posted 270 with a 271 built from it. Usage: mono EdiReceiver.exe PORT
using System;
using System.Threading;

namespace EdiReceiver
{
	static class Program
	{
		static int Main(string[] args)
		{
			if (args.Length != 1 || !int.TryParse(args[0], out int port))
			{
				Console.Error.WriteLine("usage: mono EdiReceiver.exe PORT");
				return 2;
			}
			using (new Receiver(port))
			{
				Console.WriteLine("EDI receiver stand-in on http://127.0.0.1:" + port + "/ (answers a 270 with a 271)");
				Thread.Sleep(Timeout.Infinite);
			}
			return 0;
		}
	}
}
