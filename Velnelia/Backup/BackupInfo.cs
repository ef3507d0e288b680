/*
 * Holds the four counters of one backup run. The engine increments them through the public
 * setters, and the logger and event handlers read them. A new instance starts every count at zero.
 */
namespace Velnelia.Backup
{
	public class BackupInfo
	{
		private int copiedFileCount;
		private int excludedFileCount;
		private int excludedDirectoryCount;
		private int errorCount;
		
		public BackupInfo()
		{
			InitializeCounts();
		}

		private void InitializeCounts()
		{
			copiedFileCount = 0;
			excludedFileCount = 0;			
			excludedDirectoryCount = 0;
			errorCount = 0;			
		}
		
		public int CopiedFileCount
		{
			get { return copiedFileCount; }
			set { copiedFileCount = value; }
		}
		
		public int ExcludedFileCount
		{
			get { return excludedFileCount; }
			set { excludedFileCount = value; }
		}
		
		public int ExcludedDirectoryCount
		{
			get { return excludedDirectoryCount; }
			set { excludedDirectoryCount = value; }
		}
		
		public int ErrorCount
		{
			get { return errorCount; }
			set { errorCount = value; }
		}		
	}
}
