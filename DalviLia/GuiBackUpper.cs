/*
 * Backup handler that sends messages from the base backup class to a message board, which a form
 * displays.
 */
using System;

using Velnelia.Backup;
using DalviLia;

namespace DalviLia
{
	public class GuiBackUpper : BackUpper
	{
		private MessageBoard board;

		/// <summary>
		/// コンストラクタ
		/// </summary>
		public GuiBackUpper(MessageBoard board)
			: base()
		{
			// A null board is rejected at construction so that later message posting can rely on
			// it.
			if(board == null)
			{
				throw new ArgumentNullException("board");
			}
			this.board = board;
		}

		/// <summary>
		/// バックアップの上書き等を表示するフォームに渡す
		/// </summary>
		protected override void PostMessages(params string[] messages)
		{
			board.AddMessages(messages);
		}
	}
}
