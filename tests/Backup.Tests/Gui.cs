using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Backup.Tests
{
	/// <summary>
	/// Drives the windows in this process: reads their private parts and answers their modal
	/// dialogs from a timer.
	/// </summary>
	public static class Gui
	{
		/// <summary>
		/// What the ExitWindowsEx stand-in prints for ShutdownAction.ShutDown.
		/// </summary>
		public const string ShutdownRequest = "ExitWindowsEx: flag 1 (shutdown)";

		[DllImport("libc")] private static extern int dup(int fd);
		[DllImport("libc")] private static extern int dup2(int fd, int fd2);
		[DllImport("libc")] private static extern int open(string path, int flags, int mode);
		[DllImport("libc")] private static extern int close(int fd);

		/// <summary>
		/// Runs the step with the process's native standard output sent to the file, and returns
		/// what it wrote, so what the native stand-in prints can be read.
		/// </summary>
		public static string NativeOutput(string file, Action step)
		{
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
			return System.IO.File.ReadAllText(file);
		}

		public static T Field<T>(object owner, string name)
		{
			return (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);
		}

		public static object Call(object owner, string name, params object[] args)
		{
			try
			{
				return owner.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(owner, args);
			}
			catch (TargetInvocationException e)
			{
				System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
				throw;
			}
		}

		/// <summary>
		/// Runs the step and answers the modal dialogs it opens, one action each, in order. A dialog
		/// beyond them is cancelled and fails the test. The timer does not tick while an action
		/// runs, so an action that opens dialogs of its own answers them with another Answer.
		/// </summary>
		public static void Answer(Action step, params Action<Form>[] answers)
		{
			int next = 0;
			int unexpected = 0;
			// Dialogs already open, such as the one whose action runs this, are not answered here.
			var handled = new System.Collections.Generic.List<Form>();
			foreach (Form form in Application.OpenForms)
			{
				if (form.Visible)
				{
					handled.Add(form);
				}
			}
			Timer timer = new Timer();
			timer.Interval = 100;
			timer.Tick += delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					if (form.Modal && form.Visible && !handled.Contains(form))
					{
						handled.Add(form);
						if (next < answers.Length)
						{
							answers[next++](form);
						}
						else
						{
							unexpected++;
							form.DialogResult = DialogResult.Cancel;
						}
						return;
					}
				}
			};
			timer.Start();
			try
			{
				step();
			}
			finally
			{
				timer.Stop();
				timer.Dispose();
			}
			Assert.Equal(0, unexpected);
			Assert.Equal(answers.Length, next);
		}

		/// <summary>
		/// Keeps the dialog's texts, its message box text included, then clicks the button.
		/// </summary>
		public static Action<Form> Read(System.Collections.Generic.List<string> seen, string button)
		{
			return form =>
			{
				FieldInfo message = form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
				seen.Add(message != null ? (string)message.GetValue(form) : form.Text);
				Click(button)(form);
			};
		}

		/// <summary>
		/// Clicks the button whose text begins with the given text.
		/// </summary>
		public static Action<Form> Click(string text)
		{
			return form => Find<Button>(form, b => b.Text.Replace("&", "").StartsWith(text) && b.Visible).PerformClick();
		}

		/// <summary>
		/// Types into the first visible text box of the dialog and clicks the button.
		/// </summary>
		public static Action<Form> Type(string input, string button)
		{
			return form =>
			{
				Find<TextBox>(form, t => t.Visible && !t.ReadOnly).Text = input;
				Click(button)(form);
			};
		}

		public static T Find<T>(Control parent, Func<T, bool> match) where T : Control
		{
			foreach (Control child in parent.Controls)
			{
				T found = child as T;
				if (found != null && match(found))
				{
					return found;
				}
				found = Find(child, match);
				if (found != null)
				{
					return found;
				}
			}
			return null;
		}

		/// <summary>
		/// Lets the window's timer and events run until the condition holds.
		/// </summary>
		public static void WaitFor(Func<bool> condition)
		{
			DateTime end = DateTime.Now.AddSeconds(20);
			while (!condition())
			{
				Assert.True(DateTime.Now < end, "timed out");
				Application.DoEvents();
				System.Threading.Thread.Sleep(20);
			}
		}
	}
}
