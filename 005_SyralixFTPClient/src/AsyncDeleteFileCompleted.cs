/*
 * Declares a handler delegate and an argument type with no data, for asynchronous file deletion.
 */
using System;

namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncDeleteFileCompleted(object sender, AsyncDeleteFileCompletedEventArgs e);
	
	public class AsyncDeleteFileCompletedEventArgs : EventArgs
	{
	}

	#endregion	
}
