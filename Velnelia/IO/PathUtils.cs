using System.IO;

namespace Velnelia.IO
{
	public static class PathUtils
	{
		/// <summary>
		/// Adds the directory separator to the end of the path unless it is already there.
		/// </summary>
		public static string IncludeTrailingPathDelimiter(string path)
		{
			if (path.EndsWith(Path.DirectorySeparatorChar.ToString()))
			{
				return path;
			}
			return path + Path.DirectorySeparatorChar;
		}
	}
}
