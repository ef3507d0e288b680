/*
 * Drives the main window, Form1, through its menu items, toolbar and dialogs, reading its private
 * controls by field name through Gui.Field. Form1 keeps GlobalOption.dat, LastOpenedPatterns.dat,
 * DalviLia.Log and the Patterns folder in the program folder, so CleanProgramFolder removes them
 * before and after each test. Tests write LastOpenedPatterns.dat before Start to have patterns
 * loaded at startup. Backups are queued as commands on the window's CommandTable and run by its
 * worker. Busy holds the worker until release is set, so a queued command can be seen waiting.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using DalviLia;
using DalviLia.Common;
using Microsoft.Win32;
using Velnelia.Backup;
using Xunit;

namespace Backup.Tests
{
	/// <summary>
	/// Runs the jobs of the main window as a user would, through its menus and dialogs. The window
	/// keeps its settings and patterns beside the running program, so each test starts and ends
	/// without them.
	/// </summary>
	public class Form1JobTests : IDisposable
	{
		private readonly TestFolder folder = new TestFolder();
		private readonly string patternDir = Path.Combine(Application.StartupPath, "Patterns");
		private readonly string lastOpened = Path.Combine(Application.StartupPath, "LastOpenedPatterns.dat");
		private readonly List<string> seen = new List<string>();
		/// <summary>
		/// Shared by every Busy; it stays unset until a test or Dispose sets it.
		/// </summary>
		private readonly ManualResetEvent release = new ManualResetEvent(false);
		/// <summary>
		/// Null until Start, so Dispose closes only a window that was started and is not yet
		/// disposed.
		/// </summary>
		private Form1 form;

		public Form1JobTests()
		{
			CleanProgramFolder();
		}

		public void Dispose()
		{
			// Released before the close, so no Busy is left blocking the worker.
			release.Set();
			if (form != null && !form.IsDisposed)
			{
				Gui.Field<MessageBoard>(form, "messageBoard").RequestClose = true;
				form.Close();
			}
			CleanProgramFolder();
			folder.Dispose();
		}

		private void CleanProgramFolder()
		{
			foreach (string name in new[] { "GlobalOption.dat", "LastOpenedPatterns.dat", "DalviLia.Log" })
			{
				// File.Delete does not throw on a missing file, so no check is needed here, unlike
				// Directory.Delete below.
				File.Delete(Path.Combine(Application.StartupPath, name));
			}
			if (Directory.Exists(patternDir))
			{
				Directory.Delete(patternDir, true);
			}
		}

		private void Start()
		{
			form = new Form1();
			form.Show();
			// Lets the window handle the messages pending after Show before the test reads its
			// controls.
			Application.DoEvents();
		}

		private void Menu(string name, params Action<Form>[] answers)
		{
			// The answers handle the dialogs that the menu click opens.
			Gui.Answer(() => Gui.Field<MenuItem>(form, name).PerformClick(), answers);
		}

		private ListBox Patterns
		{
			get { return Gui.Field<ListBox>(form, "listBoxPatterns"); }
		}

		private string[] Names()
		{
			// An item's ToString is compared with pattern names, as the tests use it.
			return Patterns.Items.Cast<object>().Select(i => i.ToString()).ToArray();
		}

		private PatternListItem Item(string name)
		{
			// First throws when no item has the name.
			return Patterns.Items.Cast<PatternListItem>().First(i => i.Pattern.Name == name);
		}

		private void Select(params string[] names)
		{
			// The selection is cleared first, so afterwards exactly the named items are selected.
			Patterns.ClearSelected();
			foreach (string name in names)
			{
				Patterns.SetSelected(Patterns.Items.IndexOf(Item(name)), true);
			}
		}

		private void New(string name)
		{
			Menu("menuItemNew", Gui.Type(name, "OK"));
		}

		private static Action<Form> OpenFile(string path)
		{
			return dialog =>
			{
				// The path is typed into the dialog's editable combo box; drop-down-list ones are
				// skipped.
				Gui.Find<ComboBox>(dialog, c => c.DropDownStyle != ComboBoxStyle.DropDownList).Text = path;
				Gui.Click("Open")(dialog);
			};
		}

		/// <summary>
		/// A command that keeps the worker busy until the test ends.
		/// </summary>
		private class Busy : ICommand
		{
			private readonly ManualResetEvent release;
			public Busy(ManualResetEvent release) { this.release = release; }
			/// <summary>
			/// Blocks the worker until release is set.
			/// </summary>
			public void Execute() { release.WaitOne(); }
			public override string ToString() { return "busy"; }
		}

		[Fact]
		public void StartCreatesThePatternFolderAndReloadsTheLastPatterns()
		{
			string file = folder.PathOf("kept.tbrp");
			TestFolder.Pattern("kept", folder.Dir("dst")).SaveToFile(file);
			// One listed file exists and one does not; startup loads only the existing one.
			File.WriteAllLines(lastOpened, new[] { file, folder.PathOf("gone.tbrp") }, Encoding.Unicode);

			Start();

			Assert.True(Directory.Exists(patternDir));
			Assert.Equal(new[] { "kept" }, Names());
			Assert.Equal(file, Item("kept").FileName);
		}

		[Fact]
		public void NewAndCopyAskANameAndRefuseEmptyOrUsedOnes()
		{
			Start();
			New("daily");
			// A second "daily" and an empty name are refused, so neither adds an item.
			New("daily");
			New("");
			Item("daily").Pattern.BaseDestinationPath = "/backup";

			Patterns.ClearSelected();
			// With nothing selected, Copy only shows a message, which is collected into seen.
			Menu("menuItemCopy", Gui.Read(seen, "OK"));
			Select("daily");
			Menu("menuItemCopy", Gui.Type("weekly", "OK"));

			Assert.Equal(new[] { "パターンをひとつだけ選択してください" }, seen);
			Assert.Equal(new[] { "daily", "weekly" }, Names());
			Assert.Equal("/backup", Item("weekly").Pattern.BaseDestinationPath);
			// The copy takes over the destination but holds its own pattern object.
			Assert.NotSame(Item("daily").Pattern, Item("weekly").Pattern);
		}

		[Fact]
		public void OpenAddsChosenPatternFilesOnce()
		{
			string file = folder.PathOf("a.tbrp");
			TestFolder.Pattern("a", "/backup").SaveToFile(file);
			Start();

			Menu("menuItemOpen", OpenFile(file));
			// Opening the same file twice lists it once.
			Menu("menuItemOpen", OpenFile(file));

			Assert.Equal(new[] { "a" }, Names());
			Assert.Equal(file, Item("a").FileName);
		}

		[Fact]
		public void SaveCloseAndDeleteKeepThePatternFilesInStep()
		{
			string opened = Path.Combine(patternDir, "z.tbrp");
			Start();
			// z.tbrp already exists, holding pattern q, so saving the new pattern z must pick
			// another name.
			TestFolder.Pattern("q", "/backup").SaveToFile(opened);
			Menu("menuItemOpen", OpenFile(opened));
			New("z");
			New("a");

			Menu("menuItemSave");

			// The unique name adds a digit: z0.tbrp.
			string unique = Path.Combine(patternDir, "z0.tbrp");
			Assert.Equal(unique, Item("z").FileName);
			Assert.True(File.Exists(unique));
			// Saved file names are listed in list order: the opened file, z0, then a.
			Assert.Equal(new[] { opened, unique, Path.Combine(patternDir, "a.tbrp") }, File.ReadAllLines(lastOpened, Encoding.Unicode));

			Item("a").Pattern.BaseDestinationPath = "/changed";
			Item("a").Modified = true;
			Select("a");
			// Closing a modified pattern asks first; Yes saves it, as the reloaded /changed shows.
			Menu("menuItemClosePatterns", Gui.Click("Yes"));
			BackupPattern closed = new BackupPattern();
			closed.LoadFromFile(Path.Combine(patternDir, "a.tbrp"));
			Assert.Equal("/changed", closed.BaseDestinationPath);

			Select("z");
			// No keeps the file; Yes deletes it and drops the pattern from the list, leaving q.
			Menu("menuItemDelete", Gui.Click("No"));
			Assert.True(File.Exists(unique));
			Menu("menuItemDelete", Gui.Click("Yes"));
			Assert.False(File.Exists(unique));
			Assert.Equal(new[] { "q" }, Names());
		}

		[Fact]
		public void BackupQueuesCommandsAndShowsTheirProgress()
		{
			folder.Write("src/a.txt", "a");
			string file = folder.PathOf("p.tbrp");
			TestFolder.Pattern("p", folder.Dir("dst"), folder.PathOf("src")).SaveToFile(file);
			File.WriteAllLines(lastOpened, new[] { file }, Encoding.Unicode);
			Start();
			// Busy is queued first, so the backup has to wait behind it.
			Gui.Field<CommandTable>(form, "table").Add(new Busy(release));
			Select("p");

			// No queues nothing; Yes queues one backup, and it is the only waiting item while Busy
			// runs.
			Menu("menuItemExecuteBackup", Gui.Click("No"));
			Menu("menuItemExecuteBackup", Gui.Click("Yes"));
			ListBox waiting = Gui.Field<ListBox>(form, "listBoxWaitingCommands");
			Gui.WaitFor(() => waiting.Items.Count == 1);
			Assert.Equal("バックアップ: p", waiting.Items[0]);

			// Once Busy ends, the backup runs, its result appears, and the waiting list empties.
			release.Set();
			TextBox information = Gui.Field<TextBox>(form, "textBoxInformation");
			Gui.WaitFor(() => information.Text.Contains("pのバックアップ完了.  合計 1個のファイルをコピーしました"));
			Gui.WaitFor(() => waiting.Items.Count == 0);
			Assert.True(File.Exists(folder.PathOf("dst/src/a.txt")));

			// Yes here closes the window once the backup is done; the log then holds BackupEnd.
			Menu("menuItemExitAfterBackup", Gui.Click("Yes"));
			Gui.WaitFor(() => form.IsDisposed);
			Assert.Contains("BackupEnd: p", File.ReadAllText(Path.Combine(Application.StartupPath, "DalviLia.Log"), Encoding.Unicode));
		}

		[Fact]
		public void AFailedBackupIsShownAndTheNextOneStillRuns()
		{
			string file = folder.PathOf("p.tbrp");
			TestFolder.Pattern("p", folder.Dir("dst")).SaveToFile(file);
			File.WriteAllLines(lastOpened, new[] { file }, Encoding.Unicode);
			string log = Path.Combine(Application.StartupPath, "DalviLia.Log");
			// A folder at the log path makes writing the log fail, and the error text names that
			// path.
			Directory.CreateDirectory(log);
			Start();
			Select("p");
			TextBox information = Gui.Field<TextBox>(form, "textBoxInformation");

			try
			{
				Menu("menuItemExecuteBackup", Gui.Click("Yes"));
				Gui.WaitFor(() => information.Text.Contains(log + "' is denied"));
			}
			finally
			{
				// The folder is removed in finally so that the next run can write the log.
				Directory.Delete(log);
			}
			Menu("menuItemExecuteBackup", Gui.Click("Yes"));

			// Splitting into 3 parts means the completion message appears twice across both runs.
			Gui.WaitFor(() => File.Exists(log) && information.Text.Split(new[] { "pのバックアップ完了" }, StringSplitOptions.None).Length == 3);
		}

		[Fact]
		public void GlobalOptionsAreEditedSavedAndHonoured()
		{
			string file = folder.PathOf("p.tbrp");
			TestFolder.Pattern("p", folder.Dir("dst")).SaveToFile(file);
			File.WriteAllLines(lastOpened, new[] { file }, Encoding.Unicode);
			string newPatternDir = folder.Dir("patterns");
			Start();

			Menu("menuItemGlobalOption", options =>
			{
				// The drop sets the default pattern folder, and the unchecked first item turns off
				// ConfirmBeforeBackup, so the backup below runs without an answer.
				Gui.Call(options, "textBoxDefaultPatternDirectory_DragDrop", null,
					new DragEventArgs(new DataObject(DataFormats.FileDrop, new[] { newPatternDir }), 0, 0, 0, DragDropEffects.All, DragDropEffects.All));
				Gui.Find<CheckedListBox>(options, c => true).SetItemChecked(0, false);
				Gui.Find<ComboBox>(options, c => true).Text = "50";
				Gui.Click("OK")(options);
			});
			Select("p");
			Menu("menuItemExecuteBackup");
			TextBox information = Gui.Field<TextBox>(form, "textBoxInformation");
			Gui.WaitFor(() => information.Text.Contains("pのバックアップ完了"));
			// The new pattern n is saved into the new pattern folder on exit.
			New("n");
			Menu("menuItemExit");

			// The options are read back from the saved file, not from the window.
			GlobalOption saved = GlobalOption.CreateGlobalOption(GlobalOption.GlobalOptionFileName);
			Assert.Equal(newPatternDir, saved.DefaultPatternDirectory);
			Assert.False(saved.ConfirmBeforeBackup);
			Assert.True(saved.ConfirmBeforeDeletePatterns);
			Assert.Equal(50, saved.LogSize);
			Assert.True(File.Exists(Path.Combine(newPatternDir, "n.tbrp")));
		}

		[Fact]
		public void AssociationVersionAndExit()
		{
			Start();
			Menu("menuItemRegisterExtension", Gui.Read(seen, "OK"));
			// .tbrp points to PatternFileOfDalviLia, whose open command runs FenveTix.exe on "%1",
			// both quoted.
			Assert.Equal("PatternFileOfDalviLia", Registry.ClassesRoot.OpenSubKey(".tbrp").GetValue(""));
			string command = (string)Registry.ClassesRoot.OpenSubKey(@"PatternFileOfDalviLia\shell\open\command").GetValue("");
			Assert.Equal("\"" + Path.Combine(Application.StartupPath, "FenveTix.exe") + "\" \"%1\"", command);

			Menu("menuItemUnRegisterExtension", Gui.Read(seen, "OK"));
			Assert.Null(Registry.ClassesRoot.OpenSubKey(".tbrp"));
			Assert.Null(Registry.ClassesRoot.OpenSubKey("PatternFileOfDalviLia"));

			Menu("menuItemVersion", Gui.Read(seen, "OK"));
			// seen collects the three messages in order, the last being the assembly version.
			Assert.Equal(new[] { "関連付けました", "関連付けを解除しました", typeof(Form1).Assembly.GetName().Version.ToString() }, seen);

			CommandTable table = Gui.Field<CommandTable>(form, "table");
			table.Add(new Busy(release));
			// Two Busy commands, one running and one waiting, make Exit ask first; No keeps the
			// window open.
			table.Add(new Busy(release));
			Menu("menuItemExit", Gui.Click("No"));
			Assert.False(form.IsDisposed);
			release.Set();
			Gui.WaitFor(() => table.GetItemCount() == 0);
			// Once the table is empty, Exit closes the window without a question.
			Menu("menuItemExit");
			Assert.True(form.IsDisposed);
		}

		[Fact]
		public void ShutdownAfterBackupRunsTheBackupsThenShutsDownAndKeepsTheWindow()
		{
			string file = folder.PathOf("p.tbrp");
			TestFolder.Pattern("p", folder.Dir("dst")).SaveToFile(file);
			File.WriteAllLines(lastOpened, new[] { file }, Encoding.Unicode);
			Start();
			Select("p");
			ToolBar tools = Gui.Field<ToolBar>(form, "toolBarOperations");
			CommandTable table = Gui.Field<CommandTable>(form, "table");
			Worker worker = Gui.Field<Worker>(form, "worker");

			string output = Gui.NativeOutput(folder.PathOf("stdout.txt"), () =>
			{
				Menu("menuItemShutDownAfterBackup", Gui.Click("Yes"));
				// The toolbar button at index 10 is clicked through its handler and answered Yes
				// as well, which queues a second backup.
				Gui.Answer(() => Gui.Call(form, "toolBarOperations_ButtonClick", null, new ToolBarButtonClickEventArgs(tools.Buttons[10])), Gui.Click("Yes"));
				Gui.WaitFor(() => table.GetItemCount() == 0 && !worker.IsWorking());
			});

			// Each of the two backups sends one shutdown request.
			Assert.Equal(Gui.ShutdownRequest + "\n" + Gui.ShutdownRequest + "\n", output);
			TextBox information = Gui.Field<TextBox>(form, "textBoxInformation");
			Gui.WaitFor(() => information.Text.Split(new[] { "pのバックアップ完了" }, StringSplitOptions.None).Length == 3);
			Assert.True(Gui.Field<MessageBoard>(form, "messageBoard").RequestShutDown);
			// The window stays open after the shutdown request, with RequestShutDown set.
			Assert.False(form.IsDisposed);
		}
	}
}
