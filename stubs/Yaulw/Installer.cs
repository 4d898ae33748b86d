// Stand-in for Yaulw.Installer: Common, the set-up helpers (services, program folder, resources,
// framework tools, command lines, shortcuts).
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.ServiceProcess;

namespace Yaulw.Installer
{
	public static class Common
	{
		public static bool StopService(string serviceName, int secondsToWait)
		{
			try
			{
				using (var service = new ServiceController(serviceName))
				{
					if (service.Status != ServiceControllerStatus.Stopped)
						service.Stop();
					service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(secondsToWait));
					return true;
				}
			}
			catch (Exception) { return false; }
		}

		public static bool StartService(string serviceName)
		{
			try
			{
				using (var service = new ServiceController(serviceName))
				{
					service.Start();
					service.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(120));
					return true;
				}
			}
			catch (Exception) { return false; }
		}

		public static bool ServiceExists(string serviceName)
		{
			try { return ServiceController.GetServices().Any(s => s.ServiceName.Equals(serviceName, StringComparison.OrdinalIgnoreCase)); }
			catch (Exception) { return false; }
		}

		public static string GetProgramFilesPathOnSystemWithEndSlash()
		{
			string folder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles);
			return folder.EndsWith(Path.DirectorySeparatorChar.ToString()) ? folder : folder + Path.DirectorySeparatorChar;
		}

		/// <summary>Writes stream to file (not over an existing file unless overwrite).</summary>
		public static bool ExtractResourceStreamToFile(Stream stream, string file, bool overwrite)
		{
			try
			{
				if (System.IO.File.Exists(file) && !overwrite)
					return false;
				using (FileStream output = System.IO.File.Create(file))
					stream.CopyTo(output);
				return true;
			}
			catch (Exception) { return false; }
		}

		/// <summary>The path of a tool in the running framework's folder (e.g. installutil.exe), or "" when it is not there.</summary>
		public static string GetNetFrameworkUtilFileNameNPathFile(string fileName)
		{
			string file = Path.Combine(RuntimeEnvironment.GetRuntimeDirectory(), fileName);
			return System.IO.File.Exists(file) ? file : "";
		}

		/// <summary>Runs a command line through the system shell; its output and errors.</summary>
		public static string RunCmdLine(string commandLine)
		{
			bool windows = System.Environment.OSVersion.Platform == PlatformID.Win32NT;
			var start = new ProcessStartInfo(windows ? "cmd.exe" : "/bin/sh", (windows ? "/c " : "-c \"") + commandLine.Replace("\"", windows ? "\"" : "\\\"") + (windows ? "" : "\""))
			{
				UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, CreateNoWindow = true
			};
			using (var process = System.Diagnostics.Process.Start(start))
			{
				var errors = process.StandardError.ReadToEndAsync();
				string output = process.StandardOutput.ReadToEnd();
				process.WaitForExit();
				return output + errors.Result;
			}
		}

		/// <summary>A shortcut to file at shortcut; on this machine a symbolic link.</summary>
		public static void CreateFileShortcut(string file, string shortcut)
		{
			using (var link = System.Diagnostics.Process.Start(new ProcessStartInfo("ln", "-sf \"" + file + "\" \"" + shortcut + "\"") { UseShellExecute = false }))
				link.WaitForExit();
		}
	}
}
