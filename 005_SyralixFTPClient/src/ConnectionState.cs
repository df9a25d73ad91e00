/*
 * Enumerates connection states, from disconnected through authorizing and connected to logged off.
 */
namespace Syralix.FTPClient
{
	public enum ConnectionState
	{
		Disconnected,
		Connecting,
		Authorizing,
		Connected,
		Disconnecting,
		LoggingOff,
		LoggedOff
	}
}
