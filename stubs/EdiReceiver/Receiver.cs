// Stand-in for the clearing house (EDI receiver) of the 270 eligibility requests: listens on
// 127.0.0.1:PORT and answers each posted X12 270 with an X12 271 for the same payer, provider and
// subscriber (the request's HL, NM1 and DMG segments, its TRN returned as TRN*2, and for each EQ
// an EB*1 active coverage of that service type). A post that is no 270 gets status 400.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;

namespace EdiReceiver
{
	public sealed class Receiver : IDisposable
	{
		private readonly HttpListener _listener = new HttpListener();
		private readonly Thread _thread;

		public Receiver(int port)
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
				catch (Exception e)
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

		/// <summary>The 271 for a 270 (separators as the 270's ISA gives them).</summary>
		public static string Answer(string x12)
		{
			x12 = x12.Trim();
			if (!x12.StartsWith("ISA") || x12.Length < 106)
				throw new InvalidDataException("Not an X12 interchange.");
			char elementSeparator = x12[3];
			// ISA has 16 elements; the character after ISA16 ends the segment.
			int isa16 = IndexOfNth(x12, elementSeparator, 16) + 1;
			char segmentTerminator = x12[isa16 + 1];

			List<string[]> segments = x12.Split(segmentTerminator)
				.Select(s => s.Trim('\r', '\n'))
				.Where(s => s.Length > 0)
				.Select(s => s.Split(elementSeparator))
				.ToList();
			string[] isa = segments[0];
			string[] gs = Find(segments, "GS");
			string[] st = Find(segments, "ST");
			string[] bht = Find(segments, "BHT");
			if (st == null || st.Length < 2 || st[1] != "270" || gs == null || bht == null)
				throw new InvalidDataException("Not a 270 eligibility request.");

			DateTime now = DateTime.Now;
			var reply = new List<string[]>();
			// The interchange and group go back the other way.
			reply.Add(new[] { "ISA", isa[1], isa[2], isa[3], isa[4], isa[7], isa[8], isa[5], isa[6], now.ToString("yyMMdd"), now.ToString("HHmm"),
				isa[11], isa[12], isa[13], "0", isa[15], isa[16] });
			reply.Add(new[] { "GS", "HB", gs[3], gs[2], now.ToString("yyyyMMdd"), now.ToString("HHmm"), gs[6], "X", "005010X279A1" });
			int st271 = reply.Count;
			reply.Add(new[] { "ST", "271", st[2], "005010X279A1" });
			reply.Add(new[] { "BHT", "0022", "11", bht.Length > 3 ? bht[3] : "", now.ToString("yyyyMMdd"), now.ToString("HHmm") });
			foreach (string[] segment in segments)
			{
				switch (segment[0])
				{
					case "HL":
					case "NM1":
					case "DMG":
						reply.Add(segment);
						break;
					case "TRN":
						// The request's trace number, returned as a referenced transaction.
						string[] trn = (string[])segment.Clone();
						trn[1] = "2";
						reply.Add(trn);
						break;
					case "EQ":
						reply.Add(new[] { "EB", "1", "", segment.Length > 1 ? segment[1] : "30" });
						break;
				}
			}
			reply.Add(new[] { "SE", (reply.Count - st271 + 1).ToString(), st[2] });
			reply.Add(new[] { "GE", "1", gs[6] });
			reply.Add(new[] { "IEA", "1", isa[13] });

			var text = new StringBuilder();
			foreach (string[] segment in reply)
				text.Append(string.Join(elementSeparator.ToString(), segment)).Append(segmentTerminator);
			return text.ToString();
		}

		private static string[] Find(List<string[]> segments, string id)
		{
			return segments.FirstOrDefault(s => s[0] == id);
		}

		private static int IndexOfNth(string text, char c, int n)
		{
			int index = -1;
			for (int i = 0; i < n; i++)
			{
				index = text.IndexOf(c, index + 1);
				if (index < 0)
					throw new InvalidDataException("The ISA segment is incomplete.");
			}
			return index;
		}

		public void Dispose()
		{
			_listener.Close();
		}
	}
}
