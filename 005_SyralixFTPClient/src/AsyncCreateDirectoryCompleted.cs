/*
 * Declares a handler delegate and an argument type with no data, for asynchronous directory
 * creation.
 */
using System;

namespace Syralix.FTPClient
{
	public delegate void AsyncCreateDirectoryCompleted(object sender, AsyncCreateDirectoryCompletedEventArgs e);

	public class AsyncCreateDirectoryCompletedEventArgs : EventArgs
	{
	}
}
