/*
 * Mutable record of one file's name, timestamp and size, with flags that mark a size or date that
 * could not be read. A flag left false does not prove the value was read, since nothing here sets
 * the flags.
 */
using System;

namespace Syralix.FTPClient
{		
	public class FileData
	{
		#region Fields
		
		private string szFileName;
		private DateTime dtFileDateTime;
		private int iFileSize;
		/// <summary>
		/// Not linked to iFileSize: FileSize and FileSizeLong each read and write only their own
		/// field, so the two can differ.
		/// </summary>
		private long lFileSize;

		private bool bErrorReadingFileSize;
		private bool bErrorReadingFileDate;

		#endregion

		#region Properties
		
		public string FileName
		{
			get { return szFileName; }
			set { szFileName = value; }
		}
				
		public int FileSize
		{
			get { return iFileSize; }
			set { iFileSize = value; }
		}

		public long FileSizeLong
		{
			get { return lFileSize; }
			set { lFileSize = value; }
		}
		
		public bool ErrorReadingFileSize
		{
			get { return bErrorReadingFileSize; }
			set { bErrorReadingFileSize = value; }
		}
		
		public DateTime FileDateTime
		{
			get { return dtFileDateTime; }
			set { dtFileDateTime = value; }
		}
		
		public bool ErrorReadingFileDate
		{
			get { return bErrorReadingFileDate; }
			set { bErrorReadingFileDate = value; }
		}
		
		#endregion
	}
}
