/*
 * Shows a Windows Forms dialog for one BackupUnit's settings: shutdown, process priority, pre- and
 * post-run commands, the backup patterns and an optional base destination path. The public
 * constructor checks its arguments and then calls SetUp, which loads every pattern file from
 * option.DefaultPatternDirectory into the checked list. The OK handler calls TearDown, which
 * copies the state of the controls into the unit. BackupUnit itself is a plain holder of these
 * values, with no checks in its setters.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;

using Velnelia.Backup;
using Velnelia.Collections.Specialized;
using Velnelia.Diagnostics;
using Velnelia.IO;
using DalviLia.Common;

namespace FenveTix
{
	/// <summary>
	/// Edits the BackupUnit passed in, only when OK is clicked. Cancel leaves the unit untouched.
	/// </summary>
	public class BackupUnitComposeDialog : Form
	{
		/// <summary>
		/// Set once by the public constructor; only TearDown writes to it.
		/// </summary>
		private BackupUnit backupUnit;
		/// <summary>
		/// Read only by SetUp, for the pattern directory.
		/// </summary>
		private GlobalOption option;
		
		private IContainer components;
		private GroupBox groupBoxProcessPriority;
		private GroupBox groupBoxNeedShutDown;
		private GroupBox groupBoxBaseDestinationPath;
		private RadioButton radioButtonProcessPriorityBelowNormal;
		private RadioButton radioButtonProcessPriorityHigh;
		private RadioButton radioButtonProcessPriorityNormal;
		private RadioButton radioButtonProcessPriorityAboveNormal;
		private ComboBox comboBoxBaseDestinationPath;
		private Button buttonBaseDestinationPathDialog;
		private RadioButton radioButtonShutDownFalse;
		private GroupBox groupBoxPatterns;
		private RadioButton radioButtonShutDownTrue;
		private CheckedListBox checkedListBoxPatterns;
		private Panel panelPrePostExecuteProcess;
		private GroupBox groupBoxPreExecuteProcess;
		private GroupBox groupBoxPostExecuteProcess;
		private TextBox textBoxPreExecuteProcess;
		private CheckBox checkBoxPreExecuteProcess;
		private TextBox textBoxPostExecuteProcess;
		private CheckBox checkBoxPostExecuteProcess;
		private CheckBox checkBoxChangeBaseDestinationPath;
		private Velnelia.Windows.Forms.OKCancelPanel okCancelPanel;
		
		/// <summary>
		/// Only builds the controls; the public constructor chains to it, and the fields stay null
		/// if this runs alone.
		/// </summary>
		private BackupUnitComposeDialog()
		{
			InitializeComponent();
		}

		/// <summary>
		/// The controls are built by this() before the arguments are checked.
		/// </summary>
		public BackupUnitComposeDialog(BackupUnit backupUnit, GlobalOption option)
			: this()
		{
			if (backupUnit == null) {
				throw new ArgumentNullException("backupUnit");
			}
			this.backupUnit = backupUnit;
			
			if (option == null) {
				throw new ArgumentNullException("option");
			}
			this.option = option;
			
			// Must follow the null checks, since SetUp reads option.
			SetUp();
		}

		/// <summary>
		/// Nothing here reads the unit's earlier values, so shutdown and priority are overwritten
		/// with whatever the controls show, which are the InitializeComponent defaults if
		/// untouched.
		/// </summary>
		private void TearDown()
		{
			// シャットダウンのオン/オフ
			backupUnit.NeedShutDown = radioButtonShutDownTrue.Checked;
			
			// Failures are only written to the console, as for the command line's switches: a
			// command that can't be parsed stays unset, and the other one and the remaining
			// settings are still applied.
			try {
				SetPreExecuteProcessStartInfo();
			} catch (Exception ex) {
				Console.WriteLine(ex.Message);
			}
			try {
				SetPostExecuteProcessStartInfo();
			} catch (Exception ex) {
				Console.WriteLine(ex.Message);
			}
			
			// アクティブなプロセス優先度
			for (int i = 0; i <= (int)ProcessPriority.High; i++) {
				// The index depends on the Controls.Add order in InitializeComponent: 0
				// BelowNormal, 1 Normal, 2 AboveNormal, 3 High. Reordering those calls changes the
				// priority that is passed on, and a non-RadioButton child makes this cast throw.
				RadioButton rb = (RadioButton)groupBoxProcessPriority.Controls[i];
				if (rb.Checked) {
					// シリアル化できないPriorityClassは使わない
					// http://msdn.microsoft.com/ja-jp/library/system.diagnostics.processstartinfo.aspx
					DalviLiaCommandLine.SetProcessPriority(backupUnit, i);
					// Radio buttons in one group exclude each other, so the first checked one is
					// the only one. If none is checked, the priority is left unchanged.
					break;
				}
			}
			
			// checkedListBoxPatternsをチェックし、バックアップ先を取得
			// The checked patterns replace the unit's list, so OK on a unit composed before does
			// not add them twice.
			backupUnit.BackupPatterns.Clear();
			// These are the same objects SetUp created, so the base path set below lands on the
			// items in the list.
			foreach (BackupPattern pattern in checkedListBoxPatterns.CheckedItems) {
				backupUnit.BackupPatterns.Add(pattern);
			}

			// BackupPatternのBaseDestinatinPathを変更する
			if (checkBoxChangeBaseDestinationPath.Checked) {
				// The path goes to every checked pattern. The combo text is used as typed, even if
				// it is empty.
				foreach (BackupPattern bk in backupUnit.BackupPatterns) {
					// For example, with the box ticked and C:\Bak typed, each of three checked
					// patterns gets C:\Bak. With it unticked, each keeps the path it already had.
					bk.BaseDestinationPath = comboBoxBaseDestinationPath.Text;
				}
			}
		}

		private void SetPreExecuteProcessStartInfo()
		{
			// When unchecked, the existing start info is left as it was rather than set to null.
			if (checkBoxPreExecuteProcess.Checked) {
				// Exceptions from parsing the text reach the catch in TearDown.
				backupUnit.PreExecuteProcessStartInfo = Velnelia.Diagnostics.Utility
					.CreateProcessStartInfo(textBoxPreExecuteProcess.Text);
			}
		}
		private void SetPostExecuteProcessStartInfo()
		{
			// Same rule as the pre-run command: unchecked keeps the current value.
			if (checkBoxPostExecuteProcess.Checked) {
				backupUnit.PostExecuteProcessStartInfo = Velnelia.Diagnostics.Utility
					.CreateProcessStartInfo(textBoxPostExecuteProcess.Text);
			}
		}

		private void SetUp()
		{
			// An empty list gives an empty checklist, and OK then leaves the unit with no
			// patterns.
			StringList patternFileList = DalviLia.Common.Utility.GetPatternFileList(option.DefaultPatternDirectory);
			BackupPattern pattern;
			// Every pattern file starts checked. A file that fails to load throws out of the
			// constructor.
			foreach (string file in patternFileList) {
				pattern = new BackupPattern();
				pattern.LoadFromFile(file);
				// The list shows each pattern through its ToString.
				checkedListBoxPatterns.Items.Add(pattern, CheckState.Checked);
			}
		}
		

		void okCancelPanel_OKButtonClick(object sender, EventArgs e)
		{
			// Exceptions other than the ones TearDown catches, such as an invalid cast in the
			// priority loop, propagate out of this handler.
			TearDown();
		}
		void buttonBaseDestinationPathDialog_Click(object sender, EventArgs e)
		{
			using (FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog()) {
				folderBrowserDialog.Description = "保存先";			
				if (folderBrowserDialog.ShowDialog(this) == DialogResult.OK) {
					// Picking a folder does not tick the change box, so the path is used only if
					// the user ticks it too.
					comboBoxBaseDestinationPath.Text = folderBrowserDialog.SelectedPath;
				}			
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Normal priority and no shutdown are checked here, and these are what OK applies if the
		/// user changes nothing.
		/// </summary>
		private void InitializeComponent()
		{
			this.groupBoxProcessPriority = new GroupBox();
			this.radioButtonProcessPriorityBelowNormal = new RadioButton();
			this.radioButtonProcessPriorityNormal = new RadioButton();
			this.radioButtonProcessPriorityAboveNormal = new RadioButton();
			this.radioButtonProcessPriorityHigh = new RadioButton();
			this.groupBoxNeedShutDown = new GroupBox();
			this.radioButtonShutDownTrue = new RadioButton();
			this.radioButtonShutDownFalse = new RadioButton();
			this.groupBoxBaseDestinationPath = new GroupBox();
			this.checkBoxChangeBaseDestinationPath = new CheckBox();
			this.comboBoxBaseDestinationPath = new ComboBox();
			this.buttonBaseDestinationPathDialog = new Button();
			this.groupBoxPatterns = new GroupBox();
			this.checkedListBoxPatterns = new CheckedListBox();
			this.panelPrePostExecuteProcess = new Panel();
			this.groupBoxPreExecuteProcess = new GroupBox();
			this.textBoxPreExecuteProcess = new TextBox();
			this.checkBoxPreExecuteProcess = new CheckBox();
			this.groupBoxPostExecuteProcess = new GroupBox();
			this.textBoxPostExecuteProcess = new TextBox();
			this.checkBoxPostExecuteProcess = new CheckBox();
			this.okCancelPanel = new Velnelia.Windows.Forms.OKCancelPanel();
			this.groupBoxProcessPriority.SuspendLayout();
			this.groupBoxNeedShutDown.SuspendLayout();
			this.groupBoxBaseDestinationPath.SuspendLayout();
			this.groupBoxPatterns.SuspendLayout();
			this.panelPrePostExecuteProcess.SuspendLayout();
			this.groupBoxPreExecuteProcess.SuspendLayout();
			this.groupBoxPostExecuteProcess.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBoxProcessPriority
			// 
			this.groupBoxProcessPriority.Controls.Add(this.radioButtonProcessPriorityBelowNormal);
			this.groupBoxProcessPriority.Controls.Add(this.radioButtonProcessPriorityNormal);
			this.groupBoxProcessPriority.Controls.Add(this.radioButtonProcessPriorityAboveNormal);
			this.groupBoxProcessPriority.Controls.Add(this.radioButtonProcessPriorityHigh);
			this.groupBoxProcessPriority.Location = new Point(12, 12);
			this.groupBoxProcessPriority.Name = "groupBoxProcessPriority";
			this.groupBoxProcessPriority.Size = new Size(114, 119);
			this.groupBoxProcessPriority.TabIndex = 0;
			this.groupBoxProcessPriority.TabStop = false;
			this.groupBoxProcessPriority.Text = "プロセス優先度";
			// 
			// radioButtonProcessPriorityBelowNormal
			// 
			this.radioButtonProcessPriorityBelowNormal.AutoSize = true;
			this.radioButtonProcessPriorityBelowNormal.Location = new Point(15, 84);
			this.radioButtonProcessPriorityBelowNormal.Name = "radioButtonProcessPriorityBelowNormal";
			this.radioButtonProcessPriorityBelowNormal.Size = new Size(86, 16);
			this.radioButtonProcessPriorityBelowNormal.TabIndex = 3;
			this.radioButtonProcessPriorityBelowNormal.Text = "通常以下(&K)";
			this.radioButtonProcessPriorityBelowNormal.UseVisualStyleBackColor = true;
			// 
			// radioButtonProcessPriorityNormal
			// 
			this.radioButtonProcessPriorityNormal.AutoSize = true;
			this.radioButtonProcessPriorityNormal.Checked = true;
			this.radioButtonProcessPriorityNormal.Location = new Point(15, 62);
			this.radioButtonProcessPriorityNormal.Name = "radioButtonProcessPriorityNormal";
			this.radioButtonProcessPriorityNormal.Size = new Size(62, 16);
			this.radioButtonProcessPriorityNormal.TabIndex = 2;
			this.radioButtonProcessPriorityNormal.TabStop = true;
			this.radioButtonProcessPriorityNormal.Text = "通常(&J)";
			this.radioButtonProcessPriorityNormal.UseVisualStyleBackColor = true;
			// 
			// radioButtonProcessPriorityAboveNormal
			// 
			this.radioButtonProcessPriorityAboveNormal.AutoSize = true;
			this.radioButtonProcessPriorityAboveNormal.Location = new Point(15, 40);
			this.radioButtonProcessPriorityAboveNormal.Name = "radioButtonProcessPriorityAboveNormal";
			this.radioButtonProcessPriorityAboveNormal.Size = new Size(82, 16);
			this.radioButtonProcessPriorityAboveNormal.TabIndex = 1;
			this.radioButtonProcessPriorityAboveNormal.Text = "通常以上(&I)";
			this.radioButtonProcessPriorityAboveNormal.UseVisualStyleBackColor = true;
			// 
			// radioButtonProcessPriorityHigh
			// 
			this.radioButtonProcessPriorityHigh.AutoSize = true;
			this.radioButtonProcessPriorityHigh.Location = new Point(15, 18);
			this.radioButtonProcessPriorityHigh.Name = "radioButtonProcessPriorityHigh";
			this.radioButtonProcessPriorityHigh.Size = new Size(51, 16);
			this.radioButtonProcessPriorityHigh.TabIndex = 0;
			this.radioButtonProcessPriorityHigh.Text = "高(&H)";
			this.radioButtonProcessPriorityHigh.UseVisualStyleBackColor = true;
			// 
			// groupBoxNeedShutDown
			// 
			this.groupBoxNeedShutDown.Controls.Add(this.radioButtonShutDownTrue);
			this.groupBoxNeedShutDown.Controls.Add(this.radioButtonShutDownFalse);
			this.groupBoxNeedShutDown.Location = new Point(132, 12);
			this.groupBoxNeedShutDown.Name = "groupBoxNeedShutDown";
			this.groupBoxNeedShutDown.Size = new Size(90, 119);
			this.groupBoxNeedShutDown.TabIndex = 1;
			this.groupBoxNeedShutDown.TabStop = false;
			this.groupBoxNeedShutDown.Text = "シャットダウン";
			// 
			// radioButtonShutDownTrue
			// 
			this.radioButtonShutDownTrue.AutoSize = true;
			this.radioButtonShutDownTrue.Location = new Point(17, 18);
			this.radioButtonShutDownTrue.Name = "radioButtonShutDownTrue";
			this.radioButtonShutDownTrue.Size = new Size(59, 16);
			this.radioButtonShutDownTrue.TabIndex = 0;
			this.radioButtonShutDownTrue.TabStop = true;
			this.radioButtonShutDownTrue.Text = "する(&W)";
			this.radioButtonShutDownTrue.UseVisualStyleBackColor = true;
			// 
			// radioButtonShutDownFalse
			// 
			this.radioButtonShutDownFalse.AutoSize = true;
			this.radioButtonShutDownFalse.Checked = true;
			this.radioButtonShutDownFalse.Location = new Point(17, 40);
			this.radioButtonShutDownFalse.Name = "radioButtonShutDownFalse";
			this.radioButtonShutDownFalse.Size = new Size(67, 16);
			this.radioButtonShutDownFalse.TabIndex = 1;
			this.radioButtonShutDownFalse.TabStop = true;
			this.radioButtonShutDownFalse.Text = "しない(&X)";
			this.radioButtonShutDownFalse.UseVisualStyleBackColor = true;
			// 
			// groupBoxBaseDestinationPath
			// 
			this.groupBoxBaseDestinationPath.Controls.Add(this.checkBoxChangeBaseDestinationPath);
			this.groupBoxBaseDestinationPath.Controls.Add(this.comboBoxBaseDestinationPath);
			this.groupBoxBaseDestinationPath.Controls.Add(this.buttonBaseDestinationPathDialog);
			this.groupBoxBaseDestinationPath.Location = new Point(232, 14);
			this.groupBoxBaseDestinationPath.Name = "groupBoxBaseDestinationPath";
			this.groupBoxBaseDestinationPath.Size = new Size(415, 117);
			this.groupBoxBaseDestinationPath.TabIndex = 2;
			this.groupBoxBaseDestinationPath.TabStop = false;
			this.groupBoxBaseDestinationPath.Text = "保存先";
			// 
			// checkBoxChangeBaseDestinationPath
			// 
			this.checkBoxChangeBaseDestinationPath.AutoSize = true;
			this.checkBoxChangeBaseDestinationPath.Location = new Point(23, 28);
			this.checkBoxChangeBaseDestinationPath.Name = "checkBoxChangeBaseDestinationPath";
			this.checkBoxChangeBaseDestinationPath.Size = new Size(82, 16);
			this.checkBoxChangeBaseDestinationPath.TabIndex = 0;
			this.checkBoxChangeBaseDestinationPath.Text = "指定する(&S)";
			this.checkBoxChangeBaseDestinationPath.UseVisualStyleBackColor = true;
			// 
			// comboBoxBaseDestinationPath
			// 
			this.comboBoxBaseDestinationPath.FormattingEnabled = true;
			this.comboBoxBaseDestinationPath.Location = new Point(23, 56);
			this.comboBoxBaseDestinationPath.Name = "comboBoxBaseDestinationPath";
			this.comboBoxBaseDestinationPath.Size = new Size(374, 20);
			this.comboBoxBaseDestinationPath.TabIndex = 2;
			// 
			// buttonBaseDestinationPathDialog
			// 
			this.buttonBaseDestinationPathDialog.Location = new Point(322, 27);
			this.buttonBaseDestinationPathDialog.Name = "buttonBaseDestinationPathDialog";
			this.buttonBaseDestinationPathDialog.Size = new Size(75, 23);
			this.buttonBaseDestinationPathDialog.TabIndex = 1;
			this.buttonBaseDestinationPathDialog.Text = "選択(&B)";
			this.buttonBaseDestinationPathDialog.UseVisualStyleBackColor = true;
			this.buttonBaseDestinationPathDialog.Click += new EventHandler(this.buttonBaseDestinationPathDialog_Click);
			// 
			// groupBoxPatterns
			// 
			this.groupBoxPatterns.Controls.Add(this.checkedListBoxPatterns);
			this.groupBoxPatterns.Location = new Point(12, 309);
			this.groupBoxPatterns.Name = "groupBoxPatterns";
			this.groupBoxPatterns.Size = new Size(607, 175);
			this.groupBoxPatterns.TabIndex = 4;
			this.groupBoxPatterns.TabStop = false;
			this.groupBoxPatterns.Text = "パターン(&P)";
			// 
			// checkedListBoxPatterns
			// 
			this.checkedListBoxPatterns.CheckOnClick = true;
			this.checkedListBoxPatterns.FormattingEnabled = true;
			this.checkedListBoxPatterns.Location = new Point(15, 18);
			this.checkedListBoxPatterns.Name = "checkedListBoxPatterns";
			this.checkedListBoxPatterns.Size = new Size(560, 144);
			this.checkedListBoxPatterns.TabIndex = 0;
			// 
			// panelPrePostExecuteProcess
			// 
			this.panelPrePostExecuteProcess.Controls.Add(this.groupBoxPreExecuteProcess);
			this.panelPrePostExecuteProcess.Controls.Add(this.groupBoxPostExecuteProcess);
			this.panelPrePostExecuteProcess.Location = new Point(12, 150);
			this.panelPrePostExecuteProcess.Name = "panelPrePostExecuteProcess";
			this.panelPrePostExecuteProcess.Size = new Size(607, 153);
			this.panelPrePostExecuteProcess.TabIndex = 3;
			// 
			// groupBoxPreExecuteProcess
			// 
			this.groupBoxPreExecuteProcess.Controls.Add(this.textBoxPreExecuteProcess);
			this.groupBoxPreExecuteProcess.Controls.Add(this.checkBoxPreExecuteProcess);
			this.groupBoxPreExecuteProcess.Location = new Point(3, 3);
			this.groupBoxPreExecuteProcess.Name = "groupBoxPreExecuteProcess";
			this.groupBoxPreExecuteProcess.Size = new Size(574, 69);
			this.groupBoxPreExecuteProcess.TabIndex = 0;
			this.groupBoxPreExecuteProcess.TabStop = false;
			this.groupBoxPreExecuteProcess.Text = "実行前プログラム";
			// 
			// textBoxPreExecuteProcess
			// 
			this.textBoxPreExecuteProcess.Location = new Point(6, 40);
			this.textBoxPreExecuteProcess.Name = "textBoxPreExecuteProcess";
			this.textBoxPreExecuteProcess.Size = new Size(550, 19);
			this.textBoxPreExecuteProcess.TabIndex = 1;
			// 
			// checkBoxPreExecuteProcess
			// 
			this.checkBoxPreExecuteProcess.AutoSize = true;
			this.checkBoxPreExecuteProcess.Location = new Point(10, 18);
			this.checkBoxPreExecuteProcess.Name = "checkBoxPreExecuteProcess";
			this.checkBoxPreExecuteProcess.Size = new Size(82, 16);
			this.checkBoxPreExecuteProcess.TabIndex = 0;
			this.checkBoxPreExecuteProcess.Text = "指定する(&T)";
			this.checkBoxPreExecuteProcess.UseVisualStyleBackColor = true;
			// 
			// groupBoxPostExecuteProcess
			// 
			this.groupBoxPostExecuteProcess.Controls.Add(this.textBoxPostExecuteProcess);
			this.groupBoxPostExecuteProcess.Controls.Add(this.checkBoxPostExecuteProcess);
			this.groupBoxPostExecuteProcess.Location = new Point(3, 78);
			this.groupBoxPostExecuteProcess.Name = "groupBoxPostExecuteProcess";
			this.groupBoxPostExecuteProcess.Size = new Size(574, 66);
			this.groupBoxPostExecuteProcess.TabIndex = 1;
			this.groupBoxPostExecuteProcess.TabStop = false;
			this.groupBoxPostExecuteProcess.Text = "実行後プログラム";
			// 
			// textBoxPostExecuteProcess
			// 
			this.textBoxPostExecuteProcess.Location = new Point(6, 40);
			this.textBoxPostExecuteProcess.Name = "textBoxPostExecuteProcess";
			this.textBoxPostExecuteProcess.Size = new Size(554, 19);
			this.textBoxPostExecuteProcess.TabIndex = 1;
			// 
			// checkBoxPostExecuteProcess
			// 
			this.checkBoxPostExecuteProcess.AutoSize = true;
			this.checkBoxPostExecuteProcess.Location = new Point(6, 18);
			this.checkBoxPostExecuteProcess.Name = "checkBoxPostExecuteProcess";
			this.checkBoxPostExecuteProcess.Size = new Size(83, 16);
			this.checkBoxPostExecuteProcess.TabIndex = 0;
			this.checkBoxPostExecuteProcess.Text = "指定する(&U)";
			this.checkBoxPostExecuteProcess.UseVisualStyleBackColor = true;
			// 
			// okCancelPanel
			// 
			this.okCancelPanel.BorderStyle = BorderStyle.FixedSingle;
			this.okCancelPanel.Location = new Point(12, 490);
			this.okCancelPanel.MinimumSize = new Size(200, 30);
			this.okCancelPanel.Name = "okCancelPanel";
			this.okCancelPanel.Size = new Size(607, 45);
			this.okCancelPanel.TabIndex = 5;
			this.okCancelPanel.OKButtonClick += new EventHandler(this.okCancelPanel_OKButtonClick);
			// 
			// BackupUnitComposeDialog
			// 
			this.AutoScaleDimensions = new SizeF(6F, 12F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(659, 545);
			this.Controls.Add(this.okCancelPanel);
			this.Controls.Add(this.panelPrePostExecuteProcess);
			this.Controls.Add(this.groupBoxPatterns);
			this.Controls.Add(this.groupBoxBaseDestinationPath);
			this.Controls.Add(this.groupBoxNeedShutDown);
			this.Controls.Add(this.groupBoxProcessPriority);
			this.Name = "BackupUnitComposeDialog";
			this.Text = "バックアップ構成";
			this.groupBoxProcessPriority.ResumeLayout(false);
			this.groupBoxProcessPriority.PerformLayout();
			this.groupBoxNeedShutDown.ResumeLayout(false);
			this.groupBoxNeedShutDown.PerformLayout();
			this.groupBoxBaseDestinationPath.ResumeLayout(false);
			this.groupBoxBaseDestinationPath.PerformLayout();
			this.groupBoxPatterns.ResumeLayout(false);
			this.panelPrePostExecuteProcess.ResumeLayout(false);
			this.groupBoxPreExecuteProcess.ResumeLayout(false);
			this.groupBoxPreExecuteProcess.PerformLayout();
			this.groupBoxPostExecuteProcess.ResumeLayout(false);
			this.groupBoxPostExecuteProcess.PerformLayout();
			this.ResumeLayout(false);
		}
	}

	/// <summary>
	/// Every property is a plain get/set over its field, and a new unit takes the field
	/// initializers.
	/// </summary>
	public class BackupUnit
	{
		/// <summary>
		/// Never null by default, but the setter accepts null.
		/// </summary>
		private List<BackupPattern> backupPatterns = new List<BackupPattern>();
		private bool needShutDown;
		/// <summary>
		/// Normal unless the dialog selects another priority.
		/// </summary>
		private ProcessPriorityClass processPriorityClass = ProcessPriorityClass.Normal;
		/// <summary>
		/// Null until the dialog sets it with its box ticked.
		/// </summary>
		private ProcessStartInfo preExecuteProcessStartInfo;
		private ProcessStartInfo postExecuteProcessStartInfo;
		
		public bool NeedShutDown {
			get { return needShutDown; }
			set { needShutDown = value; }
		}
		public List<BackupPattern> BackupPatterns {
			// Returns the live list, so TearDown's Clear and Add change the unit's own list in
			// place.
			get { return backupPatterns; }
			set { backupPatterns = value; }
		}
		public ProcessPriorityClass ProcessPriorityClass {
			get { return processPriorityClass; }
			set { processPriorityClass = value; }
		}
		public ProcessStartInfo PreExecuteProcessStartInfo {
			get { return preExecuteProcessStartInfo; }
			set { preExecuteProcessStartInfo = value; }
		}
		public ProcessStartInfo PostExecuteProcessStartInfo {
			get { return postExecuteProcessStartInfo; }
			set { postExecuteProcessStartInfo = value; }
		}
		
		public BackupUnit()
		{
		}
	}
}
