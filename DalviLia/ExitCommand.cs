/*
 * Command that asks the program to close by setting a request flag on the shared message board.
 */
namespace DalviLia
{
	public class ExitCommand : CommandBase, ICommand
	{
		public ExitCommand(MessageBoard messageBoard) : base(messageBoard)
		{

		}

		public override void Execute()
		{
			messageBoard.RequestClose = true;
		}

		public override string ToString()
		{
			return "ソフト終了";
		}
	}
}
