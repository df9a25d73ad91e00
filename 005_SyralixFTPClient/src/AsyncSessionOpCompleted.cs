/*
 * Declares a handler delegate and an empty argument type for asynchronous session operations.
 */
using System;

namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncSessionOpCompleted(object sender, AsyncSessionOpCompletedEventArgs e);
	
	public class AsyncSessionOpCompletedEventArgs : EventArgs
	{
	}

	#endregion	
}
