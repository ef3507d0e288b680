/*
 * A WinForms user control that pairs a caption label with a text box and a clickable picture; the
 * picture opens either a file dialog or a folder dialog, and the chosen path is written into the
 * text box. Most public properties pass straight through to the inner TextBox, the two labels or
 * the two dialogs, so most state lives in those child controls. Only the caption style, outdent,
 * browse type and filename-only flag are kept in fields here. Setting CaptionStyle, Caption or
 * OutDent calls Redraw, which shows one of the two labels and sizes the top or indent panel, and
 * the Resize handler then enforces a minimum width and a fixed height. Every text change, whether
 * typed, dropped or picked in a dialog, passes through TextBox1_TextChanged. That handler may cut
 * the text down to the file name before it raises this control's own TextChanged event.
 */
#pragma warning disable IDE0079
#pragma warning disable CS0108
#pragma warning disable IDE1006,MA0160

using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace BrowseField
{
    public class BrowseField : UserControl
    {
        /// <summary>
        /// Read when the picture is clicked, to choose which dialog opens; FileName and
        /// FilenameOnly only act in File mode.
        /// </summary>
        public enum BrowseTypes
        {
            // only file browsing is supported
            File,
            // only folder browsing is supported
            Folder
        }

        /// <summary>
        /// Redraw maps each value to one drawing method. Top and OutDent both show LabelTop above
        /// the box, and OutDent also pushes the text box right by OutDent pixels through
        /// PanelIndent.
        /// </summary>
        public enum CaptionStyles
        {
            // captions appear at the top
            Top,

            // captions appear on the left
            Left,

            // captions appear to the left but outdented
            OutDent
        }

        /// <summary>
        /// Has the same shape as EventHandler. It types the TextChanged event declared below, which
        /// hides the inherited one.
        /// </summary>
        public delegate void TextChangedEventHandler(object sender, EventArgs ev);

        /// <summary>
        /// Dispose disposes this container only when it is non-null.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Each child control field is reached through an internal property of the same name
        /// without the underscore. The PictureBox1 and TextBox1 setters move their event handlers
        /// whenever the instance is replaced.
        /// </summary>
        [AccessedThroughProperty("PanelTop")]
        private Panel _PanelTop;

        [AccessedThroughProperty("PanelBottom")]
        private Panel _PanelBottom;

        [AccessedThroughProperty("PanelIndent")]
        private Panel _PanelIndent;

        [AccessedThroughProperty("PanelPicture")]
        private Panel _PanelPicture;

        [AccessedThroughProperty("PictureBox1")]
        private PictureBox _PictureBox1;

        [AccessedThroughProperty("TextBox1")]
        private TextBox _TextBox1;

        [AccessedThroughProperty("OpenFileDialog1")]
        private OpenFileDialog _OpenFileDialog1;

        [AccessedThroughProperty("FolderBrowserDialog1")]
        private FolderBrowserDialog _FolderBrowserDialog1;

        [AccessedThroughProperty("LabelTop")]
        private Label _LabelTop;

        [AccessedThroughProperty("LabelLeft")]
        private Label _LabelLeft;

        /// <summary>
        /// Read by Redraw to pick the layout, and by the Resize handler to pick the size rule.
        /// </summary>
        private CaptionStyles _captionStyle;

        /// <summary>
        /// Width in pixels given to PanelIndent, but only while the style is OutDent; the other
        /// styles overwrite that width.
        /// </summary>
        private int _outdent;

        private BrowseTypes _BrowseType;

        private bool _FilenameOnly;

        /// <summary>
        /// Backing delegate for the custom TextChanged event; it is null while nothing is
        /// subscribed.
        /// </summary>
        private TextChangedEventHandler TextChangedEvent;

        /// <summary>
        /// Starts with a Top caption, a 20 pixel outdent, Folder browsing and full paths kept.
        /// These defaults are set before InitializeComponent builds the children that the Resize
        /// handler reads.
        /// </summary>
        public BrowseField()
        {
            Resize += new EventHandler(BrowseField_Resize);
            _captionStyle = CaptionStyles.Top;
            _outdent = 20;
            _BrowseType = BrowseTypes.Folder;
            _FilenameOnly = false;
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Setters carry MethodImplOptions.Synchronized, so each assignment runs under a lock on
        /// this instance.
        /// </summary>
        internal virtual Panel PanelTop
        {
            get => _PanelTop;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _PanelTop = value;
        }

        internal virtual Panel PanelBottom
        {
            get => _PanelBottom;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _PanelBottom = value;
        }

        internal virtual Panel PanelIndent
        {
            get => _PanelIndent;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _PanelIndent = value;
        }

        internal virtual Panel PanelPicture
        {
            get => _PanelPicture;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _PanelPicture = value;
        }

        internal virtual PictureBox PictureBox1
        {
            get => _PictureBox1;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // The handler is taken off the old instance before the swap, so a replaced
                // PictureBox no longer opens dialogs and the new one is subscribed exactly once.
                if (_PictureBox1 != null)
                {
                    _PictureBox1.Click -= new EventHandler(PictureBox1_Click);
                }
                _PictureBox1 = value;
                if (_PictureBox1 != null)
                {
                    _PictureBox1.Click += new EventHandler(PictureBox1_Click);
                }
            }
        }

        internal virtual TextBox TextBox1
        {
            get => _TextBox1;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // Unhooks all three handlers from the outgoing text box, so drag-drop and text
                // changes on it no longer reach this control.
                if (_TextBox1 != null)
                {
                    _TextBox1.DragDrop -= new DragEventHandler(TextBox1_DragDrop);
                    _TextBox1.DragEnter -= new DragEventHandler(TextBox1_DragEnter);
                    _TextBox1.TextChanged -= new EventHandler(TextBox1_TextChanged);
                }
                _TextBox1 = value;
                if (_TextBox1 != null)
                {
                    _TextBox1.DragDrop += new DragEventHandler(TextBox1_DragDrop);
                    _TextBox1.DragEnter += new DragEventHandler(TextBox1_DragEnter);
                    _TextBox1.TextChanged += new EventHandler(TextBox1_TextChanged);
                }
            }
        }

        internal virtual OpenFileDialog OpenFileDialog1
        {
            get => _OpenFileDialog1;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _OpenFileDialog1 = value;
        }

        internal virtual FolderBrowserDialog FolderBrowserDialog1
        {
            get => _FolderBrowserDialog1;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _FolderBrowserDialog1 = value;
        }

        internal virtual Label LabelTop
        {
            get => _LabelTop;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _LabelTop = value;
        }

        internal virtual Label LabelLeft
        {
            get => _LabelLeft;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _LabelLeft = value;
        }

        /// <summary>
        /// Builds the layout tree. PanelTop is docked on top and holds LabelTop; PanelBottom fills
        /// the rest and holds PanelIndent on the left (with LabelLeft), PanelPicture on the right
        /// (with the browse image), and TextBox1 filling the middle. Fill controls are added before
        /// the edge-docked ones, so the edges claim their space first and the fill control gets
        /// what remains. The starting state matches the Top style: LabelLeft is hidden and
        /// PanelIndent has zero width.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new(typeof(BrowseField));
            PanelTop = new Panel();
            LabelTop = new Label();
            PanelBottom = new Panel();
            TextBox1 = new TextBox();
            PanelPicture = new Panel();
            PictureBox1 = new PictureBox();
            PanelIndent = new Panel();
            OpenFileDialog1 = new OpenFileDialog();
            FolderBrowserDialog1 = new FolderBrowserDialog();
            LabelLeft = new Label();
            PanelTop.SuspendLayout();
            PanelBottom.SuspendLayout();
            PanelPicture.SuspendLayout();
            PanelIndent.SuspendLayout();
            SuspendLayout();
            // 
            // PanelTop
            // 
            PanelTop.Controls.Add(LabelTop);
            PanelTop.Dock = DockStyle.Top;
            PanelTop.Location = new Point(0, 0);
            PanelTop.Name = "PanelTop";
            PanelTop.Size = new Size(288, 20);
            PanelTop.TabIndex = 0;
            // 
            // LabelTop
            // 
            LabelTop.AutoSize = true;
            LabelTop.Location = new Point(0, 2);
            LabelTop.Name = "LabelTop";
            LabelTop.Size = new Size(43, 16);
            LabelTop.TabIndex = 1;
            LabelTop.Text = "Caption";
            // 
            // PanelBottom
            // 
            PanelBottom.Controls.Add(TextBox1);
            PanelBottom.Controls.Add(PanelPicture);
            PanelBottom.Controls.Add(PanelIndent);
            PanelBottom.Dock = DockStyle.Fill;
            PanelBottom.Location = new Point(0, 20);
            PanelBottom.Name = "PanelBottom";
            PanelBottom.Size = new Size(288, 20);
            PanelBottom.TabIndex = 1;
            // 
            // TextBox1
            // 
            TextBox1.AllowDrop = true;
            TextBox1.Dock = DockStyle.Fill;
            TextBox1.Location = new Point(0, 0);
            TextBox1.Name = "TextBox1";
            TextBox1.Size = new Size(264, 20);
            TextBox1.TabIndex = 2;
            TextBox1.Text = "";
            // 
            // PanelPicture
            // 
            PanelPicture.Controls.Add(PictureBox1);
            PanelPicture.Dock = DockStyle.Right;
            PanelPicture.Location = new Point(264, 0);
            PanelPicture.Name = "PanelPicture";
            PanelPicture.Size = new Size(24, 20);
            PanelPicture.TabIndex = 1;
            // 
            // PictureBox1
            // 
            PictureBox1.Image = (Image)resources.GetObject("PictureBox1.Image");
            PictureBox1.Location = new Point(3, 3);
            PictureBox1.Name = "PictureBox1";
            PictureBox1.Size = new Size(16, 16);
            PictureBox1.SizeMode = PictureBoxSizeMode.AutoSize;
            PictureBox1.TabIndex = 0;
            PictureBox1.TabStop = false;
            // 
            // PanelIndent
            // 
            PanelIndent.Controls.Add(LabelLeft);
            PanelIndent.Dock = DockStyle.Left;
            PanelIndent.Location = new Point(0, 0);
            PanelIndent.Name = "PanelIndent";
            PanelIndent.Size = new Size(0, 20);
            PanelIndent.TabIndex = 0;
            // 
            // LabelLeft
            // 
            LabelLeft.AutoSize = true;
            LabelLeft.Location = new Point(0, 3);
            LabelLeft.Name = "LabelLeft";
            LabelLeft.Size = new Size(43, 16);
            LabelLeft.TabIndex = 2;
            LabelLeft.Text = "Caption";
            LabelLeft.Visible = false;
            // 
            // BrowseField
            // 
            Controls.Add(PanelBottom);
            Controls.Add(PanelTop);
            Name = "BrowseField";
            Size = new Size(288, 40);
            PanelTop.ResumeLayout(false);
            PanelBottom.ResumeLayout(false);
            PanelPicture.ResumeLayout(false);
            PanelIndent.ResumeLayout(false);
            ResumeLayout(false);
        }

        /// <summary>
        /// One value seeds both dialogs. The getter reads only the file dialog, so after a folder
        /// is picked, FolderBrowserDialog1.SelectedPath changes while this getter still returns the
        /// earlier value.
        /// </summary>
        [Category("Behavior")]
        [DefaultValue("")]
        [Description("Sets the initial directory for the file or folder browser dialog")]
        public string InitialDirectoy
        {
            get => OpenFileDialog1.InitialDirectory;
            set
            {
                OpenFileDialog1.InitialDirectory = value;
                FolderBrowserDialog1.SelectedPath = value;
            }
        }

        /// <summary>
        /// Any assignment, even the same value, re-applies the layout at once through Redraw.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue(CaptionStyles.Top)]
        [Description("Describes where the caption label is positioned relative to the textbox")]
        public CaptionStyles CaptionStyle
        {
            get => _captionStyle;
            set
            {
                _captionStyle = value;
                Redraw();
            }
        }

        /// <summary>
        /// Both labels always get the same text, so switching style never shows a stale caption.
        /// Redraw follows because the AutoSize labels resize with their text: Top uses
        /// LabelTop.Height and Left uses LabelLeft.Width.
        /// </summary>
        [DefaultValue("")]
        [Category("Appearance")]
        [Description("The text value of the caption label")]
        public string Caption
        {
            get => LabelTop.Text;
            set
            {
                LabelTop.Text = value;
                LabelLeft.Text = value;
                Redraw();
            }
        }

        /// <summary>
        /// Only visible in OutDent style. Example: with OutDent set to 30, PanelIndent becomes 30
        /// pixels wide, so the text box starts 30 pixels right of the caption above it.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue(20)]
        [Description("The amount of space the label is outdented from the textbox, for Wizard 97 applications.")]
        public int OutDent
        {
            get => _outdent;
            set
            {
                _outdent = value;
                Redraw();
            }
        }

        /// <summary>
        /// No Redraw is needed, since the value only matters when the picture is clicked.
        /// </summary>
        [Category("Behavior")]
        [DefaultValue(BrowseTypes.Folder)]
        [Description("Specifies the type of search to be done, file or folder.")]
        public BrowseTypes BrowseType
        {
            get => _BrowseType;
            set => _BrowseType = value;
        }

        /// <summary>
        /// Takes everything after the last backslash. Example: "C:\dir\a.txt" has its last
        /// backslash at index 6, so the result is "a.txt". In Folder mode the result is always an
        /// empty string.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue("")]
        [Description("If a path to a file is selected, this returns only the file name.")]
        // A text with no backslash, such as one FilenameOnly has cut, is the file name itself.
        public string FileName => _BrowseType == BrowseTypes.File ? Text.Substring(Text.LastIndexOf("\\", StringComparison.Ordinal) + 1) : "";

        /// <summary>
        /// Acts only on the next text change; turning it on does not rewrite text that is already
        /// present.
        /// </summary>
        [Category("Behavior")]
        [DefaultValue(false)]
        [Description("If set to true and in file mode, the text will reflect only the selected filename.")]
        public bool FilenameOnly
        {
            get => _FilenameOnly;
            set => _FilenameOnly = value;
        }

        /// <summary>
        /// From here on, most properties forward to TextBox1, so their values are stored in the
        /// text box rather than in this control.
        /// </summary>
        [Category("Behavior")]
        [DefaultValue(CharacterCasing.Normal)]
        [Description("Indicates if all characters should be left alone or converted to uppercase or lowercase.")]
        public CharacterCasing CharacterCasing
        {
            get => TextBox1.CharacterCasing;
            set => TextBox1.CharacterCasing = value;
        }

        [Category("Appearance")]
        [Browsable(false)]
        [Description("The length of the currently selected text.")]
        public int SelectionLength
        {
            get => TextBox1.SelectionLength;
            set => TextBox1.SelectionLength = value;
        }

        [Category("Behavior")]
        [DefaultValue(true)]
        [Description("Determines if the text can be edited by hand.")]
        public bool EditEnabled
        {
            get => TextBox1.Enabled;
            set => TextBox1.Enabled = value;
        }

        [Category("Behavior")]
        [DefaultValue("")]
        [Description("Indicates the character to display for password input for single-line edit controls.")]
        public char PasswordChar
        {
            get => TextBox1.PasswordChar;
            set => TextBox1.PasswordChar = value;
        }

        [Category("Appearance")]
        [DefaultValue(ScrollBars.None)]
        [Description("Indicates, for multi-line edit controls, which scroll bars will be shown for this control.")]
        public ScrollBars ScrollBars
        {
            get => TextBox1.ScrollBars;
            set => TextBox1.ScrollBars = value;
        }

        /// <summary>
        /// Declared new, so callers holding a Control or UserControl reference reach the base Text
        /// and not the text box. Assignments here go through TextBox1_TextChanged and may be cut to
        /// the file name.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue("")]
        [Description("The text value of the control.")]
        [Browsable(true)]
        public new string Text
        {
            get => TextBox1.Text;
            set => TextBox1.Text = value;
        }

        [Category("Appearance")]
        [DefaultValue(HorizontalAlignment.Left)]
        [Description("Indicates how the text should be aligned for edit controls.")]
        public HorizontalAlignment TextAlign
        {
            get => TextBox1.TextAlign;
            set => TextBox1.TextAlign = value;
        }

        [Category("Appearance")]
        [Description("The background color used to display text and graphics in the control.")]
        public Color TextBackColor
        {
            get => TextBox1.BackColor;
            set => TextBox1.BackColor = value;
        }

        [Category("Appearance")]
        [DefaultValue(BorderStyle.Fixed3D)]
        [Description("Indicates whether or not the edit control should have a border.")]
        public BorderStyle BorderStyle
        {
            get => TextBox1.BorderStyle;
            set => TextBox1.BorderStyle = value;
        }

        [Category("Behavior")]
        [DefaultValue(true)]
        [Browsable(false)]
        [Description("Indicates if the edit control can undo the previous action.")]
        public bool CanUndo => TextBox1.CanUndo;

        [Category("Appearance")]
        [DefaultValue(KnownColor.WindowText)]
        [Description("The foreground color used to display text in the control.")]
        public Color TextForeColor
        {
            get => TextBox1.ForeColor;
            set => TextBox1.ForeColor = value;
        }

        /// <summary>
        /// The getter reads LabelTop; the setter keeps both labels the same colour. No Redraw is
        /// needed because colour does not change label size.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue(KnownColor.WindowText)]
        [Description("The foreground color used to display the caption.")]
        public Color CaptionForeColor
        {
            get => LabelTop.ForeColor;
            set
            {
                LabelTop.ForeColor = value;
                LabelLeft.ForeColor = value;
            }
        }

        [Category("Behavior")]
        [Description("Indicates that the selection should be hidden when the edit control loses focus.")]
        public bool HideSelection
        {
            get => TextBox1.HideSelection;
            set => TextBox1.HideSelection = value;
        }

        [Category("Behavior")]
        [DefaultValue(32767)]
        [Description("Specifies the maximum number of characters that can be entered into the edit control.")]
        public int MaxLength
        {
            get => TextBox1.MaxLength;
            set => TextBox1.MaxLength = value;
        }

        [Category("Behavior")]
        [DefaultValue(false)]
        [Browsable(false)]
        [Description("Indicates if the text in the edit control has been modified by the user.")]
        public bool Modified
        {
            get => TextBox1.Modified;
            set => TextBox1.Modified = value;
        }

        [Category("Behavior")]
        [Description("Controls whether the text in the edit control can be changed or not.")]
        public bool ReadOnly
        {
            get => TextBox1.ReadOnly;
            set => TextBox1.ReadOnly = value;
        }

        /// <summary>
        /// A null assignment is ignored, so the current selection stays untouched.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue("")]
        [Browsable(false)]
        [Description("The currently selected text.")]
        public string SelectedText
        {
            get => TextBox1.SelectedText;
            set
            {
                if (value != null)
                {
                    TextBox1.SelectedText = value;
                }
            }
        }

        [Category("Appearance")]
        [DefaultValue(0)]
        [Browsable(false)]
        [Description("The beginning of the currently selected text.")]
        public int SelectionStart
        {
            get => TextBox1.SelectionStart;
            set => TextBox1.SelectionStart = value;
        }

        [DefaultValue(0)]
        [Browsable(false)]
        [Description("The number of characters contained in the text of the control.")]
        public int TextLength => TextBox1.TextLength;

        /// <summary>
        /// This and the neighbouring focus members report the inner text box's state, not the user
        /// control's own.
        /// </summary>
        [Category("Focus")]
        [DefaultValue(true)]
        [Browsable(false)]
        [Description("Checks if this control can receive the focus.")]
        public bool CanFocus => TextBox1.CanFocus;

        [Category("Focus")]
        [DefaultValue(true)]
        [Browsable(false)]
        [Description("Checks if this control can be selected.")]
        public bool CanSelect => TextBox1.CanSelect;

        [Category("Focus")]
        [DefaultValue(false)]
        [Browsable(false)]
        [Description("Determines if this control is currently capturing all mouse input.")]
        public bool Capture
        {
            get => TextBox1.Capture;
            set => TextBox1.Capture = value;
        }

        [DefaultValue(false)]
        [Browsable(false)]
        [Description("Determines if this control or one if its children currently has the focus.")]
        public bool ContainsFocus => TextBox1.ContainsFocus;

        [Category("Behavior")]
        [Description("The shortcut menu to display when the user right-clicks the control.")]
        public ContextMenu ContextMenu
        {
            get => TextBox1.ContextMenu;
            set => TextBox1.ContextMenu = value;
        }

        [DefaultValue(false)]
        [Browsable(false)]
        [Description("Determines if this control has focus.")]
        public bool Focused => TextBox1.Focused;

        [Category("Appearance")]
        [Description("The font used to display text in the control.")]
        public Font TextFont
        {
            get => TextBox1.Font;
            set => TextBox1.Font = value;
        }

        /// <summary>
        /// Both labels are kept on the same font, so either caption style looks the same.
        /// </summary>
        [Category("Appearance")]
        [Description("The font used to display the caption in the control.")]
        public Font CaptionFont
        {
            get => LabelTop.Font;
            set
            {
                LabelTop.Font = value;
                LabelLeft.Font = value;
            }
        }

        /// <summary>
        /// This and the next two properties only affect File mode, because the file dialog is only
        /// opened when BrowseType is File.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue("")]
        [Description("The title to display in the file dialog.")]
        public string FileDialogTitle
        {
            get => OpenFileDialog1.Title;
            set => OpenFileDialog1.Title = value;
        }

        [Category("Appearance")]
        [DefaultValue("")]
        [Description("The file filter for the file dialog.")]
        public string FileDialogFilter
        {
            get => OpenFileDialog1.Filter;
            set => OpenFileDialog1.Filter = value;
        }

        [Category("Appearance")]
        [DefaultValue(1)]
        [Description("The filter index of the filter to use in the file dialog.")]
        public int FileDialogFilterIndex
        {
            get => OpenFileDialog1.FilterIndex;
            set => OpenFileDialog1.FilterIndex = value;
        }

        /// <summary>
        /// Only affects Folder mode.
        /// </summary>
        [Category("Appearance")]
        [DefaultValue("")]
        [Description("The description displayed above the tree in the folder dialog box.")]
        public string FolderDialogDescription
        {
            get => FolderBrowserDialog1.Description;
            set => FolderBrowserDialog1.Description = value;
        }

        /// <summary>
        /// Hides the inherited TextChanged event. Delegate.Combine and Delegate.Remove treat a null
        /// delegate as empty, so the first add and the last remove both work. The Synchronized
        /// attribute serialises concurrent subscribers.
        /// </summary>
        public event TextChangedEventHandler TextChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add => TextChangedEvent = (TextChangedEventHandler)Delegate.Combine(TextChangedEvent, value);
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove => TextChangedEvent = (TextChangedEventHandler)Delegate.Remove(TextChangedEvent, value);
        }

        /// <summary>
        /// The non-short-circuit &amp; evaluates all three tests every time. Example: in File mode
        /// with FilenameOnly on, "C:\dir\a.txt" is replaced by "a.txt". That assignment re-enters
        /// this handler, which finds no backslash and raises the event; the outer call then raises
        /// it again, so subscribers see two notifications carrying the cut text. The sender passed
        /// on is the inner text box.
        /// </summary>
        private void TextBox1_TextChanged(object sender, EventArgs e)
        {
            if (_BrowseType == BrowseTypes.File & _FilenameOnly & Text.IndexOf("\\", StringComparison.Ordinal) > -1)
            {
                Text = Text.Substring(Text.LastIndexOf("\\", StringComparison.Ordinal) + 1);
            }
            // Copying the delegate to a local first means a remove on another thread cannot null
            // it between the check and the call.
            TextChangedEventHandler textChangedEvent = TextChangedEvent;
            if (textChangedEvent != null)
            {
                textChangedEvent(sender, e);
            }
        }

        /// <summary>
        /// A CaptionStyles value outside the three named members matches no case, and the layout
        /// stays as it was.
        /// </summary>
        private void Redraw()
        {
            switch (_captionStyle)
            {
                case CaptionStyles.Top:
                    DrawTopStyle();
                    break;
                case CaptionStyles.Left:
                    DrawLeftStyle();
                    break;
                case CaptionStyles.OutDent:
                    DrawOutDentStyle();
                    break;
            }
        }

        /// <summary>
        /// With zero indent, the text box spans the full width except the picture panel. The top
        /// panel is sized to fit the label exactly.
        /// </summary>
        private void DrawTopStyle()
        {
            LabelLeft.Visible = false;
            PanelIndent.Width = 0;
            LabelTop.Visible = true;
            PanelTop.Height = LabelTop.Height;
        }

        /// <summary>
        /// Same as Top, except that PanelIndent takes _outdent pixels, which shifts the text box
        /// right beneath the caption.
        /// </summary>
        private void DrawOutDentStyle()
        {
            LabelLeft.Visible = false;
            PanelIndent.Width = _outdent;
            LabelTop.Visible = true;
            PanelTop.Height = LabelTop.Height;
        }

        /// <summary>
        /// PanelTop collapses to zero height, so PanelBottom fills the whole control. The indent
        /// panel is as wide as LabelLeft, which places the caption directly left of the text box.
        /// </summary>
        private void DrawLeftStyle()
        {
            LabelTop.Visible = false;
            PanelTop.Height = 0;
            LabelLeft.Visible = true;
            PanelIndent.Width = LabelLeft.Width;
        }

        /// <summary>
        /// Width is only raised to a minimum of caption width plus picture width, while height is
        /// forced to an exact value. Example: in Top style with a 16 pixel label and a 20 pixel
        /// text box, height becomes 40; in Left style it becomes 24. Assigning Width or Height here
        /// raises Resize again, and the second pass finds the sizes already match.
        /// </summary>
        private void BrowseField_Resize(object sender, EventArgs e)
        {
            if (_captionStyle == CaptionStyles.Left)
            {
                if (Width < LabelLeft.Width + PictureBox1.Width)
                {
                    Width = LabelLeft.Width + PictureBox1.Width;
                }

                if (Height != TextBox1.Height + 4)
                {
                    Height = TextBox1.Height + 4;
                }
            }
            else
            {
                if (Width < LabelTop.Width + PictureBox1.Width)
                {
                    Width = LabelTop.Width + PictureBox1.Width;
                }

                if (Height != LabelTop.Height + TextBox1.Height + 4)
                {
                    Height = LabelTop.Height + TextBox1.Height + 4;
                }
            }
        }

        /// <summary>
        /// Only file drops get an effect. Anything else gets None, so no DragDrop follows for it.
        /// </summary>
        private void TextBox1_DragEnter(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
            {
                e.Effect = DragDropEffects.All;
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }

        /// <summary>
        /// Each dropped path is assigned in turn, so only the last one stays. Every assignment runs
        /// TextBox1_TextChanged, and subscribers hear each intermediate path.
        /// </summary>
        private void TextBox1_DragDrop(object sender, DragEventArgs e)
        {
            string[] fileNames = e.Data.GetData("FileDrop", false) as string[];
            foreach (string fileLoc in fileNames)
            {
                Text = fileLoc;
            }
        }

        /// <summary>
        /// File mode opens the file dialog; any other BrowseType opens the folder dialog.
        /// Cancelling leaves the text unchanged. Writing TextBox1.Text directly still passes
        /// through the FilenameOnly trimming in TextBox1_TextChanged.
        /// </summary>
        private void PictureBox1_Click(object sender, EventArgs e)
        {
            if (_BrowseType == BrowseTypes.File)
            {
                if (OpenFileDialog1.ShowDialog() == DialogResult.OK)
                {
                    TextBox1.Text = OpenFileDialog1.FileName;
                }
            }
            else if (FolderBrowserDialog1.ShowDialog() == DialogResult.OK)
            {
                TextBox1.Text = FolderBrowserDialog1.SelectedPath;
            }
        }
    }
}
