/*
 * Passes text messages and two request flags between the main side and a background thread.
 * Producers queue messages with AddMessages, and a consumer drains them with GetMessages, which
 * returns everything queued so far and empties the list. Both methods lock the same list, so the
 * two sides can call them concurrently. The two flags are plain fields with no locking.
 */
using System.Collections;

namespace DalviLia
{
    /// <summary>
    /// dalviLiaとバックグラウンドスレッドの間でメッセージを交換します。
    /// </summary>
    public class MessageBoard
    {
        /// <summary>
        /// メッセージのリスト。
        /// </summary>
        private ArrayList messages = new ArrayList();

        /// <summary>
        /// dalviLiaの終了が要求されているかどうかを取得または設定します。
        /// </summary>
        private bool requestClose;
        /// <summary>
        /// シャットダウンが要求されているかどうかを取得または設定します。
        /// </summary>
        private bool requestShutDown;

        /// <summary>
        /// 新しい<see cref="MessageBoard" />クラスのインスタンスを初期化します。
        /// </summary>
        public MessageBoard()
        {
        }

        #region Methods

        /// <summary>
        /// メッセージを取得します。
        /// </summary>
        /// <returns>メッセージの配列。</returns>
        public string[] GetMessages()
        {
            // The copy and the clear run under one lock, so a message added concurrently is either
            // in this batch or left for the next call, never lost or returned twice.
            lock (messages)
            {
                // ToArray(typeof(string)) yields a typed string array; with nothing queued, it is
                // empty rather than null.
                string[] messageArray =
                    (string[])messages.ToArray(typeof(string));
                messages.Clear();
                return messageArray;
            }
        }

        /// <summary>
        /// メッセージを追加します。
        /// </summary>
        /// <param name="messages">メッセージの配列。</param>
        public void AddMessages(params string[] messages)
        {
            // The parameter hides the field, so this.messages is needed to reach the list that
            // GetMessages also locks. A call with no arguments adds nothing, while an explicit
            // null array makes AddRange throw.
            lock (this.messages)
            {
                this.messages.AddRange(messages);
            }
        }

        #endregion Methods

        #region Properties

        /// <summary>
        /// <container>dalviLia</container>の終了が要求されているかどうかを取得または
        /// 設定します。
        /// </summary>
        public bool RequestClose
        {
            // Unlike the message list, the two flags are read and written without the lock.
            get { return requestClose; }
            set { requestClose = value; }
        }
        /// <summary>
        /// シャットダウンが要求されているかどうかを取得または設定します。
        /// </summary>
        public bool RequestShutDown
        {
            get { return requestShutDown; }
            set { requestShutDown = value; }
        }

        #endregion Properties
    }
}
