using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;

namespace AxCommStudio.Tests
{
	/// <summary>
	/// A pair of connected pseudo-terminals made by socat (Debian package socat): the control opens
	/// Port, the test plays the device at the other end.
	/// </summary>
	public sealed class PseudoTerminals : IDisposable
	{
		private static readonly Encoding Bytes = Encoding.GetEncoding(28591);
		private readonly string _folder = Path.Combine(Path.GetTempPath(), "axsaxcomm-" + Guid.NewGuid().ToString("N"));
		private readonly Process _socat;
		private readonly FileStream _otherEnd;

		public PseudoTerminals()
		{
			Directory.CreateDirectory(_folder);
			Port = Path.Combine(_folder, "ttyA");
			string other = Path.Combine(_folder, "ttyB");
			_socat = Process.Start(new ProcessStartInfo("socat", "pty,raw,echo=0,link=" + Port + " pty,raw,echo=0,link=" + other) { UseShellExecute = false });
			for (int i = 0; i < 100 && !(File.Exists(Port) && File.Exists(other)); i++)
				Thread.Sleep(50);
			_otherEnd = new FileStream(other, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
		}

		public string Port { get; }

		public void Write(string text)
		{
			byte[] bytes = Bytes.GetBytes(text);
			_otherEnd.Write(bytes, 0, bytes.Length);
			_otherEnd.Flush();
		}

		/// <summary>Reads count characters at the other end; null when they do not come within 5 seconds.</summary>
		public string Read(int count)
		{
			var text = new StringBuilder();
			var reader = new Thread(() =>
			{
				var buffer = new byte[count];
				int n;
				while (text.Length < count && (n = _otherEnd.Read(buffer, 0, count - text.Length)) > 0)
					text.Append(Bytes.GetString(buffer, 0, n));
			}) { IsBackground = true };
			reader.Start();
			return reader.Join(5000) ? text.ToString() : null;
		}

		public void Dispose()
		{
			// socat's end goes first: that ends a read still waiting at the other end.
			_socat.Kill();
			_socat.WaitForExit();
			_otherEnd.Dispose();
			Directory.Delete(_folder, true);
		}
	}
}
