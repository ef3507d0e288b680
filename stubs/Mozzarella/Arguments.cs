// Stand-in for the Mozzarella.Utility command-line parser, which can't be had here: written for
// FenveTix from its calls alone.
using System.Collections.Generic;

namespace Mozzarella.Utility
{
	/// <summary>
	/// Splits the arguments into switches, written -name or -name:value, and the other arguments.
	/// </summary>
	public class Arguments
	{
		private readonly Dictionary<string, string> parameters = new Dictionary<string, string>();
		private readonly List<string> anonParams = new List<string>();

		public Arguments(string[] args)
		{
			foreach (string arg in args)
			{
				if (arg.Length < 2 || arg[0] != '-')
				{
					anonParams.Add(arg);
					continue;
				}
				int colon = arg.IndexOf(':');
				if (colon < 0)
				{
					parameters[arg.Substring(1)] = "true";
				}
				else
				{
					parameters[arg.Substring(1, colon - 1)] = arg.Substring(colon + 1);
				}
			}
		}

		/// <summary>
		/// The switch's value, "true" for a switch given without one, or null when it is absent.
		/// </summary>
		public string this[string name]
		{
			get
			{
				string value;
				return parameters.TryGetValue(name, out value) ? value : null;
			}
		}

		/// <summary>
		/// The arguments that are not switches, in order.
		/// </summary>
		public List<string> AnonParams
		{
			get { return anonParams; }
		}
	}
}
