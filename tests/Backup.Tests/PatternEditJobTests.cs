/*
 * Tests the pattern editor by opening it modally on one pattern and working it from inside a
 * Gui.Answer action, calling its private handlers by reflection with a null sender. Find and
 * replace dialogs are opened by keys and answered, with their message boxes, by nested Gui.Answer
 * calls. Each test then checks the pattern itself, the dialog result or what was recorded during
 * the run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DalviLia;
using DalviLia.Common;
using Velnelia.Backup;
using Velnelia.Windows.Forms;
using Xunit;

namespace Backup.Tests
{
	/// <summary>
	/// The pattern editor as the main window opens it, with its find and replace dialogs.
	/// </summary>
	public class PatternEditJobTests : IDisposable
	{
		private readonly TestFolder folder = new TestFolder();
		private readonly List<string> seen = new List<string>();
		/// <summary>
		/// The editor writes into this object itself, so the tests read the edits back from it.
		/// </summary>
		private readonly BackupPattern pattern = TestFolder.Pattern("p", "/old");

		public void Dispose()
		{
			// A new GlobalOption makes the pattern folder beside the running program.
			System.IO.Directory.Delete(System.IO.Path.Combine(Application.StartupPath, "Patterns"), true);
			folder.Dispose();
		}

		/// <summary>
		/// Opens the editor on the pattern and runs the action in it.
		/// </summary>
		private DialogResult Edit(Action<Form> inEditor)
		{
			// Set inside the step, since ShowDialog returns only once the action has closed the
			// editor by a button.
			DialogResult result = DialogResult.None;
			using (PatternEditForm editor = new PatternEditForm(pattern, GlobalOption.CreateGlobalOption(folder.PathOf("none.dat"))))
			{
				// The editor is the only dialog this Answer expects, so inEditor must close it or
				// ShowDialog would not return.
				Gui.Answer(() => result = editor.ShowDialog(), inEditor);
			}
			return result;
		}

		private static ListView Sources(Form editor)
		{
			return Gui.Field<ListView>(editor, "listViewSourceList");
		}

		private static string[] Paths(Form editor)
		{
			return Sources(editor).Items.Cast<SourceListViewItem>().Select(i => i.Path).ToArray();
		}

		private static void Drop(Form editor, params string[] paths)
		{
			// Calls the private drop handler directly with a FileDrop data object carrying the
			// paths, so no real drag is needed.
			Gui.Call(editor, "listViewSourceList_DragDrop", null,
				new DragEventArgs(new DataObject(DataFormats.FileDrop, paths), 0, 0, 0, DragDropEffects.All, DragDropEffects.All));
		}

		private static void Key(Form editor, Keys key)
		{
			// The tests use S to sort, Delete to remove, F to find and R to replace.
			Gui.Call(editor, "listViewSourceList_KeyDown", null, new KeyEventArgs(key));
		}

		[Fact]
		public void OkWritesTheEditsIntoThePatternAndCancelLeavesIt()
		{
			string file = folder.Write("f.txt", "f");
			string dir = folder.Dir("d");
			string missing = folder.PathOf("missing");
			string[] sorted = null, reversed = null;

			DialogResult result = Edit(editor =>
			{
				Gui.Field<TextBox>(editor, "textBoxBaseDestinationPath").Text = "/new";
				// The file is dropped twice and two paths do not exist; the sorted list holds four
				// entries, so the repeat is not added while the missing paths are.
				Drop(editor, file, missing, dir, file, "/gone");
				Key(editor, Keys.S);
				sorted = Paths(editor);
				Gui.Call(editor, "listViewSourceList_ColumnClick", null, new ColumnClickEventArgs(0));
				reversed = Paths(editor);
				// After the reverse, item 0 is the file, so Delete confirmed with Yes removes it.
				Sources(editor).Items[0].Selected = true;
				Gui.Answer(() => Key(editor, Keys.Delete), Gui.Click("Yes"));
				ToolBar tools = Gui.Field<ToolBar>(editor, "toolBarSourceListOperations");
				// Toolbar button 1 confirmed with Yes leaves only the folder, so it removed both
				// paths that do not exist.
				Gui.Answer(() => Gui.Call(editor, "toolBarSourceListOperations_ButtonClick", null, new ToolBarButtonClickEventArgs(tools.Buttons[1])), Gui.Click("Yes"));
				Gui.Field<RadioButton>(editor, "radioButtonAll").Checked = true;
				Gui.Field<CheckBox>(editor, "checkBoxMirroring").Checked = true;
				Gui.Field<CheckBox>(editor, "checkBoxClassFullCopying").Checked = true;
				// The blank second line is dropped, as the ExcludeList check shows.
				Gui.Field<TextBox>(editor, "textBoxExcludeList").Lines = new[] { "/x", " " };
				Gui.Field<TextBox>(editor, "textBoxExcludeRegExpListForFile").Text = @"\.tmp$";
				Gui.Field<TextBox>(editor, "textBoxExcludeRegExpListForDirectory").Text = "cache";
				Gui.Field<TextBox>(editor, "textBoxIncludeRegExpListForFile").Text = @"\.txt$";
				Gui.Field<TextBox>(editor, "textBoxPatternName").Text = "renamed";
				Gui.Click("OK")(editor);
			});

			Assert.Equal(DialogResult.OK, result);
			// The sort puts the two missing paths first, then the folder, then the file; a click
			// on the first column reverses that.
			Assert.Equal(new[] { "/gone", missing, dir, file }, sorted);
			Assert.Equal(new[] { file, dir, missing, "/gone" }, reversed);
			Assert.Equal("/new", pattern.BaseDestinationPath);
			Assert.Equal(new object[] { dir }, pattern.SourcePathList.ToArray());
			Assert.Equal(RewriteMode.All, pattern.RewriteMode);
			Assert.True(pattern.Mirroring);
			Assert.True(pattern.ClassFullCopying);
			Assert.Equal(new object[] { "/x" }, pattern.ExcludeList.ToArray());
			Assert.Equal(new object[] { @"\.tmp$" }, pattern.ExcludeRegExpListForFile.ToArray());
			Assert.Equal(new object[] { "cache" }, pattern.ExcludeRegExpListForDirectory.ToArray());
			Assert.Equal(new object[] { @"\.txt$" }, pattern.IncludeRegExpListForFile.ToArray());
			Assert.Equal("renamed", pattern.Name);

			result = Edit(editor =>
			{
				Gui.Field<TextBox>(editor, "textBoxPatternName").Text = "cancelled";
				Gui.Click("Cancel")(editor);
			});
			Assert.Equal(DialogResult.Cancel, result);
			Assert.Equal("renamed", pattern.Name);
		}

		[Fact]
		public void FindMovesTheFocusInTheChosenDirection()
		{
			pattern.SourcePathList.AddRange(new[] { "/x/a", "/x/b", "/x/B", "/x/c" });
			var found = new List<int>();

			Edit(editor =>
			{
				ListView sources = Sources(editor);
				// Every find-next click records the index of the item the list focuses afterwards.
				Gui.Answer(() => Key(editor, Keys.F), find =>
				{
					Action next = () =>
					{
						Gui.Click("次を検索")(find);
						found.Add(sources.FocusedItem.Index);
					};
					// Nothing has the focus yet, so the first item is searched too.
					((FindReplaceDialog)find).TargetString = "a";
					// An Answer with no actions fails the test if this find opens any dialog.
					Gui.Answer(next);
					((FindReplaceDialog)find).TargetString = "b";
					next();
					// With case ignored, b also finds /x/B at index 2.
					next();
					Gui.Find<RadioButton>(find, r => r.Text.StartsWith("上へ")).Checked = true;
					// Searching up from index 2 goes back to /x/b at index 1.
					next();
					Gui.Find<CheckBox>(find, c => c.Text.StartsWith("大文字")).Checked = true;
					((FindReplaceDialog)find).TargetString = "B";
					Gui.Find<RadioButton>(find, r => r.Text.StartsWith("下へ")).Checked = true;
					// With case matching on, B skips /x/b and lands on /x/B at index 2.
					next();
					// Nothing below index 2 matches, so a message box opens, its text is kept and
					// the focus stays at 2.
					Gui.Answer(next, Gui.Read(seen, "OK"));
					Gui.Click("閉じる")(find);
				});
				Gui.Click("Cancel")(editor);
			});

			Assert.Equal(new[] { 0, 1, 2, 1, 2, 2 }, found);
			Assert.Equal(new[] { "最後まで検索しました" }, seen);
		}

		[Fact]
		public void ReplaceAllAsksForEachItemAndCountsTheReplacements()
		{
			pattern.SourcePathList.AddRange(new[] { "/X/a", "/x/b", "/x/c", "/x/d", "/y/e" });
			string[] afterCancel = null;
			var editorEnabled = new List<bool>();

			Edit(editor =>
			{
				Action<Form> replace = dialog =>
				{
					((FindReplaceDialog)dialog).TargetString = "x";
					((FindReplaceDialog)dialog).ReplaceString = "z";
					// With case ignored x matches the first four paths: the answers confirm /X/a,
					// refuse /x/b, then cover /x/c and /x/d at once, and the last reads the count
					// of three.
					Gui.Answer(() => Gui.Click("すべて置換")(dialog),
						Gui.Click("はい("), Gui.Click("いいえ"), Gui.Click("はい、以降全て"), Gui.Read(seen, "OK"));
				};
				Gui.Answer(() => Key(editor, Keys.R), replace);
				editorEnabled.Add(editor.Enabled);
				Gui.Answer(() => Key(editor, Keys.R), dialog =>
				{
					((FindReplaceDialog)dialog).ReplaceBeforeConfirm = true;
					((FindReplaceDialog)dialog).TargetString = "z";
					((FindReplaceDialog)dialog).ReplaceString = "w";
					// With ReplaceBeforeConfirm set, Yes turns /z/a into /w/a and Cancel on /z/c
					// ends the run, leaving /z/c and /z/d as they were with no count message.
					Gui.Answer(() => Gui.Click("すべて置換")(dialog), Gui.Click("はい("), Gui.Click("キャンセル"));
				});
				editorEnabled.Add(editor.Enabled);
				afterCancel = Paths(editor);
				Gui.Click("OK")(editor);
			});

			Assert.Equal(new[] { "3個のアイテムを置換しました" }, seen);
			Assert.Equal(new[] { "/w/a", "/x/b", "/z/c", "/z/d", "/y/e" }, afterCancel);
			// Replace all hides the dialog; the editor must work again afterwards.
			Assert.Equal(new[] { true, true }, editorEnabled);
		}
	}
}
