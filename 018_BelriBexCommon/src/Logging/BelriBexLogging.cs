/*
 * Static file logging shared across the process: message, event and error text logs under LogPath,
 * and product and update logs under StartupPath in text or XML, chosen by LogFormat. Nothing is
 * written to the LogPath logs until LogPath is set to a non-empty value, and file names are
 * appended to it directly. Writers lock on the class type so that threads in one process do not
 * interleave entries; text writers open with OpenOrCreate and seek to the end to append.
 * ShowErrorLogFile opens a copy of the error log, moves its contents into an archive file and
 * deletes the original, so the next error starts a new log.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Security.Permissions;
using System.Runtime.InteropServices;

namespace BelriBex.Common.Logging
{
	[ComVisible(false)]
	public class BelriBexLogging
	{
		#region Properties

		/// <summary>
		/// File names are concatenated straight onto this value. The setter turns "C:\Logs" into
		/// "C:\Logs\" and stores null or empty unchanged.
		/// </summary>
		public static string LogPath
		{
			get
			{
				return _LogPath;
			}
			set
			{ // always make sure path ends with slash
				_LogPath = PathEndsWithSlash(value);
			}
		}

		/// <summary>
		/// A bare file name, joined to LogPath by the methods that use it.
		/// </summary>
		public static string ErrorLogFile
		{
			get { return _ErrorLogFile; }
			set { _ErrorLogFile = value; }
		}

		public static string MessageLogFile
		{
			get { return _MessageLogFile; }
			set { _MessageLogFile = value; }
		}

		public static string EventLogFile
		{
			get { return _EventLogFile; }
			set { _EventLogFile = value; }
		}

		public static string ErrorLogViewFile
		{
			get { return _ErrorLogViewFile; }
			set { _ErrorLogViewFile = value; }
		}
		public static string ErrorLogFileArchive
		{
			get { return _ErrorLogFileArchive; }
			set { _ErrorLogFileArchive = value; }
		}

		#endregion !Properties

		/// <summary>
		/// There are no instances; every member is static.
		/// </summary>
		private BelriBexLogging()
		{
		}

		/// <summary>
		/// Replaces the file: an existing one is deleted first, so the seek lands at position zero.
		/// Returns false on any exception, including a missing directory, which this method does
		/// not create.
		/// </summary>
		public static bool WriteMessageFile(string filePath, string input)
		{
			lock (typeof(BelriBexLogging))
			{
				try
				{
					FileInfo fileinfo = new FileInfo(filePath);
					if (fileinfo.Exists)
					{
						File.Delete(filePath);
					}

					// Create stream.
					FileStream fileStream = new FileStream(filePath, FileMode.OpenOrCreate, FileAccess.ReadWrite);
					// Create writer.
					StreamWriter streamWriter = new StreamWriter(fileStream);
					streamWriter.BaseStream.Seek(0, SeekOrigin.End);
					// Write to the file using StreamWriter class.
					streamWriter.Write(input);
					// Close streamWriter.
					streamWriter.Flush();
					streamWriter.Close();
				}
				catch (Exception)
				{
					return false;
				} // Catch.
				return true;
			}
		}
		/// <summary>
		/// The timestamp uses DateTime.Now in the current culture's format, and SimpleOutput is
		/// true, so no header block is written.
		/// </summary>
		public static void WriteMessageLogFile(string input)
		{
			if (LogPath != string.Empty)
			{
				string filepath = LogPath + MessageLogFile;
				WriteLogFile("[" + DateTime.Now + "] " + input, filepath, true);
			}
		}
		public static void WriteEventLogFile(string input)
		{
			if (LogPath != string.Empty)
			{
				string filepath = LogPath + EventLogFile;
				WriteLogFile("[" + DateTime.Now + "] " + input, filepath, true);
			}
		}
		/// <summary>
		/// Writes the full header block before the text.
		/// </summary>
		public static void WriteErrorLogFile(string input)
		{
			if (LogPath != string.Empty)
			{
				string filepath = LogPath + ErrorLogFile;
				WriteLogFile(input, filepath, false);
			}
		}
		/// <summary>
		/// With SimpleOutput true, only the input line is written.
		/// </summary>
		public static void WriteErrorLogFile(string input, bool SimpleOutput)
		{
			if (LogPath != string.Empty)
			{
				string filepath = LogPath + ErrorLogFile;
				WriteLogFile(input, filepath, SimpleOutput);
			}
		}

		/// <summary>
		/// Empty input writes nothing. Exceptions are not caught here, so IO failures reach the
		/// caller.
		/// </summary>
		private static void WriteLogFile(string input, string filePath, bool SimpleOutput)
		{
			if (input.Length > 0)
			{
				lock (typeof(BelriBexLogging))
				{
					FileInfo oFileInfo = new FileInfo(filePath);

                    // Creates LogPath rather than the folder of filePath; every caller builds
                    // filePath as LogPath plus a file name.
                    if (!Directory.Exists(LogPath))
                    {
                        DirectoryInfo oDirInfo = new DirectoryInfo(LogPath);
                        oDirInfo.Create();
                    }

                    // Create stream.
                    FileStream fileStream = new FileStream(filePath, FileMode.OpenOrCreate, FileAccess.ReadWrite);
                    // Create writer.
                    StreamWriter streamWriter = new StreamWriter(fileStream);
                    // OpenOrCreate keeps existing content, and seeking to the end makes each write
                    // an append.
                    streamWriter.BaseStream.Seek(0, SeekOrigin.End);
					if(!SimpleOutput)
					{
						streamWriter.Write("\r\n.........NEW LOG MESSAGE.........\r\n");
						streamWriter.Write("Date:                " + DateTime.Now.ToLongDateString() + "\r\n");
						streamWriter.Write("Time:                " + DateTime.Now.ToLongTimeString() + "\r\n");
						// The practice, version and module lines appear only when those static
						// fields are non-empty.
						if(CurrentPracticeName.Length > 0)
						{
							streamWriter.Write("Practice:            " + CurrentPracticeName + "\r\n");
						}
						if(CurrentVersion.Length > 0)
						{
							streamWriter.Write("BelriBex Version: " + CurrentVersion + "   \r\n");
							}
						if(Module.Length > 0)
						{
							streamWriter.Write("Module:              " + Module + "   \r\n");
						}
					}
					streamWriter.Write(input + "\r\n");
					// Close streamWriter.
					streamWriter.Flush();
					streamWriter.Close();
				}
			}
		}

		/// <summary>
		/// Returns DateTime.MinValue when there is no error log yet, so any real timestamp compares
		/// as later.
		/// </summary>
		public static DateTime GetLogUpdateTime()
		{ //returns date/time of last modification to log, if exists
			string filepath = LogPath + ErrorLogFile;
			if (!File.Exists(filepath))
			{
				return DateTime.MinValue;
			}
			else
			{
				return File.GetLastWriteTime(filepath);
			}
		}

		public static bool ErrorLogExists()
		{
			string filepath = LogPath + ErrorLogFile;
			return File.Exists(filepath);
		}
		/// <summary>
		/// Calls Notepad to view the current error log.  Also creates an archive copy of the file.
		/// </summary>
		public static void ShowErrorLogFile()
		{
			if (LogPath != string.Empty)
			{
				string filepath = LogPath + ErrorLogFile;
				string viewfile = LogPath + ErrorLogViewFile;
				string archivefile = LogPath + ErrorLogFileArchive;
				// The copy is made and opened before the original is read, appended to the archive
				// and deleted, so the viewer shows the same contents that are archived.
				if (File.Exists(filepath))
				{ //have to copy file because notepad holds onto the original
					File.Copy(filepath, viewfile, true);
					Process.Start(viewfile);

					// Create stream for the original error log file
					FileStream fileStream = new FileStream(filepath, FileMode.Open, FileAccess.Read);
					TextReader readerStream = new StreamReader(fileStream);
					string strErrorLogContents = readerStream.ReadToEnd();

					readerStream.Close();

					// Create stream for the archive file
					TextWriter writer = File.AppendText(archivefile);
					writer.Write(strErrorLogContents);
					//Close stream for the archive file
					writer.Close();

					File.Delete(filepath);
				}
			}
		}

		/// <summary>
		/// LogPath is not checked; when it is empty, the archive name is resolved against the
		/// current directory.
		/// </summary>
		public static void ShowErrorLogArchiveFile()
		{
			string archivefile = LogPath + ErrorLogFileArchive;
			if (File.Exists(archivefile))
			{
				Process.Start(archivefile);
			}
		}

		#region XML writing functions
		private static void WriteXMLMessage(string input)
		{
			try
			{
				//if we can not obtain the product version from the launch parameters we use an indirect way to find it out directly from the dashboard.exe
				if (ProductVersion.Length <= 0)
				{
					FileVersionInfo info = FileVersionInfo.GetVersionInfo(BelriBex.Common.Utilities.ApplicationSettings.appSettings().InstallPath + @"\DashboardUI.exe");
					ProductVersion = info.FileVersion;
				}

				// The entry goes to EventLogFile plus ".xml" in StartupPath. A missing file is
				// first created with a title and an "Events" root.
				lock (typeof(BelriBexLogging))
				{
					XmlWriting writefile = new XmlWriting();
					DirectoryInfo oDirInfo = new DirectoryInfo(StartupPath);
					if (!oDirInfo.Exists)
					{
						oDirInfo.Create();
					}
					writefile.SetPath(StartupPath + "\\");
					writefile.SetFileName(EventLogFile + ".xml");
					if (writefile.FileExists())
					{
						writefile.AddNewElement("Message", input, "Events", null);
					}
					else
					{
						writefile.CreateFile("Dashboard Event Log", "Events");
						writefile.AddNewElement("Message", input, "Events", null);
					}
				}
			}
			catch (System.IO.IOException)
			{
				// IOException and every other exception propagate to the caller.
				throw;
			} // Catch.
		}
		/// <summary>
		/// Same pattern as WriteXMLMessage, for error entries. When simpleOutput is false, a Date
		/// element follows each ErrorMessage element.
		/// </summary>
		private static void WriteXMLErrorLogFile(string input, string fileName, bool simpleOutput)
		{
			try
			{
				lock (typeof(BelriBexLogging))
				{
					XmlWriting writefile = new XmlWriting();
					DirectoryInfo oDirInfo = new DirectoryInfo(StartupPath);
					if (!oDirInfo.Exists)
					{
						oDirInfo.Create();
					}
					writefile.SetPath(StartupPath);
					writefile.SetFileName(fileName + ".xml");
					if (writefile.FileExists())
					{
						writefile.AddNewElement("ErrorMessage", input, "Errors", null);
						if (!simpleOutput)
						{
							writefile.AddNewElement("Date", DateTime.Now.ToString(), "Errors", null);
						}
					}
					else
					{
						writefile.CreateFile("Dashboard Errors", "Errors");
						writefile.AddNewElement("ErrorMessage", input, "Errors", null);
						if (!simpleOutput)
						{
							writefile.AddNewElement("Date", DateTime.Now.ToString(), "Errors", null);
						}
					}
				}
			}
			catch (System.IO.IOException)
			{
				throw;
			} // Catch.
		}
		#endregion
		/// <summary>
		/// The file name gets ".xml" or ".txt" according to LogFormat; any other LogFormat adds no
		/// extension. Returns false when no such file exists.
		/// </summary>
		public static bool DeleteEventLog()
		{
			string filepath = PathEndsWithSlash(StartupPath) + EventLogFile;

			switch (LogFormat)
			{
				case "xml":
					filepath += ".xml";
					break;
				case "txt":
					filepath += ".txt";
					break;
			}
			if (File.Exists(filepath))
			{
				File.Delete(filepath);
				return true;
			}
			else
			{
				return false;
			}
		}

		public static bool DeleteProductLog()
		{
			string filepath = PathEndsWithSlash(StartupPath) + ProductLogFile;

			switch (LogFormat)
			{
				case "xml":
					filepath += ".xml";
					break;
				case "txt":
					filepath += ".txt";
					break;
			}
			if (File.Exists(filepath))
			{
				File.Delete(filepath);
				return true;
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Returns false only when StartupPath or ProductLogFile is empty. An unrecognized
		/// LogFormat writes nothing but still returns true.
		/// </summary>
		public static bool WriteToProductLog(string productName, string location, string version)
		{
			if (StartupPath == string.Empty)
			{
				return false;
			}
			if (ProductLogFile == string.Empty)
			{
				return false;
			}
			switch (LogFormat)
			{
				case "xml":
					WriteXMLProductLogFile(productName, location, version, ProductLogFile);
					break;
				case "txt":
					string productText = "Product: " + productName;
					// Pads the label to 55 characters so versions line up: "Product: Foo" (12
					// characters) gets 43 spaces. Longer labels are not cut.
					string padproduct = productText.PadRight(55, ' ');
					WriteTextMessage(padproduct + "Version: " + version, ProductLogFile, true);
					break;
			}
			return true;
		}

		/// <summary>
		/// Every exception is swallowed, so a failed write is silent. When ProductVersion is empty
		/// and the fallback executable cannot be read, the call ends before anything is written.
		/// </summary>
		private static void WriteTextMessage(string input, string fileName, bool simpleOutput)
		{
			try
			{
				//if we can not obtain the product version from the launch parameters we use an indirect way to find it out directly from the executing assembly (yes it's in here to)
				if (ProductVersion.Length <= 0)
				{
					FileVersionInfo info = FileVersionInfo.GetVersionInfo(System.Environment.CurrentDirectory + @"\OUClient.exe");
					ProductVersion = info.FileVersion;
				}
				// Create writer.
				lock (typeof(BelriBexLogging))
				{
					// The path is StartupPath, a backslash, the file name and ".txt".
					FileStream fileStream = new FileStream(StartupPath + "\\" + fileName + ".txt", FileMode.OpenOrCreate, FileAccess.ReadWrite);
					StreamWriter streamWriter = new StreamWriter(fileStream);
					// Seek to end of stream.
					streamWriter.BaseStream.Seek(0, SeekOrigin.End);
					if (!simpleOutput)
					{
						streamWriter.Write("\r\n.........NEW UPDATE MANAGER MESSAGE.........\r\n");
						streamWriter.Write("Date:           " + DateTime.Now.ToLongDateString() + "\r\n");
						streamWriter.Write("Time:           " + DateTime.Now.ToLongTimeString() + "\r\n");
						streamWriter.Write("ProductVersion: " + ProductVersion.Trim() + "\r\n");
						streamWriter.Write("-------------------------------------------------\r\n");
					}
					streamWriter.Write(input + "\r\n");
					// Close streamWriter.
					streamWriter.Flush();
					streamWriter.Close();
				}
			}
			catch (System.Exception)
			{
			} // Catch.
		}

		/// <summary>
		/// The ProductLogFile parameter hides the static field of the same name. Each call adds
		/// three sibling elements under "Products", and errors are swallowed.
		/// </summary>
		private static void WriteXMLProductLogFile(string productName, string location, string version, string ProductLogFile)
		{
			try
			{
				lock (typeof(BelriBexLogging))
				{
					XmlWriting writefile = new XmlWriting();
					writefile.SetPath(StartupPath);
					writefile.SetFileName(ProductLogFile + ".xml");
					if (writefile.FileExists())
					{
						writefile.AddNewElement("ProductName", productName, "Products", null);
						writefile.AddNewElement("Location", location, "Products", null);
						writefile.AddNewElement("Version", version, "Products", null);
					}
					else
					{
						writefile.CreateFile("Online Update Manager Products Log", "Products");
						writefile.AddNewElement("ProductName", productName, "Products", null);
						writefile.AddNewElement("Location", location, "Products", null);
						writefile.AddNewElement("Version", version, "Products", null);
					}
				}
			}
			catch (System.Exception)
			{
			} // Catch.
		}

		/// <summary>
		/// Like the product log writer, but under "Updates". The update time is written in the
		/// current culture's format.
		/// </summary>
		private static void WriteXMLUpdatesLogFile(string product, DateTime updateTime, string client, string UpdatesLogFile)
		{
			try
			{
				lock (typeof(BelriBexLogging))
				{
					XmlWriting writefile = new XmlWriting();
					writefile.SetPath(StartupPath);
					writefile.SetFileName(UpdatesLogFile + ".xml");
					if (writefile.FileExists())
					{
						writefile.AddNewElement("ProductName", product, "Updates", null);
						writefile.AddNewElement("UpdateTime", updateTime.ToString(), "Updates", null);
						writefile.AddNewElement("Client", client, "Updates", null);
					}
					else
					{
						writefile.CreateFile("Online Update Manager Updates Log", "Updates");
						writefile.AddNewElement("ProductName", product, "Updates", null);
						writefile.AddNewElement("UpdateTime", updateTime.ToString(), "Updates", null);
						writefile.AddNewElement("Client", client, "Updates", null);
					}
				}
			}
			catch (System.Exception)
			{
			} // Catch.
		}

		/// <summary>
		/// Opens the file with its associated program through the shell, and returns whether the
		/// file existed.
		/// </summary>
		public static bool ShowProductLogFile()
		{
			string filepath = PathEndsWithSlash(StartupPath) + ProductLogFile;
			switch (LogFormat)
			{
				case "xml":
					filepath += ".xml";
					break;
				case "txt":
					filepath += ".txt";
					break;
			}
			if (File.Exists(filepath))
			{
				Process.Start(filepath);
				return true;
			}
			else
			{
				return false;
			}
		}

		public static bool ShowUpdatesLogFile()
		{
			string filepath = PathEndsWithSlash(StartupPath) + UpdatesLogFile;
			switch (LogFormat)
			{
				case "xml":
					filepath += ".xml";
					break;
				case "txt":
					filepath += ".txt";
					break;
			}
			if (File.Exists(filepath))
			{
				Process.Start(filepath);
				return true;
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Returns false only when StartupPath or UpdatesLogFile is empty. In "txt" mode the
		/// product label is padded to 55 characters before the time and client.
		/// </summary>
		public static bool WriteToUpdatesLog(string product, DateTime updateTime, string client)
		{
			if (StartupPath == string.Empty)
			{
				return false;
			}
			if (UpdatesLogFile == string.Empty)
			{
				return false;
			}
			switch (LogFormat)
			{
				case "xml":
					WriteXMLUpdatesLogFile(product, updateTime, client, UpdatesLogFile);
					break;
				case "txt":
					string productText = "Product: " + product;
					string padproduct = productText.PadRight(55, ' ');
					WriteTextMessage(padproduct + "UpdateTime: " + updateTime.ToString() + ", Client: " + client, UpdatesLogFile, true);
					break;
			}
			return true;
		}

		/// <summary>
		/// For example, "C:\Logs" becomes "C:\Logs\" and "C:\Logs\" is returned as is.
		/// </summary>
		private static string PathEndsWithSlash(string path)
		{
			if (!string.IsNullOrEmpty(path) && path[path.Length - 1] != Path.DirectorySeparatorChar) return path + Path.DirectorySeparatorChar;
			return path;
		}
		/// <summary>
		/// The inverse: "C:\Logs\" becomes "C:\Logs".
		/// </summary>
		private static string PathEndsWithNoSlash(string path)
		{
			if (!string.IsNullOrEmpty(path) && path[path.Length - 1] == Path.DirectorySeparatorChar) return path.Substring(0, path.Length - 1);
			return path;
		}

		/// <summary>
		/// Empty until set, which keeps the LogPath-based writers from writing.
		/// </summary>
		private static string _LogPath = string.Empty;

		private static string _ErrorLogFile = "BelriBexErrorLog.txt";
		private static string _MessageLogFile = "BelriBexMessageLog.txt";
		private static string _EventLogFile = "BelriBexEventLog.txt";
		public static string Module = string.Empty;
		public static string StartupPath = "";
		public static string CurrentPracticeName = "";
		public static string CurrentVersion = "";
		private static string _ErrorLogViewFile = "BelriBexErrorLogView.txt";
		private static string _ErrorLogFileArchive = "BelriBexErrorLogArchive.txt";
		public static string ProductVersion = string.Empty;
		/// <summary>
		/// Only "txt" and "xml" are recognized. Other values make the product and update writers
		/// write nothing and leave the built paths without an extension.
		/// </summary>
		public static string LogFormat = "txt";
		/// <summary>
		/// A base name without extension; the extension comes from LogFormat.
		/// </summary>
		public static string ProductLogFile = "OUProductLog";
		public static string UpdatesLogFile = "OUUpdateLog";
	}	// BelriBexLogging
}	// BelriBex.Common.Logging namespace
