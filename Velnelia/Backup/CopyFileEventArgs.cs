/*
 * Carries the source and destination paths of one entry, plus the engine's live BackupInfo, to
 * CopiedFile handlers; the error variant adds the exception for CopiedFileSystemEntryError
 * handlers. The two delegates fix the handler signatures of those engine events.
 */
using System;

namespace Velnelia.Backup
{
	public class CopyFileSystemEntryEventArgs : EventArgs
	{
		private string sourcePath;
		
		private string destinationPath;
		
		/// <summary>
		/// This is the same instance the engine keeps updating, so reading it later shows later
		/// counts.
		/// </summary>
		private BackupInfo backupInfo;
		
		public string SourcePath
		{
			get { return this.sourcePath; }
			set { this.sourcePath = value; }
		}
		
		public string DestinationPath
		{
			get { return this.destinationPath; }
			set { this.destinationPath = value; }
		}
		
		public BackupInfo BackupInfo
		{
			get { return this.backupInfo; }
		}
		
		public CopyFileSystemEntryEventArgs(
			string sourcePath,
			string destPath,
			BackupInfo info
			)
		{
			this.SourcePath = sourcePath;
			this.DestinationPath = destPath;
			this.backupInfo = info;
		}
	}

	public class CopyFileSystemEntryErrorEventArgs : CopyFileSystemEntryEventArgs
	{
		private Exception exception;
		
		public CopyFileSystemEntryErrorEventArgs(
			string sourcePath,
			string destPath,
			BackupInfo info,
			Exception exception)
			: base(sourcePath, destPath, info)
		{
			// The base constructor has already stored the paths by the time a null exception is
			// rejected here.
			if (exception == null)
			{
				throw new ArgumentNullException("exception");
			}
			
			this.exception = exception;
		}
		
		public Exception GetException()
		{
			return exception;
		}
	}
	
	public delegate void CopiedFileEventHandler(
		object sender, CopyFileSystemEntryEventArgs e);

	public delegate void CopiedFileSystemEntryErrorEventHandler(
		object sender, CopyFileSystemEntryErrorEventArgs e);
}
