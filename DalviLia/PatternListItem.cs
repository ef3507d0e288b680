/*
 * Wraps a BackupPattern for a list and shows its name. It also remembers the file it belongs to
 * and a Modified flag that its holder sets. SaveToFileAfterNeedCheck writes only when that flag is
 * set, and then clears it.
 */
using System;
using Velnelia.Backup;
using System.Windows.Forms;

namespace DalviLia
{
	public class PatternListItem
	{
		BackupPattern pattern;
		bool modified = false;
		private string fileName = String.Empty;

		/// <summary>
		/// Hidden so that every instance has a non-null pattern, which ToString relies on.
		/// </summary>
		private PatternListItem ()
		{
		}

		public PatternListItem(BackupPattern pattern)
		{
			if (pattern == null) { throw new ArgumentNullException("pattern"); }

			this.pattern = pattern;
		}

		/// <summary>
		/// The file name must be non-empty here, while the FileName setter takes any value.
		/// </summary>
		public PatternListItem(BackupPattern pattern, string fileName) : this (pattern)
		{
			if (fileName == null) { throw new ArgumentNullException("fileName"); }
			if (fileName.Length == 0) { throw new ArgumentException("空文字列は受け付けません", "fileName"); }

			this.fileName = fileName;
		}

		public BackupPattern Pattern
		{
			get
			{
				return pattern;
			}
		}

		public string FileName
		{
			get
			{
				return this.fileName;
			}
			set
			{
				this.fileName = value;
			}
		}

		public bool Modified
		{
			get
			{
				return this.modified;
			}

			set
			{
				this.modified = value;
			}
		}

		public override string ToString()
		{
			return this.pattern.Name;
		}

		private void SaveToFile()
		{
			// Modified is cleared only after SaveToFile returns, so an exception leaves it set and
			// a later save check writes again.
			this.Pattern.SaveToFile(this.FileName);
			this.Modified = false;
		}

		public void SaveToFileAfterNeedCheck()
		{
			if (this.Modified)
			{
				this.SaveToFile();
			}
		}
	}
}
