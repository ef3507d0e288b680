/*
 * Base for commands that need a MessageBoard; the constructor rejects null, so subclasses can
 * always use the field.
 */
using System;

namespace DalviLia
{
	public abstract class CommandBase : ICommand
	{
		protected MessageBoard messageBoard;

		public abstract void Execute();

		protected CommandBase(MessageBoard messageBoard)
		{
			if (messageBoard == null) { throw new System.ArgumentNullException("messageBoard"); }

			this.messageBoard = messageBoard;
		}
	}
}
