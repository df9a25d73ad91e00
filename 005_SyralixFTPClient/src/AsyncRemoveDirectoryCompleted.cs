/*
 * Declares a handler delegate and an argument type with no data, for asynchronous directory
 * removal.
 */
using System;

namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncRemoveDirectoryCompleted(object sender, AsyncRemoveDirectoryCompletedEventArgs e);
	
	public class AsyncRemoveDirectoryCompletedEventArgs : EventArgs
	{
	}

	#endregion	
}
