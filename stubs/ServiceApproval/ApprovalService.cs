// Stand-in for the service-approval (sign-in/enrolment) web service: listens on 127.0.0.1:PORT for
// the posts of BelriBex.Shared.Web WebTasks.GetServiceApproval ("TaxID=..&WebTools=True|False&
// ProductType=MEDISOFT|WELNENIX") and answers with the name of the practice's ServiceApprovalStatus
// (018 BelriBex.Common). No practice is enrolled here, so a well-formed request is answered
// EDI_SAS_NOT_ENROLLED; a request without a tax ID, or with an unknown product, gets status 400.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;

namespace ServiceApproval
{
	public sealed class ApprovalService : IDisposable
	{
		private static readonly string[] Products = { "MEDISOFT", "WELNENIX" };
		private readonly HttpListener _listener = new HttpListener();
		private readonly Thread _thread;

		public ApprovalService(int port)
		{
			_listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
			_listener.Start();
			_thread = new Thread(Serve) { IsBackground = true };
			_thread.Start();
		}

		private void Serve()
		{
			while (_listener.IsListening)
			{
				HttpListenerContext context;
				try { context = _listener.GetContext(); }
				catch (Exception) { return; } // stopped
				string request;
				using (var reader = new StreamReader(context.Request.InputStream, Encoding.ASCII))
					request = reader.ReadToEnd();
				string reply;
				try
				{
					reply = Answer(request);
				}
				catch (InvalidDataException e)
				{
					context.Response.StatusCode = 400;
					reply = e.Message;
				}
				byte[] body = Encoding.ASCII.GetBytes(reply);
				context.Response.ContentType = "text/plain";
				context.Response.ContentLength64 = body.Length;
				context.Response.OutputStream.Write(body, 0, body.Length);
				context.Response.Close();
			}
		}

		/// <summary>The approval status of the practice a request names.</summary>
		public string Answer(string request)
		{
			var fields = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			foreach (string pair in request.Split('&'))
			{
				int equals = pair.IndexOf('=');
				if (equals > 0)
					fields[Uri.UnescapeDataString(pair.Substring(0, equals))] = Uri.UnescapeDataString(pair.Substring(equals + 1));
			}
			fields.TryGetValue("TaxID", out string taxId);
			fields.TryGetValue("ProductType", out string product);
			fields.TryGetValue("WebTools", out string webTools);
			if (string.IsNullOrWhiteSpace(taxId))
				throw new InvalidDataException("No practice tax ID.");
			if (Array.IndexOf(Products, product) < 0)
				throw new InvalidDataException("Unknown product: " + product);
			if (!bool.TryParse(webTools, out _))
				throw new InvalidDataException("WebTools is not True or False: " + webTools);
			// Enrolment is the real service's sign-up, which cannot be had here: no practice is
			// enrolled, for the web tools or otherwise.
			return "EDI_SAS_NOT_ENROLLED";
		}

		public void Dispose()
		{
			_listener.Close();
		}
	}
}
