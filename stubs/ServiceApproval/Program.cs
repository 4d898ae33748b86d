// Stand-in for the service-approval (sign-in/enrolment) web service: an HTTP server on 127.0.0.1
// that tells whether a practice (by tax ID) is approved; no practice is enrolled here.
// Usage: mono ServiceApproval.exe PORT
using System;
using System.Threading;

namespace ServiceApproval
{
	static class Program
	{
		static int Main(string[] args)
		{
			if (args.Length != 1 || !int.TryParse(args[0], out int port))
			{
				Console.Error.WriteLine("usage: mono ServiceApproval.exe PORT");
				return 2;
			}
			using (new ApprovalService(port))
			{
				Console.WriteLine("Service approval stand-in on http://127.0.0.1:" + port + "/ (no practice is enrolled)");
				Thread.Sleep(Timeout.Infinite);
			}
			return 0;
		}
	}
}
