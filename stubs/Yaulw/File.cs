// Stand-in for Yaulw.File: LoggerQuick, a line-per-entry log file <folder>/<name>.log.
using System;
using System.Globalization;
using System.IO;

namespace Yaulw.File
{
	public class LoggerQuick
	{
		readonly string path;
		readonly bool verbose;

		/// <summary>Logs to the user's local application data folder; Debug entries only when verbose.</summary>
		public LoggerQuick(string name, bool verbose)
			: this(name, verbose, System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)) { }

		public LoggerQuick(string name, bool verbose, string folder)
		{
			Directory.CreateDirectory(folder);
			path = Path.Combine(folder, name + ".log");
			this.verbose = verbose;
		}

		public void Info(string format, params object[] args) { Append("INFO ", format, args); }
		public void Error(string format, params object[] args) { Append("ERROR", format, args); }
		public void Debug(string format, params object[] args) { if (verbose) Append("DEBUG", format, args); }

		void Append(string level, string format, object[] args)
		{
			string line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + " " + level + " "
				+ (args.Length == 0 ? format : string.Format(CultureInfo.InvariantCulture, format, args)) + System.Environment.NewLine;
			lock (path)
				System.IO.File.AppendAllText(path, line);
		}
	}
}
