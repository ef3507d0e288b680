/*
 * Sorts SourceListViewItem rows by their own CompareTo, and negates the result when ReverseMode is
 * set.
 */
using System;
using System.Collections;

namespace DalviLia
{
	public class SourceListViewItemComparer : IComparer
	{
		private bool reverseMode = false;

		public SourceListViewItemComparer()
		{
		}

		public bool ReverseMode
		{
			get
			{
				return reverseMode;
			}
			set
			{
				reverseMode = value;
			}
		}

		public int Compare(Object x, Object y)
		{
			if (!(x is SourceListViewItem)) { throw new System.ArgumentException("x is not SourceListViewItem"); }
			if (!(y is SourceListViewItem)) { throw new System.ArgumentException("y is not SourceListViewItem"); }

			int cmpResult = ((SourceListViewItem)x).CompareTo(y);

			if (this.reverseMode)
			{
				// Negating flips the order: -1 (x first) becomes 1 (y first).
				cmpResult *= -1;
			}

			return cmpResult;
		}
	}
}
