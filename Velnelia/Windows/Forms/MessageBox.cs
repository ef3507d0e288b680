using System.Windows.Forms;

namespace Velnelia.Windows.Forms
{
	public static class MessageBox
	{
		/// <summary>
		/// True without asking when no confirmation is needed; otherwise asks a Yes/No question and
		/// gives true on Yes.
		/// </summary>
		public static bool ShowConfirmBox(bool needConfirm, string message)
		{
			if (!needConfirm)
			{
				return true;
			}
			return System.Windows.Forms.MessageBox.Show(message, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
		}
	}
}
