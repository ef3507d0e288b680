/*
 * A find and replace dialog for Windows Forms. The constructor lays out every control at fixed
 * coordinates through Place. The Find and Replace All buttons pass their clicks on as the dialog's
 * own events, with the dialog as sender, so a caller can act while the dialog stays open. The
 * properties read the typed strings, the options and the direction straight from the controls, and
 * the write-only Show switches only change Visible. FindDialog keeps the same layout and hides the
 * replace controls. OnVisibleChanged turns hiding a modal showing into a Cancel result.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Velnelia.Windows.Forms
{
	/// <summary>
	/// The SearchDirection property maps the two radio buttons to this; it gives Up only while the
	/// Up radio is checked.
	/// </summary>
	public enum SearchDirection
	{
		Up,
		Down
	}

	/// <summary>
	/// A find and replace dialog. Its buttons raise events and leave the dialog open; the Show
	/// switches hide the parts a caller does not use.
	/// </summary>
	public class FindReplaceDialog : Form
	{
		/// <summary>
		/// The controls are protected so FindDialog can hide the replace ones, and they are created
		/// as fields so they exist before the constructor places them.
		/// </summary>
		protected Label labelTarget = new Label();
		protected TextBox textBoxTarget = new TextBox();
		protected Label labelReplace = new Label();
		protected TextBox textBoxReplace = new TextBox();
		protected CheckBox checkBoxCaseSensitive = new CheckBox();
		protected CheckBox checkBoxWholeWord = new CheckBox();
		protected CheckBox checkBoxUseRegExp = new CheckBox();
		protected CheckBox checkBoxReplaceBeforeConfirm = new CheckBox();
		protected GroupBox groupBoxSearchDirection = new GroupBox();
		protected RadioButton radioButtonUp = new RadioButton();
		protected RadioButton radioButtonDown = new RadioButton();
		protected Button buttonFind = new Button();
		protected Button buttonReplace = new Button();
		protected Button buttonReplaceAll = new Button();
		protected Button buttonClose = new Button();

		/// <summary>
		/// These events are raised with the dialog, not the button, as sender; with no subscriber a
		/// click does nothing.
		/// </summary>
		public event EventHandler FindButtonClick;
		public event EventHandler ReplaceAllButtonClick;

		public FindReplaceDialog()
		{
			Text = "置換";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			// The button column starts at 315 and is 95 wide, so it ends at 410 and leaves a
			// margin of 10 in the 420-wide client area.
			ClientSize = new Size(420, 190);
			Place(labelTarget, "検索する文字列(&N)", 10, 12, 110);
			Place(textBoxTarget, "", 120, 10, 180);
			Place(labelReplace, "置換後の文字列(&P)", 10, 42, 110);
			Place(textBoxReplace, "", 120, 40, 180);
			Place(checkBoxCaseSensitive, "大文字と小文字を区別する(&C)", 10, 72, 200);
			Place(checkBoxWholeWord, "単語単位で探す(&W)", 10, 96, 200);
			Place(checkBoxUseRegExp, "正規表現を使う(&E)", 10, 120, 200);
			Place(checkBoxReplaceBeforeConfirm, "置換前に確認する(&K)", 10, 144, 200);
			// Checked by default, so replacing asks first unless the caller clears
			// ReplaceBeforeConfirm.
			checkBoxReplaceBeforeConfirm.Checked = true;
			Place(groupBoxSearchDirection, "検索方向", 220, 72, 80);
			// Place keeps a control's own height, so the group box is heightened afterwards: the
			// lower radio sits at 42 and is 20 high, so it ends at 62, inside the 70.
			groupBoxSearchDirection.Height = 70;
			radioButtonUp.Text = "上へ(&U)";
			radioButtonUp.SetBounds(10, 18, 65, 20);
			radioButtonDown.Text = "下へ(&D)";
			radioButtonDown.SetBounds(10, 42, 65, 20);
			// Down is the default, so SearchDirection gives Down until the user picks Up.
			radioButtonDown.Checked = true;
			groupBoxSearchDirection.Controls.Add(radioButtonUp);
			groupBoxSearchDirection.Controls.Add(radioButtonDown);
			Place(buttonFind, "次を検索(&F)", 315, 10, 95);
			Place(buttonReplace, "置換(&R)", 315, 40, 95);
			Place(buttonReplaceAll, "すべて置換(&A)", 315, 70, 95);
			Place(buttonClose, "閉じる", 315, 100, 95);
			// The Close button carries Cancel, and CancelButton makes Escape press it.
			buttonClose.DialogResult = DialogResult.Cancel;
			CancelButton = buttonClose;
			buttonFind.Click += delegate(object sender, EventArgs e) { if (FindButtonClick != null) FindButtonClick(this, e); };
			buttonReplaceAll.Click += delegate(object sender, EventArgs e) { if (ReplaceAllButtonClick != null) ReplaceAllButtonClick(this, e); };
		}

		/// <summary>
		/// Hiding the dialog while it is shown modally ends that showing, as on Windows; Mono
		/// enables the forms it disabled again only when a DialogResult closes it.
		/// </summary>
		protected override void OnVisibleChanged(EventArgs e)
		{
			// Only a modal showing with no result yet is changed; a result already set, such as
			// Cancel from the Close button, is left as it is.
			if (!Visible && Modal && DialogResult == DialogResult.None)
			{
				DialogResult = DialogResult.Cancel;
			}
			// The base is called after the result is set, so VisibleChanged handlers already see
			// Cancel.
			base.OnVisibleChanged(e);
		}

		/// <summary>
		/// Sets the text and the bounds, keeping the control's current height, then adds it to the
		/// form.
		/// </summary>
		private void Place(Control control, string text, int left, int top, int width)
		{
			control.Text = text;
			control.SetBounds(left, top, width, control.Height);
			Controls.Add(control);
		}

		/// <summary>
		/// Both strings read and write the text boxes directly, so they keep their values between
		/// showings of the same instance.
		/// </summary>
		public string TargetString
		{
			get { return textBoxTarget.Text; }
			set { textBoxTarget.Text = value; }
		}

		public string ReplaceString
		{
			get { return textBoxReplace.Text; }
			set { textBoxReplace.Text = value; }
		}

		public bool CaseSensitive
		{
			get { return checkBoxCaseSensitive.Checked; }
		}

		public bool ReplaceBeforeConfirm
		{
			get { return checkBoxReplaceBeforeConfirm.Checked; }
			set { checkBoxReplaceBeforeConfirm.Checked = value; }
		}

		public SearchDirection SearchDirection
		{
			// The group holds only two radios, so any state other than Up counts as Down.
			get { return radioButtonUp.Checked ? SearchDirection.Up : SearchDirection.Down; }
		}

		/// <summary>
		/// Hiding a control leaves its value in place: a hidden check box keeps its Checked state.
		/// </summary>
		public bool ShowWholeWordCheckBox
		{
			set { checkBoxWholeWord.Visible = value; }
		}

		public bool ShowUseRegExpCheckBox
		{
			set { checkBoxUseRegExp.Visible = value; }
		}

		public bool ShowSearchDirectionGroupBox
		{
			set { groupBoxSearchDirection.Visible = value; }
		}

		public bool ShowFindButton
		{
			set { buttonFind.Visible = value; }
		}

		public bool ShowReplaceButton
		{
			set { buttonReplace.Visible = value; }
		}
	}

	/// <summary>
	/// The find-only form of FindReplaceDialog.
	/// </summary>
	public class FindDialog : FindReplaceDialog
	{
		/// <summary>
		/// The replace label, text box, confirm check box and both replace buttons stay on the
		/// form, only hidden, so ReplaceString still returns whatever the hidden box holds, and
		/// their places stay empty.
		/// </summary>
		public FindDialog()
		{
			Text = "検索";
			labelReplace.Visible = false;
			textBoxReplace.Visible = false;
			checkBoxReplaceBeforeConfirm.Visible = false;
			buttonReplace.Visible = false;
			buttonReplaceAll.Visible = false;
		}
	}
}
