/*
 * Chooses between resuming an existing transfer and overwriting the target.
 */
namespace Syralix.FTPClient
{
	public enum FileTransferResuming
	{
		Resume,
		Overwrite
	}
}
