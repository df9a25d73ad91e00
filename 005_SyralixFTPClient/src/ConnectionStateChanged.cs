/*
 * Handler signature for connection-state changes, taking a ConnectionStateChangedEventArgs
 * argument.
 */
namespace Syralix.FTPClient
{
	public delegate void ConnectionStateChanged(object sender, ConnectionStateChangedEventArgs e);
}
