// Stand-in for Yaulw.Net: IPHostHelper. Host names are resolved on this machine alone (an IP address as
// written, the hosts file, this machine's own name); no DNS server is asked.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;

namespace Yaulw.Net
{
	public static class IPHostHelper
	{
		/// <summary>Whether host resolves (the second argument is not used).</summary>
		public static bool CanResolveHost(string host, bool unused)
		{
			return GetIpForHost(host) != null;
		}

		/// <summary>
		/// The server of a connection string ("Data Source=SERVER\INSTANCE,PORT;...") or of a bare data
		/// source: without "tcp:", the instance and the port; "." and "(local)" are this machine.
		/// </summary>
		public static string GetServerNameFromAConnectionString(string connectionString)
		{
			string source = connectionString ?? "";
			foreach (string part in source.Split(';'))
			{
				int equals = part.IndexOf('=');
				string key = equals > 0 ? part.Substring(0, equals).Trim().ToLowerInvariant() : null;
				if (key == "data source" || key == "server" || key == "address" || key == "addr" || key == "network address")
					source = part.Substring(equals + 1);
			}
			source = source.Trim();
			if (source.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase))
				source = source.Substring(4);
			source = source.Split('\\', ',')[0].Trim();
			return source == "." || source.Equals("(local)", StringComparison.OrdinalIgnoreCase) ? "localhost" : source;
		}

		/// <summary>The IPv4 address of host, or null when it does not resolve here.</summary>
		public static IPAddress GetIpForHost(string host)
		{
			if (string.IsNullOrEmpty(host))
				return null;
			if (IPAddress.TryParse(host, out IPAddress literal))
				return literal;
			string hostsFile = System.Environment.OSVersion.Platform == PlatformID.Win32NT
				? Path.Combine(System.Environment.SystemDirectory, @"drivers\etc\hosts") : "/etc/hosts";
			if (System.IO.File.Exists(hostsFile))
				foreach (string line in System.IO.File.ReadAllLines(hostsFile))
				{
					string[] fields = line.Split('#')[0].Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
					if (fields.Length > 1 && fields.Skip(1).Any(n => n.Equals(host, StringComparison.OrdinalIgnoreCase))
						&& IPAddress.TryParse(fields[0], out IPAddress address) && address.AddressFamily == AddressFamily.InterNetwork)
						return address;
				}
			if (host.Equals("localhost", StringComparison.OrdinalIgnoreCase) || host.Equals(Dns.GetHostName(), StringComparison.OrdinalIgnoreCase))
				return IPAddress.Loopback;
			return null;
		}

		/// <summary>Whether a TCP connection opens to the server of hostOrConnectionString on port.</summary>
		public static bool HasConnectivity(string hostOrConnectionString, int port)
		{
			IPAddress ip = GetIpForHost(GetServerNameFromAConnectionString(hostOrConnectionString));
			if (ip == null)
				return false;
			using (var client = new TcpClient(ip.AddressFamily))
			{
				try
				{
					return client.ConnectAsync(ip, port).Wait(TimeSpan.FromSeconds(5)) && client.Connected;
				}
				catch (AggregateException)
				{
					return false;
				}
			}
		}

		/// <summary>Whether any network connection is up.</summary>
		public static bool HasConnection()
		{
			return NetworkInterface.GetIsNetworkAvailable();
		}
	}
}
