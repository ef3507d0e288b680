using System;
using System.Threading;

namespace DalviLia
{
    /// <summary>
    /// Handles worker tasks.
    /// </summary>
    public class Worker : IDisposable
    {
        /// <summary>
        /// Used for ICommand objects.
        /// </summary>
        private CommandTable table;
        /// <summary>
        /// Provides messages to the user.
        /// </summary>
        private MessageBoard messageBoard;
        /// <summary>
        /// Used for threading.
        /// </summary>
        private Thread thread;

        /// <summary>
        /// Prevents a default instance of the Worker class from being created.
        /// </summary>
        private Worker()
        {
        } // end of default constructor

        /// <summary>
        /// Initializes a new instance of the Worker class.
        /// </summary>
        /// <param name="table">the CommandTable</param>
        /// <param name="messageBoard">the MessageBoard</param>
        public Worker(CommandTable table, MessageBoard messageBoard)
        {
            if (table == null)
            {
                throw new ArgumentNullException("table");
            }
            if (messageBoard == null)
            {
                throw new ArgumentNullException("messageBoard");
            }
            this.table = table;
            this.messageBoard = messageBoard;

            // The thread is foreground by default, so it keeps the process alive until Dispose
            // aborts it.
            this.thread = new Thread(new ThreadStart(this.ThreadProc));
            this.thread.Name = "Worker";

            // Started last, so ThreadProc only ever sees the table and message board already
            // assigned.
            this.thread.Start();
        } // end of overload constructor taking a CommandTable and a MessageBoard

        /// <summary>
        /// Executes the ICommand objects.
        /// </summary>
        private void ThreadProc()
        {
            // The loop has no exit of its own; the thread ends only by Abort. An exception from
            // Execute is shown on the message board, and the next command runs.
            while (true)
            {
                ICommand currCommand = this.table.GetTopItem();
                try
                {
                    currCommand.Execute();
                }
                catch (Exception err)
                {
                    this.messageBoard.AddMessages(err.Message);
                }
            }
        } // end of ThreadProc()

        /// <summary>
        /// Checks the thread status.
        /// </summary>
        /// <returns>
        /// <c>false</c> if the thread is in
        /// <see cref="ThreadState.WaitSleepJoin"/>;
        /// otherwise, <c>true</c>.
        /// </returns>
        public bool IsWorking()
        {
            // Any wait, sleep or join on the worker thread counts as idle here, including one made
            // inside a command's Execute.
            if ((this.thread.ThreadState & ThreadState.WaitSleepJoin) == ThreadState.WaitSleepJoin)
            {
                return false;
            }
            return true;
        } // end of IsWorking()

        /// <summary>
        /// Aborts the thread.
        /// </summary>
        public void Dispose()
        {
            // Running is zero, so this test holds only when neither suspend flag is set; Abort
            // then raises a ThreadAbortException on the worker thread.
            if (( this.thread.ThreadState & ( ThreadState.SuspendRequested
                | ThreadState.Suspended ) ) == ThreadState.Running )
            {
                this.thread.Abort();
            }
        } // end of Dispose()
    } // end of class Worker
} // end of namespace DalviLia
