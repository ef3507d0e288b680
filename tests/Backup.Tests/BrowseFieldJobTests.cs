/*
 * Tests the BrowseField control on a shown form. One test checks how each caption style sizes the
 * labels and panels, read through private fields. The other drives the picture's click handler and
 * the text box's drop handler and answers the dialogs they open. Every Text change is recorded in
 * changes, so the last check fixes the order and number of changes. Each test gets its own
 * TestFolder and host form and disposes of them afterwards.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Xunit;
using Field = BrowseField.BrowseField;

namespace Backup.Tests
{
	/// <summary>
	/// The BrowseField control hosted in a form, as the example does.
	/// </summary>
	public class BrowseFieldJobTests : IDisposable
	{
		private readonly TestFolder folder = new TestFolder();
		private readonly Form host = new Form();
		private readonly Field field = new Field();
		private readonly List<string> changes = new List<string>();

		public BrowseFieldJobTests()
		{
			field.Caption = "Source";
			// Records the sender's Text on each change, in order.
			field.TextChanged += (sender, e) => changes.Add(((Control)sender).Text);
			host.Controls.Add(field);
			host.Show();
		}

		public void Dispose()
		{
			host.Close();
			folder.Dispose();
		}

		[Fact]
		public void CaptionStylesPlaceTheCaption()
		{
			// Left style: the left label shows, the top panel has height 0, and the indent is as
			// wide as the left label.
			field.CaptionStyle = Field.CaptionStyles.Left;
			Assert.True(Gui.Field<Label>(field, "_LabelLeft").Visible);
			Assert.Equal(0, Gui.Field<Panel>(field, "_PanelTop").Height);
			Assert.Equal(Gui.Field<Label>(field, "_LabelLeft").Width, Gui.Field<Panel>(field, "_PanelIndent").Width);

			// OutDent is set before the style so that the indent takes its 30.
			field.OutDent = 30;
			field.CaptionStyle = Field.CaptionStyles.OutDent;
			Assert.True(Gui.Field<Label>(field, "_LabelTop").Visible);
			Assert.False(Gui.Field<Label>(field, "_LabelLeft").Visible);
			Assert.Equal(30, Gui.Field<Panel>(field, "_PanelIndent").Width);

			field.CaptionStyle = Field.CaptionStyles.Top;
			Assert.Equal(0, Gui.Field<Panel>(field, "_PanelIndent").Width);
			Assert.Equal(Gui.Field<Label>(field, "_LabelTop").Height, Gui.Field<Panel>(field, "_PanelTop").Height);
		}

		private void ClickPicture(Action<Form> answer)
		{
			Gui.Answer(() => Gui.Call(field, "PictureBox1_Click", null, EventArgs.Empty), answer);
		}

		[Fact]
		public void ThePictureBrowsesByTypeAndADropFillsTheText()
		{
			string dir = folder.Dir("chosen");
			// With the default browse type, OK accepts the initial folder, so Text becomes dir.
			field.InitialDirectoy = dir;
			ClickPicture(Gui.Click("OK"));
			Assert.Equal(dir, field.Text);

			string file = folder.Write("a.txt", "a");
			field.BrowseType = Field.BrowseTypes.File;
			ClickPicture(dialog =>
			{
				// The file name is typed into the dialog's editable combo box; drop-down-list ones
				// are skipped.
				Gui.Find<ComboBox>(dialog, c => c.DropDownStyle != ComboBoxStyle.DropDownList).Text = file;
				Gui.Click("Open")(dialog);
			});
			Assert.Equal(file, field.Text);

			// Cancel leaves Text as it was, so no change is recorded.
			ClickPicture(Gui.Click("Cancel"));
			Assert.Equal(file, field.Text);

			field.FilenameOnly = true;
			// Two paths are dropped; the asserted list shows "/x" first and then "b.txt" twice,
			// with the second path cut to its file name.
			Gui.Call(field, "TextBox1_DragDrop", null,
				new DragEventArgs(new DataObject(DataFormats.FileDrop, new[] { "/x", @"C:\data\b.txt" }), 0, 0, 0, DragDropEffects.All, DragDropEffects.All));
			Assert.Equal("b.txt", field.Text);
			Assert.Equal("b.txt", field.FileName);
			Assert.Equal(new[] { dir, file, "/x", "b.txt", "b.txt" }, changes);
		}
	}
}
