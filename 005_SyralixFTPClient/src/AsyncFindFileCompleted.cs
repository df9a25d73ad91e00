/*
 * Declares a handler delegate and an empty argument type for asynchronous file searches.
 */
using System;

namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncFindFileCompleted(object sender, AsyncFindFileCompletedEventArgs e);

	public class AsyncFindFileCompletedEventArgs : EventArgs
	{
	}

	#endregion	
}
