/*
 * Event arguments that carry one connection state, set only in the constructor and then read
 * through NewConnectionState with no setter.
 */
using System;

namespace Syralix.FTPClient
{
	public class ConnectionStateChangedEventArgs : EventArgs
	{
		private ConnectionState connectionState;
		
		public ConnectionStateChangedEventArgs(ConnectionState connstate)
		{
			connectionState = connstate;
		}
		
		public ConnectionState NewConnectionState
		{
			get { return connectionState; }
		}
	}
}
