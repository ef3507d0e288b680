/*
 * Tests the command-line parts: Arguments separates switches from the other arguments, and
 * CreateProcessStartInfo splits a command line into program and arguments and refuses empty ones.
 */
using System;
using System.Diagnostics;
using Mozzarella.Utility;
using Xunit;

namespace Backup.Tests
{
	public class CommandLineRuleTests
	{
		[Fact]
		public void ArgumentsSplitSwitchesFromOtherArguments()
		{
			// "-" is too short to be a switch, so it stays an anonymous argument. "-s:/mnt/b:c"
			// splits at its first colon only, so the value keeps ":c". "-all" has no colon, so its
			// value is "true".
			Arguments args = new Arguments(new[] { "/home/a.tbrp", "-all", "-s:/mnt/b:c", "-", "dir", "-preExe:x y" });

			Assert.Equal(new[] { "/home/a.tbrp", "-", "dir" }, args.AnonParams.ToArray());
			Assert.NotNull(args["all"]);
			Assert.Equal("/mnt/b:c", args["s"]);
			Assert.Equal("x y", args["preExe"]);
			Assert.Null(args["add"]);
		}

		/// <summary>
		/// A quoted program path may hold spaces, and the spaces around the line are trimmed, but
		/// the spacing inside the arguments is kept, as in "-a  -b".
		/// </summary>
		[Theory]
		[InlineData("\"/a b/x\" -v  ", "/a b/x", "-v")]
		[InlineData("  \"/a b/x\"", "/a b/x", "")]
		[InlineData("/bin/x -a  -b", "/bin/x", "-a  -b")]
		[InlineData("/bin/x", "/bin/x", "")]
		public void CreateProcessStartInfoSplitsProgramAndArguments(string line, string fileName, string arguments)
		{
			ProcessStartInfo info = Velnelia.Diagnostics.Utility.CreateProcessStartInfo(line);
			Assert.Equal(fileName, info.FileName);
			Assert.Equal(arguments, info.Arguments);
		}

		[Fact]
		public void CreateProcessStartInfoRefusesEmptyLines()
		{
			// Null gives ArgumentNullException; an empty line or an empty quoted program gives
			// ArgumentException.
			Assert.Throws<ArgumentNullException>(() => Velnelia.Diagnostics.Utility.CreateProcessStartInfo(null));
			Assert.Throws<ArgumentException>(() => Velnelia.Diagnostics.Utility.CreateProcessStartInfo(""));
			Assert.Throws<ArgumentException>(() => Velnelia.Diagnostics.Utility.CreateProcessStartInfo("\"\""));
		}
	}
}
