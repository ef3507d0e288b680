/*
 * Opens a window with three BrowseField controls, one for each caption style, and a label that
 * shows the text of whichever field last raised TextChanged. The constructor places each field
 * through Add, then switches the second and third fields to file browsing and the third to file
 * names only.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BrowseFieldExample
{
	/// <summary>
	/// Hosts a BrowseField in each caption style; the label below shows each TextChanged.
	/// </summary>
	public class ExampleForm : Form
	{
		public readonly BrowseField.BrowseField FolderField = new BrowseField.BrowseField();
		public readonly BrowseField.BrowseField FileField = new BrowseField.BrowseField();
		public readonly BrowseField.BrowseField NameField = new BrowseField.BrowseField();
		public readonly Label Changed = new Label();

		public ExampleForm()
		{
			Text = "BrowseField example";
			ClientSize = new Size(420, 200);
			Add(FolderField, "Folder (Top)", BrowseField.BrowseField.CaptionStyles.Top, 10);
			Add(FileField, "File (Left)", BrowseField.BrowseField.CaptionStyles.Left, 60);
			FileField.BrowseType = BrowseField.BrowseField.BrowseTypes.File;
			Add(NameField, "File name only (OutDent)", BrowseField.BrowseField.CaptionStyles.OutDent, 100);
			NameField.BrowseType = BrowseField.BrowseField.BrowseTypes.File;
			NameField.FilenameOnly = true;
			Changed.SetBounds(10, 160, 400, 20);
			Controls.Add(Changed);
		}

		private void Add(BrowseField.BrowseField field, string caption, BrowseField.BrowseField.CaptionStyles style, int top)
		{
			field.Caption = caption;
			field.CaptionStyle = style;
			field.SetBounds(10, top, 400, 40);
			field.InitialDirectoy = Environment.CurrentDirectory;
			// All three fields share this one label, so it shows only the most recent change. The
			// sender is cast to Control to read the changed field's Text.
			field.TextChanged += (sender, e) => Changed.Text = "TextChanged: " + ((Control)sender).Text;
			Controls.Add(field);
		}

		/// <summary>
		/// Windows Forms needs a single-threaded apartment for its clipboard, drag and drop and
		/// shell dialogs.
		/// </summary>
		[STAThread]
		public static void Main()
		{
			Application.Run(new ExampleForm());
		}
	}
}
