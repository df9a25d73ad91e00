namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncCurrentDirectoryOpCompleted(object sender, AsyncCurrentDirectoryOpCompletedEventArgs e);
	
	#endregion	
}
