/*
 * Internal enumeration naming asynchronous operations, from opening and closing sessions to file,
 * directory and command requests.
 */
namespace Syralix.FTPClient
{
	internal enum AsyncOperations
	{
		Open,
		Close,
		Connect,
		Quit,
		CreateDirectory,
		DeleteFile,
		FindFirstFile,
		FindNextFile,
		GetCurrentDirectory,
		GetFile,
		PutFile,
		RemoveDirectory,
		RenameFile,
		SendCommand,
		SetCurrentDirectory
	}
}
