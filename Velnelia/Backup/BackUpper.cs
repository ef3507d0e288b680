/*
 * Runs a backup through a BackupEngine and reports progress through the subclass's PostMessages.
 * Each Backup call creates a new engine and subscribes to its copy-error event. It proceeds only
 * if the engine accepts the pattern. While the copy runs, a timer posts the copied-file count; the
 * finally block then posts a summary even if the engine throws.
 */
using System;
using System.Linq;
using System.Text;

namespace Velnelia.Backup
{
    public abstract class BackUpper
    {
        /// <summary>
        /// Milliseconds, used as both the first delay and the repeat interval, so progress appears
        /// every 30 seconds.
        /// </summary>
        private const int TIMER_SPAN_PERIOD = 30000;
        private System.Threading.Timer timer;
        private BackupEngine engine;

        public void Backup(BackupPattern pattern, string logFileName, int logSize)
        {
            this.engine = new BackupEngine(logFileName, logSize);
            this.engine.CopiedFileSystemEntryError += new CopiedFileSystemEntryErrorEventHandler(this.PostCopiedErrorMessage);

            if (this.engine.IsValidPattern(pattern))
            {
                var timerCallback = new System.Threading.TimerCallback(TimerProc);
                // The callback runs on a thread-pool thread, so PostMessages can be called from a
                // thread other than Backup's caller.
                this.timer = new System.Threading.Timer(timerCallback, null, TIMER_SPAN_PERIOD, TIMER_SPAN_PERIOD);
                this.PostMessages(pattern.Name + "のバックアップ開始");

                try
                {
                    this.engine.Backup(pattern);
                }
                finally
                {
                    this.timer.Dispose();
                    var sb = new StringBuilder();
                    sb.Append(pattern.Name);
                    sb.Append("のバックアップ完了.  合計 ");
                    sb.Append(engine.BackupInfo.CopiedFileCount.ToString());
                    sb.Append("個のファイルをコピーしました");
                    // Passes five messages in one call; the last is an empty string.
                    this.PostMessages(sb.ToString(),
                        "除外ファイル個数: " + engine.BackupInfo.ExcludedFileCount.ToString(),
                        "除外フォルダ個数: " + engine.BackupInfo.ExcludedDirectoryCount.ToString(),
                        "エラー回数: " + engine.BackupInfo.ErrorCount.ToString(), string.Empty);
                }
            }
            else
            {
                this.PostMessages(pattern.Name + "は無効なパターンです。処理を中止します。");
            }
        }

        private void TimerProc(Object state)
        {
            this.PostMessages("バックアップ中...  コピー済ファイル個数 " + this.engine.BackupInfo.CopiedFileCount.ToString());
        }

        private void PostCopiedErrorMessage(object sender, CopyFileSystemEntryErrorEventArgs e)
        {
            this.PostMessages(e.GetException().Message);
        }

        /// <summary>
        /// Receives calls from Backup, the timer thread and engine error events.
        /// </summary>
        protected abstract void PostMessages(params string[] messages);
    }
}
