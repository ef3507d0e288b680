/*
 * Writes the engine's log entries to one file through SimpleLogger and keeps that file under a
 * size limit in kilobytes. The engine calls WriteBackupStart, then WriteError as entries fail,
 * then AdjustLogSize and finally WriteBackupEnd, which reads the owning engine's BackupInfo for
 * the counts. Trimming repeatedly drops the first half of the lines until the file fits.
 */
using System;
using System.IO;
using System.Text;
using Velnelia.IO;
using Velnelia.Collections.Specialized;

namespace Velnelia.Backup
{
	public class BackupEngineLogger
	{
		/// <summary>
		/// Lower bound in kilobytes, enforced by the LogSize setter.
		/// </summary>
		private const int MIN_LOG_SIZE = 10;
		
		private string logFileName;
		public string LogFileName
		{
			get { return logFileName; }
		}
		
		// ログサイズ（キロバイト
		private int logSize;
		public int LogSize
		{
			get	{ return logSize; }
			// Values below 10, including zero and negatives, become 10.
			set
			{
				// 最小10キロ
				if (value < MIN_LOG_SIZE)
				{
					this.logSize = MIN_LOG_SIZE;
				}
				else
				{
					this.logSize = value;
				}
			}
		}
				
		// デフォルトコンストラクタは使用禁止
		private BackupEngineLogger(){}
		
		private BackupEngine engine;
		
		public BackupEngineLogger(
			string logFileName,
			int logSize,
			BackupEngine engine)
		{
			if (logFileName == null)
			{
				throw new ArgumentNullException();
			}
			
			this.logFileName = logFileName;
			// The constructor stores the value directly, so the minimum applies only when LogSize
			// is set later.
			this.logSize = logSize;
			
			if (engine == null)
			{
				throw new ArgumentNullException("engine");
			}
			
			this.engine = engine;
		}
		
		public void WriteLog(params string[] logData)
		{
			SimpleLogger.WriteLog(this.LogFileName, logData);
		}
		
		public void WriteBackupStart(BackupPattern pattern)
		{
			this.WriteLog("BackupStart: " + pattern.Name);
		}
		
		public void WriteBackupEnd(
			BackupPattern pattern)
		{
			this.WriteLog(
				"BackupEnd: " + pattern.Name,
				"CopiedFileCount: " + engine.BackupInfo.CopiedFileCount.ToString(),
				"ExcludedFileCount: " + engine.BackupInfo.ExcludedFileCount.ToString(),
				"ExcludedDirectoryCount: " + engine.BackupInfo.ExcludedDirectoryCount.ToString(),
				"ErrorCount: " + engine.BackupInfo.ErrorCount.ToString()
				);
		}
		
		public void WriteError(Exception err)
		{
			this.WriteLog(err.Message);
		}
		
		public void WriteError(
			Exception err, string sourcePath, string destPath)
		{
			this.WriteLog(
				err.Message,
				"Source: " + sourcePath,
				"Dest: " + destPath
				);
		}

		public void WriteError(
			Exception err, string sourcePath)
		{
			this.WriteLog(
				err.Message,
				"Source: " + sourcePath
				);
		}
		
		// LogSizeで指定されたサイズを超えてたら
		// ログの前半の行を削除してログファイルを縮める
		public void AdjustLogSize()
		{
			try
			{
				FileInfo file = new FileInfo(this.logFileName);
				// Integer division: with a limit of 20, 21,503 bytes counts as 20 KB and is kept,
				// while 21,504 bytes counts as 21 KB and is trimmed.
				long sizeOfK = file.Length / 1024;
				if (this.logSize < sizeOfK)
				{
					DoAdjustLogSize();
				}
			}
			catch(Exception err)
			{
				// Failures such as a missing log file are printed to the console and never reach
				// the backup run.
				Console.WriteLine(err.Message);
			}
		}
		
		private void DoAdjustLogSize()
		{
			try
			{
				StringList logText = new StringList();
				
				logText.LoadFromFile(logFileName, Encoding.Unicode);
				
				// The file is read and rewritten as UTF-16. The first half of the lines is
				// dropped, rounded down: 101 lines lose 50 and the last 51 remain.
				int newCapacity = logText.Count / 2;
				logText.RemoveRange(0, newCapacity);
				
				logText.SaveToFile(logFileName, Encoding.Unicode);
				
				// ファイルサイズが十分小さくなるまで繰り返し
				// A last line still over the limit can't be halved away, so the repeat stops once a
				// pass removes nothing.
				if (newCapacity > 0)
				{
					AdjustLogSize();
				}
			}
			catch(Exception err)
			{
				Console.WriteLine(err.Message);
			}
		}
	}
}
