using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using DalviLia;
using Xunit;

namespace Backup.Tests
{
	/// <summary>
	/// Shutdown after backup reaches the ExitWindowsEx stand-in with the ShutDown flag.
	/// </summary>
	public class ShutdownJobTests : IDisposable
	{
		private const string Request = "ExitWindowsEx: flag 1 (shutdown)";
		private readonly TestFolder folder = new TestFolder();

		public void Dispose()
		{
			folder.Dispose();
		}

		[Fact]
		public void FenveTixShutsDownAfterTheBackup()
		{
			string exe = Path.Combine(folder.CopyProgram(AppDomain.CurrentDomain.BaseDirectory), "FenveTix.exe");
			string file = folder.PathOf("p.tbrp");
			TestFolder.Pattern("p", folder.Dir("dst")).SaveToFile(file);

			string output = TestFolder.Run(exe, file, "-w");

			Assert.EndsWith("エラー回数: 0\n\n" + Request + "\n", output);
		}

		[DllImport("libc")] private static extern int dup(int fd);
		[DllImport("libc")] private static extern int dup2(int fd, int fd2);
		[DllImport("libc")] private static extern int open(string path, int flags, int mode);
		[DllImport("libc")] private static extern int close(int fd);

		/// <summary>
		/// Runs the step with the process's native standard output sent to a file, and returns it.
		/// </summary>
		private string NativeOutput(Action step)
		{
			string file = folder.PathOf("stdout.txt");
			int saved = dup(1);
			int target = open(file, 0x41 /* O_WRONLY | O_CREAT */, 0x1b6);
			dup2(target, 1);
			close(target);
			try
			{
				step();
			}
			finally
			{
				dup2(saved, 1);
				close(saved);
			}
			return File.ReadAllText(file);
		}

		[Fact]
		public void MainWindowShutsDownAfterTheBackupsAndKeepsRunning()
		{
			string patternFile = folder.PathOf("p.tbrp");
			TestFolder.Pattern("p", folder.Dir("dst")).SaveToFile(patternFile);
			string lastOpened = Path.Combine(Application.StartupPath, "LastOpenedPatterns.dat");
			File.WriteAllLines(lastOpened, new[] { patternFile }, Encoding.Unicode);
			Form1 form = new Form1();
			try
			{
				form.Show();
				ListBox patterns = Gui.Field<ListBox>(form, "listBoxPatterns");
				patterns.SetSelected(0, true);
				TextBox information = Gui.Field<TextBox>(form, "textBoxInformation");
				ToolBar tools = Gui.Field<ToolBar>(form, "toolBarOperations");
				CommandTable table = Gui.Field<CommandTable>(form, "table");
				Worker worker = Gui.Field<Worker>(form, "worker");

				string output = NativeOutput(() =>
				{
					Gui.Answer(() => Gui.Field<MenuItem>(form, "menuItemShutDownAfterBackup").PerformClick(), Gui.Click("Yes"));
					Gui.Answer(() => Gui.Call(form, "toolBarOperations_ButtonClick", null, new ToolBarButtonClickEventArgs(tools.Buttons[10])), Gui.Click("Yes"));
					Gui.WaitFor(() => table.GetItemCount() == 0 && !worker.IsWorking());
				});

				Assert.Equal(Request + "\n" + Request + "\n", output);
				Gui.WaitFor(() => information.Text.Split(new[] { "pのバックアップ完了" }, StringSplitOptions.None).Length == 3);
				Assert.True(Gui.Field<MessageBoard>(form, "messageBoard").RequestShutDown);
				Application.DoEvents();
				Assert.False(form.IsDisposed);
			}
			finally
			{
				form.Close();
				File.Delete(lastOpened);
				File.Delete(Path.Combine(Application.StartupPath, "GlobalOption.dat"));
				File.Delete(Path.Combine(Application.StartupPath, "DalviLia.Log"));
				Directory.Delete(Path.Combine(Application.StartupPath, "Patterns"), true);
			}
		}
	}
}
