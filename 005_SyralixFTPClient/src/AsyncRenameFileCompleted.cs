/*
 * Declares a handler delegate and an argument type with no data, for asynchronous file renaming.
 */
using System;

namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncRenameFileCompleted(object sender, AsyncRenameFileCompletedEventArgs e);
	
	public class AsyncRenameFileCompletedEventArgs : EventArgs
	{
	}

	#endregion	
}
