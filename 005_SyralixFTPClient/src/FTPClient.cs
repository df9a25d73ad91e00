/*
 * Speaks FTP over one TCP control connection. Each command goes out as an ASCII line, and the
 * three-digit code of its one reply is checked against the codes that step accepts; any other code
 * throws FTPClientException with the reply text. FTPOpen must run first, since it sets up the
 * connection, stream and reader that the other calls share.
 */
using System;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;

namespace Syralix.FTPClient
{
	public class FTPClient
	{
		#region Fields
		
		private TcpClient controlConnection;
		private StreamReader controlReader;
		private NetworkStream controlStream;
		private string szHost;
		
		#endregion
		
		#region Constructors and Destructors
		
		public FTPClient()
		{
		}
		
		#endregion
		
		#region Public methods
		
		// Opens the control connection and reads the server's greeting
		public void FTPOpen(string host, int port)
		{
			szHost = host;
			controlConnection = new TcpClient(host, port);
			controlStream = controlConnection.GetStream();
			controlReader = new StreamReader(controlStream, Encoding.ASCII);
			ExpectReply(ReadReply(), 220);
		}
		
		// Logs in with USER and, when the server asks for it, PASS
		public void FTPConnect(string user, string password)
		{
			string szReply = SendCommand("USER " + user);
			// A 331 reply asks for a password; otherwise the USER reply must itself be 230, and a
			// 530 throws.
			if (ReplyCode(szReply) == 331)
				szReply = SendCommand("PASS " + password);
			ExpectReply(szReply, 230);
		}
		
		public void FTPSetCurrentDirectory(string directory)
		{
			ExpectReply(SendCommand("CWD " + directory), 250);
		}
		
		// Stores the local file's bytes as they are over a passive data connection
		public void FTPPutFile(string localFile, string remoteFile, FileTransferType type)
		{
			ExpectReply(SendCommand(type == FileTransferType.ASCII ? "TYPE A" : "TYPE I"), 200);
			
			string szReply = SendCommand("PASV");
			ExpectReply(szReply, 227);
			Match m = Regex.Match(szReply, @"(\d+),(\d+),(\d+),(\d+),(\d+),(\d+)");
			if (!m.Success)
				throw new FTPClientException(szReply);
			// The port comes high byte first, so "(127,0,0,1,195,80)" gives 195 * 256 + 80 =
			// 50000; the address numbers are unused, and the host given to FTPOpen is dialled
			// instead.
			int iDataPort = int.Parse(m.Groups[5].Value) * 256 + int.Parse(m.Groups[6].Value);
			
			using (FileStream fs = File.OpenRead(localFile))
			using (TcpClient dataConnection = new TcpClient(szHost, iDataPort))
			{
				// STOR's 125 or 150 is read before any bytes are sent. Closing the data connection
				// at the end of the block ends the file, and only then does the final reply come.
				ExpectReply(SendCommand("STOR " + remoteFile), 125, 150);
				
				using (NetworkStream dataStream = dataConnection.GetStream())
					fs.CopyTo(dataStream);
			}
			ExpectReply(ReadReply(), 226, 250);
		}
		
		// Sends QUIT and closes the control connection
		public void FTPClose()
		{
			try
			{
				SendCommand("QUIT");
			}
			finally
			{
				controlConnection.Close();
			}
		}
		
		#endregion
		
		#region Private methods
		
		private string SendCommand(string command)
		{
			byte[] buffer = Encoding.ASCII.GetBytes(command + "\r\n");
			controlStream.Write(buffer, 0, buffer.Length);
			return ReadReply();
		}
		
		// Reads one reply, multi-line replies ("123-" ... "123 ") included
		private string ReadReply()
		{
			string szLine = controlReader.ReadLine();
			// Every reply returned is at least three characters long, which ReplyCode relies on.
			if (szLine == null || szLine.Length < 3)
				throw new FTPClientException("Connection closed by " + szHost);
			
			StringBuilder reply = new StringBuilder(szLine);
			if (szLine.Length > 3 && szLine[3] == '-')
			{
				// A reply that starts with "230-" continues until a line that starts with "230 ",
				// and its lines are joined with "\n".
				string szEnd = szLine.Substring(0, 3) + " ";
				do
				{
					szLine = controlReader.ReadLine();
					if (szLine == null)
						throw new FTPClientException("Connection closed by " + szHost);
					reply.Append("\n").Append(szLine);
				}
				while (!szLine.StartsWith(szEnd));
			}
			return reply.ToString();
		}
		
		private static int ReplyCode(string reply)
		{
			int iCode;
			// A non-numeric code leaves 0, which no caller expects, so ExpectReply throws.
			int.TryParse(reply.Substring(0, 3), out iCode);
			return iCode;
		}
		
		private static void ExpectReply(string reply, params int[] codes)
		{
			if (Array.IndexOf(codes, ReplyCode(reply)) < 0)
				throw new FTPClientException(reply);
		}
		
		#endregion
	}
}
