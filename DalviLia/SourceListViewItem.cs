/*
 * A ListView row for a file-system path. The path is stored in sub-item 1, and the row's own Text
 * is a display name recomputed whenever the path is set. Rows compare first by kind, in enum order
 * (Unknown, Drive, Directory, File), then by path. Equality and hashing use the path alone.
 */
using System;
using Velnelia.IO;
using System.IO;
using System.Windows.Forms;

namespace DalviLia
{
	public class SourceListViewItem : ListViewItem, IComparable
	{
		protected enum FileSpecies{
			Unknown,
			Drive,
			Directory,
			File
		}

		public SourceListViewItem(string path)
		{
			if (path == null) { throw new ArgumentNullException("path"); }

			Path = path;
		}

		public string Path
		{
			get
			{
				// Sub-item 0 is the item's Text, so the path needs a second sub-item. Until one
				// exists it reads as empty.
				if (2 <= SubItems.Count)
				{
					return SubItems[1].Text;
				}

				return String.Empty;
			}

			set
			{
				if (SubItems.Count < 2)
				{
					SubItems.Add(value);
				}
				else
				{
					SubItems[1].Text = value;
				}

				// A missing path gives "? <Unknown>", and a drive such as "D:\" gives "D <Drive>".
				// A directory gives its last name plus " <Dir>", and a file gives its name.
				this.Text = MakeSourceName(Path);
			}
		}

		private string MakeSourceName(string path)
		{
			if (!FileUtils.FileOrDirectoryExists(Path))
			{
				return "? <Unknown>";
			}
			else if (FileUtils.IsDrive(Path))
			{
				return Path[0] + " <Drive>";
			}
			else if (FileUtils.IsDirectory(Path))
			{
				FileInfo fi = new FileInfo(Path);
				return fi.Name + " <Dir>";
			}

			FileInfo fi2 = new FileInfo(Path);
			return fi2.Name;
		}

		#region IComparable メンバ
		
		/// <summary>
		/// GetFileSpecies is called up to four times per comparison, and each call runs the path
		/// checks again.
		/// </summary>
		public int CompareTo(object obj)
		{
			if (!(obj is SourceListViewItem)) { throw new ArgumentException("obj is not SourceListViewItem"); }

			SourceListViewItem item = (SourceListViewItem)obj;

			if (GetFileSpecies() != item.GetFileSpecies())
			{
				return GetFileSpecies().CompareTo(item.GetFileSpecies());
			}

			// String.CompareTo is culture-sensitive, so the order of paths follows the current
			// culture.
			return this.Path.CompareTo(item.Path);
		}
		
		#endregion

		protected FileSpecies GetFileSpecies()
		{
			if (!FileUtils.FileOrDirectoryExists(Path))
			{
				return FileSpecies.Unknown;
			}
			else if (FileUtils.IsDrive(Path))
			{
				return FileSpecies.Drive;
			}
			else if (FileUtils.IsDirectory(Path))
			{
				return FileSpecies.Directory;
			}

			return FileSpecies.File;
		}

		public override bool Equals(object obj)
		{
 			if (obj == null) { return false; }
			// The types must match exactly, so a subclass instance never equals a base instance
			// with the same path.
			if (obj.GetType() != GetType()) { return false; }

			SourceListViewItem item = (SourceListViewItem)obj;

			if (this.Path != item.Path) { return false; }
		
			return true;
		}

		public override int GetHashCode()
		{
			return Path.GetHashCode ();
		}
	}
}
