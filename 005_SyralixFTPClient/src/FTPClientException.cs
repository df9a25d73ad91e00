/*
 * Client exception type that only passes its message on to ApplicationException.
 */
using System;

namespace Syralix.FTPClient
{
	public class FTPClientException : ApplicationException
	{
		public FTPClientException(string message)
			: base(message)
		{
		}		
	}
}
