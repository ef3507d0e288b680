using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Velnelia.Collections.Specialized
{
	/// <summary>
	/// A list of strings that is read from and written to a text file, one item a line.
	/// </summary>
	public class StringList : List<string>
	{
		public bool Contains(string item, bool ignoreCase)
		{
			StringComparison comparison = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
			return Exists(s => string.Equals(s, item, comparison));
		}

		public void LoadFromFile(string fileName, Encoding encoding)
		{
			Clear();
			AddRange(File.ReadAllLines(fileName, encoding));
		}

		public void SaveToFile(string fileName, Encoding encoding)
		{
			File.WriteAllLines(fileName, this, encoding);
		}
	}
}
