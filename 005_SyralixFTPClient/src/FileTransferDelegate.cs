using System;

namespace Syralix.FTPClient
{
	/// <summary>
	/// Handler delegate for file transfer events; its argument type carries no data.
	/// </summary>
	public delegate void FileTransferDelegate(object sender, FileTransferEventArgs e);

	public class FileTransferEventArgs : EventArgs
	{
	}
}
