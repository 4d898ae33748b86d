using System;
using System.IO;
using System.Xml.Linq;

namespace Dalledex.Api.Tests
{
	/// <summary>The mobile API server stand-in on a free port, over a data file of one practice whose API key is Key.</summary>
	public sealed class MobileServer : IDisposable
	{
		public const string Key = "0f5c6b0e7d8a4e2b9c1d3e5f7a9b0c2d";
		public readonly string DataFile = Path.Combine(Path.GetTempPath(), "dalledex-api-" + Guid.NewGuid().ToString("N") + ".xml");
		readonly MobileApiServer.Server server;

		public MobileServer()
		{
			new XElement("MobileApi",
				new XElement("Install", new XAttribute("RegisteredName", "Main Street Clinic"), new XAttribute("DataSource", "localhost"),
					new XElement("Practice", new XAttribute("PracticeId", 1), new XAttribute("Name", "Main Street Clinic"), new XAttribute("DataBase", "MainStreet"), new XAttribute("ApiKey", Key),
						Row("User", "UserId", "jdoe", "Password", "secret", "Name", "Jane Doe", "ProviderId", "1"),
						Row("Provider", "ProviderId", "1", "FirstName", "Jane", "LastName", "Doe"),
						Row("Provider", "ProviderId", "2", "FirstName", "Raj", "LastName", "Patel"),
						Row("Patient", "PatientId", "1", "ChartId", "101", "FirstName", "Ann", "LastName", "Smith", "DateOfBirth", "1970-03-04"),
						Row("Patient", "PatientId", "2", "ChartId", "102", "FirstName", "Bob", "LastName", "Stone", "DateOfBirth", "1981-11-12"),
						Row("Appointment", "AppointmentId", "1", "PatientId", "1", "ProviderId", "1", "ResourceId", "1",
							"StartTime", "2024-05-06T09:00:00", "EndTime", "2024-05-06T09:30:00", "Status", "Confirmed", "Reason", "Follow-up"),
						Row("Appointment", "AppointmentId", "2", "PatientId", "2", "ProviderId", "2", "ResourceId", "1",
							"StartTime", "2024-05-06T10:00:00", "EndTime", "2024-05-06T10:30:00", "Status", "CheckedIn_Waiting", "Reason", "Cough"),
						Row("Appointment", "AppointmentId", "3", "PatientId", "1", "ProviderId", "1", "ResourceId", "1",
							"StartTime", "2024-05-07T09:00:00", "EndTime", "2024-05-07T09:30:00", "Status", "Unconfirmed_Pending", "Reason", "Labs"),
						Row("Allergy", "ChartId", "101", "Allergen", "Penicillin", "Reaction", "Rash"),
						Row("Allergy", "ChartId", "102", "Allergen", "Latex", "Reaction", "Hives")))).Save(DataFile);
			server = new MobileApiServer.Server(DataFile, 0);
		}

		static XElement Row(string name, params string[] fields)
		{
			var row = new XElement(name);
			for (int i = 0; i < fields.Length; i += 2)
				row.SetAttributeValue(fields[i], fields[i + 1]);
			return row;
		}

		public string Url => "tcp://127.0.0.1:" + server.Port + "/bin";
		public int Port => server.Port;

		public void Dispose()
		{
			server.Dispose();
			File.Delete(DataFile);
		}
	}
}
