/*
 * Declares the handler delegate and event arguments for the end of an asynchronous connection
 * operation. One constructor records the host and port, the other the exception, and
 * ExceptionOccured tells a handler which of the two it received.
 */
using System;

namespace Syralix.FTPClient
{
	#region Event handlers
	
	public delegate void AsyncConnectionOpCompleted(object sender, AsyncConnectionOpCompletedEventArgs e);
	
	public class AsyncConnectionOpCompletedEventArgs : EventArgs
	{
		#region Fields
		
		private string szHost;
		private int iPort;
		private Exception ftpException;
		
		#endregion
		
		#region Constructors and Destructors
		
		public AsyncConnectionOpCompletedEventArgs(string host, int port)
		{
			szHost = host;
			iPort = port;
		}
		
		/// <summary>
		/// When built this way, Host stays null and Port stays zero.
		/// </summary>
		public AsyncConnectionOpCompletedEventArgs(Exception exception)
		{
			ftpException = exception;
		}
		
		#endregion
		
		#region Properties
		
		public string Host
		{
			get { return szHost;	}
		}

		public int Port
		{
			get	{ return iPort;	}
		}
		
		public Exception FTPException
		{
			get { return ftpException; }
		}
		
		// Check if an exception has occured
		public bool ExceptionOccured
		{
			get 
			{
				if (ftpException==null)
					return false;

				return true;
			}
		}
		
		#endregion
	}
	
	#endregion	
}
