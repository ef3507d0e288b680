/*
 * Overrides message posting to print each given message on its own console line.
 */
using System;
using Velnelia.Backup;

namespace DalviLia
{
	public class CommandLineBackUpper : BackUpper
	{
		protected override void PostMessages( params string[] messages )
		{
			foreach( string str in messages )
			{
				Console.WriteLine( str );
			}
		}
	}
}
