/*
 * Runs find and replace-all over a ListView of SourceListViewItem rows for a PatternEditForm. The
 * constructor builds both dialogs once and hooks their button events. ShowFindDialog and
 * ShowReplaceDialog clear the search text and then show a dialog. Find walks the items from the
 * focused one in the chosen direction and focuses the first path that contains the target.
 * Replace-all visits every item from the top and rewrites the matching paths. It may ask about
 * each item through ReplaceConfirmForm, whose answer can stop the run or switch off further
 * questions.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Velnelia.Windows.Forms;
using MessageBox = System.Windows.Forms.MessageBox;

namespace DalviLia
{
	internal class PatternEditHelper
	{
		private ListView sourceListView;
		private PatternEditForm form;
		private FindDialog findDialog = null;
		private FindReplaceDialog replaceDialog = null;

		public PatternEditHelper(PatternEditForm form, ListView sourceListView)
		{
			if (sourceListView == null) { throw new System.ArgumentNullException("sourceListView"); }
			if (form == null) { throw new System.ArgumentNullException("form"); }

			this.sourceListView = sourceListView;
			this.form = form;

			Initialize();
		}

		private void Initialize()
		{
			SetupFindDialog();
			SetupReplaseDialog();
		}

		#region replaceDialog

		private void SetupReplaseDialog()
		{
			this.replaceDialog = new FindReplaceDialog();
			this.replaceDialog.ShowWholeWordCheckBox = false;
			this.replaceDialog.ShowUseRegExpCheckBox = false;
			this.replaceDialog.ShowSearchDirectionGroupBox = false;
			this.replaceDialog.ShowFindButton = false;
			this.replaceDialog.ShowReplaceButton = false;
			// The find, replace-one, direction, whole-word and regex controls are hidden, so
			// Replace All is the only action. Matching is a plain substring test that is
			// optionally case-sensitive.
			this.replaceDialog.ReplaceAllButtonClick += new System.EventHandler(replaceDialog_ReplaceAllButtonClick);
		}

		private void replaceDialog_ReplaceAllButtonClick(object sender, EventArgs e)
		{
			// An empty list, target or replacement returns with no message while the dialog stays
			// open.
			if (this.sourceListView.Items.Count == 0) { return; }
			if (this.replaceDialog.TargetString == String.Empty) { return; }
			if (this.replaceDialog.ReplaceString == String.Empty) { return; }

			// The confirmation form is still shown with this dialog as its owner.
			this.replaceDialog.Hide();

			int hitCount = 0;
			bool cancel = false;

			foreach (SourceListViewItem item in this.sourceListView.Items)
			{
				if (this.IsNeedReplace(item, this.replaceDialog))
				{
					// Each match is focused and scrolled into view so the user can see which row a
					// confirmation refers to.
					this.SetFocusAndEnsureVisible(item);
					
					bool replaced = this.ReplaceItem(item, this.replaceDialog, ref cancel);

					// Cancel returns at once. Earlier replacements stay in place, and no count
					// message is shown.
					if (cancel)
					{
						return;
					}

					if (replaced)
					{
						hitCount++;
					}
				}
			}
			MessageBox.Show(this.form, hitCount.ToString() + "個のアイテムを置換しました");
		}

		#endregion

		#region findDialog

		private void SetupFindDialog()
		{
			this.findDialog = new FindDialog();
			this.findDialog.ShowWholeWordCheckBox = false;
			this.findDialog.ShowUseRegExpCheckBox = false;
			this.findDialog.FindButtonClick += new EventHandler(findDialog_FindButtonClick);
		}

		private void ClearFindDialog()
		{
			this.findDialog.TargetString = String.Empty;
		}
		
		private void ClearReplaceDialog()
		{
			this.replaceDialog.TargetString = String.Empty;
			this.replaceDialog.ReplaceString = String.Empty;
		}
		
		#endregion

		public void ShowFindDialog()
		{
			ClearFindDialog();

			this.findDialog.ShowDialog();
		}

		private void findDialog_FindButtonClick(object sender, EventArgs e)
		{
			this.Find(this.findDialog);
		}

		/// <summary>
		/// FindSourceItem returns null both for an empty target and for no match, so both cases
		/// show the end-of-search message.
		/// </summary>
		private void Find(FindReplaceDialog dialog)
		{
			SourceListViewItem item = this.FindSourceItem(this.sourceListView, dialog);

			if (item != null)
			{
				// Focusing the hit makes the next Find start after it, because the enumerator
				// skips the focused item.
				this.SetFocusAndEnsureVisible(item);
			}
			else
			{
				MessageBox.Show(this.findDialog, "最後まで検索しました");
			}
		}

		private void SetFocusAndEnsureVisible(ListViewItem item)
		{
			item.Focused = true;
			item.EnsureVisible();
		}

		// ReplaceAll
		public void ShowReplaceDialog()
		{
			ClearReplaceDialog();

			this.replaceDialog.ShowDialog();
		}

		private bool ReplaceItem(SourceListViewItem item, FindReplaceDialog dialog, ref bool cancel)
		{
			string ReplacedText;

			bool replaced = false;

			if (dialog.CaseSensitive)
			{
				// The case-sensitive setting picks Binary or Text comparison. IsNeedReplace makes
				// the same choice, so only items that matched are rewritten.
				ReplacedText = StringHelperTest.StringHelper.ReplaceText(item.Path, dialog.TargetString, dialog.ReplaceString, StringHelperTest.StringHelper.CompareMethods.Binary);
			}
			else
			{
				ReplacedText = StringHelperTest.StringHelper.ReplaceText(item.Path, dialog.TargetString, dialog.ReplaceString, StringHelperTest.StringHelper.CompareMethods.Text);
			}
			
			// 置換してよいかどうか問う
			if (dialog.ReplaceBeforeConfirm)
			{
				DialogResult result = this.ShowConfirmForm(item, ReplacedText);
				// Yes replaces this item and No skips it. Cancel sets the flag the caller checks.
				// OK ("yes to all") also turns off ReplaceBeforeConfirm on the dialog, so the
				// remaining items in this run are replaced without asking.
				switch(result)
				{
					case DialogResult.No:
						break;
					case DialogResult.Yes:
						ReplaceItemText(item, ReplacedText);
						replaced = true;
						break;
					case DialogResult.Cancel:
						cancel = true;
						break;
					case DialogResult.OK:
						this.replaceDialog.ReplaceBeforeConfirm = false;
						ReplaceItemText(item, ReplacedText);
						replaced = true;
						break;					
				}
			}
			else
			{
				ReplaceItemText(item, ReplacedText);
				replaced = true;
			}

			return replaced;
		}

		private DialogResult ShowConfirmForm(SourceListViewItem item, string ReplacedText)
		{
			DialogResult dresult;

			ReplaceConfirmForm confirmForm = new ReplaceConfirmForm();

			// The form is disposed in finally because a form shown with ShowDialog is not disposed
			// when it closes.
			try
			{
				confirmForm.InformationMessage = this.MakeReplaceConfirmMessage(item, ReplacedText);
				dresult = confirmForm.ShowDialog(this.replaceDialog);
			}
			finally
			{
				confirmForm.Dispose();
			}

			return dresult;
		}

		private static void ReplaceItemText(SourceListViewItem item, string ReplacedText)
		{
			// Setting Path also recomputes the row's display name.
			item.Path = ReplacedText;
		}
		private string MakeReplaceConfirmMessage(SourceListViewItem item, string replaced)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			sb.Append(item.Path);
			sb.Append("を");
			sb.Append(replaced);
			sb.Append("に置換します。よろしいですか？");
			return sb.ToString();
		}

		private bool IsNeedReplace(SourceListViewItem item, FindReplaceDialog dialog)
		{
			// Case-insensitive matching compares upper-cased copies: "c:\Data" matches "data"
			// because "C:\DATA" contains "DATA". IndexOf(string) uses the current culture.
			if (dialog.CaseSensitive) 
			{
				if (item.Path.IndexOf(dialog.TargetString) != -1)
				{
					return true;
				}
			}
			else
			{
				string itemPath = item.Path.ToUpper();
				string targetString = dialog.TargetString.ToUpper();
				if (itemPath.IndexOf(targetString) != -1)
				{
					return true;
				}
			}

			return false;
		}

		private SourceListViewItem FindSourceItem(ListView sourceListView, FindReplaceDialog dialog)
		{
			if (dialog.TargetString == String.Empty)
			{
				return null;
			}

			string targetString;
			if (dialog.CaseSensitive)
			{
				targetString = dialog.TargetString;
			}
			else
			{
				targetString = dialog.TargetString.ToUpper();
			}

			// Passing true excludes the focused item, so a repeated Find moves past the last hit.
			SourceListViewItemEnumerator enm = new SourceListViewItemEnumerator(sourceListView, dialog.SearchDirection, true);

			while (enm.MoveNext())
			{
				SourceListViewItem item = enm.Current;

				string itemPath;

				if (dialog.CaseSensitive)
				{
					itemPath = item.Path;
				}
				else
				{
					itemPath = item.Path.ToUpper();
				}
				if (itemPath.Contains(targetString))
				{
					return item;
				}
			}

			return null;
		}

		#region SourceListViewItemEnumerator

		/// <summary>
		/// A snapshot of the rows to search, built once in the constructor from the focused item
		/// toward the top or bottom. Changes made to the list later are not seen.
		/// </summary>
		public class SourceListViewItemEnumerator : System.Collections.Generic.IEnumerator<SourceListViewItem>
		{
			private ListView listView;
			private System.Collections.Generic.List<SourceListViewItem> itemList = new System.Collections.Generic.List<SourceListViewItem>();
			int listIndex = -1;

			public SourceListViewItemEnumerator(ListView listView, Velnelia.Windows.Forms.SearchDirection searchDirection, bool excludeFocusedItem)
			{
				if (listView == null) { throw new System.ArgumentNullException("listView"); }

				this.listView = listView;

				MakeItemList(this.listView, searchDirection, excludeFocusedItem );
			}

			#region IDisposable メンバ

			public void Dispose()
			{
			}

			#endregion

			#region IEnumerator メンバ

			Object System.Collections.IEnumerator.Current
			{
				get
				{
					return this.Current;
				}
			}

			public SourceListViewItem Current
			{
				get
				{
					// Before the first MoveNext, or after it returns false, listIndex is out of
					// range and the List indexer throws.
					return this.itemList[this.listIndex];
				}
			}

			public bool MoveNext()
			{
				listIndex++;
				if (listIndex < itemList.Count)
				{
					return true;
				}
				else
				{
					return false;
				}
			}

			public void Reset()
			{
				this.listIndex = -1;
			}

			#endregion

			private void MakeItemList(ListView listView, Velnelia.Windows.Forms.SearchDirection searchDirection, bool excludeFocusedItem)
			{
				this.itemList.Clear();

				if (listView.Items.Count == 0) {return;}
				// Convert.ToInt32(true) is 1, so the focused row is skipped. With focus on index 3
				// of 6, Down yields 4 and 5, and Up yields 2, 1 and 0. With false, index 3 is
				// included.
				int startIndex = Convert.ToInt32(excludeFocusedItem);

				if (listView.FocusedItem == null)
				{
					// This moves the list view's real focus, not just the enumeration's start. No
					// item was passed yet, so the first one is searched too.
					listView.FocusedItem = listView.Items[0];
					startIndex = 0;
				}

				if (searchDirection == Velnelia.Windows.Forms.SearchDirection.Up)  // 上方向の場合
				{
					for (int i = listView.FocusedItem.Index - startIndex; 0 <= i; i--)
					{
						SourceListViewItem found = (SourceListViewItem)listView.Items[i];
						this.itemList.Add(found);
					}
				}
				else
				{
					for (int i = listView.FocusedItem.Index + startIndex; i < listView.Items.Count; i++)
					{
						SourceListViewItem found = (SourceListViewItem)listView.Items[i];
						this.itemList.Add(found);
					}
				}
			}
		}
		#endregion
	}
}
