using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace QuabeTro.DocumentApproval.Tests
{
	/// <summary>
	/// Starts programs of the repository on free ports of 127.0.0.1 and stops them.
	/// </summary>
	public static class Hosts
	{
		public static readonly string Root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));

		public static int FreePort()
		{
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			return port;
		}

		public static Process Start(string file, string arguments, int port)
		{
			ProcessStartInfo info = new ProcessStartInfo(file, arguments);
			info.UseShellExecute = false;
			info.RedirectStandardOutput = true;
			info.RedirectStandardError = true;
			Process process = Process.Start(info);
			DateTime until = DateTime.Now.AddSeconds(60);
			while (DateTime.Now < until)
			{
				try
				{
					new TcpClient("127.0.0.1", port).Close();
					return process;
				}
				catch (SocketException)
				{
					Thread.Sleep(200);
				}
			}
			throw new TimeoutException(file + " did not start.");
		}

		public static void Stop(Process process)
		{
			if (!process.HasExited)
			{
				Process.Start("kill", "-TERM " + process.Id).WaitForExit();
				process.WaitForExit(10000);
			}
		}
	}

	/// <summary>
	/// Every test class of this assembly shares one stand-in, so the setting names a live one.
	/// </summary>
	[Xunit.CollectionDefinition("SQL Server")]
	public class SqlServerCollection : Xunit.ICollectionFixture<SqlServerFixture>
	{
	}

	/// <summary>
	/// The SQL Server stand-in, and this domain's ConnectionString pointing at it (the setting
	/// DocumentServer reads).
	/// </summary>
	public class SqlServerFixture : IDisposable
	{
		public readonly int Port = Hosts.FreePort();
		public readonly string ConnectionString;
		private Process _server;

		public SqlServerFixture()
		{
			ConnectionString = "Server=127.0.0.1," + Port + ";User ID=test;Password=test;Database=documents";
			_server = Hosts.Start("mono", Path.Combine(Hosts.Root, "stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe") + " " + Port, Port);
			File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "stand-in.config"),
				"<appSettings><add key=\"ConnectionString\" value=\"" + ConnectionString + "\" /></appSettings>");
			ConfigurationManager.RefreshSection("appSettings");
		}

		public void Dispose()
		{
			Hosts.Stop(_server);
		}
	}
}
