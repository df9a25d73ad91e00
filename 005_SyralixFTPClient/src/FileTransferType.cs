/*
 * Chooses between ASCII and binary mode for file transfers.
 */
namespace Syralix.FTPClient
{
	public enum FileTransferType
	{
		ASCII,
		Binary
	}
}
