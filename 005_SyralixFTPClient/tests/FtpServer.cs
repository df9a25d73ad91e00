/*
 * Starts a Python FTP server process on loopback that serves a fresh temporary folder with a pub
 * subfolder, and waits until its port accepts connections. On Dispose it stops the process and
 * deletes the folder. Log gathers the server's standard error lines for tests to inspect.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace Syralix.FTPClient.Tests
{
	// A real FTP server (Debian's python3-pyftpdlib) on a loopback port, serving a temporary folder
	public sealed class FtpServer : IDisposable
	{
		public const string User = "user";
		public const string Password = "pass";
		
		private readonly Process process;
		public readonly string Root;
		public readonly int Port;
		public readonly List<string> Log = new List<string>();
		
		public FtpServer(int port = 0)
		{
			if (port == 0)
			{
				// Port 0 lets the system pick a free port, which is released at once so the server
				// can bind it.
				TcpListener l = new TcpListener(IPAddress.Loopback, 0);
				l.Start();
				port = ((IPEndPoint)l.LocalEndpoint).Port;
				l.Stop();
			}
			Port = port;
			Root = Path.Combine(Path.GetTempPath(), "ftp-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(Path.Combine(Root, "pub"));
			process = Process.Start(new ProcessStartInfo("/usr/bin/python3",
				"-m pyftpdlib -i 127.0.0.1 -p " + port + " -w -d " + Root + " -u " + User + " -P " + Password)
				{ UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true });
			// These lines arrive on another thread, so Log is locked here, and readers must lock
			// it too.
			process.ErrorDataReceived += (sender, e) => { if (e.Data != null) lock (Log) Log.Add(e.Data); };
			process.BeginErrorReadLine();
			process.BeginOutputReadLine();
			for (int i = 0; i < 100; i++)
			{
				try { using (new TcpClient("127.0.0.1", port)) return; }
				catch (SocketException) { Thread.Sleep(100); }
			}
			throw new InvalidOperationException("the FTP server did not start on port " + port);
		}
		
		public void Dispose()
		{
			if (!process.HasExited)
				process.Kill();
			process.WaitForExit();
			Directory.Delete(Root, true);
		}
	}
}
