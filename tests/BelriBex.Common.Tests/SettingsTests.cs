using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using BelriBex.Common.Utilities;
using Xunit;

namespace BelriBex.Common.Tests
{
	// The Framework settings: the config of "Core Product Common" in the program's folder.
	public class SettingsTests
	{
		[Fact]
		public void SettingsAreReadAndAWelnenixSetupOutsideWelnenixIsSavedAsMedisoft()
		{
			string exe = Path.Combine(Application.StartupPath, Resource.BelriBexCommon);
			File.WriteAllText(exe, "");
			File.WriteAllText(exe + ".config", "<?xml version=\"1.0\" encoding=\"utf-8\"?><configuration><appSettings>"
				+ "<add key=\"Core Product\" value=\"Welnenix\" /><add key=\"Version\" value=\"2009\" />"
				+ "<add key=\"log_events\" value=\"true\" /><add key=\"Use Cache\" value=\"true\" />"
				+ "</appSettings></configuration>");
			ApplicationSettings.CurrentBelriBex = eBelriBexs.Framework;
			ApplicationSettings settings = ApplicationSettings.appSettings();
			try
			{
				ApplicationSettings.ForceReloadOfConfig();

				Assert.Equal("Medisoft", settings.CoreProduct);
				Assert.True(settings.LogEvents);
				Assert.True(settings.UseCache);
				Assert.False(settings.ShowDebugMessages);
				var saved = XDocument.Load(exe + ".config").Descendants("add").ToDictionary(a => (string)a.Attribute("key"), a => (string)a.Attribute("value"));
				Assert.Equal("Medisoft", saved["Core Product"]);
			}
			finally
			{
				settings.LogEvents = false;
				settings.UseCache = false;
				File.Delete(exe);
				File.Delete(exe + ".config");
			}
		}
	}
}
