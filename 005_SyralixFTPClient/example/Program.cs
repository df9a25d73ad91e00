/*
 * Takes six arguments and walks the client through its required order: open the control
 * connection, log in, change directory, upload, close. The remote name is the local path's file
 * name, so "/tmp/a.txt" is stored as "a.txt"; exit code 2 means a wrong argument count.
 */
using System;
using System.IO;

namespace Syralix.FTPClient.Example
{
	// Uploads one file: host port user password remote-directory local-file
	class Program
	{
		static int Main(string[] args)
		{
			if (args.Length != 6)
			{
				Console.WriteLine("usage: Syralix.FTPClient.Example host port user password remote-directory local-file");
				return 2;
			}
			
			FTPClient f = new FTPClient();
			f.FTPOpen(args[0], int.Parse(args[1]));
			Console.WriteLine("Opened " + args[0] + ":" + args[1]);
			f.FTPConnect(args[2], args[3]);
			Console.WriteLine("Logged in as " + args[2]);
			f.FTPSetCurrentDirectory(args[4]);
			Console.WriteLine("Changed directory to " + args[4]);
			f.FTPPutFile(args[5], Path.GetFileName(args[5]), FileTransferType.Binary);
			Console.WriteLine("Uploaded " + args[5] + " as " + Path.GetFileName(args[5]));
			f.FTPClose();
			Console.WriteLine("Closed");
			return 0;
		}
	}
}
