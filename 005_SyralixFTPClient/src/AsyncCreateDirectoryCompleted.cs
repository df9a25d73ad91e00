namespace Syralix.FTPClient
{
	public delegate void AsyncCreateDirectoryCompleted(object sender, AsyncCreateDirectoryCompletedEventArgs e);
}
