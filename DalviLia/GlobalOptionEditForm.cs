/*
 * A modal dialog that edits one GlobalOption object directly. The constructor stores the caller's
 * option and copies its fields into the controls with LoadOption. The OK handler runs SaveOption,
 * which writes the control values back into that same object. The pattern directory can be typed,
 * dropped from the shell when the drop is an existing directory, or picked with a folder browser.
 * The three confirmation flags map to list positions 0 to 2, and the log size is typed or picked
 * as free text.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using DalviLia.Common;

namespace DalviLia
{
	/// <summary>
	/// Edits the given GlobalOption in place. Values are loaded into the controls at construction
	/// and written back only by OK; Cancel leaves the option untouched.
	/// </summary>
	public class GlobalOptionEditForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox textBoxDefaultPatternDirectory;
		private System.Windows.Forms.Label labelDefaultPatternDirectory;
		private System.Windows.Forms.CheckedListBox checkedListBoxConfirmations;
		private System.Windows.Forms.Label labelConfirmations;
		private System.Windows.Forms.Panel panelOKCancel;
		private System.Windows.Forms.Button buttonOK;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Button buttonSelectDefaultPatternDirectory;
		private System.Windows.Forms.Label labelLogSize;
		private System.Windows.Forms.ComboBox comboBoxLogSize;

		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// This is the reference passed to the constructor. SaveOption writes into it, so the
		/// caller reads the new values from its own object after OK.
		/// </summary>
		DalviLia.Common.GlobalOption currentOption;

		/// <summary>
		/// Used by the designer and by the public constructor, which requires an option.
		/// </summary>
		private GlobalOptionEditForm()
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();
		}
		
		/// <summary>
		/// Chaining to the private constructor builds the controls first, so LoadOption has
		/// controls to fill.
		/// </summary>
		public GlobalOptionEditForm(GlobalOption option):this()
		{
			if (option == null)
			{
				throw new System.ArgumentException("option == null");
			}

			this.currentOption = option;

			this.LoadOption(currentOption);
		}

		/// <summary>
		/// 使用されているリソースに後処理を実行します。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows フォーム デザイナで生成されたコード
		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GlobalOptionEditForm));
			this.textBoxDefaultPatternDirectory = new System.Windows.Forms.TextBox();
			this.labelDefaultPatternDirectory = new System.Windows.Forms.Label();
			this.checkedListBoxConfirmations = new System.Windows.Forms.CheckedListBox();
			this.labelConfirmations = new System.Windows.Forms.Label();
			this.panelOKCancel = new System.Windows.Forms.Panel();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonOK = new System.Windows.Forms.Button();
			this.buttonSelectDefaultPatternDirectory = new System.Windows.Forms.Button();
			this.labelLogSize = new System.Windows.Forms.Label();
			this.comboBoxLogSize = new System.Windows.Forms.ComboBox();
			this.panelOKCancel.SuspendLayout();
			this.SuspendLayout();
			// 
			// textBoxDefaultPatternDirectory
			// 
			this.textBoxDefaultPatternDirectory.AllowDrop = true;
			this.textBoxDefaultPatternDirectory.Location = new System.Drawing.Point(120, 16);
			this.textBoxDefaultPatternDirectory.Name = "textBoxDefaultPatternDirectory";
			this.textBoxDefaultPatternDirectory.Size = new System.Drawing.Size(336, 19);
			this.textBoxDefaultPatternDirectory.TabIndex = 1;
			this.textBoxDefaultPatternDirectory.Text = "textBox1";
			this.textBoxDefaultPatternDirectory.DragEnter += new System.Windows.Forms.DragEventHandler(this.textBoxDefaultPatternDirectory_DragEnter);
			this.textBoxDefaultPatternDirectory.DragDrop += new System.Windows.Forms.DragEventHandler(this.textBoxDefaultPatternDirectory_DragDrop);
			// 
			// labelDefaultPatternDirectory
			// 
			this.labelDefaultPatternDirectory.Location = new System.Drawing.Point(8, 16);
			this.labelDefaultPatternDirectory.Name = "labelDefaultPatternDirectory";
			this.labelDefaultPatternDirectory.Size = new System.Drawing.Size(100, 23);
			this.labelDefaultPatternDirectory.TabIndex = 0;
			this.labelDefaultPatternDirectory.Text = "パターン保存先";
			// 
			// checkedListBoxConfirmations
			// 
			this.checkedListBoxConfirmations.CheckOnClick = true;
			this.checkedListBoxConfirmations.Items.AddRange(new object[] {
																			 "バックアップの前",
																			 "パターンを閉じる または削除する時",
																			 "バックアップアイテム削除時"});
			this.checkedListBoxConfirmations.Location = new System.Drawing.Point(8, 96);
			this.checkedListBoxConfirmations.Name = "checkedListBoxConfirmations";
			this.checkedListBoxConfirmations.Size = new System.Drawing.Size(560, 60);
			this.checkedListBoxConfirmations.TabIndex = 4;
			// 
			// labelConfirmations
			// 
			this.labelConfirmations.Location = new System.Drawing.Point(8, 64);
			this.labelConfirmations.Name = "labelConfirmations";
			this.labelConfirmations.Size = new System.Drawing.Size(80, 24);
			this.labelConfirmations.TabIndex = 3;
			this.labelConfirmations.Text = "確認";
			// 
			// panelOKCancel
			// 
			this.panelOKCancel.Controls.Add(this.buttonCancel);
			this.panelOKCancel.Controls.Add(this.buttonOK);
			this.panelOKCancel.Location = new System.Drawing.Point(8, 213);
			this.panelOKCancel.Name = "panelOKCancel";
			this.panelOKCancel.Size = new System.Drawing.Size(560, 48);
			this.panelOKCancel.TabIndex = 7;
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.Location = new System.Drawing.Point(352, 16);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(75, 23);
			this.buttonCancel.TabIndex = 1;
			this.buttonCancel.Text = "&Cancel";
			// 
			// buttonOK
			// 
			this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.buttonOK.Location = new System.Drawing.Point(128, 16);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.Size = new System.Drawing.Size(75, 23);
			this.buttonOK.TabIndex = 0;
			this.buttonOK.Text = "&OK";
			this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
			// 
			// buttonSelectDefaultPatternDirectory
			// 
			this.buttonSelectDefaultPatternDirectory.Location = new System.Drawing.Point(480, 16);
			this.buttonSelectDefaultPatternDirectory.Name = "buttonSelectDefaultPatternDirectory";
			this.buttonSelectDefaultPatternDirectory.Size = new System.Drawing.Size(75, 23);
			this.buttonSelectDefaultPatternDirectory.TabIndex = 2;
			this.buttonSelectDefaultPatternDirectory.Text = "選択(&B)";
			this.buttonSelectDefaultPatternDirectory.Click += new System.EventHandler(this.buttonSelectDefaultPatternDirectory_Click);
			// 
			// labelLogSize
			// 
			this.labelLogSize.AutoSize = true;
			this.labelLogSize.Location = new System.Drawing.Point(6, 178);
			this.labelLogSize.Name = "labelLogSize";
			this.labelLogSize.Size = new System.Drawing.Size(184, 12);
			this.labelLogSize.TabIndex = 5;
			this.labelLogSize.Text = "ログサイズ (最小10KB～最大100KB)";
			// 
			// comboBoxLogSize
			// 
			this.comboBoxLogSize.FormattingEnabled = true;
			this.comboBoxLogSize.ImeMode = System.Windows.Forms.ImeMode.Disable;
			this.comboBoxLogSize.Items.AddRange(new object[] {
																 "10",
																 "30",
																 "50",
																 "80",
																 "100"});
			this.comboBoxLogSize.Location = new System.Drawing.Point(223, 178);
			this.comboBoxLogSize.Name = "comboBoxLogSize";
			this.comboBoxLogSize.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.comboBoxLogSize.Size = new System.Drawing.Size(121, 20);
			this.comboBoxLogSize.TabIndex = 6;
			// 
			// GlobalOptionEditForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 12);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(576, 269);
			this.Controls.Add(this.comboBoxLogSize);
			this.Controls.Add(this.labelLogSize);
			this.Controls.Add(this.buttonSelectDefaultPatternDirectory);
			this.Controls.Add(this.panelOKCancel);
			this.Controls.Add(this.labelConfirmations);
			this.Controls.Add(this.checkedListBoxConfirmations);
			this.Controls.Add(this.labelDefaultPatternDirectory);
			this.Controls.Add(this.textBoxDefaultPatternDirectory);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "GlobalOptionEditForm";
			this.Text = "グローバルオプション";
			this.panelOKCancel.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void LoadOption(DalviLia.Common.GlobalOption option)
		{
			if (option == null)
			{
				throw new System.ArgumentException("option == null");
			}

			// Check indices 0 to 2 map to ConfirmBeforeBackup, ConfirmBeforeDeletePatterns and
			// ConfirmBeforeDeleteSourceItems, in the item order set in InitializeComponent.
			// Reordering those items means changing both LoadOption and SaveOption.
			for (int i = 0 ; i < this.checkedListBoxConfirmations.Items.Count ; i++)
			{
				// This clears every item, including any past index 2, which the three
				// SetItemChecked calls below never touch.
				this.checkedListBoxConfirmations.SetItemCheckState(i , CheckState.Unchecked);
			}

			// This overwrites the designer's placeholder text, so the placeholder never shows once
			// an option has been loaded.
			this.textBoxDefaultPatternDirectory.Text                 = option.DefaultPatternDirectory;
			this.checkedListBoxConfirmations.SetItemChecked(0, option.ConfirmBeforeBackup);
			this.checkedListBoxConfirmations.SetItemChecked(1, option.ConfirmBeforeDeletePatterns);
			this.checkedListBoxConfirmations.SetItemChecked(2, option.ConfirmBeforeDeleteSourceItems);
			// The combo box accepts free text, so a stored value not in the list still shows.
			this.comboBoxLogSize.Text                                = option.LogSize.ToString();

		}

		private void SaveOption(GlobalOption option)
		{
			if (option == null)
			{
				throw new System.ArgumentException("option == null");
			}

			// The text is stored as typed, with no check that the directory exists. Only drag-drop
			// checks for a directory.
			option.DefaultPatternDirectory       = this.textBoxDefaultPatternDirectory.Text;
			option.ConfirmBeforeBackup           = this.checkedListBoxConfirmations.GetItemChecked(0);
			option.ConfirmBeforeDeletePatterns   = this.checkedListBoxConfirmations.GetItemChecked(1);
			option.ConfirmBeforeDeleteSourceItems= this.checkedListBoxConfirmations.GetItemChecked(2);

			// Only a failed conversion falls back to 30. For example, "abc" or an empty box stores
			// 30, while "50" stores 50.
			try
			{
				option.LogSize = Convert.ToInt32(this.comboBoxLogSize.Text);
			}
			catch
			{
				option.LogSize = GlobalOption.DEFAULT_LOG_SIZE;
			}
		}

		/// <summary>
		/// The button's DialogResult closes the form after this handler, so the save completes
		/// first.
		/// </summary>
		private void buttonOK_Click(object sender, System.EventArgs e)
		{
			this.SaveOption(this.currentOption);
		}

		private void textBoxDefaultPatternDirectory_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// Any file drop is accepted here; the directory check happens on drop.
			if (e.Data.GetDataPresent(DataFormats.FileDrop))
			{
				// This only lets the cursor show that a drop is allowed. Whether the text changes
				// is decided in the DragDrop handler.
				e.Effect = DragDropEffects.All;
			}
			else
			{
				e.Effect = DragDropEffects.None;
			}
		}

		/// <summary>
		/// Only the first dropped path is used, and only if it is an existing directory. Files are
		/// ignored.
		/// </summary>
		private void textBoxDefaultPatternDirectory_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// With FileDrop format the data is an array of full paths, one for each dragged item.
			string[] files = (string[])e.Data.GetData(DataFormats.FileDrop, false);
			// The length test keeps an empty array from being indexed. Directory.Exists returns
			// false for a file or a missing path, so in those cases the text stays as it was.
			if (1 <= files.Length && Directory.Exists(files[0]))
			{
				this.textBoxDefaultPatternDirectory.Text = files[0];
			}
		}

		private void buttonSelectDefaultPatternDirectory_Click(object sender, System.EventArgs e)
		{
			using (FolderBrowserDialog dialog = new FolderBrowserDialog())
			{
				dialog.ShowNewFolderButton = true;
				// Passing this makes the form the browser's owner. If the browser is cancelled,
				// the text box keeps its previous value.
				if (dialog.ShowDialog(this) == DialogResult.OK)
				{
					this.textBoxDefaultPatternDirectory.Text = dialog.SelectedPath;
				}
			}
		}
	}
}
