    /*
     * Edits one BackupPattern in a tabbed dialog. The public constructor stores the pattern and
     * the global option, and LoadPattern copies every setting into the controls. Pressing OK runs
     * SavePattern, which builds a fresh BackupPattern from the controls, copies it onto the stored
     * pattern and calls RemoveInValidItems on it. Sources are added by dropping files on the list,
     * kept free of exact duplicate paths, and removed through the toolbar or the Delete key, while
     * F and R open the helper's find and replace dialogs. Layout is recomputed from the form size
     * on Load and on every Resize, and only the focused list row is drawn by hand.
     */
    using System ;
    using System.Collections ;
    using System.Drawing ;
    using System.Windows.Forms ;

    using Velnelia.Backup ;
    using Velnelia.IO ;

    using DalviLia.Common ;

    namespace DalviLia {
        /// <summary>
        /// バックアップパターンを編集するフォームです。
        /// </summary>
        public class PatternEditForm : Form {
            /// <summary>
            /// Used twice in the layout: as the gap between the tab control and the button panel,
            /// and as slack subtracted from the path column's width.
            /// </summary>
            private const int COMPONENT_MARGIN = 10 ;

            //------------------------------------------------------------------
            // このクラス内で使用するプライベート変数
            //------------------------------------------------------------------
            private BackupPattern currentPattern ;
            /// <summary>
            /// Read only for its ConfirmBeforeDeleteSourceItems flag, which both delete commands
            /// pass to ShowConfirmBox.
            /// </summary>
            private GlobalOption currentGlobalOption ;
            /// <summary>
            /// Created at the end of the public constructor with this form and the source list.
            /// Find and Replace delegate to it.
            /// </summary>
            private PatternEditHelper patternEditHelper ;

            //------------------------------------------------------------------
            // このクラスで使用するコンポーネント
            //------------------------------------------------------------------
            private System.Windows.Forms.TabControl tabControlEditPattern;
            private System.Windows.Forms.TabPage tabPageBasic;
            private System.Windows.Forms.TabPage tabPageBasic2;
            private System.Windows.Forms.ListView listViewSourceList;
            private System.Windows.Forms.ColumnHeader columnHeaderPath;
            private System.Windows.Forms.ColumnHeader columnHeaderName;
            private System.Windows.Forms.Label labelBaseDestinationPath;
            private System.Windows.Forms.Label labelSourceList;
            private System.Windows.Forms.TabPage tabPageIncludeAndExcludeConditions;
            private System.Windows.Forms.TabControl tabControlIncludeAndExcludeConditions;
            private System.Windows.Forms.TabPage tabPageExcludeList;
            private System.Windows.Forms.TabPage tabPageExcludeRegExpListForFile;
            private System.Windows.Forms.TabPage tabPageIncludeRegExpListForFile;
            private System.Windows.Forms.Panel panelOKAndCancel;
            private System.Windows.Forms.Button buttonOK;
            private System.Windows.Forms.Button buttonCancel;
            private System.Windows.Forms.GroupBox groupBoxRewriteMode;
            private System.Windows.Forms.CheckBox checkBoxMirroring;
            private System.Windows.Forms.RadioButton radioButtonAll;
            private System.Windows.Forms.RadioButton radioButtonUpdatedFilesOnly;
            private System.Windows.Forms.TabPage tabPageExcludeListForDirectory;
            private System.Windows.Forms.CheckBox checkBoxClassFullCopying;
            private System.Windows.Forms.TextBox textBoxBaseDestinationPath;
            private System.Windows.Forms.FolderBrowserDialog folderBrowserDialogBaseDestinationPath;
            private System.Windows.Forms.Panel panelBaseDestinationPath;
            private System.Windows.Forms.Button buttonChangeBaseDestinationPath;
            private System.Windows.Forms.TabPage tabPageEtc;
            private System.Windows.Forms.Label labelPatternName;
            private System.Windows.Forms.TextBox textBoxPatternName;
            private System.Windows.Forms.TextBox textBoxIncludeRegExpListForFile;
            private System.Windows.Forms.TextBox textBoxExcludeRegExpListForDirectory;
            private System.Windows.Forms.TextBox textBoxExcludeRegExpListForFile;
            private System.Windows.Forms.TextBox textBoxExcludeList;
            private System.Windows.Forms.Panel panelSourceListOperations;
            private System.Windows.Forms.ToolBar toolBarSourceListOperations;
            private System.Windows.Forms.ToolBarButton toolBarButtonDeleteUnExistsItems;
            private System.Windows.Forms.ToolBarButton toolBarButtonDelete;
            /// <summary>
            /// Its images come from the form's resource file, and the toolbar buttons refer to them
            /// by ImageIndex 0, 1, 4 and 5.
            /// </summary>
            private System.Windows.Forms.ImageList imageListSourceListOperations;
            private System.Windows.Forms.ToolBarButton toolBarButtonSearch ;
            private System.Windows.Forms.ToolBarButton toolBarButtonReplace ;
            private System.Windows.Forms.RadioButton radioButtonUnExistedFilesOnly;
            /// <summary>
            /// The ImageList is registered in this container, so Dispose(true) releases it before
            /// the base form disposes its child controls.
            /// </summary>
            private System.ComponentModel.IContainer components ;

            /// <summary>
            /// Builds the controls only. It is private, so every instance goes through the public
            /// constructor, which runs this first; LoadPattern writes into the controls and would
            /// find them null otherwise.
            /// </summary>
            private PatternEditForm() {
                InitializeComponent();
            }

            /// <summary>
            /// コンストラクタです。
            /// </summary>
            /// <param name="pattern">編集したいパターン</param>
            /// <param name="option">全般設定</param>
            public PatternEditForm(BackupPattern pattern, GlobalOption option) : this() {
                // These checks run after InitializeComponent has already been called through
                // this(), so a null argument throws with the controls created but no pattern
                // loaded.
                if (pattern == null) {
                    throw new ArgumentNullException("pattern");
                }

                if (option == null) {
                    throw new ArgumentNullException("option");
                }

                // Both references are stored before LoadPattern runs, because LoadPattern reads
                // currentPattern and throws if it is null.
                currentPattern = pattern;
                currentGlobalOption = option;

                // The list is filled before ListViewItemSorter is assigned. Loaded sources
                // therefore keep the order they have in the pattern, and sorting starts only when
                // the user presses S or clicks a column.
                LoadPattern();

                // ソートのために SourceListViewItemComparer を指定しておきます
                listViewSourceList.ListViewItemSorter = new SourceListViewItemComparer();

                // pattern 名を表示
                this.Text = "パターン編集[" + pattern.Name + "]";

                // pattern ヘルパ
                patternEditHelper = new PatternEditHelper(this, listViewSourceList);
            }

            /// <summary>
            /// 使用しているリソースをクリーンアップします。
            /// </summary>
            /// <param name="disposing">アンマネージ リソースとマネージ リソースの両方を破棄する場合は true。アンマネージ リソースだけを破棄する場合は false。</param>
            protected override void Dispose( bool disposing )
            {
                // With disposing false, as from a finalizer, only the base class is called and the
                // managed container is left alone.
                if( disposing )
                {
                    if (components != null)
                    {
                        components.Dispose();
                    }
                }
                base.Dispose( disposing );
            }

            #region コンポーネント デザイナ生成コード
            /// <summary>
            /// デザイナ サポートに必要なメソッドです。このメソッドの内容を
            /// コード エディタで変更しないでください。
            /// </summary>
            private void InitializeComponent()
            {
                this.components = new System.ComponentModel.Container();
                System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PatternEditForm));
                this.tabControlEditPattern = new System.Windows.Forms.TabControl();
                this.tabPageBasic = new System.Windows.Forms.TabPage();
                this.panelSourceListOperations = new System.Windows.Forms.Panel();
                this.toolBarSourceListOperations = new System.Windows.Forms.ToolBar();
                this.toolBarButtonDelete = new System.Windows.Forms.ToolBarButton();
                this.toolBarButtonDeleteUnExistsItems = new System.Windows.Forms.ToolBarButton();
                this.toolBarButtonSearch = new System.Windows.Forms.ToolBarButton();
                this.toolBarButtonReplace = new System.Windows.Forms.ToolBarButton();
                this.imageListSourceListOperations = new System.Windows.Forms.ImageList(this.components);
                this.labelSourceList = new System.Windows.Forms.Label();
                this.listViewSourceList = new System.Windows.Forms.ListView();
                this.columnHeaderName = new System.Windows.Forms.ColumnHeader();
                this.columnHeaderPath = new System.Windows.Forms.ColumnHeader();
                this.panelBaseDestinationPath = new System.Windows.Forms.Panel();
                this.buttonChangeBaseDestinationPath = new System.Windows.Forms.Button();
                this.labelBaseDestinationPath = new System.Windows.Forms.Label();
                this.textBoxBaseDestinationPath = new System.Windows.Forms.TextBox();
                this.tabPageBasic2 = new System.Windows.Forms.TabPage();
                this.groupBoxRewriteMode = new System.Windows.Forms.GroupBox();
                this.radioButtonUnExistedFilesOnly = new System.Windows.Forms.RadioButton();
                this.radioButtonAll = new System.Windows.Forms.RadioButton();
                this.radioButtonUpdatedFilesOnly = new System.Windows.Forms.RadioButton();
                this.checkBoxClassFullCopying = new System.Windows.Forms.CheckBox();
                this.checkBoxMirroring = new System.Windows.Forms.CheckBox();
                this.tabPageIncludeAndExcludeConditions = new System.Windows.Forms.TabPage();
                this.tabControlIncludeAndExcludeConditions = new System.Windows.Forms.TabControl();
                this.tabPageExcludeList = new System.Windows.Forms.TabPage();
                this.textBoxExcludeList = new System.Windows.Forms.TextBox();
                this.tabPageExcludeRegExpListForFile = new System.Windows.Forms.TabPage();
                this.textBoxExcludeRegExpListForFile = new System.Windows.Forms.TextBox();
                this.tabPageExcludeListForDirectory = new System.Windows.Forms.TabPage();
                this.textBoxExcludeRegExpListForDirectory = new System.Windows.Forms.TextBox();
                this.tabPageIncludeRegExpListForFile = new System.Windows.Forms.TabPage();
                this.textBoxIncludeRegExpListForFile = new System.Windows.Forms.TextBox();
                this.tabPageEtc = new System.Windows.Forms.TabPage();
                this.textBoxPatternName = new System.Windows.Forms.TextBox();
                this.labelPatternName = new System.Windows.Forms.Label();
                this.panelOKAndCancel = new System.Windows.Forms.Panel();
                this.buttonCancel = new System.Windows.Forms.Button();
                this.buttonOK = new System.Windows.Forms.Button();
                this.folderBrowserDialogBaseDestinationPath = new System.Windows.Forms.FolderBrowserDialog();
                this.tabControlEditPattern.SuspendLayout();
                this.tabPageBasic.SuspendLayout();
                this.panelSourceListOperations.SuspendLayout();
                this.panelBaseDestinationPath.SuspendLayout();
                this.tabPageBasic2.SuspendLayout();
                this.groupBoxRewriteMode.SuspendLayout();
                this.tabPageIncludeAndExcludeConditions.SuspendLayout();
                this.tabControlIncludeAndExcludeConditions.SuspendLayout();
                this.tabPageExcludeList.SuspendLayout();
                this.tabPageExcludeRegExpListForFile.SuspendLayout();
                this.tabPageExcludeListForDirectory.SuspendLayout();
                this.tabPageIncludeRegExpListForFile.SuspendLayout();
                this.tabPageEtc.SuspendLayout();
                this.panelOKAndCancel.SuspendLayout();
                this.SuspendLayout();
                // 
                // tabControlEditPattern
                // 
                this.tabControlEditPattern.Controls.Add(this.tabPageBasic);
                this.tabControlEditPattern.Controls.Add(this.tabPageBasic2);
                this.tabControlEditPattern.Controls.Add(this.tabPageIncludeAndExcludeConditions);
                this.tabControlEditPattern.Controls.Add(this.tabPageEtc);
                this.tabControlEditPattern.Location = new System.Drawing.Point(0, 0);
                this.tabControlEditPattern.Name = "tabControlEditPattern";
                this.tabControlEditPattern.SelectedIndex = 0;
                this.tabControlEditPattern.Size = new System.Drawing.Size(656, 320);
                this.tabControlEditPattern.TabIndex = 0;
                // 
                // tabPageBasic
                // 
                this.tabPageBasic.Controls.Add(this.panelSourceListOperations);
                this.tabPageBasic.Controls.Add(this.labelSourceList);
                this.tabPageBasic.Controls.Add(this.listViewSourceList);
                this.tabPageBasic.Controls.Add(this.panelBaseDestinationPath);
                this.tabPageBasic.Location = new System.Drawing.Point(4, 21);
                this.tabPageBasic.Name = "tabPageBasic";
                this.tabPageBasic.Size = new System.Drawing.Size(648, 295);
                this.tabPageBasic.TabIndex = 0;
                this.tabPageBasic.Text = "基本";
                // 
                // panelSourceListOperations
                // 
                this.panelSourceListOperations.Controls.Add(this.toolBarSourceListOperations);
                this.panelSourceListOperations.Location = new System.Drawing.Point(264, 48);
                this.panelSourceListOperations.Name = "panelSourceListOperations";
                this.panelSourceListOperations.Size = new System.Drawing.Size(328, 32);
                this.panelSourceListOperations.TabIndex = 6;
                // 
                // toolBarSourceListOperations
                // 
                this.toolBarSourceListOperations.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
                                                                                                                this.toolBarButtonDelete,
                                                                                                                this.toolBarButtonDeleteUnExistsItems,
                                                                                                                this.toolBarButtonSearch,
                                                                                                                this.toolBarButtonReplace});
                this.toolBarSourceListOperations.DropDownArrows = true;
                this.toolBarSourceListOperations.ImageList = this.imageListSourceListOperations;
                this.toolBarSourceListOperations.Location = new System.Drawing.Point(0, 0);
                this.toolBarSourceListOperations.Name = "toolBarSourceListOperations";
                this.toolBarSourceListOperations.ShowToolTips = true;
                this.toolBarSourceListOperations.Size = new System.Drawing.Size(328, 28);
                this.toolBarSourceListOperations.TabIndex = 0;
                this.toolBarSourceListOperations.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBarSourceListOperations_ButtonClick);
                // 
                // toolBarButtonDelete
                // 
                this.toolBarButtonDelete.ImageIndex = 0;

                this.toolBarButtonDelete.Name = "toolBarButtonDelete";
                this.toolBarButtonDelete.ToolTipText = "削除";
                // 
                // toolBarButtonDeleteUnExistsItems
                // 
                this.toolBarButtonDeleteUnExistsItems.ImageIndex = 1;

                this.toolBarButtonDeleteUnExistsItems.Name = "toolBarButtonDeleteUnExistsItems";
                this.toolBarButtonDeleteUnExistsItems.ToolTipText = "存在しないアイテムを削除";
                // 
                // toolBarButtonSearch
                // 
                this.toolBarButtonSearch.ImageIndex = 4;
                this.toolBarButtonSearch.Name = "toolBarButtonSearch";
                this.toolBarButtonSearch.ToolTipText = "検索";
                // 
                // toolBarButtonReplace
                // 
                this.toolBarButtonReplace.ImageIndex = 5;
                this.toolBarButtonReplace.Name = "toolBarButtonReplace";
                this.toolBarButtonReplace.ToolTipText = "置換";
                // 
                // imageListSourceListOperations
                // 
                this.imageListSourceListOperations.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListSourceListOperations.ImageStream")));
                this.imageListSourceListOperations.TransparentColor = System.Drawing.Color.Transparent;
                this.imageListSourceListOperations.Images.SetKeyName(0, "");
                this.imageListSourceListOperations.Images.SetKeyName(1, "");
                this.imageListSourceListOperations.Images.SetKeyName(2, "");
                this.imageListSourceListOperations.Images.SetKeyName(3, "");
                this.imageListSourceListOperations.Images.SetKeyName(4, "");
                this.imageListSourceListOperations.Images.SetKeyName(5, "");
                // 
                // labelSourceList
                // 
                this.labelSourceList.Location = new System.Drawing.Point(8, 56);
                this.labelSourceList.Name = "labelSourceList";
                this.labelSourceList.Size = new System.Drawing.Size(216, 16);
                this.labelSourceList.TabIndex = 3;
                this.labelSourceList.Text = "保存元        ドラッグアンドドロップで追加";
                // 
                // listViewSourceList
                // 
                this.listViewSourceList.AllowDrop = true;
                this.listViewSourceList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
                                                                                                     this.columnHeaderName,
                                                                                                     this.columnHeaderPath});
                this.listViewSourceList.FullRowSelect = true;
                this.listViewSourceList.GridLines = true;
                this.listViewSourceList.HideSelection = false;
                this.listViewSourceList.Location = new System.Drawing.Point(8, 80);
                this.listViewSourceList.Name = "listViewSourceList";
                this.listViewSourceList.OwnerDraw = true;
                this.listViewSourceList.Size = new System.Drawing.Size(544, 200);
                this.listViewSourceList.TabIndex = 0;
                this.listViewSourceList.UseCompatibleStateImageBehavior = false;
                this.listViewSourceList.View = System.Windows.Forms.View.Details;
                this.listViewSourceList.DragEnter += new System.Windows.Forms.DragEventHandler(this.FilesDragEnter);
                this.listViewSourceList.DragDrop += new System.Windows.Forms.DragEventHandler(this.listViewSourceList_DragDrop);
                this.listViewSourceList.DrawItem += new System.Windows.Forms.DrawListViewItemEventHandler(this.listViewSourceList_DrawItem);
                this.listViewSourceList.DrawSubItem += new System.Windows.Forms.DrawListViewSubItemEventHandler(this.listViewSourceList_DrawSubItem);
                this.listViewSourceList.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listViewSourceList_KeyDown);
                this.listViewSourceList.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listViewSourceList_ColumnClick);
                this.listViewSourceList.DrawColumnHeader += new System.Windows.Forms.DrawListViewColumnHeaderEventHandler(this.listViewSourceList_DrawColumnHeader);
                // 
                // columnHeaderName
                // 
                this.columnHeaderName.Text = "Name";
                this.columnHeaderName.Width = 110;
                // 
                // columnHeaderPath
                // 
                this.columnHeaderPath.Text = "Path";
                this.columnHeaderPath.Width = 133;
                // 
                // panelBaseDestinationPath
                // 
                this.panelBaseDestinationPath.Controls.Add(this.buttonChangeBaseDestinationPath);
                this.panelBaseDestinationPath.Controls.Add(this.labelBaseDestinationPath);
                this.panelBaseDestinationPath.Controls.Add(this.textBoxBaseDestinationPath);
                this.panelBaseDestinationPath.Location = new System.Drawing.Point(8, 8);
                this.panelBaseDestinationPath.Name = "panelBaseDestinationPath";
                this.panelBaseDestinationPath.Size = new System.Drawing.Size(592, 40);
                this.panelBaseDestinationPath.TabIndex = 1;
                // 
                // buttonChangeBaseDestinationPath
                // 
                this.buttonChangeBaseDestinationPath.Location = new System.Drawing.Point(456, 8);
                this.buttonChangeBaseDestinationPath.Name = "buttonChangeBaseDestinationPath";
                this.buttonChangeBaseDestinationPath.Size = new System.Drawing.Size(120, 23);
                this.buttonChangeBaseDestinationPath.TabIndex = 1;
                this.buttonChangeBaseDestinationPath.Text = "フォルダ選択(&B)";
                this.buttonChangeBaseDestinationPath.Click += new System.EventHandler(this.buttonChangeBaseDestinationPath_Click);
                // 
                // labelBaseDestinationPath
                // 
                this.labelBaseDestinationPath.Location = new System.Drawing.Point(8, 8);
                this.labelBaseDestinationPath.Name = "labelBaseDestinationPath";
                this.labelBaseDestinationPath.Size = new System.Drawing.Size(88, 23);
                this.labelBaseDestinationPath.TabIndex = 2;
                this.labelBaseDestinationPath.Text = "保存先";
                // 
                // textBoxBaseDestinationPath
                // 
                this.textBoxBaseDestinationPath.AllowDrop = true;
                this.textBoxBaseDestinationPath.Location = new System.Drawing.Point(104, 8);
                this.textBoxBaseDestinationPath.Name = "textBoxBaseDestinationPath";
                this.textBoxBaseDestinationPath.Size = new System.Drawing.Size(344, 19);
                this.textBoxBaseDestinationPath.TabIndex = 0;
                this.textBoxBaseDestinationPath.Text = "textBoxBaseDestinationPath";
                this.textBoxBaseDestinationPath.DragDrop += new System.Windows.Forms.DragEventHandler(this.textBoxBaseDestinationPath_DragDrop);
                this.textBoxBaseDestinationPath.DragEnter += new System.Windows.Forms.DragEventHandler(this.FilesDragEnter);
                // 
                // tabPageBasic2
                // 
                this.tabPageBasic2.Controls.Add(this.groupBoxRewriteMode);
                this.tabPageBasic2.Controls.Add(this.checkBoxClassFullCopying);
                this.tabPageBasic2.Controls.Add(this.checkBoxMirroring);
                this.tabPageBasic2.Location = new System.Drawing.Point(4, 21);
                this.tabPageBasic2.Name = "tabPageBasic2";
                this.tabPageBasic2.Size = new System.Drawing.Size(648, 295);
                this.tabPageBasic2.TabIndex = 1;
                this.tabPageBasic2.Text = "基本2";
                // 
                // groupBoxRewriteMode
                // 
                this.groupBoxRewriteMode.Controls.Add(this.radioButtonUnExistedFilesOnly);
                this.groupBoxRewriteMode.Controls.Add(this.radioButtonAll);
                this.groupBoxRewriteMode.Controls.Add(this.radioButtonUpdatedFilesOnly);
                this.groupBoxRewriteMode.Location = new System.Drawing.Point(16, 16);
                this.groupBoxRewriteMode.Name = "groupBoxRewriteMode";
                this.groupBoxRewriteMode.Size = new System.Drawing.Size(232, 151);
                this.groupBoxRewriteMode.TabIndex = 0;
                this.groupBoxRewriteMode.TabStop = false;
                this.groupBoxRewriteMode.Text = "ファイル上書きモード";
                // 
                // radioButtonAll
                // 
                this.radioButtonAll.Location = new System.Drawing.Point(24, 66);
                this.radioButtonAll.Name = "radioButtonAll";
                this.radioButtonAll.Size = new System.Drawing.Size(144, 24);
                this.radioButtonAll.TabIndex = 1;
                this.radioButtonAll.Text = "全て(&A)";
                // 
                // radioButtonUpdatedFilesOnly
                // 
                this.radioButtonUpdatedFilesOnly.Location = new System.Drawing.Point(24, 24);
                this.radioButtonUpdatedFilesOnly.Name = "radioButtonUpdatedFilesOnly";
                this.radioButtonUpdatedFilesOnly.Size = new System.Drawing.Size(144, 24);
                this.radioButtonUpdatedFilesOnly.TabIndex = 0;
                this.radioButtonUpdatedFilesOnly.Text = "更新ファイルのみ(&U)";
                // 
                // checkBoxClassFullCopying
                // 
                this.checkBoxClassFullCopying.Location = new System.Drawing.Point(16, 228);
                this.checkBoxClassFullCopying.Name = "checkBoxClassFullCopying";
                this.checkBoxClassFullCopying.Size = new System.Drawing.Size(240, 24);
                this.checkBoxClassFullCopying.TabIndex = 2;
                this.checkBoxClassFullCopying.Text = "最大限に階層化してバックアップ(&F)";
                // 
                // checkBoxMirroring
                // 
                this.checkBoxMirroring.Location = new System.Drawing.Point(16, 189);
                this.checkBoxMirroring.Name = "checkBoxMirroring";
                this.checkBoxMirroring.Size = new System.Drawing.Size(232, 24);
                this.checkBoxMirroring.TabIndex = 1;
                this.checkBoxMirroring.Text = "フォルダ同期(&M)";
                // 
                // tabPageIncludeAndExcludeConditions
                // 
                this.tabPageIncludeAndExcludeConditions.Controls.Add(this.tabControlIncludeAndExcludeConditions);
                this.tabPageIncludeAndExcludeConditions.Location = new System.Drawing.Point(4, 21);
                this.tabPageIncludeAndExcludeConditions.Name = "tabPageIncludeAndExcludeConditions";
                this.tabPageIncludeAndExcludeConditions.Size = new System.Drawing.Size(648, 295);
                this.tabPageIncludeAndExcludeConditions.TabIndex = 2;
                this.tabPageIncludeAndExcludeConditions.Text = "対象・除外";
                // 
                // tabControlIncludeAndExcludeConditions
                // 
                this.tabControlIncludeAndExcludeConditions.Controls.Add(this.tabPageExcludeList);
                this.tabControlIncludeAndExcludeConditions.Controls.Add(this.tabPageExcludeRegExpListForFile);
                this.tabControlIncludeAndExcludeConditions.Controls.Add(this.tabPageExcludeListForDirectory);
                this.tabControlIncludeAndExcludeConditions.Controls.Add(this.tabPageIncludeRegExpListForFile);
                this.tabControlIncludeAndExcludeConditions.Location = new System.Drawing.Point(0, 0);
                this.tabControlIncludeAndExcludeConditions.Name = "tabControlIncludeAndExcludeConditions";
                this.tabControlIncludeAndExcludeConditions.SelectedIndex = 0;
                this.tabControlIncludeAndExcludeConditions.Size = new System.Drawing.Size(536, 264);
                this.tabControlIncludeAndExcludeConditions.TabIndex = 0;
                // 
                // tabPageExcludeList
                // 
                this.tabPageExcludeList.Controls.Add(this.textBoxExcludeList);
                this.tabPageExcludeList.Location = new System.Drawing.Point(4, 21);
                this.tabPageExcludeList.Name = "tabPageExcludeList";
                this.tabPageExcludeList.Size = new System.Drawing.Size(528, 239);
                this.tabPageExcludeList.TabIndex = 0;
                this.tabPageExcludeList.Text = "除外ファイル・フォルダ";
                // 
                // textBoxExcludeList
                // 
                this.textBoxExcludeList.AllowDrop = true;
                this.textBoxExcludeList.Location = new System.Drawing.Point(8, 8);
                this.textBoxExcludeList.Multiline = true;
                this.textBoxExcludeList.Name = "textBoxExcludeList";
                this.textBoxExcludeList.ScrollBars = System.Windows.Forms.ScrollBars.Both;
                this.textBoxExcludeList.Size = new System.Drawing.Size(448, 224);
                this.textBoxExcludeList.TabIndex = 4;
                this.textBoxExcludeList.WordWrap = false;
                this.textBoxExcludeList.DragDrop += new System.Windows.Forms.DragEventHandler(this.textBoxExcludeList_DragDrop);
                this.textBoxExcludeList.DragEnter += new System.Windows.Forms.DragEventHandler(this.FilesDragEnter);
                // 
                // tabPageExcludeRegExpListForFile
                // 
                this.tabPageExcludeRegExpListForFile.Controls.Add(this.textBoxExcludeRegExpListForFile);
                this.tabPageExcludeRegExpListForFile.Location = new System.Drawing.Point(4, 21);
                this.tabPageExcludeRegExpListForFile.Name = "tabPageExcludeRegExpListForFile";
                this.tabPageExcludeRegExpListForFile.Size = new System.Drawing.Size(528, 239);
                this.tabPageExcludeRegExpListForFile.TabIndex = 1;
                this.tabPageExcludeRegExpListForFile.Text = "除外ファイル（正規表現）";
                // 
                // textBoxExcludeRegExpListForFile
                // 
                this.textBoxExcludeRegExpListForFile.Location = new System.Drawing.Point(8, 8);
                this.textBoxExcludeRegExpListForFile.Multiline = true;
                this.textBoxExcludeRegExpListForFile.Name = "textBoxExcludeRegExpListForFile";
                this.textBoxExcludeRegExpListForFile.ScrollBars = System.Windows.Forms.ScrollBars.Both;
                this.textBoxExcludeRegExpListForFile.Size = new System.Drawing.Size(360, 184);
                this.textBoxExcludeRegExpListForFile.TabIndex = 0;
                this.textBoxExcludeRegExpListForFile.WordWrap = false;
                // 
                // tabPageExcludeListForDirectory
                // 
                this.tabPageExcludeListForDirectory.Controls.Add(this.textBoxExcludeRegExpListForDirectory);
                this.tabPageExcludeListForDirectory.Location = new System.Drawing.Point(4, 21);
                this.tabPageExcludeListForDirectory.Name = "tabPageExcludeListForDirectory";
                this.tabPageExcludeListForDirectory.Size = new System.Drawing.Size(528, 239);
                this.tabPageExcludeListForDirectory.TabIndex = 2;
                this.tabPageExcludeListForDirectory.Text = "除外フォルダ（正規表現）";
                // 
                // textBoxExcludeRegExpListForDirectory
                // 
                this.textBoxExcludeRegExpListForDirectory.Location = new System.Drawing.Point(8, 8);
                this.textBoxExcludeRegExpListForDirectory.Multiline = true;
                this.textBoxExcludeRegExpListForDirectory.Name = "textBoxExcludeRegExpListForDirectory";
                this.textBoxExcludeRegExpListForDirectory.ScrollBars = System.Windows.Forms.ScrollBars.Both;
                this.textBoxExcludeRegExpListForDirectory.Size = new System.Drawing.Size(400, 184);
                this.textBoxExcludeRegExpListForDirectory.TabIndex = 0;
                this.textBoxExcludeRegExpListForDirectory.WordWrap = false;
                // 
                // tabPageIncludeRegExpListForFile
                // 
                this.tabPageIncludeRegExpListForFile.Controls.Add(this.textBoxIncludeRegExpListForFile);
                this.tabPageIncludeRegExpListForFile.Location = new System.Drawing.Point(4, 21);
                this.tabPageIncludeRegExpListForFile.Name = "tabPageIncludeRegExpListForFile";
                this.tabPageIncludeRegExpListForFile.Size = new System.Drawing.Size(528, 239);
                this.tabPageIncludeRegExpListForFile.TabIndex = 3;
                this.tabPageIncludeRegExpListForFile.Text = "対象ファイル（正規表現）";
                // 
                // textBoxIncludeRegExpListForFile
                // 
                this.textBoxIncludeRegExpListForFile.Location = new System.Drawing.Point(8, 8);
                this.textBoxIncludeRegExpListForFile.Multiline = true;
                this.textBoxIncludeRegExpListForFile.Name = "textBoxIncludeRegExpListForFile";
                this.textBoxIncludeRegExpListForFile.ScrollBars = System.Windows.Forms.ScrollBars.Both;
                this.textBoxIncludeRegExpListForFile.Size = new System.Drawing.Size(424, 208);
                this.textBoxIncludeRegExpListForFile.TabIndex = 0;
                this.textBoxIncludeRegExpListForFile.WordWrap = false;
                // 
                // tabPageEtc
                // 
                this.tabPageEtc.Controls.Add(this.textBoxPatternName);
                this.tabPageEtc.Controls.Add(this.labelPatternName);
                this.tabPageEtc.Location = new System.Drawing.Point(4, 21);
                this.tabPageEtc.Name = "tabPageEtc";
                this.tabPageEtc.Size = new System.Drawing.Size(648, 295);
                this.tabPageEtc.TabIndex = 3;
                this.tabPageEtc.Text = "その他";
                // 
                // textBoxPatternName
                // 
                this.textBoxPatternName.Location = new System.Drawing.Point(120, 16);
                this.textBoxPatternName.Name = "textBoxPatternName";
                this.textBoxPatternName.Size = new System.Drawing.Size(400, 19);
                this.textBoxPatternName.TabIndex = 0;
                this.textBoxPatternName.Text = "textBoxPatternName";
                // 
                // labelPatternName
                // 
                this.labelPatternName.Location = new System.Drawing.Point(16, 16);
                this.labelPatternName.Name = "labelPatternName";
                this.labelPatternName.Size = new System.Drawing.Size(80, 23);
                this.labelPatternName.TabIndex = 0;
                this.labelPatternName.Text = "パターン名";
                // 
                // panelOKAndCancel
                // 
                this.panelOKAndCancel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
                this.panelOKAndCancel.Controls.Add(this.buttonCancel);
                this.panelOKAndCancel.Controls.Add(this.buttonOK);
                this.panelOKAndCancel.Location = new System.Drawing.Point(8, 336);
                this.panelOKAndCancel.Name = "panelOKAndCancel";
                this.panelOKAndCancel.Size = new System.Drawing.Size(816, 56);
                this.panelOKAndCancel.TabIndex = 1;
                // 
                // buttonCancel
                // 
                this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
                this.buttonCancel.Location = new System.Drawing.Point(416, 16);
                this.buttonCancel.Name = "buttonCancel";
                this.buttonCancel.Size = new System.Drawing.Size(75, 23);
                this.buttonCancel.TabIndex = 1;
                this.buttonCancel.Text = "&Cancel";
                // 
                // buttonOK
                // 
                this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
                this.buttonOK.Location = new System.Drawing.Point(144, 16);
                this.buttonOK.Name = "buttonOK";
                this.buttonOK.Size = new System.Drawing.Size(75, 23);
                this.buttonOK.TabIndex = 0;
                this.buttonOK.Text = "&OK";
                this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
                // 
                // radioButtonUnExistedFilesOnly
                // 
                this.radioButtonUnExistedFilesOnly.AutoSize = true;
                this.radioButtonUnExistedFilesOnly.Location = new System.Drawing.Point(24, 114);
                this.radioButtonUnExistedFilesOnly.Name = "radioButtonUnExistedFilesOnly";
                this.radioButtonUnExistedFilesOnly.Size = new System.Drawing.Size(146, 16);
                this.radioButtonUnExistedFilesOnly.TabIndex = 2;
                this.radioButtonUnExistedFilesOnly.TabStop = true;
                this.radioButtonUnExistedFilesOnly.Text = "存在しないファイルのみ(&E)";
                this.radioButtonUnExistedFilesOnly.UseVisualStyleBackColor = true;
                // 
                // PatternEditForm
                // 
                this.AutoScaleBaseSize = new System.Drawing.Size(5, 12);
                this.CancelButton = this.buttonCancel;
                this.ClientSize = new System.Drawing.Size(672, 405);
                this.Controls.Add(this.panelOKAndCancel);
                this.Controls.Add(this.tabControlEditPattern);
                this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
                this.Name = "PatternEditForm";
                this.Text = "パターン編集";
                this.Resize += new System.EventHandler(this.PatternEditForm_Resize);
                this.Load += new System.EventHandler(this.PatternEditForm_Load);
                this.tabControlEditPattern.ResumeLayout(false);
                this.tabPageBasic.ResumeLayout(false);
                this.panelSourceListOperations.ResumeLayout(false);
                this.panelSourceListOperations.PerformLayout();
                this.panelBaseDestinationPath.ResumeLayout(false);
                this.panelBaseDestinationPath.PerformLayout();
                this.tabPageBasic2.ResumeLayout(false);
                this.groupBoxRewriteMode.ResumeLayout(false);
                this.groupBoxRewriteMode.PerformLayout();
                this.tabPageIncludeAndExcludeConditions.ResumeLayout(false);
                this.tabControlIncludeAndExcludeConditions.ResumeLayout(false);
                this.tabPageExcludeList.ResumeLayout(false);
                this.tabPageExcludeList.PerformLayout();
                this.tabPageExcludeRegExpListForFile.ResumeLayout(false);
                this.tabPageExcludeRegExpListForFile.PerformLayout();
                this.tabPageExcludeListForDirectory.ResumeLayout(false);
                this.tabPageExcludeListForDirectory.PerformLayout();
                this.tabPageIncludeRegExpListForFile.ResumeLayout(false);
                this.tabPageIncludeRegExpListForFile.PerformLayout();
                this.tabPageEtc.ResumeLayout(false);
                this.tabPageEtc.PerformLayout();
                this.panelOKAndCancel.ResumeLayout(false);
                this.ResumeLayout(false);

            }
            #endregion

            // SourceListView の入力補助
            void AddToSourceList( string path ) {

                // 既に同じパスがあるなら追加しない
                if ( ContainsItemInSourceList(path)) {
                    return;
                }

                // Each row is a SourceListViewItem. SavePattern and DeleteUnExistsSourceItems cast
                // rows to this type and read its Path, while ContainsItemInSourceList compares the
                // path with the row's second column.
                SourceListViewItem item = new SourceListViewItem(path);

                listViewSourceList.Items.Add(item);
            }

            // SourceListView の入力補助
            void AddRangeToSourceList( string[] pathList ) {

                // BeginUpdate and EndUpdate wrap the adds so the list redraws only once. This
                // matters when many paths are loaded or dropped at once.
                listViewSourceList.BeginUpdate();

                foreach ( string path in pathList ) {

                    // Each path goes through the duplicate check. A drop that contains a path
                    // already in the list, or the same path twice, adds it only once.
                    AddToSourceList(path);
                }

                listViewSourceList.EndUpdate();
            }

            // SourceListView の入力補助
            // 新規項目（path）がリスト内の項目と重複する場合は true
            // 重複しない場合は false
            bool ContainsItemInSourceList(string path) {

                // Each call scans every row, so a drop of many paths onto a long list does one
                // full scan per path.
                foreach ( System.Windows.Forms.ListViewItem item in listViewSourceList.Items ) {

                    // Duplicates are found by an exact, case-sensitive match on the text of the
                    // second column. Two spellings of the same folder that differ only in case are
                    // both kept.
                    if ( item.SubItems[1].Text == path ) {
                        return true;
                    }
                }

                return false;
            }

            /// <summary>
            /// Appends to the source list without clearing it, and sets every other control
            /// outright. The public constructor is its only caller.
            /// </summary>
            void  LoadPattern() {
                if (currentPattern == null) {
                    throw new ArgumentNullException("currentPattern");
                }

                // バックアップ先
                textBoxBaseDestinationPath.Text = currentPattern.BaseDestinationPath;

                // バックアップ元
                string[] sourcePathList = (string[])currentPattern.SourcePathList.ToArray(typeof(string));
                // ToArray(typeof(string)) requires every element to be a string. Because the rows
                // pass the duplicate check, a pattern listing the same path twice shows one row
                // and, after OK, is saved with one entry.
                AddRangeToSourceList(sourcePathList);

                // RewriteMode
                switch (currentPattern.RewriteMode) {

                    // Each mode checks one of the three buttons. Because they share
                    // groupBoxRewriteMode, checking one clears the others.
                    case RewriteMode.UpdatedFilesOnly:
                        radioButtonUpdatedFilesOnly.Checked = true;
                        break;

                    case RewriteMode.All:
                        radioButtonAll.Checked = true;
                        break;

                    case RewriteMode.UnExistedFilesOnly:
                        radioButtonUnExistedFilesOnly.Checked = true;
                        break;
                }

                // ClassFullCopying
                checkBoxClassFullCopying.Checked = currentPattern.ClassFullCopying;

                // Mirroring
                checkBoxMirroring.Checked = currentPattern.Mirroring;

                // Include, Exclude 設定
                ArrayListToTextBox(currentPattern.ExcludeList, textBoxExcludeList);
                ArrayListToTextBox(currentPattern.ExcludeRegExpListForDirectory, textBoxExcludeRegExpListForDirectory);
                ArrayListToTextBox(currentPattern.ExcludeRegExpListForFile, textBoxExcludeRegExpListForFile);
                ArrayListToTextBox(currentPattern.IncludeRegExpListForFile, textBoxIncludeRegExpListForFile);

                // Name
                textBoxPatternName.Text = currentPattern.Name;
            }

            /// <summary>
            /// Runs only from the OK button. Cancel closes the form without calling it.
            /// </summary>
            void  SavePattern() {

                if (currentPattern == null) {
                    throw new ArgumentNullException("currentPattern");
                }

                // The values are gathered in a new object and handed to the stored pattern through
                // CopyTo at the end, after every control has been read.
                BackupPattern patternTemp = new BackupPattern();

                // Name
                patternTemp.Name = textBoxPatternName.Text;

                // BaseDestinationPath
                patternTemp.BaseDestinationPath = textBoxBaseDestinationPath.Text;

                // SourcePathList
                foreach ( SourceListViewItem item in listViewSourceList.Items ) {
                    // Rows are saved in their current display order, so a sort done with S or a
                    // column click also reorders the saved source list.
                    patternTemp.SourcePathList.Add(item.Path);
                }

                // Rewritemode
                if (radioButtonUpdatedFilesOnly.Checked) {
                    patternTemp.RewriteMode = RewriteMode.UpdatedFilesOnly;
                }
                else if (radioButtonAll.Checked) {
                    patternTemp.RewriteMode = RewriteMode.All;
                }
                else
                {
                    // If neither of the first two buttons is checked, UnExistedFilesOnly is saved.
                    // LoadPattern has no default case, so a mode it does not list leaves all three
                    // buttons unchecked, and saving then turns it into UnExistedFilesOnly.
                    patternTemp.RewriteMode = RewriteMode.UnExistedFilesOnly;
                }

                // ClassFullCopying
                patternTemp.ClassFullCopying = checkBoxClassFullCopying.Checked;

                // Mirroring
                patternTemp.Mirroring = checkBoxMirroring.Checked;

                // Include, Exclude 設定
                patternTemp.ExcludeList.AddRange(textBoxExcludeList.Lines);
                patternTemp.ExcludeRegExpListForDirectory.AddRange(textBoxExcludeRegExpListForDirectory.Lines);
                patternTemp.ExcludeRegExpListForFile.AddRange(textBoxExcludeRegExpListForFile.Lines);
                // Every line of each box is stored, including blank ones. Removing them, if that
                // happens at all, is left to RemoveInValidItems.
                patternTemp.IncludeRegExpListForFile.AddRange(textBoxIncludeRegExpListForFile.Lines);

                // pattern に上書き
                patternTemp.CopyTo(currentPattern);

                // pattern から、無効なアイテムを削除
                currentPattern.RemoveInValidItems();
            }

            // ArrayList を テキストボックスに設定する
            void ArrayListToTextBox( ArrayList arrList, TextBox textBox ) {
                // The whole content of the box is replaced, one list element per line. An empty
                // list gives an empty box.
                textBox.Lines = (string[])arrList.ToArray(typeof(string));
            }

            // コンポーネントのサイズと位置を区画ごとに調整
            private void AdjustComponentsSizeAndPosition() {

                // Tabコントロール の サイズ
                tabControlEditPattern.Width = this.Width - 20;
                // The 40 pixels leave room for the title bar and borders. Example: a form of 672
                // by 405 with a 56-pixel button panel gives a tab control of 652 by 309.
                tabControlEditPattern.Height = this.Height - panelOKAndCancel.Height - 40;

                // OKボタンとCancelボタン の 位置
                panelOKAndCancel.Width = tabControlEditPattern.Width;
                // The button panel always sits COMPONENT_MARGIN pixels below the tab control, so
                // the two move together when the form is resized.
                panelOKAndCancel.Top = tabControlEditPattern.Bottom + COMPONENT_MARGIN;

                // OKボタン と Cancelボタン の 横位置
                buttonOK.Left = panelOKAndCancel.Width / 3 - buttonOK.Width / 2;
                // Centres the buttons at one third and two thirds of the panel. With a panel 652
                // wide and buttons 75 wide, OK goes to 217 - 37 = 180 and Cancel to 434 - 37 =
                // 397, and each integer division rounds down.
                buttonCancel.Left = panelOKAndCancel.Width / 3 * 2 - buttonOK.Width / 2;

                // 保存元リスト の サイズ
                listViewSourceList.Width = tabControlEditPattern.Width - 20;
                // The height is measured from the list's own Top, so moving the list down shortens
                // it rather than pushing it past the tab's edge.
                listViewSourceList.Height = tabControlEditPattern.Height - listViewSourceList.Top - 30;
                listViewSourceList.Columns[0].Width = listViewSourceList.Width / 3;
                // The first column gets a third of the list width, and the path column gets the
                // rest minus the margin. A list 632 wide gives columns of 210 and 412.
                listViewSourceList.Columns[1].Width = listViewSourceList.Width - listViewSourceList.Columns[0].Width - COMPONENT_MARGIN;

                // 対象・除外 の サイズと位置
                tabControlIncludeAndExcludeConditions.Width = tabControlEditPattern.Width - 20;
                // The inner filter tab control is 20 pixels narrower and shorter than the outer
                // one, and its four text boxes are then sized from it.
                tabControlIncludeAndExcludeConditions.Height = tabControlEditPattern.Height - 20;

                // 各TextBox の サイズと位置
                AdjustTextBoxSizeAndPosition(textBoxExcludeList, tabControlIncludeAndExcludeConditions);
                AdjustTextBoxSizeAndPosition(textBoxExcludeRegExpListForDirectory, tabControlIncludeAndExcludeConditions);
                AdjustTextBoxSizeAndPosition(textBoxExcludeRegExpListForFile, tabControlIncludeAndExcludeConditions);
                AdjustTextBoxSizeAndPosition(textBoxIncludeRegExpListForFile, tabControlIncludeAndExcludeConditions);
            }

           // TextBox の サイズと位置
            private void AdjustTextBoxSizeAndPosition( TextBox textBox, TabControl patentTab ) {
                textBox.Width = patentTab.Width - 20;
                // Each filter box is 20 pixels narrower and 40 pixels shorter than the inner tab
                // control. The 40 pixels leave room for the tab strip.
                textBox.Height = patentTab.Height - 40;
            }

            #region Conponents Event Handler

            // Form リサイズ 発生時
            private void PatternEditForm_Resize(object sender, EventArgs e)
            {
                // Fires on every size change, so each resize recomputes the whole layout from the
                // form's current Width and Height.
                AdjustComponentsSizeAndPosition();
            }

            // "OK" 発生時
            private void buttonOK_Click(object sender, EventArgs e)
            {
                // buttonOK has DialogResult OK, so a modal form closes after this handler returns,
                // and saving happens before the caller sees the result.
                SavePattern();
            }

            // "バックアップ先を編集" ボタンクリック時
            private void buttonChangeBaseDestinationPath_Click(object sender, EventArgs e)
            {
                // The chosen folder replaces the text only on OK, so cancelling the dialog keeps
                // the current destination. Passing this makes the form the dialog's owner.
                if ( folderBrowserDialogBaseDestinationPath.ShowDialog(this) == DialogResult.OK ) {
                    textBoxBaseDestinationPath.Text = folderBrowserDialogBaseDestinationPath.SelectedPath;
                }
            }

            // ファイルのドラッグ時
            private void FilesDragEnter( object sender, DragEventArgs e )
            {
                // Only file-drop data is accepted. Any other dragged content, such as plain text,
                // shows the no-drop cursor on all three targets that share this handler.
                if ( e.Data.GetDataPresent(DataFormats.FileDrop) ) {
                    // The three drop handlers ignore which effect is chosen and read the FileDrop
                    // paths regardless.
                    e.Effect = DragDropEffects.All;
                }
                else {
                    e.Effect = DragDropEffects.None;
                }
            }

            // 除外ファイル・フォルダ の入力補助
            // 引数で渡されたパスがリストに無ければ、末尾に追加する
            private void AddRangeToExcludeList( string[] pathList ) {

                // 既存の行と追加分を ArrayList にまとめる
                ArrayList tmpList = new ArrayList();

                tmpList.AddRange(textBoxExcludeList.Lines);

                foreach ( string path in pathList ) {
                    // Only paths that exist as a file or folder when dropped are added. Exact
                    // string duplicates of lines already in the box are skipped, and existing
                    // lines, including blank ones, are kept as they are.
                    if ( FileUtils.FileOrDirectoryExists(path) && !ContainsItemInExcludeList(path) ) {
                        tmpList.Add(path);
                    }
                }

                // ContainsItemInExcludeList reads the box, and the box is not updated until this
                // line. One drop that holds the same new path twice therefore adds it twice.
                ArrayListToTextBox(tmpList, textBoxExcludeList);
            }

            // 除外ファイル・フォルダ の入力補助
            // 新規項目（path）がリスト内の項目と重複する場合は true
            // 重複しない場合は false
            private bool ContainsItemInExcludeList( string path ) {
                // The comparison is exact and case-sensitive, with no trimming, so a line with a
                // trailing space does not match.
                foreach ( string tmp in textBoxExcludeList.Lines ) {
                    if ( tmp == path ) {
                        return true;
                    }
                }

                return false;
            }

            // 除外ファイル・フォルダ にドロップ時
            private void textBoxExcludeList_DragDrop(object sender, DragEventArgs e)
            {
                // Passing false for autoConvert asks only for data already stored as FileDrop,
                // which FilesDragEnter confirmed was present.
                string[] filePathList = (string[])e.Data.GetData(DataFormats.FileDrop, false);

                AddRangeToExcludeList(filePathList);
            }

            // 保存元 にドロップ時
            private void listViewSourceList_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
            {
                // The drop is accepted without checking whether the paths exist. Missing sources
                // can be removed later with the toolbar's second button.
                string[] filePathList = (string[])e.Data.GetData(DataFormats.FileDrop, false);

                AddRangeToSourceList(filePathList);
            }

            // 保存先 にドロップ時
            private void textBoxBaseDestinationPath_DragDrop(object sender, DragEventArgs e)
            {
                string[] path = (string[])e.Data.GetData(DataFormats.FileDrop, false);

                // Only the first dropped path is used, and only when it is an existing directory.
                // Dropping a file or several items changes nothing beyond that first entry.
                if ( path.Length >= 1 ) {
                    if ( System.IO.Directory.Exists(path[0]) ) {

                        textBoxBaseDestinationPath.Text = path[0];
                    }
                }
            }

            // SourceListView の選択アイテムを削除
            private void DeleteSelectedSourceItems()
            {
                if ( listViewSourceList.SelectedItems.Count == 0 ) {
                    return;
                }

                // The selection is checked before the prompt, so an empty selection never asks the
                // user anything.
                if (!Velnelia.Windows.Forms.MessageBox.ShowConfirmBox(currentGlobalOption.ConfirmBeforeDeleteSourceItems, "選択したアイテムを全て削除しますか？")) {
                    return;
                }

                // BeginUpdate holds redrawing until EndUpdate, so removing many selected rows
                // repaints once.
                listViewSourceList.BeginUpdate();

                // The loop runs from the last item back to the first, so removing item i does not
                // shift the items still to be checked.
                for (int i = listViewSourceList.Items.Count - 1; 0 <= i; i-- ) {
                    if ( listViewSourceList.Items[i].Selected ) {
                        listViewSourceList.Items.RemoveAt(i);
                    }
                }

                // Both early returns happen before BeginUpdate, so BeginUpdate and EndUpdate are
                // always called as a pair.
                listViewSourceList.EndUpdate();
            }

            // SourceListView KeyDown
            private void listViewSourceList_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {

                if ( e.KeyCode == Keys.Delete ) {
                    DeleteSelectedSourceItems();
                }

                // F, R and S react with or without modifier keys, since only KeyCode is tested.
                if ( e.KeyCode == Keys.F ) {
                    Find();
                }

                if ( e.KeyCode == Keys.R ) {
                    Replace();
                }

                if ( e.KeyCode == Keys.S ) {
                   // Sort uses the SourceListViewItemComparer set in the constructor, in whatever
                   // direction the last column click left ReverseMode. Pressing S does not flip
                   // it.
                   listViewSourceList.Sort();
                }
            }

            // Load 発生時
            private void PatternEditForm_Load(object sender, EventArgs e)
            {
                // Sizes are set here as well as on Resize, so the layout matches the actual form
                // size before it first shows, not just after the user resizes it.
                AdjustComponentsSizeAndPosition();
            }

            /// <summary>
            /// The sorter is the SourceListViewItemComparer assigned in the public constructor, and
            /// the cast fails for any other type.
            /// </summary>
            private void listViewSourceList_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e) {

                // クリック時に ソート順をリバースします
                SourceListViewItemComparer cmp = (SourceListViewItemComparer)listViewSourceList.ListViewItemSorter;

                // Every column click reverses the order, whichever column is clicked. Clicking
                // twice brings back the previous order.
                cmp.ReverseMode = !cmp.ReverseMode;

                listViewSourceList.Sort();
            }

            // SourceListView の存在しないアイテムを削除
            private void DeleteUnExistsSourceItems() {

                // This prompt is shown even when the list is empty or every path exists. The
                // option only decides whether a confirmation is asked at all.
                if (!Velnelia.Windows.Forms.MessageBox.ShowConfirmBox(currentGlobalOption.ConfirmBeforeDeleteSourceItems, "存在しないアイテムを全て削除しますか？")) {
                    return;
                }

                // The loop goes backwards for the same reason. It also runs without BeginUpdate,
                // so the list redraws after each removal.
                for (int i = listViewSourceList.Items.Count - 1; 0 <= i; i-- ) {

                    // The cast holds because AddToSourceList is the only place in this form that
                    // creates rows, and it creates SourceListViewItem.
                    SourceListViewItem item = (SourceListViewItem)listViewSourceList.Items[i];

                    // FileOrDirectoryExists is called once per row, so each path is checked
                    // against the file system at the moment the command runs.
                    if ( !FileUtils.FileOrDirectoryExists(item.Path) ) {
                        listViewSourceList.Items.Remove(item);
                    }
                }
            }

            // 保存元内で 検索
            private void Find() {

                // patternEditHelper is set by the constructor before the form can be shown, so it
                // is available to every key press and toolbar click.
                this.patternEditHelper.ShowFindDialog();
            }

            // 保存元内で 置換
            private void Replace() {

                this.patternEditHelper.ShowReplaceDialog();
            }

            // ToolBar 内のボタンクリック時
            private void toolBarSourceListOperations_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e) {

                // The case numbers are positions in toolBarSourceListOperations.Buttons, not
                // ImageIndex values. Reordering the AddRange in InitializeComponent changes which
                // action each button runs.
                switch (this.toolBarSourceListOperations.Buttons.IndexOf(e.Button) ) {

                    // Position 0 is the delete button, 1 removes missing items, 2 searches and 3
                    // replaces, matching the AddRange order.
                    case 0:
                        DeleteSelectedSourceItems();
                        break;

                    case 1:
                        DeleteUnExistsSourceItems();
                        break;

                    case 2:
                        Find();
                        break;

                    case 3:
                        Replace();
                        break;

                    default:
                        // A button not found in Buttons gives -1 and does nothing.
                        return;
                }
            }
            #endregion

            // FocusPen の構築
            Pen MakeFocusPen() {
                // A new pen is returned on each call, and the caller in
                // listViewSourceList_DrawItem disposes it through a using block.
                Pen pen = new Pen(Color.Red, 2);

                return pen;
            }

            // FocusRectangle の構築
            Rectangle MakeFocusRectangle( Rectangle rectangle ) {

                // 項目の左端に細い縦線を置く
                const int focusWidth = 1;
                const int focusHeight = 1;
                // focusHeight serves both as the vertical inset and as the horizontal offset from
                // the left edge. Changing it moves the bar right as well as shortening it.
                Rectangle focusRectangle = new Rectangle();
                // The result is a bar one pixel wide, inset by one pixel from the top and bottom.
                // For bounds at (0, 40) with height 20, the bar is at (1, 41) and is 1 by 18.
                focusRectangle.Size = new Size(focusWidth, rectangle.Height - focusHeight * 2);
                focusRectangle.Location = new Point(rectangle.Left + focusHeight, rectangle.Top + focusHeight);

                return focusRectangle;
            }

            private void listViewSourceList_DrawColumnHeader( object sender, DrawListViewColumnHeaderEventArgs e ) {
                // Headers keep the system look. OwnerDraw is only needed for the focused row.
                e.DrawDefault = true;
            }

            private void listViewSourceList_DrawSubItem( object sender, DrawListViewSubItemEventArgs e ) {
                // Subitems are always drawn by the system, including those of the focused row.
                e.DrawDefault = true;
            }

            private void listViewSourceList_DrawItem( object sender, DrawListViewItemEventArgs e ) {

                // Only the focused row is painted by hand: its background, a red focus bar and its
                // text. All other rows, and every subitem and header, use the default drawing.
                if ( e.Item.Focused ) {
                    // The background is painted first, then the bar and then the text, so each
                    // later step paints over the earlier ones.
                    e.DrawBackground();
                    using (Pen focusPen = MakeFocusPen()) {
                        e.Graphics.DrawRectangle(focusPen, MakeFocusRectangle(e.Bounds));
                    }
                    e.DrawText();
                }
                else {
                    e.DrawDefault = true;
                }
            }
    }
    }
