/*
 * Runs the client against a real local FTP server. It checks that an upload arrives complete and
 * that failures surface as FTPClientException carrying the server's reply.
 */
using System.IO;
using Xunit;

namespace Syralix.FTPClient.Tests
{
	public class FTPClientTests
	{
		private static FTPClient Connect(FtpServer server, string password)
		{
			FTPClient f = new FTPClient();
			f.FTPOpen("127.0.0.1", server.Port);
			f.FTPConnect(FtpServer.User, password);
			return f;
		}
		
		[Theory]
		[InlineData(FileTransferType.Binary)]
		[InlineData(FileTransferType.ASCII)]
		public void PutFileArrivesByteForByteInTheCurrentDirectory(FileTransferType type)
		{
			using (FtpServer server = new FtpServer())
			{
				string local = Path.GetTempFileName();
				// The binary bytes include CR, LF, 0 and values above 127, so any line-ending or
				// character conversion would fail the comparison.
				byte[] content = type == FileTransferType.Binary ? new byte[] { 0, 1, 2, 13, 10, 255, 128, 10 } : System.Text.Encoding.ASCII.GetBytes("line one\nline two\n");
				File.WriteAllBytes(local, content);
				
				FTPClient f = Connect(server, FtpServer.Password);
				f.FTPSetCurrentDirectory("pub");
				f.FTPPutFile(local, "uploaded.dat", type);
				f.FTPClose();
				File.Delete(local);
				
				// The file lands in pub because FTPSetCurrentDirectory changed there before the
				// upload.
				Assert.Equal(content, File.ReadAllBytes(Path.Combine(server.Root, "pub", "uploaded.dat")));
			}
		}
		
		[Fact]
		public void WrongPasswordAndMissingDirectoryThrowWithTheServersReply()
		{
			using (FtpServer server = new FtpServer())
			{
				FTPClientException e = Assert.Throws<FTPClientException>(() => Connect(server, "wrong"));
				Assert.StartsWith("530", e.Message);
				
				// The same server still accepts a second, correct login after the 530.
				FTPClient f = Connect(server, FtpServer.Password);
				e = Assert.Throws<FTPClientException>(() => f.FTPSetCurrentDirectory("nowhere"));
				Assert.StartsWith("550", e.Message);
				f.FTPClose();
			}
		}
	}
}
