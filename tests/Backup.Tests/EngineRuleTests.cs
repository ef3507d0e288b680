/*
 * Rules of BackupEngine, run directly on patterns that TestFolder.Pattern builds inside a per-test
 * folder. The tests cover which files RewriteMode overwrites, how the include and exclude lists
 * filter, what mirroring deletes, full-path copying, skipping the destination's own folder,
 * missing sources and bad destinations, and log trimming by BackupEngineLogger. A source folder is
 * copied under destination/<folder name>, as the dst/src paths show.
 */
using System;
using System.IO;
using System.Text;
using Velnelia.Backup;
using Xunit;

namespace Backup.Tests
{
	public class EngineRuleTests : IDisposable
	{
		private readonly TestFolder folder = new TestFolder();
		/// <summary>
		/// Two fixed UTC write times a year apart; New is later than Old.
		/// </summary>
		private static readonly DateTime Old = new DateTime(2020, 1, 1, 0, 0, 0, DateTimeKind.Utc);
		private static readonly DateTime New = new DateTime(2021, 1, 1, 0, 0, 0, DateTimeKind.Utc);

		public void Dispose()
		{
			folder.Dispose();
		}

		/// <summary>
		/// A fresh engine for each run, logging to test.log with a limit of 30, so the counts in
		/// BackupInfo cover only this run.
		/// </summary>
		private BackupInfo Backup(BackupPattern pattern)
		{
			BackupEngine engine = new BackupEngine(folder.PathOf("test.log"), 30);
			engine.Backup(pattern);
			return engine.BackupInfo;
		}

		/// <summary>
		/// All overwrites the existing a.txt. UnExistedFilesOnly keeps "old". UpdatedFilesOnly
		/// copies a newer source but not one with the same write time.
		/// </summary>
		[Theory]
		[InlineData(RewriteMode.All, "new", "src", "src")]
		[InlineData(RewriteMode.UnExistedFilesOnly, "new", "old", "src")]
		[InlineData(RewriteMode.UpdatedFilesOnly, "new", "src", "src")]
		[InlineData(RewriteMode.UpdatedFilesOnly, "same", "old", "src")]
		public void RewriteModeDecidesWhichExistingFilesAreOverwritten(RewriteMode mode, string sourceAge, string expected, string expectedMissing)
		{
			// Any age other than "new" gets Old, the same time as the destination copy, which is
			// the "same" case.
			folder.Write("src/a.txt", "src", sourceAge == "new" ? New : Old);
			folder.Write("src/b.txt", "src", Old);
			folder.Write("dst/src/a.txt", "old", Old);
			BackupPattern pattern = TestFolder.Pattern("p", folder.Dir("dst"), folder.PathOf("src"));
			pattern.RewriteMode = mode;

			Backup(pattern);

			Assert.Equal(expected, File.ReadAllText(folder.PathOf("dst/src/a.txt")));
			// A file missing at the destination is copied in every mode.
			Assert.Equal(expectedMissing, File.ReadAllText(folder.PathOf("dst/src/b.txt")));
		}

		[Fact]
		public void FiltersExcludeFilesAndFolders()
		{
			folder.Write("src/keep.txt", "k");
			folder.Write("src/skip.log", "s");
			folder.Write("src/listed.txt", "l");
			folder.Write("src/bin/x.txt", "x");
			folder.Write("src/cache/y.txt", "y");
			BackupPattern pattern = TestFolder.Pattern("p", folder.Dir("dst"), folder.PathOf("src"));
			// The exclude pattern in capitals still drops skip.log, so file matching ignores case.
			// That file and the listed one make 2 excluded files; bin, through its regex, and
			// cache, through the list, make 2 excluded folders.
			pattern.IncludeRegExpListForFile.Add(@"\.(txt|log)$");
			pattern.ExcludeRegExpListForFile.Add(@"\.LOG$");
			pattern.ExcludeList.Add(folder.PathOf("src/listed.txt"));
			pattern.ExcludeList.Add(folder.PathOf("src/cache"));
			pattern.ExcludeRegExpListForDirectory.Add("/bin$");

			BackupInfo info = Backup(pattern);

			// Only keep.txt exists at the destination, so excluded folders are not even created
			// there.
			Assert.Equal(new[] { "keep.txt" }, Array.ConvertAll(Directory.GetFileSystemEntries(folder.PathOf("dst/src")), Path.GetFileName));
			Assert.Equal(1, info.CopiedFileCount);
			Assert.Equal(2, info.ExcludedFileCount);
			Assert.Equal(2, info.ExcludedDirectoryCount);
		}

		[Fact]
		public void IncludeListLetsOnlyMatchingFilesThrough()
		{
			folder.Write("src/a.txt", "a");
			folder.Write("src/b.dat", "b");
			BackupPattern pattern = TestFolder.Pattern("p", folder.Dir("dst"), folder.PathOf("src"));
			// The empty entry lets nothing through by itself: a.txt is not copied, so only \.dat$
			// decides.
			pattern.IncludeRegExpListForFile.Add("");
			pattern.IncludeRegExpListForFile.Add(@"\.dat$");

			Backup(pattern);

			Assert.False(File.Exists(folder.PathOf("dst/src/a.txt")));
			Assert.True(File.Exists(folder.PathOf("dst/src/b.dat")));
		}

		[Theory]
		[InlineData(true)]
		[InlineData(false)]
		public void MirroringDeletesWhatTheSourceLacks(bool mirroring)
		{
			folder.Write("src/a.txt", "a");
			folder.Write("src/sub/b.txt", "b");
			folder.Write("dst/src/gone.txt", "g");
			// The destination holds an extra file and an extra nested folder that the source
			// lacks.
			folder.Write("dst/src/sub/gone/c.txt", "c");
			BackupPattern pattern = TestFolder.Pattern("p", folder.Dir("dst"), folder.PathOf("src"));
			pattern.Mirroring = mirroring;

			Backup(pattern);

			Assert.True(File.Exists(folder.PathOf("dst/src/a.txt")));
			Assert.True(File.Exists(folder.PathOf("dst/src/sub/b.txt")));
			// With mirroring, both extras are deleted; without it, both stay.
			Assert.Equal(!mirroring, File.Exists(folder.PathOf("dst/src/gone.txt")));
			Assert.Equal(!mirroring, Directory.Exists(folder.PathOf("dst/src/sub/gone")));
		}

		[Fact]
		public void FullPathCopyingKeepsTheWholeSourcePath()
		{
			string source = folder.Write("src/a.txt", "a");
			BackupPattern pattern = TestFolder.Pattern("p", folder.Dir("dst"), source);
			// The file is copied under the destination plus its whole absolute source path, which
			// is joined with "/" because the source path already begins with a slash.
			pattern.ClassFullCopying = true;

			Backup(pattern);

			Assert.True(File.Exists(folder.PathOf("dst") + "/" + source));
			Assert.False(File.Exists(folder.PathOf("dst/a.txt")));
		}

		[Fact]
		public void OnlyTheDestinationsOwnFolderIsSkipped()
		{
			folder.Write("src/a.txt", "a");
			folder.Write("src/bak/old.txt", "o");
			folder.Write("ab/b.txt", "b");
			// The destination lies inside the source; its folder counts as one excluded folder, so
			// src/bak/src/bak is never made.
			BackupPattern pattern = TestFolder.Pattern("p", folder.Dir("src/bak"), folder.PathOf("src"));

			Assert.Equal(1, Backup(pattern).ExcludedDirectoryCount);
			Assert.True(File.Exists(folder.PathOf("src/bak/src/a.txt")));
			Assert.False(Directory.Exists(folder.PathOf("src/bak/src/bak")));

			// The destination "abc" only shares the prefix "ab" with the source, so the source is
			// still copied; the skip compares folders, not string prefixes.
			Backup(TestFolder.Pattern("q", folder.Dir("abc"), folder.PathOf("ab")));
			Assert.True(File.Exists(folder.PathOf("abc/ab/b.txt")));
		}

		[Fact]
		public void MissingSourcesAreSkippedAndBadDestinationsRefused()
		{
			BackupPattern pattern = TestFolder.Pattern("p", folder.Dir("dst"), folder.PathOf("none"));
			// A missing source copies nothing without an error; a missing destination throws
			// ArgumentException.
			Assert.Equal(0, Backup(pattern).CopiedFileCount);

			pattern.BaseDestinationPath = folder.PathOf("none");
			Assert.Throws<ArgumentException>(() => Backup(pattern));
		}

		[Fact]
		public void LogIsTrimmedToItsOlderHalfUntilSmallEnough()
		{
			string log = folder.PathOf("test.log");
			// The limit is 10 and is checked against the size in KB; 1000 UTF-16 lines exceed 20
			// KB.
			BackupEngine engine = new BackupEngine(log, 10);
			BackupEngineLogger logger = new BackupEngineLogger(log, 10, engine);
			for (int i = 0; i < 1000; i++)
			{
				logger.WriteLog("line " + i);
			}
			Assert.True(new FileInfo(log).Length > 20 * 1024);

			logger.AdjustLogSize();

			Assert.True(new FileInfo(log).Length / 1024 <= 10);
			string[] lines = File.ReadAllLines(log, Encoding.Unicode);
			Assert.EndsWith(" line 999", lines[lines.Length - 1]);
			Assert.DoesNotContain(lines, l => l.EndsWith(" line 0"));

			// One line over the limit can't be halved; the trim keeps it and returns.
			File.WriteAllText(log, new string('x', 12 * 1024), Encoding.Unicode);
			logger.AdjustLogSize();
			// The single 12,288-character line, about 24 KB in UTF-16, is still there after the
			// trim.
			Assert.Single(File.ReadAllLines(log, Encoding.Unicode));
		}
	}
}
