using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

namespace CALVEZAConnect.Tests
{
	/// <summary>
	/// The COM class's entries against the mobile API server stand-in on 127.0.0.1:1945 (the port the class
	/// calls), with a data source that names this machine. The server's data file shows what each call kept.
	/// </summary>
	public class MobileConnectTests : IDisposable
	{
		static readonly string DataSource = Environment.MachineName + @"\SQLEXPRESS";
		readonly string dataFile = Path.Combine(Path.GetTempPath(), "calvezaconnect-" + Guid.NewGuid().ToString("N") + ".xml");
		readonly MobileApiServer.Server server;
		readonly CALVEZAMobileConnect connect = new CALVEZAMobileConnect();

		public MobileConnectTests()
		{
			new XElement("MobileApi", new XAttribute("ExternalIP", "127.0.0.1"), new XAttribute("ExternalPort", 1945),
				new XElement("Install", new XAttribute("RegisteredName", "Main Street Clinic"), new XAttribute("DataSource", DataSource),
					new XElement("Practice", new XAttribute("PracticeId", 1), new XAttribute("Name", "Main Street Clinic"), new XAttribute("DataBase", "MainStreet")))).Save(dataFile);
			server = new MobileApiServer.Server(dataFile, 1945);
		}

		public void Dispose()
		{
			server.Dispose();
			File.Delete(dataFile);
		}

		XElement Data => XElement.Load(dataFile);

		[Fact]
		public void SetupRecordsTheInstallation()
		{
			Assert.True(connect.ProductSetupCompleted_PriorUserLogin(DataSource, "Elm Street Clinic"));
			Assert.Equal(DataSource, Data.Elements("Install").Single(i => (string)i.Attribute("RegisteredName") == "Elm Street Clinic").Attribute("DataSource").Value);
		}

		[Fact]
		public void AboutDialogGetsTheSameKeyAndPinEachTime()
		{
			Assert.True(connect.MobileAboutDialog_GotCalled(DataSource, "Main Street Clinic", "Main Street Clinic", "MainStreet", out string key, out string pin));
			Assert.Matches("^[0-9a-f]{32}$", key);
			Assert.Matches("^[0-9]{4}$", pin);
			Assert.True(connect.MobileAboutDialog_GotCalled(DataSource, "Main Street Clinic", "Main Street Clinic", "MainStreet", out string again, out string pinAgain));
			Assert.Equal(key + pin, again + pinAgain);
		}

		[Fact]
		public void PracticeRenameReachesTheServer()
		{
			Assert.True(connect.PracticeName_ChangeOccured(DataSource, "Main Street Family Clinic", "MainStreet"));
			Assert.Equal("Main Street Family Clinic", Data.Descendants("Practice").Single().Attribute("Name").Value);
		}

		[Fact]
		public void ServerIsReachableAtItsExternalAddress()
		{
			Assert.True(connect.IsServerReachableFromTheInternet(DataSource));
		}

		[Fact]
		public void CheckConnectivityPassesAllThree()
		{
			Assert.Equal("Checking connectivity to 'Mobile Service': Passed\nChecking outgoing connectivity: Passed\nChecking incoming connectivity: Passed\n",
				connect.CheckConnectivity(DataSource, "Main Street Clinic", "Main Street Clinic", "MainStreet"));
		}

		[Fact]
		public void UpdateCheckReachesTheServer()
		{
			connect.UpdateServiceIfNeeded(DataSource);
			Assert.NotNull(Data.Attribute("LastUpdateCheck"));
		}

		[Fact]
		public void UnreachableDataSourceFailsTheFirstCheck()
		{
			Assert.Equal("Checking connectivity to 'Mobile Service': Failed\nChecking outgoing connectivity: Skipped\nChecking incoming connectivity: Skipped\n",
				connect.CheckConnectivity(@"127.0.0.2\SQLEXPRESS", "Main Street Clinic", "Main Street Clinic", "MainStreet"));
		}
	}
}
