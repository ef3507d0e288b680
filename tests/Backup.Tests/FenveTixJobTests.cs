/*
 * Runs FenveTix.exe as a separate process from a copy of the test output folder made for each
 * test. It checks the console output, the pattern files the program edits, its log, and the marks
 * the pre and post commands write. SavePattern writes each pattern as <name>.tbrp into the
 * Patterns folder beside the copied exe, where -all and folder arguments find it.
 */
using System;
using System.IO;
using System.Text;
using Velnelia.Backup;
using Xunit;

namespace Backup.Tests
{
	/// <summary>
	/// Runs FenveTix.exe from a fresh copy of the program folder, as a user would.
	/// </summary>
	public class FenveTixJobTests : IDisposable
	{
		private readonly TestFolder folder = new TestFolder();
		private readonly string exe;

		public FenveTixJobTests()
		{
			// Each test copies the program so that deleting the help file, or writing patterns and
			// the log, does not reach other tests.
			exe = Path.Combine(folder.CopyProgram(AppDomain.CurrentDomain.BaseDirectory), "FenveTix.exe");
		}

		public void Dispose()
		{
			folder.Dispose();
		}

		private string SavePattern(BackupPattern pattern)
		{
			string file = Path.Combine(Path.GetDirectoryName(exe), "Patterns", pattern.Name + ".tbrp");
			Directory.CreateDirectory(Path.GetDirectoryName(file));
			pattern.SaveToFile(file);
			return file;
		}

		[Fact]
		public void HelpPrintsTheHelpFileOrSaysItIsMissing()
		{
			// -help prints the help file, which mentions -preExe; once the file is deleted, the
			// output names the missing file instead.
			Assert.Contains("-preExe", TestFolder.Run(exe, "-help"));

			File.Delete(Path.Combine(Path.GetDirectoryName(exe), "FenveTixHelp.txt"));
			Assert.Contains("FenveTixHelp.txtが見つかりません", TestFolder.Run(exe, "-help"));
		}

		[Fact]
		public void AddJoinsThePathToEachPatternOnce()
		{
			string file = SavePattern(TestFolder.Pattern("p1", folder.Dir("dst"), "/old"));

			// -all adds the path to every pattern in the Patterns folder. A second add of the same
			// path prints nothing, and the saved list keeps the old path, then the new one, once.
			Assert.Contains("p1に/new/pathを追加しました", TestFolder.Run(exe, "-all", "-add:/new/path"));
			Assert.Equal("", TestFolder.Run(exe, file, "-add:/new/path"));

			BackupPattern saved = new BackupPattern();
			saved.LoadFromFile(file);
			Assert.Equal(new object[] { "/old", "/new/path" }, saved.SourcePathList.ToArray());
		}

		[Fact]
		public void BackupRunsThePatternsWithTheSwitchesGiven()
		{
			string source = folder.Dir("src");
			folder.Write("src/a.txt", "a");
			string dest = folder.Dir("other");
			string marks = folder.PathOf("marks.txt");
			// Each run of the script lists dest/src and then echoes its argument. Before the copy
			// the listing is empty, so the marks read pre, a.txt, post.
			string script = folder.Write("mark.sh", "ls " + dest + "/src >> " + marks + "\necho $1 >> " + marks + "\n");
			SavePattern(TestFolder.Pattern("p1", folder.Dir("dst"), source));

			// A folder argument runs every pattern in it. -s replaces the destination, the post
			// command quotes its program, and -p:2 is the BelowHigh value of ProcessPriority.
			string output = TestFolder.Run(exe, Path.Combine(Path.GetDirectoryName(exe), "Patterns"),
				"-s:" + dest, "-preExe:/bin/sh " + script + " pre", "-postExe:\"/bin/sh\" " + script + " post", "-p:2");

			Assert.Contains("p1のバックアップ完了.  合計 1個のファイルをコピーしました", output);
			Assert.Equal("a", File.ReadAllText(Path.Combine(dest, "src", "a.txt")));
			// The pre command runs before the copy, the post command after it.
			Assert.Equal(new[] { "pre", "a.txt", "post" }, File.ReadAllLines(marks));
			// The log is written in UTF-16 beside the exe.
			string log = File.ReadAllText(Path.Combine(Path.GetDirectoryName(exe), "FenveTix.Log"), Encoding.Unicode);
			Assert.Contains("BackupStart: p1", log);
			Assert.Contains("CopiedFileCount: 1", log);
		}

		[Fact]
		public void BackupReportsMissingPathsAndInvalidUnitsAndPatterns()
		{
			// A missing unit file gives both the not-found message and the invalid-unit message.
			string output = TestFolder.Run(exe, folder.PathOf("missing.tbrp"));
			Assert.Contains("missing.tbrpが見つかりません", output);
			Assert.Contains("バックアップ構成が無効です", output);

			// The destination "gone" is never created, so p2 is reported invalid and the run
			// stops.
			string file = SavePattern(TestFolder.Pattern("p2", folder.PathOf("gone"), folder.Dir("src")));
			Assert.Contains("p2は無効なパターンです。処理を中止します。", TestFolder.Run(exe, file));
		}

		[Fact]
		public void ShutdownAfterTheBackupReachesTheStandIn()
		{
			string file = SavePattern(TestFolder.Pattern("p", folder.Dir("dst")));

			// -w asks for a shutdown after the backup; the output must end with the error count, a
			// blank line and Gui.ShutdownRequest.
			string output = TestFolder.Run(exe, file, "-w");

			Assert.EndsWith("エラー回数: 0\n\n" + Gui.ShutdownRequest + "\n", output);
		}
	}
}
