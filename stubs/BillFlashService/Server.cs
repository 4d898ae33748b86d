// Stand-in for the BillFlash billing service that 003 BelriBex.BillFlash calls: listens on
// 127.0.0.1:PORT (any path) and answers its SOAP 1.1 document/literal calls (namespace
// http://tempuri.org/) GetSid, Upload, Process, GetEpayToken and CheckEpayTokenStatus, and a GET
// of one of the site's pages (eView.aspx, ePay.aspx ...) with a small HTML page. No one is enrolled
// and no payer can pay here, so GetSid answers every sign-in with an empty session ID and every
// payment token stays unpaid (Status 0); only a test's own call on this in-process instance
// (Enroll, Pay) changes that. A call the service refuses gets a SOAP fault (HTTP 500).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;

namespace BillFlashService
{
	public sealed class Server : IDisposable
	{
		private const string ServiceNamespace = "http://tempuri.org/";
		private const string SoapNamespace = "http://schemas.xmlsoap.org/soap/envelope/";
		// PaymentAPIReturnObject.Status of a token's payment.
		private const int Unpaid = 0;
		private const int Paid = 1;

		private readonly HttpListener _listener = new HttpListener();
		private readonly Thread _thread;
		private readonly object _lock = new object();
		private readonly Dictionary<string, string> _passwords = new Dictionary<string, string>();   // enrolled user -> password
		private readonly Dictionary<string, string> _sessions = new Dictionary<string, string>();    // sid -> user
		private readonly Dictionary<string, Upload> _uploads = new Dictionary<string, Upload>();     // upload ID -> upload
		private readonly Dictionary<string, Payment> _payments = new Dictionary<string, Payment>();  // token -> payment

		private sealed class Upload
		{
			public string User, FileName;
			public byte[] Content;
			public bool Processed;
		}

		private sealed class Payment
		{
			public string User, AccountNo, Amount, StatementDate, ConfirmationId, EPayMethod, CcType;
			public bool IsCredit;
			public int Status;
			public DateTime PaidOn;
		}

		/// <summary>A call the service refuses; it goes back as a SOAP fault.</summary>
		private sealed class RefusedException : Exception
		{
			public RefusedException(string message) : base(message) { }
		}

		public Server(int port)
		{
			_listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
			_listener.Start();
			_thread = new Thread(Serve) { IsBackground = true };
			_thread.Start();
		}

		/// <summary>Test-only: enrols a user, so that its sign-ins get a session ID.</summary>
		public void Enroll(string userID, string password)
		{
			lock (_lock)
				_passwords[userID] = password;
		}

		/// <summary>Test-only: the payer pays the token's payment (by ePayMethod, card type ccType); its confirmation ID.</summary>
		public string Pay(string token, string ePayMethod, string ccType)
		{
			lock (_lock)
			{
				Payment payment = _payments[token];
				payment.Status = Paid;
				payment.PaidOn = DateTime.Now;
				payment.EPayMethod = ePayMethod;
				payment.CcType = ccType;
				payment.ConfirmationId = "C" + Guid.NewGuid().ToString("N").Substring(0, 10).ToUpperInvariant();
				return payment.ConfirmationId;
			}
		}

		private void Serve()
		{
			while (_listener.IsListening)
			{
				HttpListenerContext context;
				try { context = _listener.GetContext(); }
				catch (Exception) { return; } // stopped
				string reply;
				try
				{
					if (context.Request.HttpMethod == "GET")
					{
						context.Response.ContentType = "text/html; charset=utf-8";
						reply = Page(context.Request.Url.Segments.Last(), context.Request.QueryString["sid"], context.Request.QueryString["token"]);
					}
					else
					{
						context.Response.ContentType = "text/xml; charset=utf-8";
						XmlDocument request = new XmlDocument();
						request.Load(context.Request.InputStream);
						try
						{
							reply = Answer(request);
						}
						catch (RefusedException e)
						{
							context.Response.StatusCode = 500;
							reply = Fault("soap:Client", e.Message);
						}
					}
				}
				catch (Exception e)
				{
					context.Response.StatusCode = 500;
					context.Response.ContentType = "text/xml; charset=utf-8";
					reply = Fault("soap:Server", e.Message);
				}
				byte[] body = new UTF8Encoding(false).GetBytes(reply);
				context.Response.ContentLength64 = body.Length;
				context.Response.OutputStream.Write(body, 0, body.Length);
				context.Response.Close();
			}
		}

		/// <summary>The SOAP reply to a call.</summary>
		private string Answer(XmlDocument request)
		{
			XmlNamespaceManager names = new XmlNamespaceManager(request.NameTable);
			names.AddNamespace("soap", SoapNamespace);
			XmlElement call = request.SelectSingleNode("/soap:Envelope/soap:Body/*", names) as XmlElement;
			if (call == null)
				throw new RefusedException("The request holds no SOAP call.");
			Func<string, string> arg = name => call[name, ServiceNamespace]?.InnerText ?? string.Empty;
			lock (_lock)
			{
				switch (call.LocalName)
				{
					case "GetSid":
						string password;
						string sid = string.Empty;
						if (_passwords.TryGetValue(arg("userID"), out password) && password == arg("password"))
						{
							sid = Guid.NewGuid().ToString("N");
							_sessions[sid] = arg("userID");
						}
						return Reply("GetSid", w => w.WriteElementString("GetSidResult", ServiceNamespace, sid));
					case "Upload":
						string uploadID = Guid.NewGuid().ToString("N");
						_uploads[uploadID] = new Upload { User = User(arg("sid")), FileName = arg("fileName"), Content = Convert.FromBase64String(arg("fileData")) };
						return Reply("Upload", w => w.WriteElementString("UploadResult", ServiceNamespace, uploadID));
					case "Process":
						Upload upload;
						if (!_uploads.TryGetValue(arg("uploadID"), out upload) || upload.User != User(arg("sid")))
							throw new RefusedException("Unknown upload " + arg("uploadID") + ".");
						upload.Processed = true;
						return Reply("Process", w => { });
					case "GetEpayToken":
						string token = Guid.NewGuid().ToString("N");
						_payments[token] = new Payment
						{
							User = User(arg("sid")), AccountNo = arg("accountNo"), Amount = arg("amount"),
							StatementDate = arg("statementDate"), IsCredit = arg("isCredit") == "true", Status = Unpaid
						};
						return Reply("GetEpayToken", w => w.WriteElementString("GetEpayTokenResult", ServiceNamespace, token));
					case "CheckEpayTokenStatus":
						return Reply("CheckEpayTokenStatus", w => WriteStatus(w, arg("sid"), arg("token"), arg("fromDate"), arg("toDate")));
					default:
						throw new RefusedException("Unknown operation " + call.LocalName + ".");
				}
			}
		}

		/// <summary>The user of a session.</summary>
		private string User(string sid)
		{
			string user;
			if (!_sessions.TryGetValue(sid, out user))
				throw new RefusedException("Not signed in.");
			return user;
		}

		/// <summary>
		/// CheckEpayTokenStatusResult: a token's payment, or with no token the session user's paid
		/// payments between the dates (either may be empty).
		/// </summary>
		private void WriteStatus(XmlWriter w, string sid, string token, string fromDate, string toDate)
		{
			int status;
			string description;
			List<Payment> data = new List<Payment>();
			if (token.Length > 0)
			{
				Payment payment;
				if (!_payments.TryGetValue(token, out payment))
					throw new RefusedException("Unknown ePay token " + token + ".");
				status = payment.Status;
				description = payment.Status == Paid ? "Paid" : "Unpaid";
				if (payment.Status == Paid)
					data.Add(payment);
			}
			else
			{
				string user = User(sid);
				DateTime from = fromDate.Length > 0 ? DateTime.Parse(fromDate, CultureInfo.InvariantCulture) : DateTime.MinValue;
				DateTime to = toDate.Length > 0 ? DateTime.Parse(toDate, CultureInfo.InvariantCulture).Date.AddDays(1) : DateTime.MaxValue;
				data.AddRange(_payments.Values.Where(p => p.User == user && p.Status == Paid && p.PaidOn >= from && p.PaidOn < to));
				status = Unpaid;
				description = data.Count + " payment(s)";
			}
			w.WriteStartElement("CheckEpayTokenStatusResult", ServiceNamespace);
			w.WriteElementString("Status", ServiceNamespace, status.ToString(CultureInfo.InvariantCulture));
			w.WriteElementString("Description", ServiceNamespace, description);
			w.WriteStartElement("Data", ServiceNamespace);
			foreach (Payment payment in data)
			{
				w.WriteStartElement("PaymentAPIRetValue", ServiceNamespace);
				w.WriteElementString("Amount", ServiceNamespace, payment.Amount);
				w.WriteElementString("Date", ServiceNamespace, payment.PaidOn.ToString("s", CultureInfo.InvariantCulture));
				w.WriteElementString("ConfirmationId", ServiceNamespace, payment.ConfirmationId);
				w.WriteElementString("AccountNo", ServiceNamespace, payment.AccountNo);
				w.WriteElementString("InternalMemo", ServiceNamespace, (payment.IsCredit ? "Credit, statement of " : "Statement of ") + payment.StatementDate);
				w.WriteElementString("ccType", ServiceNamespace, payment.CcType);
				w.WriteElementString("ePayMethod", ServiceNamespace, payment.EPayMethod);
				w.WriteEndElement();
			}
			w.WriteEndElement();
			w.WriteEndElement();
		}

		/// <summary>The envelope of an operation's reply (its Response element holding what body writes).</summary>
		private static string Reply(string operation, Action<XmlWriter> body)
		{
			return Envelope(w =>
			{
				w.WriteStartElement(operation + "Response", ServiceNamespace);
				body(w);
				w.WriteEndElement();
			});
		}

		private static string Fault(string code, string message)
		{
			return Envelope(w =>
			{
				w.WriteStartElement("soap", "Fault", SoapNamespace);
				w.WriteElementString("faultcode", code);
				w.WriteElementString("faultstring", message);
				w.WriteEndElement();
			});
		}

		private static string Envelope(Action<XmlWriter> body)
		{
			StringBuilder text = new StringBuilder();
			using (XmlWriter w = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
			{
				w.WriteStartElement("soap", "Envelope", SoapNamespace);
				w.WriteStartElement("soap", "Body", SoapNamespace);
				body(w);
				w.WriteEndElement();
				w.WriteEndElement();
			}
			return "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + text;
		}

		/// <summary>A page of the site: the payment of a token, or who a session is signed in as.</summary>
		private string Page(string page, string sid, string token)
		{
			string line;
			lock (_lock)
			{
				Payment payment;
				string user;
				if (token != null)
					line = _payments.TryGetValue(token, out payment)
						? "Payment of account " + payment.AccountNo + ": " + payment.Amount + " for the statement of " + payment.StatementDate
							+ " (" + (payment.Status == Paid ? "paid" : "unpaid") + ")."
						: "Unknown ePay token.";
				else
					line = sid != null && _sessions.TryGetValue(sid, out user) ? "Signed in as " + user + "." : "Not signed in.";
			}
			return "<html><head><title>" + WebUtility.HtmlEncode(page) + "</title></head><body><p>"
				+ WebUtility.HtmlEncode(line) + "</p></body></html>";
		}

		public void Dispose()
		{
			_listener.Close();
		}
	}
}
