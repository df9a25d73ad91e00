/*
 * Declares a handler delegate and an empty argument type for asynchronous command sends.
 */
using System;

namespace Syralix.FTPClient
{
	#region Event handlers
	public delegate void AsyncSendCommandCompleted(object sender, AsyncSendCommandCompletedEventArgs e);
	public class AsyncSendCommandCompletedEventArgs : EventArgs
	{
	}

	#endregion	
}
