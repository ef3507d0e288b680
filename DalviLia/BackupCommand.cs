/*
 * Wraps a single backup run as a command. The constructor checks and stores a pattern, a log file
 * name and a log size limit. Execute hands all three to a GuiBackUpper built on the message board
 * held by the base class. ToString labels the command with the pattern's name.
 */
using System;
using Velnelia.Backup;

namespace DalviLia
{
    /// <summary>
    /// バックアップコマンドを表します。
    /// </summary>
    public class BackupCommand : CommandBase, ICommand
    {
        /// <summary>
        /// バックアップパターン。
        /// </summary>
        private BackupPattern pattern;
        /// <summary>
        /// ログファイルの名前。
        /// </summary>
        private string logFileName = string.Empty;
        /// <summary>
        /// ログファイルの最大サイズ。
        /// </summary>
        private int logSize;

        /// <summary>
        /// 新しい<see cref="BackupCommand" />クラスのインスタンスを初期化します。
        /// </summary>
        /// <param name="messageBoard">メッセージボード。</param>
        /// <param name="pattern">バックアップパターン。</param>
        /// <param name="logFileName">ログファイルの名前。</param>
        /// <param name="logSize">ログファイルの最大サイズ。</param>
        public BackupCommand(MessageBoard messageBoard, BackupPattern pattern, string logFileName, int logSize)
            : base(messageBoard)
        {
            // These checks let Execute and ToString use pattern and logFileName without null tests
            // later; logSize is stored unchecked, so zero or negative values pass through to
            // Backup.
            if (pattern == null)
            {
                throw new ArgumentNullException("pattern");
            }
            if (logFileName == null)
            {
                throw new ArgumentNullException("logFileName");
            }
            this.pattern = pattern;
            this.logFileName = logFileName;
            this.logSize = logSize;
        }

        #region Overrides

        public override void Execute()
        {
            // A new GuiBackUpper is created on every call, so repeated Execute calls share nothing
            // but the message board.
            BackUpper bu = new GuiBackUpper(messageBoard);
            bu.Backup(pattern, logFileName, logSize);
        }

        /// <summary>
        /// このインスタンスの文字列表現を返します。
        /// </summary>
        /// <returns>このインスタンスの文字列表現。</returns>
        public override string ToString()
        {
            // The label is the fixed prefix plus the pattern name, so a pattern named Docs gives
            // "バックアップ: Docs".
            return "バックアップ: " + pattern.Name;
        }

        #endregion Overrides
    }
}
