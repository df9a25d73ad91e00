namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncSessionOpCompleted(object sender, AsyncSessionOpCompletedEventArgs e);
	
	#endregion	
}
