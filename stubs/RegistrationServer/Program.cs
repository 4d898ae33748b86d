// Stand-in for the registration (licence) service of the program: an HTTP server on 127.0.0.1
// that answers every post with "FAIL", so no registration, activation or subscription is ever
// granted. Usage: mono RegistrationServer.exe PORT
using System;
using System.Net;
using System.Text;

namespace RegistrationServer
{
    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length != 1 || !int.TryParse(args[0], out int port))
            {
                Console.Error.WriteLine("usage: mono RegistrationServer.exe PORT");
                return 2;
            }
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("Registration service stand-in on http://127.0.0.1:" + port + "/ (refuses every request)");
            byte[] refusal = Encoding.ASCII.GetBytes("FAIL");
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                context.Response.ContentType = "application/octet-stream";
                context.Response.ContentLength64 = refusal.Length;
                context.Response.OutputStream.Write(refusal, 0, refusal.Length);
                context.Response.Close();
            }
        }
    }
}
