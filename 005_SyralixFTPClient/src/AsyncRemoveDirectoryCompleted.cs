namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncRemoveDirectoryCompleted(object sender, AsyncRemoveDirectoryCompletedEventArgs e);
	
	#endregion	
}
