/*
 * Checks that ReplaceText and ReplaceTextB agree, replacing regardless of case under Text and
 * exactly under Binary, and that an empty search text returns the text unchanged.
 */
using StringHelperTest;
using Xunit;

namespace Backup.Tests
{
	public class StringHelperTests
	{
		[Theory]
		[InlineData("/X/Axb/x", "x", StringHelper.CompareMethods.Text, "/y/Ayb/y")]
		[InlineData("/X/Axb/x", "x", StringHelper.CompareMethods.Binary, "/X/Ayb/y")]
		[InlineData("aAa", "aa", StringHelper.CompareMethods.Text, "ya")]
		public void BothReplaceMethodsReplaceByTheCompareMethod(string text, string target, StringHelper.CompareMethods method, string expected)
		{
			Assert.Equal(expected, StringHelper.ReplaceText(text, target, "y", method));
			Assert.Equal(expected, StringHelper.ReplaceTextB(text, target, "y", method));
		}

		[Fact]
		public void AnEmptySearchTextIgnoringCaseLeavesTheText()
		{
			// Run on a task with five seconds allowed, so a replace that never ends fails instead
			// of hanging the run.
			var replace = System.Threading.Tasks.Task.Run(() => new[] {
				StringHelper.ReplaceText("aB", "", "y", StringHelper.CompareMethods.Text),
				StringHelper.ReplaceTextB("aB", "", "y", StringHelper.CompareMethods.Text) });

			Assert.True(replace.Wait(5000), "the replace never ended");
			Assert.Equal(new[] { "aB", "aB" }, replace.Result);
		}
	}
}
