/*
 * Splits one command line into a new ProcessStartInfo's executable path and argument string, and
 * supports a leading double-quoted path that contains spaces.
 */
using System;
using System.Diagnostics;

namespace Velnelia.Diagnostics
{
	public class Utility
	{

		public static ProcessStartInfo CreateProcessStartInfo(string commandLine)
		{
			if(commandLine == null)
			{
				throw new ArgumentNullException("commandLine");
			}
			if(commandLine.Trim() == string.Empty)
			{
				throw new ArgumentException("commandLine == string.Empty");
			}

			commandLine = commandLine.Trim();

			ProcessStartInfo structPSI  = new ProcessStartInfo();

			char	chDoubleQuotes	= Convert.ToChar("\"");

			if(commandLine[0] == chDoubleQuotes)
			{
				// A quoted path needs an opening quote, at least one character and a closing
				// quote.
				if(commandLine.Length <= 2)
				{
					throw new ArgumentException("commandLine is Invalid: " + commandLine);
				}
				int index = commandLine.IndexOf(chDoubleQuotes, 1);
				if(index == -1)
				{
					throw new ArgumentException("commandLine is Invalid: " + commandLine);
				}
				// For "C:\My App\a.exe" -x, the closing quote is at 16, so FileName is C:\My
				// App\a.exe.
				structPSI.FileName = commandLine.Substring(1, index - 1);
				try
				{
					// Index + 2 steps over the closing quote and one separator. If the quote ends
					// the line, Substring throws and the catch sets no arguments.
					structPSI.Arguments = commandLine.Substring(index + 2);
				}
				catch
				{
					//No Arguments
					structPSI.Arguments = string.Empty;
				}
			}
			else
			{
				char[]	chSpace		= {Convert.ToChar(" ")};
				string[] sArray		= commandLine.Split(chSpace);
				// Without quotes, the path ends at the first space.
				structPSI.FileName	= sArray[0];

				try
				{
					int iSpaceLocation = commandLine.IndexOf(" ");
					if (iSpaceLocation != -1)
						structPSI.Arguments = commandLine.Substring(iSpaceLocation + 1);
				}
				catch
				{
					//No Arguments
					structPSI.Arguments = string.Empty;
				}

			}

			structPSI.FileName = structPSI.FileName.Trim();
			structPSI.Arguments = structPSI.Arguments.Trim();

			return structPSI;

		}
	}
}
