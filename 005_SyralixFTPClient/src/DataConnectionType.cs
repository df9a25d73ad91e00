/*
 * Chooses between active and passive modes for the data connection.
 */
namespace Syralix.FTPClient
{
	public enum DataConnectionType
	{
		Active,
		Passive
	}
}
