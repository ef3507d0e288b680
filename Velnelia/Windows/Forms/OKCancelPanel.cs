/*
 * A panel with OK and Cancel buttons, centred vertically and placed at a third and at two thirds
 * of its width on each layout. OK raises OKButtonClick and then sets the containing form's
 * DialogResult to OK; Cancel ends through its own DialogResult.
 */
using System;
using System.Windows.Forms;

namespace Velnelia.Windows.Forms
{
	/// <summary>
	/// A panel with OK and Cancel buttons that close the dialog holding it. OKButtonClick is raised
	/// before the OK close.
	/// </summary>
	public class OKCancelPanel : Panel
	{
		private Button buttonOK = new Button();
		private Button buttonCancel = new Button();

		public event EventHandler OKButtonClick;

		public OKCancelPanel()
		{
			buttonOK.Text = "&OK";
			buttonOK.Click += new EventHandler(buttonOK_Click);
			buttonCancel.Text = "&Cancel";
			buttonCancel.DialogResult = DialogResult.Cancel;
			Controls.Add(buttonOK);
			Controls.Add(buttonCancel);
		}

		private void buttonOK_Click(object sender, EventArgs e)
		{
			// Handlers run before the OK result is set, so they can still read the dialog's
			// fields.
			if (OKButtonClick != null)
			{
				OKButtonClick(this, e);
			}
			// With no containing form, only the event is raised.
			Form form = FindForm();
			if (form != null)
			{
				form.DialogResult = DialogResult.OK;
			}
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			base.OnLayout(levent);
			// For a client width of 300, OK is centred at x 100 and Cancel at x 200.
			int top = (ClientSize.Height - buttonOK.Height) / 2;
			buttonOK.Location = new System.Drawing.Point(ClientSize.Width / 3 - buttonOK.Width / 2, top);
			buttonCancel.Location = new System.Drawing.Point(ClientSize.Width / 3 * 2 - buttonCancel.Width / 2, top);
		}
	}
}
