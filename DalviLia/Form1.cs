/*
 * Main window of a backup tool: it keeps a list of backup patterns loaded from pattern files, lets
 * the user create, copy, edit, close or delete them, and queues backup commands for the selected
 * patterns on a CommandTable that a Worker processes. SetUp, run from Load, builds the
 * GlobalOption, reloads the pattern files named in the last-opened list, then creates the
 * MessageBoard, the table and the worker and starts the timer. TearDown, on a confirmed close,
 * stops the timer and saves the options and patterns. The form reads background progress through
 * messageBoard and table: every 500 ms the timer copies new messages and waiting command names
 * into the view and closes the form when the board requests it. Menu items and toolbar buttons
 * call the same private operations.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.IO;
using System.Text;
using System.Reflection;
using Microsoft.VisualBasic;
using Velnelia.Backup;
using Velnelia.IO;
using Velnelia.Windows.Forms;
using DalviLia.Common;

namespace DalviLia
{
	public class Form1 : System.Windows.Forms.Form
    {
		private System.Windows.Forms.TextBox textBoxInformation;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItem4;
		private System.Windows.Forms.MenuItem menuItemOpen;
		private System.Windows.Forms.MenuItem menuItemNew;
		private System.Windows.Forms.MenuItem menuItemCopy;
		private System.Windows.Forms.MenuItem menuItemDelete;
		private System.Windows.Forms.Panel panelOperation;
		private System.Windows.Forms.OpenFileDialog openFileDialogPattern;
		private System.Windows.Forms.Panel panelWorker;
		private System.Windows.Forms.ListBox listBoxPatterns;
		private System.Windows.Forms.MenuItem menuItemBackup;
		private System.Windows.Forms.MenuItem menuItem7;
		private System.Windows.Forms.MenuItem menuItemEdit;
		private System.Windows.Forms.MenuItem menuItemExecuteBackup;
		private System.Windows.Forms.MenuItem menuItemExitAfterBackup;
		private System.Windows.Forms.MenuItem menuItemShutDownAfterBackup;
		private System.Windows.Forms.MenuItem menuItemFile;
		private System.Windows.Forms.MenuItem menuItemExit;
		private System.Windows.Forms.MenuItem menuItemOption;
		private System.Windows.Forms.MenuItem menuItemEtc;
		private System.Windows.Forms.MenuItem menuItemHelp;
		private System.Windows.Forms.MenuItem menuItemVersion;
		private System.Windows.Forms.MenuItem menuItemGlobalOption;
		private System.Windows.Forms.MenuItem menuItemRegisterExtension;
		private System.Windows.Forms.MenuItem menuItemUnRegisterExtension;
		private System.Windows.Forms.ToolBar toolBarOperations;
		private System.Windows.Forms.ToolBarButton toolBarButtonNew;
		private System.Windows.Forms.ToolBarButton toolBarButtonCopy;
		private System.Windows.Forms.ToolBarButton toolBarButtonDelete;
		private System.Windows.Forms.ToolBarButton toolBarButtonEdit;
		private System.Windows.Forms.ToolBarButton toolBarButtonOpen;
		private System.Windows.Forms.ToolBarButton toolBarButtonBackup;
		private System.Windows.Forms.ToolBarButton toolBarButtonExitAfterBackup;
		private System.Windows.Forms.ToolBarButton toolBarButtonShutDownAfterBackup;
		private System.Windows.Forms.ToolBarButton toolBarButtonSeparator;
		private System.Windows.Forms.ImageList imageListOperations;
		private System.Windows.Forms.Timer timerMessages;
		private System.Windows.Forms.ListBox listBoxWaitingCommands;
		private System.Windows.Forms.MenuItem menuItemSave;
		private System.Windows.Forms.ToolBarButton toolBarButtonSave;
		private System.Windows.Forms.Label labelWatingCommands;
		private System.Windows.Forms.ToolBarButton toolBarButtonClose;
		private System.Windows.Forms.MenuItem menuItemClosePatterns;
		private System.ComponentModel.IContainer components;

		 /// <summary>
		 /// Used in the open dialog filter, in the file association, and as the suffix of generated
		 /// pattern file paths; MakeUniquePatternFilePath uses its length to insert digits just
		 /// before it.
		 /// </summary>
		 private const string PATTERNFILE_EXTENSION = ".tbrp";
		 /// <summary>
		 /// Gap in pixels that AdjustComponentsSizeAndPosition leaves right of the pattern list and
		 /// below it.
		 /// </summary>
		 private const int COMPONENT_MARGIN = 10;
		 /// <summary>
		 /// Sits next to the executable and is passed to every BackupCommand together with
		 /// globalOption.LogSize.
		 /// </summary>
		 private readonly string logFileName = Application.StartupPath + Path.DirectorySeparatorChar + "DalviLia.Log";
		 /// <summary>
		 /// Unicode text file holding one pattern file path per line; SavePatternsToFiles writes it
		 /// and SetUp reads it back.
		 /// </summary>
		 private readonly string lastOpenedPatternsFileName = Application.StartupPath + Path.DirectorySeparatorChar + "LastOpenedPatterns.dat";
		 /// <summary>
		 /// These four stay null until SetUp runs from Load, and the handlers that use them rely on
		 /// Load having finished.
		 /// </summary>
		 private CommandTable table;
		 private Worker worker;
		 private GlobalOption globalOption;
		 private MessageBoard messageBoard;

		/// <summary>
		/// The constructor only builds the controls; everything that needs files or options waits
		/// for SetUp.
		/// </summary>
		public Form1()
        {
			// Windows フォーム デザイナ サポートに必要です。
			InitializeComponent();
		}

		#region Windows フォーム デザイナで生成されたコード 

		/// <summary>
		/// クリーンアップ処理 
		/// </summary>
		protected override void Dispose( bool disposing )
        {
			// worker is assigned only in SetUp, called from Load, so it is null when loading
			// failed before it.
			if (worker != null)
			{
				worker.Dispose ();
			}
			if( disposing )
                if (components != null)
                {
                    components.Dispose();
                }
            base.Dispose( disposing );
		}

		/// <summary>
		/// デザイナ サポートに必要なメソッドです。
		/// このメソッドの内容をエディタで変更しないでください。 
		/// </summary>
		private void InitializeComponent()
        {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1)); this.textBoxInformation = new System.Windows.Forms.TextBox();
			this.mainMenu1 = new System.Windows.Forms.MainMenu(this.components);
			this.menuItemFile = new System.Windows.Forms.MenuItem();
			this.menuItemOpen = new System.Windows.Forms.MenuItem();
			this.menuItemNew = new System.Windows.Forms.MenuItem();
			this.menuItemCopy = new System.Windows.Forms.MenuItem();
			this.menuItemDelete = new System.Windows.Forms.MenuItem();
			this.menuItemClosePatterns = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.menuItemEdit = new System.Windows.Forms.MenuItem();
			this.menuItemSave = new System.Windows.Forms.MenuItem();
			this.menuItem7 = new System.Windows.Forms.MenuItem();
			this.menuItemExit = new System.Windows.Forms.MenuItem();
			this.menuItemBackup = new System.Windows.Forms.MenuItem();
			this.menuItemExecuteBackup = new System.Windows.Forms.MenuItem();
			this.menuItemExitAfterBackup = new System.Windows.Forms.MenuItem();
			this.menuItemShutDownAfterBackup = new System.Windows.Forms.MenuItem();
			this.menuItemOption = new System.Windows.Forms.MenuItem();
			this.menuItemGlobalOption = new System.Windows.Forms.MenuItem();
			this.menuItemEtc = new System.Windows.Forms.MenuItem();
			this.menuItemRegisterExtension = new System.Windows.Forms.MenuItem();
			this.menuItemUnRegisterExtension = new System.Windows.Forms.MenuItem();
			this.menuItemHelp = new System.Windows.Forms.MenuItem();
			this.menuItemVersion = new System.Windows.Forms.MenuItem();
			this.panelOperation = new System.Windows.Forms.Panel();
			this.toolBarOperations = new System.Windows.Forms.ToolBar();
			this.toolBarButtonOpen = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonNew = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonCopy = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonDelete = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonClose = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonEdit = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonSave = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonSeparator = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonBackup = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonExitAfterBackup = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonShutDownAfterBackup = new System.Windows.Forms.ToolBarButton();
			this.imageListOperations = new System.Windows.Forms.ImageList(this.components);
			this.panelWorker = new System.Windows.Forms.Panel();
			this.labelWatingCommands = new System.Windows.Forms.Label();
			this.listBoxWaitingCommands = new System.Windows.Forms.ListBox();
			this.openFileDialogPattern = new System.Windows.Forms.OpenFileDialog();
			this.listBoxPatterns = new System.Windows.Forms.ListBox();
			this.timerMessages = new System.Windows.Forms.Timer(this.components);
			this.panelOperation.SuspendLayout();
			this.panelWorker.SuspendLayout();
			this.SuspendLayout();
			// 
			// textBoxInformation
			// 
			this.textBoxInformation.BackColor = System.Drawing.Color.Black;
			this.textBoxInformation.ForeColor = System.Drawing.SystemColors.Window;
			this.textBoxInformation.Location = new System.Drawing.Point(8, 280);
			this.textBoxInformation.Multiline = true;
			this.textBoxInformation.Name = "textBoxInformation";
			this.textBoxInformation.ReadOnly = true;
			this.textBoxInformation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.textBoxInformation.Size = new System.Drawing.Size(656, 104);
			this.textBoxInformation.TabIndex = 1;
			this.textBoxInformation.Text = "Information";
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItemFile,
																					  this.menuItemBackup,
																					  this.menuItemOption,
																					  this.menuItemEtc,
																					  this.menuItemHelp});
			// 
			// menuItemFile
			// 
			this.menuItemFile.Index = 0;
			this.menuItemFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuItemOpen,
																						 this.menuItemNew,
																						 this.menuItemCopy,
																						 this.menuItemDelete,
																						 this.menuItemClosePatterns,
																						 this.menuItem4,
																						 this.menuItemEdit,
																						 this.menuItemSave,
																						 this.menuItem7,
																						 this.menuItemExit});
			this.menuItemFile.Text = "ファイル(&F)";
			// 
			// menuItemOpen
			// 
			this.menuItemOpen.Index = 0;
			this.menuItemOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			this.menuItemOpen.Text = "開く(&O)";
			this.menuItemOpen.Click += new System.EventHandler(this.menuItemOpen_Click);
			// 
			// menuItemNew
			// 
			this.menuItemNew.Index = 1;
			this.menuItemNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
			this.menuItemNew.Text = "新規(&N)";
			this.menuItemNew.Click += new System.EventHandler(this.menuItemNew_Click);
			// 
			// menuItemCopy
			// 
			this.menuItemCopy.Index = 2;
			this.menuItemCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC;
			this.menuItemCopy.Text = "コピー(&C)";
			this.menuItemCopy.Click += new System.EventHandler(this.menuItemCopy_Click);
			// 
			// menuItemDelete
			// 
			this.menuItemDelete.Index = 3;
			this.menuItemDelete.Shortcut = System.Windows.Forms.Shortcut.Del;
			this.menuItemDelete.Text = "削除(&D)";
			this.menuItemDelete.Click += new System.EventHandler(this.menuItemDelete_Click);
			// 
			// menuItemClosePatterns
			// 
			this.menuItemClosePatterns.Index = 4;
			this.menuItemClosePatterns.Text = "閉じる(&L)";
			this.menuItemClosePatterns.Click += new System.EventHandler(this.menuItemClosePatterns_Click);
			// 
			// menuItem4
			// 
			this.menuItem4.Index = 5;
			this.menuItem4.Text = "-";
			// 
			// menuItemEdit
			// 
			this.menuItemEdit.Index = 6;
			this.menuItemEdit.Shortcut = System.Windows.Forms.Shortcut.CtrlE;
			this.menuItemEdit.Text = "編集(&E)";
			this.menuItemEdit.Click += new System.EventHandler(this.menuItemEdit_Click);
			// 
			// menuItemSave
			// 
			this.menuItemSave.Index = 7;
			this.menuItemSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			this.menuItemSave.Text = "全て保存(&S)";
			this.menuItemSave.Click += new System.EventHandler(this.menuItemSave_Click);
			// 
			// menuItem7
			// 
			this.menuItem7.Index = 8;
			this.menuItem7.Text = "-";
			// 
			// menuItemExit
			// 
			this.menuItemExit.Index = 9;
			this.menuItemExit.Shortcut = System.Windows.Forms.Shortcut.CtrlX;
			this.menuItemExit.Text = "終了(&X)";
			this.menuItemExit.Click += new System.EventHandler(this.menuItemExit_Click);
			// 
			// menuItemBackup
			// 
			this.menuItemBackup.Index = 1;
			this.menuItemBackup.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							this.menuItemExecuteBackup,
																							this.menuItemExitAfterBackup,
																							this.menuItemShutDownAfterBackup});
			this.menuItemBackup.Text = "バックアップ(&B)";
			// 
			// menuItemExecuteBackup
			// 
			this.menuItemExecuteBackup.Index = 0;
			this.menuItemExecuteBackup.Text = "実行(&E)";
			this.menuItemExecuteBackup.Click += new System.EventHandler(this.menuItemExecuteBackup_Click);
			// 
			// menuItemExitAfterBackup
			// 
			this.menuItemExitAfterBackup.Index = 1;
			this.menuItemExitAfterBackup.Text = "実行後にソフト終了(&X)";
			this.menuItemExitAfterBackup.Click += new System.EventHandler(this.menuItemExitAfterBackup_Click);
			// 
			// menuItemShutDownAfterBackup
			// 
			this.menuItemShutDownAfterBackup.Index = 2;
			this.menuItemShutDownAfterBackup.Text = "実行後にシャットダウン(&S)";
			this.menuItemShutDownAfterBackup.Click += new System.EventHandler(this.menuItemShutDownAfterBackup_Click);
			// 
			// menuItemOption
			// 
			this.menuItemOption.Index = 2;
			this.menuItemOption.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							this.menuItemGlobalOption});
			this.menuItemOption.Text = "オプション(&O)";
			// 
			// menuItemGlobalOption
			// 
			this.menuItemGlobalOption.Index = 0;
			this.menuItemGlobalOption.Text = "グローバルオプション(&G)";
			this.menuItemGlobalOption.Click += new System.EventHandler(this.menuItemGlobalOption_Click);
			// 
			// menuItemEtc
			// 
			this.menuItemEtc.Index = 3;
			this.menuItemEtc.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						this.menuItemRegisterExtension,
																						this.menuItemUnRegisterExtension});
			this.menuItemEtc.Text = "その他(&Z)";
			// 
			// menuItemRegisterExtension
			// 
			this.menuItemRegisterExtension.Index = 0;
			this.menuItemRegisterExtension.Text = "関連付け(&Y)";
			this.menuItemRegisterExtension.Click += new System.EventHandler(this.menuItemRegisterExtension_Click);
			// 
			// menuItemUnRegisterExtension
			// 
			this.menuItemUnRegisterExtension.Index = 1;
			this.menuItemUnRegisterExtension.Text = "関連付け解除(X)";
			this.menuItemUnRegisterExtension.Click += new System.EventHandler(this.menuItemUnRegisterExtension_Click);
			// 
			// menuItemHelp
			// 
			this.menuItemHelp.Index = 4;
			this.menuItemHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuItemVersion});
			this.menuItemHelp.Text = "ヘルプ(&H)";
			// 
			// menuItemVersion
			// 
			this.menuItemVersion.Index = 0;
			this.menuItemVersion.Text = "バージョン情報(&A)";
			this.menuItemVersion.Click += new System.EventHandler(this.menuItemVersion_Click);
			// 
			// panelOperation
			// 
			this.panelOperation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panelOperation.Controls.Add(this.toolBarOperations);
			this.panelOperation.Location = new System.Drawing.Point(8, 8);
			this.panelOperation.Name = "panelOperation";
			this.panelOperation.Size = new System.Drawing.Size(648, 32);
			this.panelOperation.TabIndex = 5;
			// 
			// toolBarOperations
			// 
			this.toolBarOperations.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																								  this.toolBarButtonOpen,
																								  this.toolBarButtonNew,
																								  this.toolBarButtonCopy,
																								  this.toolBarButtonDelete,
																								  this.toolBarButtonClose,
																								  this.toolBarButtonEdit,
																								  this.toolBarButtonSave,
																								  this.toolBarButtonSeparator,
																								  this.toolBarButtonBackup,
																								  this.toolBarButtonExitAfterBackup,
																								  this.toolBarButtonShutDownAfterBackup});
			this.toolBarOperations.DropDownArrows = true;
			this.toolBarOperations.ImageList = this.imageListOperations;
			this.toolBarOperations.Location = new System.Drawing.Point(0, 0);
			this.toolBarOperations.Name = "toolBarOperations";
			this.toolBarOperations.ShowToolTips = true;
			this.toolBarOperations.Size = new System.Drawing.Size(646, 28);
			this.toolBarOperations.TabIndex = 0;
			this.toolBarOperations.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBarOperations_ButtonClick);
			// 
			// toolBarButtonOpen
			// 
			this.toolBarButtonOpen.ImageIndex = 2;
			this.toolBarButtonOpen.Name = "toolBarButtonOpen";
			this.toolBarButtonOpen.ToolTipText = "開く";
			// 
			// toolBarButtonNew
			// 
			this.toolBarButtonNew.ImageIndex = 5;
			this.toolBarButtonNew.Name = "toolBarButtonNew";
			this.toolBarButtonNew.ToolTipText = "新規";
			// 
			// toolBarButtonCopy
			// 
			this.toolBarButtonCopy.ImageIndex = 0;
			this.toolBarButtonCopy.Name = "toolBarButtonCopy";
			this.toolBarButtonCopy.ToolTipText = "コピー";
			// 
			// toolBarButtonDelete
			// 
			this.toolBarButtonDelete.ImageIndex = 1;
			this.toolBarButtonDelete.Name = "toolBarButtonDelete";
			this.toolBarButtonDelete.ToolTipText = "パターンを閉じてファイルを削除";
			// 
			// toolBarButtonClose
			// 
			this.toolBarButtonClose.ImageIndex = 9;
			this.toolBarButtonClose.Name = "toolBarButtonClose";
			this.toolBarButtonClose.ToolTipText = "パターンを閉じる（ファイルは削除しない）";
			// 
			// toolBarButtonEdit
			// 
			this.toolBarButtonEdit.ImageIndex = 8;
			this.toolBarButtonEdit.Name = "toolBarButtonEdit";
			this.toolBarButtonEdit.ToolTipText = "編集";
			// 
			// toolBarButtonSave
			// 
			this.toolBarButtonSave.ImageIndex = 3;
			this.toolBarButtonSave.Name = "toolBarButtonSave";
			this.toolBarButtonSave.ToolTipText = "全て保存";
			// 
			// toolBarButtonSeparator
			// 
			this.toolBarButtonSeparator.Name = "toolBarButtonSeparator";
			this.toolBarButtonSeparator.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButtonBackup
			// 
			this.toolBarButtonBackup.ImageIndex = 4;
			this.toolBarButtonBackup.Name = "toolBarButtonBackup";
			this.toolBarButtonBackup.ToolTipText = "バックアップ";
			// 
			// toolBarButtonExitAfterBackup
			// 
			this.toolBarButtonExitAfterBackup.ImageIndex = 6;
			this.toolBarButtonExitAfterBackup.Name = "toolBarButtonExitAfterBackup";
			this.toolBarButtonExitAfterBackup.ToolTipText = "バックアップ後にソフト終了";
			// 
			// toolBarButtonShutDownAfterBackup
			// 
			this.toolBarButtonShutDownAfterBackup.ImageIndex = 7;
			this.toolBarButtonShutDownAfterBackup.Name = "toolBarButtonShutDownAfterBackup";
			this.toolBarButtonShutDownAfterBackup.ToolTipText = "バックアップ後にシャットダウン";
			// 
			// imageListOperations
			// 
			this.imageListOperations.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListOperations.ImageStream")));
			this.imageListOperations.TransparentColor = System.Drawing.Color.Transparent;
			this.imageListOperations.Images.SetKeyName(0, "");
			this.imageListOperations.Images.SetKeyName(1, "");
			this.imageListOperations.Images.SetKeyName(2, "");
			this.imageListOperations.Images.SetKeyName(3, "");
			this.imageListOperations.Images.SetKeyName(4, "");
			this.imageListOperations.Images.SetKeyName(5, "");
			this.imageListOperations.Images.SetKeyName(6, "");
			this.imageListOperations.Images.SetKeyName(7, "");
			this.imageListOperations.Images.SetKeyName(8, "");
			this.imageListOperations.Images.SetKeyName(9, "delete_g.ico");
			// 
			// panelWorker
			// 
			this.panelWorker.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panelWorker.Controls.Add(this.labelWatingCommands);
			this.panelWorker.Controls.Add(this.listBoxWaitingCommands);
			this.panelWorker.Location = new System.Drawing.Point(312, 48);
			this.panelWorker.Name = "panelWorker";
			this.panelWorker.Size = new System.Drawing.Size(352, 216);
			this.panelWorker.TabIndex = 2;
			// 
			// labelWatingCommands
			// 
			this.labelWatingCommands.Location = new System.Drawing.Point(8, 8);
			this.labelWatingCommands.Name = "labelWatingCommands";
			this.labelWatingCommands.Size = new System.Drawing.Size(136, 23);
			this.labelWatingCommands.TabIndex = 2;
			this.labelWatingCommands.Text = "実行待ちコマンドリスト";
			// 
			// listBoxWaitingCommands
			// 
			this.listBoxWaitingCommands.ItemHeight = 12;
			this.listBoxWaitingCommands.Location = new System.Drawing.Point(8, 40);
			this.listBoxWaitingCommands.Name = "listBoxWaitingCommands";
			this.listBoxWaitingCommands.Size = new System.Drawing.Size(248, 172);
			this.listBoxWaitingCommands.TabIndex = 1;
			// 
			// openFileDialogPattern
			// 
			this.openFileDialogPattern.Multiselect = true;
			// 
			// listBoxPatterns
			// 
			this.listBoxPatterns.ItemHeight = 12;
			this.listBoxPatterns.Location = new System.Drawing.Point(8, 48);
			this.listBoxPatterns.Name = "listBoxPatterns";
			this.listBoxPatterns.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.listBoxPatterns.Size = new System.Drawing.Size(240, 208);
			this.listBoxPatterns.TabIndex = 0;
			this.listBoxPatterns.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.listBoxPatterns_MouseDoubleClick);
			this.listBoxPatterns.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listBoxPatterns_KeyDown);
			// 
			// timerMessages
			// 
			this.timerMessages.Interval = 500;
			this.timerMessages.Tick += new System.EventHandler(this.timerMessages_Tick);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 12);
			this.ClientSize = new System.Drawing.Size(672, 389);
			this.Controls.Add(this.panelWorker);
			this.Controls.Add(this.panelOperation);
			this.Controls.Add(this.textBoxInformation);
			this.Controls.Add(this.listBoxPatterns);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.mainMenu1;
			this.Name = "Form1";
			this.Text = "DalviLia";
			this.Resize += new System.EventHandler(this.Form1_Resize);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.Form1_Closing);
			this.Load += new System.EventHandler(this.Form1_Load);
			this.panelOperation.ResumeLayout(false);
			this.panelOperation.PerformLayout();
			this.panelWorker.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary> 
		/// アプリケーションのメイン エントリ ポイントです。
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// Application.Run blocks here until the form closes.
			Application.Run(new Form1());
		}
		// listBoxの選択を保ったままリフレッシュ
		private void RefreshListBox(ListBox listBox)
        {
			// Rebuilds the items so the ListBox redraws their text, for example after a pattern
			// was edited, then selects again the items that were selected before; BeginUpdate
			// stops repainting during the rebuild.
			listBox.BeginUpdate ();
			ArrayList selectedItems = new ArrayList (listBox.SelectedItems);
			ArrayList items = new ArrayList (listBox.Items);
			// Clear also empties SelectedItems, so both collections are copied first.
			listBox.Items.Clear ();
			foreach (object item in items)
            {
				listBox.Items.Add (item);
				if (selectedItems.Contains (item))
                {
					// IndexOf finds the first equal item; AddToListBoxPatterns rejects items
					// already in the pattern list, so there this is the item just added.
					int index = listBox.Items.IndexOf (item);
					listBox.SetSelected (index, true);
				}
			}
			listBox.EndUpdate ();
		}
		
		/// <summary>
		/// A name passes only if it is non-null, non-empty and differs from every listed pattern
		/// name. The comparison is exact and case-sensitive, so "Daily" and "daily" can both be
		/// listed. A cancelled InputBox returns an empty string, which fails here.
		/// </summary>
		private bool IsValidNewPatternName (string newPatternName)
        {
			if (newPatternName == null)
            {
				return false;
			}
			if (newPatternName.Length == 0)
            {
				return false;
			}
			foreach (PatternListItem item in this.listBoxPatterns.Items)
            {
				if (newPatternName == item.Pattern.Name)
                {
					return false;
				}
			}
			return true;
		}
		
		/// <summary>
		/// True only for exactly one selected item; none or several both give false.
		/// </summary>
		private bool IsSelectedOnePatternListItem ()
        {
			if (this.listBoxPatterns.SelectedItems.Count == 1)
            {
				return true;
			} else
            {
				return false;
			}
		}
		
		/// <summary>
		/// Throws when the selection is not exactly one item, so callers test
		/// IsSelectedOnePatternListItem first.
		/// </summary>
		private PatternListItem GetSelectedPatternListItem ()
        {
			if (!this.IsSelectedOnePatternListItem ())
            {
				throw new System.InvalidOperationException ("選択されたアイテムが１つではありません");
			}
			return (PatternListItem) this.listBoxPatterns.SelectedItem;
		}
		
		/// <summary>
		/// Does nothing unless exactly one pattern is selected. The listed pattern object is passed
		/// to the dialog, and only an OK result marks the item Modified so that the next save
		/// writes it.
		/// </summary>
		private void ShowPatternEditForm ()
        {
			if (this.IsSelectedOnePatternListItem ())
            {
				PatternListItem patternListItem = this.GetSelectedPatternListItem ();
				BackupPattern pattern = patternListItem.Pattern;
				using (PatternEditForm frm = new PatternEditForm (pattern, this.globalOption))
                {
					DialogResult result = frm.ShowDialog (this);
					if (result == DialogResult.OK)
                    {
						patternListItem.Modified = true;
					}
				}
				// Runs after either result, so the item's displayed text follows any change while
				// the selection is kept.
				this.RefreshListBox (this.listBoxPatterns);
			}
		}
		#region バックアップ操作
		/// <summary>
		/// Queues one BackupCommand per selected pattern, in list order. Each command receives a
		/// Clone of the pattern rather than the listed object.
		/// </summary>
		private void DoBackup ()
        {
			foreach (PatternListItem patternListItem in this.listBoxPatterns.SelectedItems)
            {
				Velnelia.Backup.BackupPattern pattern = (Velnelia.Backup.BackupPattern) patternListItem.Pattern.Clone ();
				BackupCommand command = new BackupCommand (this.messageBoard, pattern, this.logFileName, this.globalOption.LogSize);
				this.table.Add (command);
			}
		}
		
		/// <summary>
		/// An empty selection does nothing. Whether the user is asked first follows
		/// ConfirmBeforeBackup, and a false result from the confirm box queues nothing.
		/// </summary>
		private void Backup ()
        {
			if (this.listBoxPatterns.SelectedItems.Count == 0)
            {
				return;
			}
			bool needConfirm = this.globalOption.ConfirmBeforeBackup;
			string message = "選択したパターンを全てバックアップしますか？";
			if (!Velnelia.Windows.Forms.MessageBox.ShowConfirmBox (needConfirm, message))
            {
				return;
			}
			this.DoBackup ();
		}
		
		/// <summary>
		/// The ExitCommand is queued after the backup commands, so it sits behind them in the
		/// table. Closing is then driven by the board: timerMessages_Tick closes the form once
		/// RequestClose is set, and Form1_Closing skips its busy prompt in that case.
		/// </summary>
		private void ExitAfterBackup ()
        {
			if (this.listBoxPatterns.SelectedItems.Count == 0)
            {
				return;
			}
			bool needConfirm = this.globalOption.ConfirmBeforeBackup;
			string message = "バックアップ後にソフトを終了します。よろしいですか？";
			if (!Velnelia.Windows.Forms.MessageBox.ShowConfirmBox (needConfirm, message))
            {
				return;
			}
			this.DoBackup ();
			ExitCommand command = new ExitCommand (this.messageBoard);
			this.table.Add (command);
		}
		
		/// <summary>
		/// Same as ExitAfterBackup, with a ShutDownCommand queued last; Form1_Closing also skips
		/// its busy prompt while RequestShutDown is set.
		/// </summary>
		private void ShutDownAfterBackup ()
        {
			if (this.listBoxPatterns.SelectedItems.Count == 0)
            {
				return;
			}
			bool needConfirm = this.globalOption.ConfirmBeforeBackup;
			string message = "バックアップ後にシャットダウンします。よろしいですか？";
			if (!Velnelia.Windows.Forms.MessageBox.ShowConfirmBox (needConfirm, message))
            {
				return;
			}
			this.DoBackup ();
			ShutDownCommand command = new ShutDownCommand (this.messageBoard);
			this.table.Add (command);
		}
		#endregion
		/// <summary>
		/// The argument is shown as the message and the title is fixed. A cancelled box returns an
		/// empty string.
		/// </summary>
		private string InputPatternName (string prompt)
        {
			return Interaction.InputBox (prompt, "パターン名を入力して下さい");
		}
		#region パターンをファイル操作
		/// <summary>
		/// The dialog allows several files, and each one is loaded on its own. A failure is shown
		/// for that file only, and files already listed are skipped.
		/// </summary>
		private void OpenPatternFile ()
        {
			if (this.openFileDialogPattern.ShowDialog () == DialogResult.OK)
            {
				foreach (string fileName in this.openFileDialogPattern.FileNames)
                {
					this.LoadFromPatternFile (fileName);
				}
			}
		}
		
		/// <summary>
		/// The item is made without a file name; if its FileName is empty, AddToListBoxPatterns
		/// builds a unique path in the default pattern directory. Modified is set so that the next
		/// save writes the file.
		/// </summary>
		private void NewPattern ()
        {
			string name = this.InputPatternName ("新規パターン");
			if (!this.IsValidNewPatternName (name))
            {
				return;
			}
            else
            {
                BackupPattern newPattern = new BackupPattern(name);
                PatternListItem listItem = new PatternListItem(newPattern);
                listItem.Modified = true;
                AddToListBoxPatterns(listItem);
            }
		}
		
		/// <summary>
		/// The copy is a Clone renamed to the entered name and wrapped in a new item without the
		/// source's file name, so it gets its own path and is saved as a new file. Zero or several
		/// selected items produce a message instead.
		/// </summary>
		private void CopyPattern ()
        {
			if (this.IsSelectedOnePatternListItem ())
            {
				string name = this.InputPatternName ("パターンのコピー");
				if (!this.IsValidNewPatternName (name))
                {
					return;
				}
                else
                {
                    PatternListItem existListItem = this.GetSelectedPatternListItem();
                    BackupPattern newPattern = (BackupPattern)existListItem.Pattern.Clone();
                    newPattern.Name = name;
                    PatternListItem newListItem = new PatternListItem(newPattern);
                    newListItem.Modified = true;
                    this.AddToListBoxPatterns(newListItem);
                }
			}
            else
            {
                System.Windows.Forms.MessageBox.Show("パターンをひとつだけ選択してください");
            }
		}
		
		/// <summary>
		/// Files are deleted before the items are removed, and the removal passes false so nothing
		/// is saved first; with true, modified patterns would be written again right after their
		/// files were deleted. The confirmation follows ConfirmBeforeDeletePatterns.
		/// </summary>
		private void DeletePatterns ()
        {
			if (this.listBoxPatterns.SelectedItems.Count == 0)
            {
				return;
			}
			bool needConfirm = this.globalOption.ConfirmBeforeDeletePatterns;
			string message = "選択したパターンを全て削除しますか？";
			if (!Velnelia.Windows.Forms.MessageBox.ShowConfirmBox (needConfirm, message))
            {
				return;
			}
			this.DeletePatternFiles ();
			this.DoClosePatterns (false);
		}
		
		/// <summary>
		/// Closing keeps the files and saves modified items before removing them; it uses the same
		/// ConfirmBeforeDeletePatterns setting as deletion.
		/// </summary>
		private void ClosePatterns ()
        {
			if (this.listBoxPatterns.SelectedItems.Count == 0)
            {
				return;
			}
			bool needConfirm = this.globalOption.ConfirmBeforeDeletePatterns;
			string message = "選択したパターンを全て閉じますか？";
			if (!Velnelia.Windows.Forms.MessageBox.ShowConfirmBox (needConfirm, message))
            {
				return;
			}
			this.DoClosePatterns (true);
		}
		
		/// <summary>
		/// Walks backwards so that removing an item does not shift the indices still to be visited.
		/// Each selected item is saved before it is removed. If a save throws, the loop stops with
		/// the remaining selected items still listed, and finally restores drawing.
		/// </summary>
		private void DoClosePatterns (bool needSaveToFile)
        {
			this.listBoxPatterns.BeginUpdate ();
			try
            {
				for (int i = this.listBoxPatterns.Items.Count - 1; 0 <= i; i--)
                {
					PatternListItem item = (PatternListItem) this.listBoxPatterns.Items[i];
					if (this.listBoxPatterns.SelectedItems.Contains (item))
                    {
                        if (needSaveToFile)
                        {
                            item.SaveToFileAfterNeedCheck();
                        }
                        this.listBoxPatterns.Items.Remove(item);
					}
				}
			}
			finally
            {
				this.listBoxPatterns.EndUpdate ();
			}
		}
		
		/// <summary>
		/// Nothing is removed here; an item whose file does not exist is skipped. A failed delete
		/// is reported and the loop goes on with the next item.
		/// </summary>
		private void DeletePatternFiles ()
        {
			for (int i = this.listBoxPatterns.Items.Count - 1; 0 <= i; i--)
            {
				PatternListItem item = (PatternListItem) this.listBoxPatterns.Items[i];
				if (this.listBoxPatterns.SelectedItems.Contains (item))
                {
					if (File.Exists (item.FileName))
                    {
                        try
                        {
                            File.Delete (item.FileName);
                        }
                        catch (Exception exception)
                        {
                            System.Windows.Forms.MessageBox.Show (exception.Message);
                        }
                    }
				}
			}
		}
		#endregion
		/// <summary>
		/// Shows only the executing assembly's version number.
		/// </summary>
		private void ShowVersionInformation ()
        {
			Assembly asm = Assembly.GetExecutingAssembly ();
			Version ver = asm.GetName ().Version;
			System.Windows.Forms.MessageBox.Show (ver.ToString ());
		}
		
		/// <summary>
		/// The dialog gets the live GlobalOption; it is written to disk in TearDown, not here.
		/// </summary>
		private void ShowGlobalOptionEditForm (GlobalOption option)
        {
			using (GlobalOptionEditForm frm = new GlobalOptionEditForm (option))
            {
				frm.ShowDialog (this);
			}
		}
		
		private void Form1_Load (object sender, System.EventArgs e)
        {
			this.SetUp ();
		}
		
		private void Form1_Closing (object sender, System.ComponentModel.CancelEventArgs e)
        {
			// When loading failed before the worker was made there is no work or setting to keep,
			// so the window closes as it is.
			if (this.worker == null)
			{
				return;
			}
            // Confirmation is needed only when no exit or shutdown was requested and work remains,
            // either commands still in the table or a busy worker. For example, closing by hand
            // with one backup queued asks first, while the close that follows an ExitCommand's
            // request does not.
            bool needConfirm = (!this.messageBoard.RequestClose 
                && !this.messageBoard.RequestShutDown
                && (this.table.GetItemCount() != 0 || this.worker.IsWorking()));
			string message = "バックグラウンドで作業中ですが、本当に終了しますか？";
			bool result = Velnelia.Windows.Forms.MessageBox.ShowConfirmBox (needConfirm, message);
			if (!result)
            {
				// Cancelling keeps the form, the timer and the background work running.
				e.Cancel = true;
			} else
            {
				// TearDown runs only once the close is confirmed.
				this.TearDown ();
			}
		}
		#region セットアップとティアダウン
		/// <summary>
		/// Order matters here. globalOption must exist before patterns load, because
		/// AddToListBoxPatterns may build paths from its DefaultPatternDirectory. The worker is
		/// made after the table and board it shares, and the timer starts after both because each
		/// tick reads them.
		/// </summary>
		private void SetUp ()
        {
			this.globalOption = GlobalOption.CreateGlobalOption (GlobalOption.GlobalOptionFileName);
			this.LoadLastOpenedPatternsFromFiles ();
			this.messageBoard = new MessageBoard ();
			this.table = new CommandTable ();
			this.worker = new Worker (this.table, this.messageBoard);
			this.timerMessages.Start ();
			this.SetUpFileDialogs ();
			this.AdjustComponentsSizeAndPosition ();
		}
		
		/// <summary>
		/// The timer stops first so that no tick reads the board or calls Close while saving.
		/// Options are saved before the patterns.
		/// </summary>
		private void TearDown ()
        {
			this.timerMessages.Stop ();
			this.globalOption.SaveToFile (GlobalOption.GlobalOptionFileName);
			this.SavePatternsToFiles ();
		}
		#endregion
		/// <summary>
		/// The open dialog starts in the program folder.
		/// </summary>
		private void SetUpFileDialogs ()
        {
			this.openFileDialogPattern.InitialDirectory = Application.StartupPath;
			this.SetUpFileFilter ();
		}
		
		/// <summary>
		/// Builds "PatternFile(*.tbrp)|*.tbrp", a display text and a match pattern separated by
		/// '|'.
		/// </summary>
		private void SetUpFileFilter ()
        {
			StringBuilder sb = new StringBuilder ();
			sb.Append ("PatternFile(*");
			sb.Append (PATTERNFILE_EXTENSION);
			sb.Append (")|*");
			sb.Append (PATTERNFILE_EXTENSION);
			this.openFileDialogPattern.Filter = sb.ToString ();
		}
		
		/// <summary>
		/// The progId must match the one used in registration so that the same entry is removed.
		/// </summary>
		private void menuItemUnRegisterExtension_Click (object sender, System.EventArgs e)
        {
			string progId = "PatternFileOfDalviLia";
			FileUtils.UnRegisterExtension (PATTERNFILE_EXTENSION, progId);
			System.Windows.Forms.MessageBox.Show ("関連付けを解除しました");
		}
		
		private void menuItemRegisterExtension_Click (object sender, System.EventArgs e)
        {
			// The association opens pattern files with FenveTix.exe from the program folder,
			// not with this form's executable.
			string execLine = Application.StartupPath + Path.DirectorySeparatorChar + "FenveTix.exe";
			string progId = "PatternFileOfDalviLia";
            string addKeyName = string.Empty;
			FileUtils.RegisterExtension (PATTERNFILE_EXTENSION, execLine, progId, addKeyName);
			System.Windows.Forms.MessageBox.Show ("関連付けました");
		}
		#region リスト操作
		/// <summary>
		/// Throws on a null item, an item already listed, a missing pattern or an empty or null
		/// name. If FileName is empty or another listed item has the same file name, a fresh path
		/// is generated, so no two listed items share a file name.
		/// </summary>
		private void AddToListBoxPatterns (PatternListItem item)
        {
			if (item == null)
            {
				throw new System.ArgumentNullException ("item");
			}
			if (this.listBoxPatterns.Items.Contains (item))
            {
				throw new System.ArgumentException ("リストに同じアイテムがあります", "item");
			}
			if (item.Pattern == null)
            {
				throw new System.ArgumentException ("item.Pattern == null");
			}
			if (item.Pattern.Name == null)
            {
				throw new System.ArgumentException ("item.Pattern.Name == null");
			}
			if (item.Pattern.Name.Length == 0)
            {
				throw new System.ArgumentException ("item.Pattern.Name.Length == 0");
			}
			if ((item.FileName.Length == 0) || this.ExistsSameFileNameListItem (item))
            {
				this.MakeUniquePatternFilePath (item);
			}
			this.listBoxPatterns.Items.Add (item);
		}
		
		/// <summary>
		/// Skips the item itself by reference and compares paths as exact strings, so two spellings
		/// of the same path count as different.
		/// </summary>
		private bool ExistsSameFileNameListItem (PatternListItem item)
        {
			foreach (PatternListItem listItem in this.listBoxPatterns.Items)
            {
				if (listItem != item)
                {
					if (listItem.FileName == item.FileName)
                    {
						return true;
					}
				}
			}
			return false;
		}
		
		/// <summary>
		/// Example: directory D and name "Daily" give "D\Daily.tbrp"; if that is listed, a "0" goes
		/// before the extension, giving "D\Daily0.tbrp", then "D\Daily00.tbrp", and so on.
		/// Uniqueness is checked only against listed items, not files on disk.
		/// </summary>
		private void MakeUniquePatternFilePath (PatternListItem item)
        {
			if (item == null)
            {
				throw new System.ArgumentNullException ("item");
			}
			if (item.Pattern.Name.Length == 0)
            {
				throw new System.ArgumentException ("item.Pattern.Name.Length == 0");
			}
			StringBuilder path = new StringBuilder ();
			path.Append (this.globalOption.DefaultPatternDirectory);
			path.Append (Path.DirectorySeparatorChar);
			path.Append (item.Pattern.Name);
			path.Append (PATTERNFILE_EXTENSION);
			item.FileName = path.ToString ();
			while (this.ExistsSameFileNameListItem (item))
            {
				path.Insert (path.Length - PATTERNFILE_EXTENSION.Length, "0");
				item.FileName = path.ToString ();
			}
		}
		
		/// <summary>
		/// With no list file, as on the first run, nothing loads. Each line is treated as a path,
		/// and missing files are skipped by LoadFromPatternFile. The encoding must match the
		/// Unicode writer in SavePatternsToFiles.
		/// </summary>
		private void LoadLastOpenedPatternsFromFiles ()
        {
            if (File.Exists(this.lastOpenedPatternsFileName) == false)
            {
                return;
            }
			StreamReader r = new StreamReader (
                this.lastOpenedPatternsFileName,
				Encoding.Unicode
            );
			try
            {
				while (true)
                {
					string line = r.ReadLine ();
					if (line == null)
                    {
						break;
					}
					this.LoadFromPatternFile (line);
				}
			}
			finally
            {
				r.Close ();
			}
		}
		
		/// <summary>
		/// A path that does not exist is skipped silently. A load error is shown and the pattern is
		/// not added. A file already listed is skipped, so opening it again adds no duplicate.
		/// </summary>
		private void LoadFromPatternFile (string fileName)
        {
			if (File.Exists (fileName))
            {
				BackupPattern pattern = new BackupPattern ();
				try
                {
					pattern.LoadFromFile (fileName);
					PatternListItem item = new PatternListItem (pattern, fileName);
					if (!this.ExistsSameFileNameListItem (item))
                    {
						this.AddToListBoxPatterns (item);
					}
				}
				catch (Exception exception)
                {
					System.Windows.Forms.MessageBox.Show (exception.Message);
				}
			}
		}
		
		/// <summary>
		/// Makes sure the default directory exists first, since generated paths point into it. A
		/// failed save is reported, and that item's path is left out of the last-opened list, so it
		/// is not reloaded at the next start. The list file is rewritten entirely each time.
		/// </summary>
		private void SavePatternsToFiles ()
        {
			this.SetUpDefaultPatternDirectory ();
			ArrayList fileNames = new ArrayList ();
			foreach (PatternListItem item in this.listBoxPatterns.Items)
            {
				try
                {
					item.SaveToFileAfterNeedCheck ();
					fileNames.Add (item.FileName);
				}
				catch (Exception exception)
                {
					System.Windows.Forms.MessageBox.Show (exception.Message);
				}
			}
			StreamWriter w = new StreamWriter (
                this.lastOpenedPatternsFileName,
                false,
                Encoding.Unicode
            );
			try
            {
				// Lines stay buffered and are flushed by Close in the finally block.
				w.AutoFlush = false;
				foreach (string fileName in fileNames)
                {
					w.WriteLine (fileName);
				}
			}
			finally
            {
				w.Close ();
			}
		}
		#endregion
		#region フォルダ存在確認と作成
		private void CreateDefaultPatternDirectoryAfterExistsCheck ()
        {
			if (!Directory.Exists (this.globalOption.DefaultPatternDirectory))
            {
				Directory.CreateDirectory (this.globalOption.DefaultPatternDirectory);
			}
		}
		
		/// <summary>
		/// If the configured directory cannot be created, it is reset to the initial default and
		/// created; if that also fails, the exception leaves the catch block to the caller. The
		/// first error is shown after the reset.
		/// </summary>
		private void SetUpDefaultPatternDirectory ()
        {
			try
            {
				this.CreateDefaultPatternDirectoryAfterExistsCheck ();
			}
			catch (Exception exception)
            {
				this.globalOption.DefaultPatternDirectory = this.globalOption.GetInitialDefaultPatternDirectory ();
				this.CreateDefaultPatternDirectoryAfterExistsCheck ();
				System.Windows.Forms.MessageBox.Show (exception.Message);
				string message = "設定されたパターンフォルダを使用できません。" +
                    "パターンフォルダの初期化を行いました。";
                System.Windows.Forms.MessageBox.Show(message);
			}
		}
		#endregion
		

		
		/// <summary>
		/// The case numbers are button positions in the order InitializeComponent adds them. Index
		/// 7 is the separator and falls to default, and reordering the buttons requires changing
		/// these cases. For example, index 6 is Save All.
		/// </summary>
		private void toolBarOperations_ButtonClick (object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
        {
			int index = this.toolBarOperations.Buttons.IndexOf (e.Button);
			switch (index)
            {
                case 0:
                    this.OpenPatternFile();
                    break;
                case 1:
                    this.NewPattern();
                    break;
                case 2:
                    this.CopyPattern();
                    break;
                case 3:
                    this.DeletePatterns();
                    break;
                case 4:
                    this.ClosePatterns();
                    break;
                case 5:
                    this.ShowPatternEditForm();
                    break;
                case 6:
                    this.SavePatternsToFiles();
                    break;
                case 8:
                    this.Backup();
                    break;
                case 9:
                    this.ExitAfterBackup();
                    break;
                case 10:
                    this.ShutDownAfterBackup();
                    break;
                default:
                    break;
			}
		}

        /// <summary>
        /// Runs every 500 ms: new messages, then the waiting list, then a close if the board
        /// requests one. Close goes through Form1_Closing, which asks nothing while RequestClose is
        /// set.
        /// </summary>
        private void timerMessages_Tick(object sender, System.EventArgs e)
        {
            this.MessageBoardToTextBoxInformation();
            this.CommandNamesToListBoxWatingCommands();
            if (this.messageBoard.RequestClose)
            {
                this.Close();
            }
        }

        #region タイマーコール

        /// <summary>
        /// Each message goes on its own line.
        /// </summary>
        private void MessageBoardToTextBoxInformation()
        {
            string[] newMessages = this.messageBoard.GetMessages();
            if (0 < newMessages.Length)
            {
                foreach (string newMessage in newMessages)
                {
                    this.textBoxInformation.AppendText("\r\n" + newMessage);
                }
            }
            // The box is cleared only when its length equals MaxLength exactly, and a note says
            // so.
            if (this.textBoxInformation.TextLength == this.textBoxInformation.MaxLength)
            {
                this.textBoxInformation.Clear();
                this.textBoxInformation.AppendText("\r\nインフォメーションをクリアしました");
            }
        }

        /// <summary>
        /// When the table and the list are both empty, nothing is rebuilt, so idle ticks do not
        /// redraw. Otherwise the list is rebuilt from GetItemNames, and the last rebuild after the
        /// table empties clears it.
        /// </summary>
        private void CommandNamesToListBoxWatingCommands()
        {
            if (this.table.GetItemCount() == 0 && 0 == this.listBoxWaitingCommands.Items.Count)
            {
                return;
            }
            string[] names = this.table.GetItemNames();
            this.listBoxWaitingCommands.BeginUpdate();
            this.listBoxWaitingCommands.Items.Clear();
            if (0 < names.Length)
            {
                foreach (string name in names)
                {
                    this.listBoxWaitingCommands.Items.Add(name);
                }
            }
            this.listBoxWaitingCommands.EndUpdate();
        }
        #endregion

        private void Form1_Resize(object sender, System.EventArgs e)
        {
            this.AdjustComponentsSizeAndPosition();
        }

        /// <summary>
        /// Sizes follow the form's outer size. Example: 680 by 440 gives a pattern list 310 wide
        /// and 220 high, a worker panel at left 328 (8 + 310 + 10) and 330 wide, a waiting list 310
        /// wide, and an information box 660 wide and 108 high (440 - 32 - 220 - 80).
        /// </summary>
        private void AdjustComponentsSizeAndPosition()
        {
            this.listBoxPatterns.Height = this.Height / 2;
            this.listBoxPatterns.Width = this.Width / 2 - 30;

            this.panelWorker.Left = this.listBoxPatterns.Right + COMPONENT_MARGIN;
            this.panelWorker.Width = this.Width - this.listBoxPatterns.Width - 40;
            this.panelWorker.Height = this.listBoxPatterns.Height;

            this.listBoxWaitingCommands.Width = this.panelWorker.Width - 20;
            this.listBoxWaitingCommands.Height = this.panelWorker.Height - this.labelWatingCommands.Height - 20;

            this.textBoxInformation.Top = this.listBoxPatterns.Bottom + COMPONENT_MARGIN;
            this.textBoxInformation.Width = this.Width - 20;
            this.textBoxInformation.Height = this.Height - this.panelOperation.Height - this.listBoxPatterns.Height - 80;
        }

        /// <summary>
        /// Enter opens the editor, just as a double click does.
        /// </summary>
        private void listBoxPatterns_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                this.ShowPatternEditForm();
            }
        }

        private void menuItemOpen_Click(object sender, System.EventArgs e)
        {
            this.OpenPatternFile();
        }

        private void menuItemNew_Click(object sender, System.EventArgs e)
        {
            this.NewPattern();
        }

        private void menuItemCopy_Click(object sender, System.EventArgs e)
        {
            this.CopyPattern();
        }

        private void menuItemDelete_Click(object sender, System.EventArgs e)
        {
            this.DeletePatterns();
        }

        private void menuItemClosePatterns_Click(object sender, System.EventArgs e)
        {
            this.ClosePatterns();
        }

        private void menuItemEdit_Click(object sender, System.EventArgs e)
        {
            this.ShowPatternEditForm();
        }

        private void menuItemSave_Click(object sender, System.EventArgs e)
        {
            this.SavePatternsToFiles();
        }

        /// <summary>
        /// Close goes through the Form1_Closing confirmation.
        /// </summary>
        private void menuItemExit_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void menuItemExecuteBackup_Click(object sender, System.EventArgs e)
        {
            this.Backup();
        }

        private void menuItemExitAfterBackup_Click(object sender, System.EventArgs e)
        {
            this.ExitAfterBackup();
        }

        private void menuItemShutDownAfterBackup_Click(object sender, System.EventArgs e)
        {
            this.ShutDownAfterBackup();
        }

        private void menuItemVersion_Click(object sender, System.EventArgs e)
        {
            this.ShowVersionInformation();
        }

        private void menuItemGlobalOption_Click(object sender, System.EventArgs e)
        {
            // The dialog edits the live options object.
            this.ShowGlobalOptionEditForm(this.globalOption);
        }

        private void listBoxPatterns_MouseDoubleClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            this.ShowPatternEditForm();
        }

    }
}
