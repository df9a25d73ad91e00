namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncFindFileCompleted(object sender, AsyncFindFileCompletedEventArgs e);

	#endregion	
}
