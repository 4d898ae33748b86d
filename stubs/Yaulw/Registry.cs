// Stand-in for Yaulw.Registry: RegKey.SetKey writes one value through Microsoft.Win32.Registry
// (Mono keeps its registry in files).
using System;
using Microsoft.Win32;

namespace Yaulw.Registry
{
	public enum HKEYRoot { LocalMachine }

	public static class RegKey
	{
		/// <summary>Writes value under root\subKey; false when it cannot be written.</summary>
		public static bool SetKey(HKEYRoot root, string subKey, string valueName, object value)
		{
			try
			{
				using (RegistryKey key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(subKey))
					key.SetValue(valueName, value);
				return true;
			}
			catch (Exception) { return false; }
		}
	}
}
