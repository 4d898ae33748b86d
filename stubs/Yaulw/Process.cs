// Stand-in for Yaulw.Process: ProcessW (finding running processes) and PStarter (ending one).
using System;
using System.Linq;
using SysProcess = System.Diagnostics.Process;

namespace Yaulw.Process
{
	public static class ProcessW
	{
		/// <summary>The running processes named name (or, with matchFullPath, started from that file).</summary>
		public static SysProcess[] AllRunningProcessesOf(string name, bool matchFullPath, bool ignoreCase)
		{
			StringComparison comparison = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
			return SysProcess.GetProcesses().Where(p =>
			{
				try { return string.Equals(matchFullPath ? p.MainModule.FileName : p.ProcessName, name, comparison); }
				catch (Exception) { return false; }
			}).ToArray();
		}
	}

	public static class PStarter
	{
		/// <summary>Ends process pid (asking its window to close first when tryCloseFirst); true once it has exited.</summary>
		public static bool KillProcess(uint pid, bool tryCloseFirst, int secondsToWait)
		{
			try
			{
				using (SysProcess p = SysProcess.GetProcessById((int)pid))
				{
					if (tryCloseFirst && p.CloseMainWindow() && p.WaitForExit(secondsToWait * 1000))
						return true;
					p.Kill();
					return p.WaitForExit(secondsToWait * 1000);
				}
			}
			catch (Exception)
			{
				return false;
			}
		}
	}
}
