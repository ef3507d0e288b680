/*
 * A thread-safe blocking queue of commands. Add appends an item and wakes one waiting thread.
 * GetTopItem blocks until an item exists, then removes and returns the oldest one. Every member
 * locks the same list, so counts and name snapshots are consistent at the moment they are taken.
 */
using System;
using System.Collections;
using System.Threading;

namespace DalviLia
{
	public class CommandTable
	{
		private ArrayList items = new ArrayList();

		public CommandTable()
		{
		}
		
		public void Add(ICommand command)
		{
			lock (items)
			{
				items.Add(command);		//キューにオブジェクトを追加
				Monitor.Pulse(items);		//待機中のスレッドを再開
			}
		}

		public ICommand GetTopItem()
		{
			ICommand item;

			lock (items)
			{
				// This is a loop rather than an if because another consumer may take the item
				// between the pulse and this thread getting the lock back.
				while (items.Count < 1)	//キューの要素数が0なら待機
				{
					Monitor.Wait(items);
				}
			
				//以下の操作はスレッドセーフ

				item = (ICommand)items[0];
				items.Remove(item);
			}

			return item;
		}

		public int GetItemCount()
		{
			int cnt;

			lock (items)
			{
				cnt = items.Count;
			}

			return cnt;
		}

		public string[] GetItemNames()
		{
			string[] str;

			lock(items)
			{
				str = new String[items.Count];
				for (int i = 0 ; i < items.Count ; i++)
				{
					str[i] = items[i].ToString();
				}
			}

			return str;
		}
	}
}
