/*
 * Command that flags a shutdown request, then asks Windows to shut down.
 */
using System.Security;
using System.Windows.Forms;

using Velsavex.Util;

namespace DalviLia
{
	public class ShutDownCommand : CommandBase, ICommand
	{
		public ShutDownCommand(MessageBoard messageBoard) : base(messageBoard)
		{

		}

		public override void Execute()
		{
			// The flag is set before the attempt, so it stays set even if shutdown fails.
			messageBoard.RequestShutDown = true;
			//重要なアプリケーションが起動している時も、終了するので注意！
			int flag = ShutdownLibWrap.Shutdown;

			// A false result means the request failed, and the user is told with a dialog.
			if ( !ShutdownLibWrap.DoExitWindows( flag ) )
			{
				MessageBox.Show("シャットダウンに失敗しました");
			}
		}

		public override string ToString()
		{
			return "シャットダウン";
		}
	}
}
