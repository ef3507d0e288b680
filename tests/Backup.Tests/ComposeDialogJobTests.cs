/*
 * Runs the FenveTix entry point with -d in this process and answers the compose dialog it opens,
 * checking the captured console output. The constructor saves patterns p1 and p2 beside the
 * running program; both copy src, each into its own destination. Dispose removes that Patterns
 * folder and the FenveTix.Log written there. One test shows the dialog directly, twice on the same
 * unit.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace Backup.Tests
{
	/// <summary>
	/// FenveTix -d, run through its Main in this process so the compose dialog can be answered.
	/// The program reads its pattern folder beside the running program.
	/// </summary>
	public class ComposeDialogJobTests : IDisposable
	{
		private readonly TestFolder folder = new TestFolder();
		private readonly string patternDir = Path.Combine(Application.StartupPath, "Patterns");

		public ComposeDialogJobTests()
		{
			Directory.CreateDirectory(patternDir);
			folder.Write("src/a.txt", "a");
			TestFolder.Pattern("p1", folder.Dir("dst"), folder.PathOf("src")).SaveToFile(Path.Combine(patternDir, "p1.tbrp"));
			TestFolder.Pattern("p2", folder.Dir("dst2"), folder.PathOf("src")).SaveToFile(Path.Combine(patternDir, "p2.tbrp"));
		}

		public void Dispose()
		{
			Directory.Delete(patternDir, true);
			File.Delete(Path.Combine(Application.StartupPath, "FenveTix.Log"));
			folder.Dispose();
		}

		/// <summary>
		/// Console.Out is swapped for a StringWriter and restored in finally, even when the run or
		/// an answer throws, so later tests write to the real console.
		/// </summary>
		private static string RunWithDialog(Action<Form> inDialog)
		{
			TextWriter console = Console.Out;
			StringWriter output = new StringWriter();
			Console.SetOut(output);
			try
			{
				// Main is static, so the target is null; the string array is wrapped as the single
				// argument.
				Gui.Answer(() => typeof(FenveTix.BackupUnit).Assembly.EntryPoint.Invoke(null, new object[] { new[] { "-d" } }), inDialog);
			}
			finally
			{
				Console.SetOut(console);
			}
			return output.ToString();
		}

		[Fact]
		public void OkBacksUpTheCheckedPatternsAsComposed()
		{
			string marks = folder.PathOf("marks.txt");
			// The script appends its first argument to marks, so the lines of marks show which
			// command ran and in what order.
			string script = folder.Write("mark.sh", "echo $1 >> " + marks + "\n");
			string dest = folder.Dir("chosen");

			string output = RunWithDialog(dialog =>
			{
				CheckedListBox patterns = Gui.Find<CheckedListBox>(dialog, c => true);
				// Both patterns start checked; unchecking p2 leaves only p1 to run.
				Assert.Equal(2, patterns.CheckedItems.Count);
				patterns.SetItemChecked(patterns.FindStringExact("p2"), false);
				// These three check boxes turn on the destination field and the pre and post
				// command fields that are filled below.
				Gui.Find<CheckBox>(dialog, c => c.Text == "指定する(&S)").Checked = true;
				Gui.Find<ComboBox>(dialog, c => true).Text = dest;
				Gui.Find<CheckBox>(dialog, c => c.Text == "指定する(&T)").Checked = true;
				Gui.Find<CheckBox>(dialog, c => c.Text == "指定する(&U)").Checked = true;
				Gui.Find<TextBox>(dialog, c => c.Name == "textBoxPreExecuteProcess").Text = "/bin/sh " + script + " pre";
				Gui.Find<TextBox>(dialog, c => c.Name == "textBoxPostExecuteProcess").Text = "/bin/sh " + script + " post";
				// This radio must leave the process at BelowNormal, as asserted below.
				Gui.Find<RadioButton>(dialog, r => r.Text == "通常以下(&K)").Checked = true;
				Gui.Click("OK")(dialog);
			});

			Assert.Contains("p1のバックアップ完了.  合計 1個のファイルをコピーしました", output);
			Assert.DoesNotContain("p2", output);
			// The copy goes to the chosen folder in place of the pattern's own dst.
			Assert.True(File.Exists(Path.Combine(dest, "src", "a.txt")));
			Assert.False(File.Exists(folder.PathOf("dst/src/a.txt")));
			Assert.Equal(new[] { "pre", "post" }, File.ReadAllLines(marks));
			Assert.Equal(System.Diagnostics.ProcessPriorityClass.BelowNormal, System.Diagnostics.Process.GetCurrentProcess().PriorityClass);
			// Priority is put back to Normal so later tests in this process do not run lowered.
			System.Diagnostics.Process.GetCurrentProcess().PriorityClass = System.Diagnostics.ProcessPriorityClass.Normal;
		}

		[Fact]
		public void OkAgainOnTheSameUnitKeepsEachCheckedPatternOnce()
		{
			// The same unit goes through two dialogs; pressing OK twice must still leave p1 and p2
			// once each, which gives the count of 2.
			FenveTix.BackupUnit unit = new FenveTix.BackupUnit();
			for (int i = 0; i < 2; i++)
			{
				using (Form dialog = new FenveTix.BackupUnitComposeDialog(unit, DalviLia.Common.GlobalOption.CreateGlobalOption(folder.PathOf("none.dat"))))
				{
					Gui.Answer(() => dialog.ShowDialog(), Gui.Click("OK"));
				}
			}
			Assert.Equal(2, unit.BackupPatterns.Count);
		}

		[Fact]
		public void CancelStopsWithoutCopying()
		{
			string output = RunWithDialog(Gui.Click("Cancel"));

			// Cancel prints exactly these two lines and copies nothing.
			Assert.Equal("ユーザーキャンセル" + Environment.NewLine + "バックアップを中止しました" + Environment.NewLine, output);
			Assert.False(File.Exists(folder.PathOf("dst/src/a.txt")));
		}
	}
}
