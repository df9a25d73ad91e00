/*
 * Declares a handler delegate and an argument type with no data, for asynchronous file transfers.
 */
using System;

namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncFileTransferCompleted(object sender, AsyncFileTransferCompletedEventArgs e);
	
	public class AsyncFileTransferCompletedEventArgs : EventArgs
	{
	}

	#endregion	
}
