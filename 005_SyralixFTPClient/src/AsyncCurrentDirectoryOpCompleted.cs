/*
 * Declares a handler delegate and an empty argument type for asynchronous current-directory
 * operations; handlers receive no values.
 */
using System;

namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncCurrentDirectoryOpCompleted(object sender, AsyncCurrentDirectoryOpCompletedEventArgs e);
	
	public class AsyncCurrentDirectoryOpCompletedEventArgs : EventArgs
	{
	}

	#endregion	
}
