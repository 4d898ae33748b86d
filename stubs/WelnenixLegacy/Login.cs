// Stand-in for Welnenix.Legacy.Login, the practice-management program's login component (a
// sign-in component that can't be had here). It answers from this machine's settings instead of
// the program's own login: the values under HKCU\Software\Welnenix\Legacy\Login (Server,
// SharedDatabase, MasterLogin, MasterPassword; the two credentials ObreNix-encrypted, as the
// component hands them on). A practice login is never validated: with no login server, it refuses.
using Microsoft.Win32;

namespace Welnenix.Legacy
{
	public static class Login
	{
		private const string SettingsKey = @"Software\Welnenix\Legacy\Login";

		/// <summary>
		/// The SQL Server and shared database the program is set up with; false when either is not set.
		/// </summary>
		public static bool GetServerNSharedDBInfo(ref string server, ref string sharedDatabase)
		{
			server = Setting("Server");
			sharedDatabase = Setting("SharedDatabase");
			return server.Length > 0 && sharedDatabase.Length > 0;
		}

		/// <summary>
		/// The encrypted master login and password of the shared database; false when not set.
		/// </summary>
		public static bool GetMasterLoginAndPassword(ref string login, ref string password)
		{
			login = Setting("MasterLogin");
			password = Setting("MasterPassword");
			return login.Length > 0;
		}

		public static bool ValidatePracticeLoginPassword(string database, string login, string password)
		{
			return false;
		}

		private static string Setting(string name)
		{
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(SettingsKey))
				return key == null ? string.Empty : (key.GetValue(name) as string ?? string.Empty);
		}
	}
}
