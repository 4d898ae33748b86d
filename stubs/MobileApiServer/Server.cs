// Stand-in for the mobile API server: answers the calls of 008's service proxies (Authentication, Billing,
// CALVEZASpecific, Patient, Practice, Provider, Schedule, Medication, Terminology) from an XML data file,
// which it writes back after each change. Requests and responses are RemObjects binary messages over TCP.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Xml.Linq;
using RemObjects.SDK;

namespace MobileApiServer
{
	public sealed class Server : IDisposable
	{
		static readonly object NoResult = new object();
		static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;
		readonly TcpListener listener;
		readonly string dataFile;
		readonly XDocument data;

		/// <summary>Listens on 127.0.0.1:port (0: a free port, see Port) and answers from dataFile.</summary>
		public Server(string dataFile, int port)
		{
			this.dataFile = dataFile;
			data = XDocument.Load(dataFile);
			listener = new TcpListener(IPAddress.Loopback, port);
			listener.Start();
			Port = ((IPEndPoint)listener.LocalEndpoint).Port;
			new Thread(Accept) { IsBackground = true }.Start();
		}

		public int Port { get; }

		public void Dispose() { listener.Stop(); }

		void Accept()
		{
			while (true)
			{
				TcpClient client;
				try { client = listener.AcceptTcpClient(); }
				catch (Exception ex) when (ex is SocketException || ex is ObjectDisposedException) { return; }
				ThreadPool.QueueUserWorkItem(_ => Serve(client));
			}
		}

		void Serve(TcpClient client)
		{
			using (client)
				try
				{
					NetworkStream stream = client.GetStream();
					for (byte[] frame; (frame = BinMessage.ReadFrame(stream)) != null;)
					{
						var request = new BinMessage();
						request.LoadBytes(frame);
						BinMessage.WriteFrame(stream, Answer(request).ToBytes());
					}
				}
				catch (IOException) { }
		}

		BinMessage Answer(BinMessage request)
		{
			var response = new BinMessage();
			try
			{
				var args = request.Values.ToDictionary(v => v.Key, v => v.Value);
				object result;
				lock (data)
					result = Handle(request.InterfaceName + "." + request.MessageName, args);
				response.InitializeResponseMessage(request);
				if (result != NoResult)
					response.Write("Result", result, typeof(object), StreamingFormat.Standard);
			}
			catch (Exception ex)
			{
				response.InitializeExceptionMessage(request, ex.Message);
			}
			return response;
		}

		object Handle(string call, Dictionary<string, object> a)
		{
			string S(string name) => a.TryGetValue(name, out object v) && v != null ? Convert.ToString(v, Invariant) : null;
			XElement Key() => PracticeOfKey(S("apiKey"));
			XElement Chosen() => ChosenPractice(Key(), a.TryGetValue("practiceInfo", out object p) ? p as ComplexValue : null);
			XElement root = data.Root;
			switch (call)
			{
				// ---- Authentication ----
				case "Authentication.Login1":
				{
					XElement user = User(Chosen(), S("userId"));
					return user != null && Attr(user, "Password") == S("password") ? UserInfo(user) : null;
				}
				case "Authentication.GetPracticeList1":
				case "Practice.GetPracticeList1":
					return Key().Parent.Elements("Practice").Select(PracticeInfo).ToArray();
				case "Authentication.CreatePin1":
				{
					XElement user = User(Chosen(), S("userID"));
					string pin = S("fourdigitpin");
					if (user == null || pin == null || pin.Length != 4 || !pin.All(char.IsDigit))
						return false;
					user.SetAttributeValue("Pin", pin);
					return Saved(true);
				}
				case "Authentication.ValidatePin1":
				{
					XElement user = User(Chosen(), S("userID"));
					return user != null && !string.IsNullOrEmpty(Attr(user, "Pin")) && Attr(user, "Pin") == S("pin") ? UserInfo(user) : null;
				}
				case "Authentication.PinIsSet1":
					return !string.IsNullOrEmpty(Attr(User(Chosen(), S("userID")), "Pin"));
				case "Authentication.GetAPIVersion":
					return Version.ToString();
				case "Authentication.IsAPIOutOfDate":
					return IsOutOfDate();

				// ---- Billing ----
				case "Billing.LoadSuperBill":
					return SuperBill(Key(), S("Name"))?.Elements().FirstOrDefault();
				case "Billing.SaveSuperBill":
					SuperBill(Key(), S("Name"))?.Remove();
					Key().Add(new XElement("SuperBill", new XAttribute("Name", S("Name")), a["Data"]));
					return Saved(NoResult);
				case "Billing.GetListOfAvailableSuperBills":
					return Key().Elements("SuperBill").Select(b => (object)Attr(b, "Name")).ToArray();
				case "Billing.PostBilling":
				{
					XElement practice = Key();
					var post = (ComplexValue)a["billingPost"];
					if (post == null || ById(practice, "Appointment", "AppointmentId", post["AppointmentId"]) == null)
						return false;
					practice.Add(new XElement("BillingPost", new XAttribute("User", S("user") ?? ""), new XAttribute("AppointmentId", post["AppointmentId"]),
						((object[])post["Details"] ?? new object[0]).Cast<ComplexValue>().Select(d => ToElement("BillingDetail", d))));
					return Saved(true);
				}
				case "Billing.DeleteSuperbill":
					SuperBill(Key(), S("Name"))?.Remove();
					return Saved(NoResult);

				// ---- CALVEZASpecific (IMSLSpecific) ----
				case "CALVEZASpecific.ProductSetupCompleted":
				{
					string name = S("RegisteredName");
					if (string.IsNullOrEmpty(name))
						return false;
					XElement install = Install(name) ?? Added(root, new XElement("Install", new XAttribute("RegisteredName", name)));
					install.SetAttributeValue("DataSource", S("SharedConnectionDataSource"));
					return Saved(true);
				}
				case "CALVEZASpecific.PracticeNameChangeOccured":
				{
					List<XElement> practices = root.Elements("Install").Where(i => Attr(i, "DataSource") == S("SharedConnectionDataSource"))
						.Elements("Practice").Where(p => Attr(p, "DataBase") == S("DataBaseNameOrDataSetName")).ToList();
					practices.ForEach(p => p.SetAttributeValue("Name", S("NewPracticeName")));
					return Saved(practices.Count > 0);
				}
				case "CALVEZASpecific.MobileAboutDialogCalled":
				{
					// Setup must have recorded the installation; the practice is added the first time it is named.
					XElement install = Install(S("RegisteredName"));
					if (install == null)
						return null;
					XElement practice = install.Elements("Practice").FirstOrDefault(p => Attr(p, "DataBase") == S("DataBaseNameOrDataSetName"))
						?? Added(install, new XElement("Practice", new XAttribute("PracticeId", NextId(root.Descendants("Practice"), "PracticeId")),
							new XAttribute("Name", S("PracticeName") ?? ""), new XAttribute("DataBase", S("DataBaseNameOrDataSetName") ?? "")));
					GiveKeyAndPin(practice);
					return Saved(Struct(practice, "ApiKeyNPin", "ApiKey", "Pin"));
				}
				case "CALVEZASpecific.IsServerReachableFromTheInternet":
					return CanConnect(Attr(root, "ExternalIP"), Attr(root, "ExternalPort"));
				case "CALVEZASpecific.UpdateServiceIfNeeded":
					root.SetAttributeValue("LastUpdateCheck", DateTime.Now.ToString("s", Invariant));
					return Saved(NoResult);
				case "CALVEZASpecific.GetHostSpecGUID":
					using (MD5 md5 = MD5.Create())
						return new Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(Environment.MachineName))).ToString();
				case "CALVEZASpecific.GetLocalIP":
					return NetworkInterface.GetAllNetworkInterfaces().Where(n => n.OperationalStatus == OperationalStatus.Up)
						.SelectMany(n => n.GetIPProperties().UnicastAddresses).Select(u => u.Address)
						.FirstOrDefault(ip => ip.AddressFamily == AddressFamily.InterNetwork && !IPAddress.IsLoopback(ip))?.ToString() ?? "127.0.0.1";
				case "CALVEZASpecific.GetExternalIP":
					return Attr(root, "ExternalIP") ?? "";
				case "CALVEZASpecific.GetExternalPort":
					return int.TryParse(Attr(root, "ExternalPort"), out int external) ? external : 0;
				case "CALVEZASpecific.SetExternalPort":
				{
					int port = Convert.ToInt32(a["Port"], Invariant);
					if (port < 1 || port > 65535)
						return false;
					root.SetAttributeValue("ExternalPort", port);
					return Saved(true);
				}
				case "CALVEZASpecific.GetLoadedCredentials":
					return root.Elements("Install").Select(i => new ComplexValue("ApiKeyNCredential")
						{ ["ApiKey"] = Attr(i, "ApiKey"), ["RegisteredName"] = Attr(i, "RegisteredName"), ["SharedConnectionDataSource"] = Attr(i, "DataSource") }).ToArray();
				case "CALVEZASpecific.AddSharedCredential":
				{
					var credential = (ComplexValue)a["credential"];
					string name = (string)credential?["RegisteredName"];
					if (string.IsNullOrEmpty(name))
						return false;
					XElement install = Install(name) ?? Added(root, new XElement("Install", new XAttribute("RegisteredName", name)));
					install.SetAttributeValue("DataSource", credential["SharedConnectionDataSource"]);
					install.SetAttributeValue("ApiKey", credential["ApiKey"]);
					return Saved(true);
				}
				case "CALVEZASpecific.GenerateApiKeysForPracticesInLoadedSharedCredentials":
					foreach (XElement practice in root.Elements("Install").Elements("Practice"))
						GiveKeyAndPin(practice);
					return Saved(NoResult);

				// ---- Patient ----
				case "Patient.GetMedications":
					return ChartRows(Key(), "PrescribedMedication", S("chartId"), "PrescribedMedicationInfo1", "Name", "Sig", "StartDate");
				case "Patient.GetAllergies":
					return ChartRows(Key(), "Allergy", S("chartId"), "AllergyInfo1", "Allergen", "Reaction");
				case "Patient.GetProblems":
					return ChartRows(Key(), "Problem", S("chartId"), "ProblemInfo1", "Code", "Description");
				case "Patient.GetProcedures":
					return ChartRows(Key(), "Procedure", S("chartId"), "ProcedureInfo1", "Code", "Description", "Date");
				case "Patient.GetChart":
				{
					XElement patient = PatientOfChart(Key(), S("patientId"), S("chartId"));
					return patient == null ? null : new ComplexValue("ChartInfo1")
						{ ["ChartId"] = Attr(patient, "ChartId"), ["PatientId"] = Attr(patient, "PatientId"), ["PatientName"] = FullName(patient) };
				}
				case "Patient.GetVitalSigns":
					return ChartRows(Key(), "VitalSign", S("chartId"), "VitalSignInfo1", "Name", "Value", "Date");
				case "Patient.AddNote":
				{
					XElement practice = Key();
					if (PatientOfChart(practice, S("patientId"), S("chartId")) == null)
						throw new InvalidOperationException("No patient " + S("patientId") + " with chart " + S("chartId"));
					var note = (ComplexValue)a["patientNote"];
					practice.Add(new XElement("Note", new XAttribute("ChartId", S("chartId")), new XAttribute("NoteId", NextId(practice.Elements("Note"), "NoteId")),
						new XAttribute("Date", (note?["Date"] is DateTime date && date != default ? date : DateTime.Now).ToString("s", Invariant)),
						new XAttribute("Author", note?["Author"] ?? ""), new XAttribute("Text", note?["Text"] ?? "")));
					return Saved(NoResult);
				}
				case "Patient.GetNotes":
					return ChartRows(Key(), "Note", S("chartId"), "PatientNoteInfo1", "NoteId", "Date", "Author", "Text");
				case "Patient.GetPatientDetail":
				{
					XElement practice = Key();
					XElement patient = ById(practice, "Patient", "ChartId", S("chartID"));
					return patient == null ? null : new ComplexValue("PatientDetail1")
					{
						["Patient"] = PatientInfo(patient),
						["Address"] = Struct(patient, "AddressInfo1", "Street", "City", "State", "Zip"),
						["Phone"] = Attr(patient, "Phone"),
						["Billing"] = new ComplexValue("PatientBillingInfo1") { ["Balance"] = Balance(practice, Attr(patient, "PatientId")) },
					};
				}
				case "Patient.CreatePatient":
				{
					XElement practice = Key();
					var info = (ComplexValue)a["basicPatientInfo"];
					XElement patient = ToElement("Patient", info);
					patient.SetAttributeValue("PatientId", NextId(practice.Elements("Patient"), "PatientId"));
					patient.SetAttributeValue("ChartId", NextId(practice.Elements("Patient"), "ChartId"));
					practice.Add(patient);
					return Saved(Attr(patient, "ChartId"));
				}

				// ---- Practice ----
				case "Practice.GetProviderList1":
					return Chosen().Elements("Provider").Select(p => Struct(p, "ProviderInfo1", "ProviderId", "FirstName", "LastName")).ToArray();
				case "Practice.GetPatientList1":
				{
					bool Fits(XElement p, string field, string wanted) =>
						string.IsNullOrEmpty(wanted) || (Attr(p, field) ?? "").StartsWith(wanted, StringComparison.OrdinalIgnoreCase);
					DateTime? born = string.IsNullOrEmpty(S("dateOfBirth")) ? (DateTime?)null : DateTime.Parse(S("dateOfBirth"), Invariant);
					return Key().Elements("Patient").Where(p => Fits(p, "LastName", S("lastName")) && Fits(p, "FirstName", S("firstName"))
						&& (born == null || DateTime.Parse(Attr(p, "DateOfBirth"), Invariant) == born)).Select(PatientInfo).ToArray();
				}
				case "Practice.GetMessageRecipientList":
					return Key().Elements("User").Select(u => new ComplexValue("MessageRecipientInfo1") { ["RecipientId"] = Attr(u, "UserId"), ["Name"] = Attr(u, "Name") }).ToArray();
				case "Practice.GetResourcesList1":
					return Key().Elements("Resource").Select(r => Struct(r, "ResourceInfo1", "ResourceId", "Name")).ToArray();
				case "Practice.GetFacilitiesList1":
					return Key().Elements("Facility").Select(f => Struct(f, "FacilityInfo1", "FacilityId", "Name")).ToArray();

				// ---- Provider (mailbox; a message's Folder is a MailboxFolderTypeEnum number) ----
				case "Provider.GetMailboxFoldersInfo":
					return Key().Elements("Message").Where(m => Attr(m, "ProviderId") == S("providerId")).GroupBy(m => Attr(m, "Folder"))
						.Select(g => new ComplexValue("MailboxFolderInfo1") { ["FolderType"] = g.Key, ["ItemCount"] = g.Count() }).ToArray();
				case "Provider.GetMailboxItems":
					return Key().Elements("Message").Where(m => Attr(m, "Folder") == S("folderType"))
						.Select(m => Struct(m, "FolderItemInfo1", "MessageId", "Subject", "From", "Date")).ToArray();
				case "Provider.GetMessage":
				{
					XElement message = ById(Key(), "Message", "MessageId", S("messageId"));
					return message == null ? null : Struct(message, "MessageInfo1", "MessageId", "Category", "SendType", "From", "To", "Subject", "Body", "Date");
				}
				case "Provider.SendMessage":
				{
					XElement practice = Key();
					XElement message = ToElement("Message", (ComplexValue)a["message"]);
					message.SetAttributeValue("MessageId", NextId(practice.Elements("Message"), "MessageId"));
					message.SetAttributeValue("Folder", 2);
					message.SetAttributeValue("Date", DateTime.Now.ToString("s", Invariant));
					practice.Add(message);
					return Saved(NoResult);
				}

				// ---- Schedule ----
				case "Schedule.GetAppointments1":
				{
					XElement practice = Key();
					string[] providers = Ids(a["providerInfos"], "ProviderId"), resources = Ids(a["resourecInfos"], "ResourceId");
					var start = (DateTime)a["startDate"];
					var end = (DateTime)a["endDate"];
					return practice.Elements("Appointment").Where(ap =>
						{
							DateTime at = DateTime.Parse(Attr(ap, "StartTime"), Invariant);
							return at >= start && at < end && (providers.Length + resources.Length == 0
								|| providers.Contains(Attr(ap, "ProviderId")) || resources.Contains(Attr(ap, "ResourceId")));
						}).Select(ap => AppointmentInfo(practice, ap)).ToArray();
				}
				case "Schedule.GetAppointmentDetail1":
				{
					XElement practice = Key();
					XElement appointment = ById(practice, "Appointment", "AppointmentId", S("ApptID"));
					if (appointment == null)
						return null;
					return new ComplexValue("AppointmentDetail1")
					{
						["Appointment"] = AppointmentInfo(practice, appointment),
						["Patient"] = PatientInfo(ById(practice, "Patient", "PatientId", Attr(appointment, "PatientId"))),
						["Balance"] = (bool)a["CalculateBalance"] ? Balance(practice, Attr(appointment, "PatientId")) : 0m,
						["Color"] = Attr(appointment, "Color") == null ? null : new ComplexValue("AppointmentColor1") { ["Name"] = Attr(appointment, "Color") },
					};
				}
				case "Schedule.AddAppointment1":
				{
					XElement practice = Key();
					var info = (ComplexValue)a["appointmentInfo"];
					if (info == null || ById(practice, "Patient", "PatientId", info["PatientId"]) == null || (DateTime)info["StartTime"] >= (DateTime)info["EndTime"])
						return false;
					XElement appointment = ToElement("Appointment", info);
					appointment.SetAttributeValue("AppointmentId", NextId(practice.Elements("Appointment"), "AppointmentId"));
					appointment.SetAttributeValue("PatientName", null);
					practice.Add(appointment);
					return Saved(true);
				}

				// ---- Medication and Terminology (catalogues of the server) ----
				case "Medication.Search":
					Key();
					return root.Elements("Medication").Where(m => Attr(m, "Name").IndexOf(S("searchString") ?? "", StringComparison.OrdinalIgnoreCase) >= 0)
						.Select(m => Struct(m, "MedicationInfo1", "MedicationId", "Name")).ToArray();
				case "Terminology.SearchTerminology":
				{
					Key();
					// Domains: ProceduresAll = CPT (0), HCPCS (1), ICD9P (3); DiagnosesAll = ICD (2). Search types: Code, Description, CodeSet.
					string[] types = S("terminologyDomain") == "1" ? new[] { "2" } : new[] { "0", "1", "3" };
					string wanted = S("searchString") ?? "";
					return root.Elements("Term").Where(t => types.Contains(Attr(t, "Type")) && (
						S("searchType") == "0" ? Attr(t, "Code").StartsWith(wanted, StringComparison.OrdinalIgnoreCase)
						: S("searchType") == "1" ? Attr(t, "Description").IndexOf(wanted, StringComparison.OrdinalIgnoreCase) >= 0
						: wanted.Split(',').Select(c => c.Trim()).Contains(Attr(t, "Code"), StringComparer.OrdinalIgnoreCase)))
						.Select(t => Struct(t, "TerminologyInfo1", "Code", "Description", "Type")).ToArray();
				}
			}
			throw new NotSupportedException("The server has no call " + call);
		}

		// ---- data ----

		static string Attr(XElement e, string name) => e?.Attribute(name)?.Value;

		static ComplexValue Struct(XElement e, string typeName, params string[] fields)
		{
			var value = new ComplexValue(typeName);
			foreach (string field in fields)
				value[field] = Attr(e, field);
			return value;
		}

		/// <summary>An element whose attributes are the fields of a complex value (nested values left out).</summary>
		static XElement ToElement(string name, ComplexValue value)
		{
			var e = new XElement(name);
			foreach (KeyValuePair<string, object> f in value?.Fields ?? new List<KeyValuePair<string, object>>())
				if (f.Value != null && !(f.Value is ComplexValue) && !(f.Value is object[]))
					e.SetAttributeValue(f.Key, f.Value is DateTime d ? d.ToString("s", Invariant) : Convert.ToString(f.Value, Invariant));
			return e;
		}

		static ComplexValue UserInfo(XElement user) => Struct(user, "UserInfo1", "UserId", "Name", "ProviderId");
		static ComplexValue PracticeInfo(XElement practice) => Struct(practice, "PracticeInfo1", "PracticeId", "Name", "DataBase");
		static ComplexValue PatientInfo(XElement patient) => patient == null ? null : Struct(patient, "PatientInfo1", "PatientId", "ChartId", "FirstName", "LastName", "DateOfBirth");
		static string FullName(XElement patient) => Attr(patient, "FirstName") + " " + Attr(patient, "LastName");

		static ComplexValue AppointmentInfo(XElement practice, XElement appointment)
		{
			ComplexValue info = Struct(appointment, "AppointmentInfo1", "AppointmentId", "PatientId", "ProviderId", "ResourceId", "StartTime", "EndTime", "Status", "Reason");
			XElement patient = ById(practice, "Patient", "PatientId", Attr(appointment, "PatientId"));
			info["PatientName"] = patient == null ? null : FullName(patient);
			return info;
		}

		static XElement ById(XElement parent, string element, string idAttribute, object id) =>
			parent.Elements(element).FirstOrDefault(e => Attr(e, idAttribute) == Convert.ToString(id, Invariant));

		static XElement PatientOfChart(XElement practice, string patientId, string chartId) =>
			practice.Elements("Patient").FirstOrDefault(p => Attr(p, "PatientId") == patientId && Attr(p, "ChartId") == chartId);

		static object[] ChartRows(XElement practice, string element, string chartId, string typeName, params string[] fields) =>
			practice.Elements(element).Where(e => Attr(e, "ChartId") == chartId).Select(e => Struct(e, typeName, fields)).ToArray();

		static XElement User(XElement practice, string userId) =>
			practice.Elements("User").FirstOrDefault(u => string.Equals(Attr(u, "UserId"), userId, StringComparison.OrdinalIgnoreCase));

		static XElement SuperBill(XElement practice, string name) => ById(practice, "SuperBill", "Name", name);

		static int NextId(IEnumerable<XElement> elements, string idAttribute) =>
			elements.Select(e => int.TryParse(Attr(e, idAttribute), out int id) ? id : 0).DefaultIfEmpty(0).Max() + 1;

		static string[] Ids(object list, string field) =>
			((object[])list ?? new object[0]).Cast<ComplexValue>().Select(v => Convert.ToString(v[field], Invariant)).ToArray();

		/// <summary>The total of the billing posted for the patient's appointments.</summary>
		static decimal Balance(XElement practice, string patientId) =>
			practice.Elements("BillingPost").Where(b => Attr(ById(practice, "Appointment", "AppointmentId", Attr(b, "AppointmentId")), "PatientId") == patientId)
				.Elements("BillingDetail").Sum(d => decimal.Parse(Attr(d, "Units") ?? "1", Invariant) * decimal.Parse(Attr(d, "Fee") ?? "0", Invariant));

		XElement Install(string registeredName) =>
			data.Root.Elements("Install").FirstOrDefault(i => string.Equals(Attr(i, "RegisteredName"), registeredName, StringComparison.OrdinalIgnoreCase));

		XElement PracticeOfKey(string apiKey) =>
			data.Root.Elements("Install").Elements("Practice").FirstOrDefault(p => !string.IsNullOrEmpty(apiKey) && Attr(p, "ApiKey") == apiKey)
				?? throw new UnauthorizedAccessException("Unknown API key");

		/// <summary>The practice a call names (by PracticeId, among the key's installation), else the key's own.</summary>
		static XElement ChosenPractice(XElement keyPractice, ComplexValue practiceInfo) =>
			practiceInfo == null ? keyPractice
				: ById(keyPractice.Parent, "Practice", "PracticeId", practiceInfo["PracticeId"]) ?? throw new ArgumentException("Unknown practice " + practiceInfo["PracticeId"]);

		static void GiveKeyAndPin(XElement practice)
		{
			if (!string.IsNullOrEmpty(Attr(practice, "ApiKey")))
				return;
			byte[] random = new byte[4];
			using (RandomNumberGenerator generator = RandomNumberGenerator.Create())
				generator.GetBytes(random);
			practice.SetAttributeValue("ApiKey", Guid.NewGuid().ToString("N"));
			practice.SetAttributeValue("Pin", (BitConverter.ToUInt32(random, 0) % 10000).ToString("D4", Invariant));
		}

		static XElement Added(XElement parent, XElement child)
		{
			parent.Add(child);
			return child;
		}

		T Saved<T>(T result)
		{
			data.Save(dataFile);
			return result;
		}

		static Version Version => typeof(Server).Assembly.GetName().Version;

		bool IsOutOfDate() => System.Version.TryParse(Attr(data.Root, "LatestVersion") ?? "", out Version latest) && latest > Version;

		static bool CanConnect(string host, string port)
		{
			if (!IPAddress.TryParse(host ?? "", out IPAddress ip) || !int.TryParse(port, out int number))
				return false;
			using (var client = new TcpClient(ip.AddressFamily))
				try { return client.ConnectAsync(ip, number).Wait(TimeSpan.FromSeconds(5)); }
				catch (AggregateException) { return false; }
		}
	}
}
