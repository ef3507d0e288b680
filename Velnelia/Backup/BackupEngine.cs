/*
 * Copies each source path of a BackupPattern into its destination folder, walking directories
 * recursively and filtering each entry, then optionally deleting destination entries that no
 * longer exist in the source. Backup resets the counters and hands each existing source to
 * DispatchCopy, which builds the first destination path and branches into
 * CopyDirectoryAfterNeedCheck or CopyFileAfterNeedCheck; those two reach each other through
 * CopyDirectory until the tree is walked. The shared BackupInfo counters are read by event
 * handlers during the run and by the logger at the end. Failures in the copy checks are logged,
 * counted and raised as events; other per-entry failures are only logged, and neither stops the
 * run.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

using Velnelia.IO;

namespace Velnelia.Backup
{
	/// <summary>
	/// バックアップエンジンクラスです。
	/// </summary>
	public class BackupEngine
	{
		/// <summary>
		/// Counters for the current run; Backup replaces this with a fresh instance, so a handler
		/// still holding an earlier instance no longer sees updates.
		/// </summary>
		private BackupInfo backupInfo = new BackupInfo();
		
		/// <summary>
		/// Holds a back reference to this engine so its end-of-run entry can read BackupInfo.
		/// </summary>
		private BackupEngineLogger logger;    // コンストラクタでインスタンスを生成する
		
		protected BackupEngineLogger Logger
		{
			get { return logger; }
		}
		
		/// <summary>
		/// Raised from CopyFile after the file is written but before CopiedFileCount is
		/// incremented, so handlers see a count that excludes this file.
		/// </summary>
		public event CopiedFileEventHandler CopiedFile;
		
		protected virtual void OnCopiedFile(CopyFileSystemEntryEventArgs e)
		{
			if (CopiedFile != null)
			{
				CopiedFile(this, e);
			}
		}
		
		/// <summary>
		/// Raised after ErrorCount has already been incremented for the failing entry.
		/// </summary>
		public event CopiedFileSystemEntryErrorEventHandler CopiedFileSystemEntryError;
		
		protected virtual void OnCopiedFileSystemEntryError(CopyFileSystemEntryErrorEventArgs e)
		{
			if (CopiedFileSystemEntryError != null)
			{
				CopiedFileSystemEntryError(this, e);				
			}
		}
		
		public BackupInfo BackupInfo
		{
			get { return backupInfo;}			
		}
		
		public BackupEngine(string logFileName, int logSize)
		{
			logger = new BackupEngineLogger(logFileName, logSize, this);
			
		}
		
		/// <summary>
		/// Throws ArgumentException before anything is logged if the pattern is null or its
		/// destination folder is missing. Sources that don't exist are skipped silently, and an
		/// exception from one source is logged before the next is tried.
		/// </summary>
		public void Backup(BackupPattern pattern)		
		{
			if (! IsValidPattern(pattern))
			{
				throw new ArgumentException("有効なPatternではありません");
			}
			
			// Fresh counters for this run; the end entry written in finally reports these values.
			this.backupInfo = new BackupInfo();
			Logger.WriteBackupStart(pattern);
			
			try
			{
				string SourcePath = string.Empty;
				
				foreach(string path in pattern.SourcePathList)
				{
					try
					{

						if (FileUtils.FileOrDirectoryExists(path))
						{
							SourcePath = Path.GetFullPath(path);
							DispatchCopy(SourcePath, pattern);							
						}
					}
					catch(Exception err)
					{
						Logger.WriteError(err, SourcePath);
					}
				}
				
				// Trimming happens before the end entry is written, so this run's end entry is
				// never trimmed away.
				Logger.AdjustLogSize();
			}
			finally
			{
				Logger.WriteBackupEnd(pattern);
			}

		}
		
		/// <summary>
		/// Only the pattern itself and its destination folder are checked; an empty source list is
		/// valid and gives a run that copies nothing.
		/// </summary>
		public bool IsValidPattern(BackupPattern pattern)
		{
			if (pattern == null)
			{
				return false;
			}
			
			if (! Directory.Exists(pattern.BaseDestinationPath))
			{
				return false;
			}
			
			return true;
		}
		
		/// <summary>
		/// For a directory the top-level destination is created before IsNeedCopyDirectory runs, so
		/// a rejected root still leaves an empty folder behind.
		/// </summary>
		protected void DispatchCopy(string sourcePath, BackupPattern pattern)
		{
			// コピー先のフルパスを作る
			string destPath = MakeFirstDestinationPath(sourcePath, pattern);
			
			// コピー先ディレクトリを作る
            if (FileUtils.IsDirectory(sourcePath))
			{
                CreateDirectoryAfterExistsCheck(destPath);
			}
            
            if (FileUtils.IsDirectory(sourcePath))
			{
				CopyDirectoryAfterNeedCheck(sourcePath, destPath, pattern);
			}
			else
			{
				CopyFileAfterNeedCheck(sourcePath, destPath, pattern);
			}
		}
		
		/// <summary>
		/// Any exception from the filter checks or the copy, including an invalid regular
		/// expression, is logged with both paths, counted and raised as an event instead of
		/// propagating.
		/// </summary>
		protected void CopyFileAfterNeedCheck(
			string sourcePath,
			string destPath,
			BackupPattern pattern
			)
		{
			try
			{
				if (this.IsNeedCopyFile(sourcePath, destPath, pattern))
				{
					this.CopyFile(sourcePath, destPath, pattern);
					
					this.BackupInfo.CopiedFileCount++;					
				}
				else
				{
					this.BackupInfo.ExcludedFileCount++;
				}
			}
			catch(Exception err)
			{
				Logger.WriteError(err, sourcePath, destPath);
				DoCopiedFileSystemEntryError(sourcePath, destPath, err);
			}
		}
		
		private void DoCopiedFileSystemEntryError(
			string sourcePath,
			string destPath,
			Exception err
			)
		{
			this.BackupInfo.ErrorCount++;
			CopyFileSystemEntryErrorEventArgs args = new CopyFileSystemEntryErrorEventArgs(
				sourcePath, destPath, this.BackupInfo, err);
			OnCopiedFileSystemEntryError(args);
		}
			
		/// <summary>
		/// Mirroring runs after this directory's recursive copy, so nested directories are mirrored
		/// inside their own calls before their parent is.
		/// </summary>
		protected void CopyDirectoryAfterNeedCheck(
			string sourcePath,
			string destPath,
			BackupPattern pattern
			)
		{
			try
			{
				if (this.IsNeedCopyDirectory(
					sourcePath, destPath, pattern))
				{
					this.CopyDirectory(sourcePath, destPath, pattern);
					this.ExecuteMirroringAfterNeedCheck(sourcePath, destPath, pattern);					
				}
				else
				{
					this.BackupInfo.ExcludedDirectoryCount++;					
				}
				
			}
			catch(Exception err)
			{
				Logger.WriteError(err,sourcePath, destPath);
				DoCopiedFileSystemEntryError(sourcePath, destPath, err);
			}
		}
		
		protected void CreateDirectoryAfterExistsCheck(string path)
		{
			if (! Directory.Exists(path))
			{
				Directory.CreateDirectory(path);
			}
		}
		
		/// <summary>
		/// The parent is created first because with ClassFullCopying a top-level file lands several
		/// levels below the base, e.g. D:\Backup\C\Data\a.txt, whose folders may not exist yet.
		/// </summary>
		protected virtual void CopyFile(
			string sourcePath,
			string destPath,
			BackupPattern pattern
			)
		{
			// 送り先の親フォルダが無かったら作る
			DirectoryInfo parent = Directory.GetParent(destPath);
			this.CreateDirectoryAfterExistsCheck(parent.FullName);
               
			// ファイルのコピー
			FileUtils.CopyFile(sourcePath, destPath);
			
			CopyFileSystemEntryEventArgs args = new CopyFileSystemEntryEventArgs(
				sourcePath, destPath, this.BackupInfo);
			OnCopiedFile(args);
		}
		
		/// <summary>
		/// Each child path is destPath plus the child's own name, so the source layout is
		/// reproduced beneath destPath.
		/// </summary>
		protected virtual void CopyDirectory(
			string sourcePath,
			string destPath,
			BackupPattern pattern
			)
		{
			// 送り先のフォルダが無かったら作る
			this.CreateDirectoryAfterExistsCheck(destPath);
			
			// ディレクトリの属性を送り先にコピー
			if (! FileUtils.IsDrive(destPath))
			{
				// Attributes are skipped when the destination is a drive root.
				FileUtils.CopyAttributes(sourcePath, destPath);                
			}
			
			string[] entryNameList = Directory.GetFileSystemEntries(sourcePath);
			
			foreach(string SourcePath in entryNameList)
			{
				try
				{
					string DestPath = CombinePath(destPath, SourcePath);
								
					// フォルダであったら再帰コピー開始:ミラーリング含む
        	        if (FileUtils.IsDirectory(SourcePath))
    	            {
	                    CopyDirectoryAfterNeedCheck(SourcePath, DestPath, pattern);
                    }
            	    else
        	        {
    	                CopyFileAfterNeedCheck(SourcePath, DestPath, pattern);
	                }
				}
				catch(Exception err)
				{
					// Only the message is logged here; failures inside the two NeedCheck calls
					// were already counted and reported by them.
					Logger.WriteError(err);
				}
			}
		}
		
		
		private void ExecuteMirroringAfterNeedCheck(
			string sourcePath,
			string destPath,
			BackupPattern pattern
			)
		{
			if (pattern.Mirroring)
			{
				this.ExecuteMirroring(sourcePath, destPath);
			}
		}
				
		///
		/// <summary>
		///		ミラーリングを行うメソッドです。
		///		ミラーリングとは、送り元のディレクトリに対して、
		///		送り先のディレクトリが同じ状態になるように調整する
		///		ことを言います。
		/// </summary>
		///
		protected void ExecuteMirroring(string sourcePath, string destPath)
		{
			// Each destination entry's name is looked up under sourcePath through CombinePath, and
			// entries missing there are deleted. Example: D:\Backup\Data\old.txt is checked as
			// C:\Data\old.txt and removed if absent. Entries rejected by filters still exist in
			// the source, so they are kept.
			string[] entryNameList = Directory.GetFileSystemEntries(destPath);
			
			foreach(string name in entryNameList)
			{
				string sourcePathName = string.Empty;
				
				try
				{
	                sourcePathName = this.CombinePath(sourcePath, name);
									
					if (! FileUtils.FileOrDirectoryExists(sourcePathName))
					{
						// name is the full destination path returned by GetFileSystemEntries.
						FileUtils.DeleteFileOrDirectory(name);
					}
				}
				catch(Exception err)
				{
					Logger.WriteError(err);
				}
			}
		}
		
		/// <summary>
		/// Appends to the base destination, given a trailing delimiter, either the whole source
		/// path with colons removed (ClassFullCopying) or just its last name. Example with base
		/// D:\Backup and source C:\Data: full copying gives D:\Backup\C\Data, otherwise
		/// D:\Backup\Data; a drive root C:\ gives D:\Backup\C.
		/// </summary>
		protected string MakeFirstDestinationPath(
			string sourcePath,
			BackupPattern pattern
			)
		{
			StringBuilder DestPath = new StringBuilder();
			
			string pathTemp = Path.GetFullPath(pattern.BaseDestinationPath);
			DestPath.Append(PathUtils.IncludeTrailingPathDelimiter(pathTemp));

			if (pattern.ClassFullCopying)
			{
				string path = sourcePath.Replace(":", string.Empty);
				DestPath.Append(path);
			}
			else
			{
				string path = this.GetEntryName(sourcePath);
				DestPath.Append(path);
			}
			
			return DestPath.ToString();
		}
		
		/// <summary>
		/// For a path FileUtils.IsDrive accepts, the first character is returned, e.g. C for C:\;
		/// otherwise FileInfo.Name, the text after the last separator, which serves directories as
		/// well.
		/// </summary>
		protected string GetEntryName(string path)
		{
			if (FileUtils.IsDrive(path))
			{
				return path[0].ToString();
			}
			else
			{
				FileInfo file = new FileInfo(path);
				return file.Name;
			}
		}
		
		/// <summary>
        ///		パスの文字列を連結します。
        /// </summary>
        protected string CombinePath(
			string path1,
			string path2
			)
		{
			// Only the last name of path2 is used: D:\Backup\Data with C:\Data\sub gives
			// D:\Backup\Data\sub.
			return PathUtils.IncludeTrailingPathDelimiter(path1) +
				this.GetEntryName(path2);
		}
		
		///
		/// <summary>
		///		SourcePathをコピーするべきか判定します
		/// </summary>
		///
		protected virtual bool IsNeedCopyFile(
			string sourcePath,
			string destPath,
			BackupPattern pattern
			)
		{
			// itemがコピー自身であれば問答無用でコピーしない。
			// ユーザーに見えない自身は問答無用でコピーしないこととする
			if (sourcePath == destPath)
			{
				return false;
			}
			
			bool bRet;
			
			// The checks run in order: rewrite mode, include patterns, exact excludes, then
			// exclude patterns, and the first failure excludes the file. Example: with the include
			// pattern \.txt$, C:\Data\a.doc fails the include step and is counted as excluded.
			bRet = this.NeedCopyCheckByRewriteMode(
				sourcePath, destPath, pattern);

			if (bRet == false)
			{
				return false;
			}
			
			bRet = this.MatchIncludeRegExpListForFile(
				sourcePath, pattern);

			if (bRet == false)
			{
				return false;
			}
			
			bRet = this.MatchExcludeList(
				sourcePath, pattern);

			if (bRet == true)
			{
				return false;				
			}
			
			bRet = this.MatchExcludeRegExpListForFile(
				sourcePath, pattern);

			if (bRet == true)
			{
				return false;				
			}
			
			return true;
		}
		
		///
		/// <summary>
		///		SourcePathをバックアップするべきかチェックします		
		/// </summary>
		///
		protected virtual bool IsNeedCopyDirectory(
			string sourcePath,
			string destPath,
			BackupPattern pattern
			)
		{
			// バックアップ先自身のパス以下だったら
			// 無限ループするから除外する。
			bool bRet = this.IsBaseDestinationPathInSourcePath(
				sourcePath, pattern);

			// 処理対象から除外する
			if (bRet)
			{
				return false;
			}

			// Directories have no include list; after the destination check only exact excludes
			// and directory patterns apply.
			bRet = this.MatchExcludeList(
				sourcePath, pattern);

			if (bRet)
			{
				// 処理対象から除外する
				return false;
			}
			
			bRet = this.MatchExcludeRegExpListForDirectory(
				sourcePath, pattern);

			if (bRet)
			{
				return false;
			}
			
			return true;
		}
		
		protected bool IsBaseDestinationPathInSourcePath(
			string sourcePath,
			BackupPattern pattern
			)
		{
			// True when the folder is the destination or lies under it, so only the destination's
			// own subtree is skipped, not a source folder that holds it or shares its name's start.
			return PathUtils.IncludeTrailingPathDelimiter(sourcePath).StartsWith(
				PathUtils.IncludeTrailingPathDelimiter(Path.GetFullPath(pattern.BaseDestinationPath)));
		}
		
		///
		/// <summary>
		///		動作モードによりコピーの可否を判定します。
		/// </summary>
		///
		protected virtual bool NeedCopyCheckByRewriteMode(
			string sourcePath,
			string destPath,
			BackupPattern pattern
			)
		{
			if (! File.Exists(destPath))
			{
				// 送り先のファイルが無い場合は、問答無用でＯＫ
				return true;
			}
			
			// A RewriteMode value outside these three cases falls through and allows the copy.
			switch(pattern.RewriteMode)
			{
				case RewriteMode.All:
					// 全上書きモードならコピーする
					break;
					
				case RewriteMode.UnExistedFilesOnly:
					// 上書き転送しないモードならコピーしない
					return false;
					
				case RewriteMode.UpdatedFilesOnly:
					// 更新ファイルのみ転送ならば
					// 最新だったらコピーしない
					if (! this.IsUpdatedFile(sourcePath, destPath))
					{
						// 送り元が更新して無いとコピーしない
						return false;
					}
					
					break;
			}
			
			return true;
		}
		
		private bool IsUpdatedFile(string sourcePath, string destPath)
		{
			// A positive result counts the source as newer; equal times give false, so the file is
			// left alone.
			long ret = FileUtils.CompareLastWriteTime(sourcePath, destPath);

			// 送り元が新しかったらＴＲＵＥ
			return (0 < ret);
		}
		
		protected bool MatchExcludeList(
			string sourcePath,
			BackupPattern pattern
			)
		{
			// Whole-path comparison ignoring case, with no wildcards or prefixes: C:\Data\Tmp
			// matches c:\data\tmp but not the files inside it, although excluding the directory
			// itself stops recursion into it.
			foreach(string str in pattern.ExcludeList)
			{
				if (sourcePath.Equals(str, StringComparison.CurrentCultureIgnoreCase))
				{
					return true;
				}
			}
			
			return false;
		}
		
		protected bool MatchIncludeRegExpListForFile(
			string sourcePath,
			BackupPattern pattern
			)
		{
			// An empty include list admits every file.
			if (pattern.IncludeRegExpListForFile.Count == 0)
			{
				return true;
			}
			
			return this.MatchRegExpList(
				pattern.IncludeRegExpListForFile, sourcePath);
		}
		
		protected bool MatchExcludeRegExpListForFile(
			string sourcePath,
			BackupPattern pattern
			)
		{
			return this.MatchRegExpList(
				pattern.ExcludeRegExpListForFile, sourcePath);
		}
		
		protected bool MatchExcludeRegExpListForDirectory(
			string sourcePath,
			BackupPattern pattern
			)
		{
			return this.MatchRegExpList(
				pattern.ExcludeRegExpListForDirectory, sourcePath);
		}
		
		protected bool MatchRegExpList(
			System.Collections.IEnumerable regExpList,
			string input
			)
		{
			// Each item must be a string. Empty patterns are skipped because they would match
			// every path; other patterns match anywhere in the full path unless anchored, so tmp
			// matches both C:\Temp\tmpfile and C:\ATMP.
			foreach(string pattern in regExpList)
			{
				if (pattern != string.Empty)
				{
					if (Regex.IsMatch(input, pattern, RegexOptions.IgnoreCase))
					{
						return true;
					}
				}
			}
			
			return false;
		}
	}
}
