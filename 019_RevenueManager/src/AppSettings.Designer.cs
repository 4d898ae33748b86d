using System.CodeDom.Compiler;
using System.Configuration;
using System.Diagnostics;

namespace RevenueManager
{
	/// <summary>
	/// Application settings class for the Revenue Manager Application
	/// </summary>
	[GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0")]
	internal sealed class AppSettings : ApplicationSettingsBase
	{
        private static AppSettings defaultInstance = (AppSettings)Synchronized(new AppSettings());

		[DebuggerNonUserCode()]
		public AppSettings()
		{
		}

		#region "Defaults"

		public static AppSettings Default {
			get { return defaultInstance; }
		}


		#endregion
	}
}
