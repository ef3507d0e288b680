using System;
using System.IO;
using System.Text;

namespace Velnelia.IO
{
	public static class SimpleLogger
	{
		/// <summary>
		/// Appends the lines to the log file, each after a time stamp, in UTF-16.
		/// </summary>
		public static void WriteLog(string fileName, params string[] lines)
		{
			string stamp = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss");
			using (StreamWriter writer = new StreamWriter(fileName, true, Encoding.Unicode))
			{
				foreach (string line in lines)
				{
					writer.WriteLine(stamp + " " + line);
				}
			}
		}
	}
}
