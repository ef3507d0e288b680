/*
 * A modal dialog that confirms one replacement. The caller sets InformationMessage, then calls
 * ShowDialog. Each button sets a DialogResult that closes the form: Yes, No, Cancel, and OK, which
 * stands for "yes to all following".
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace DalviLia
{
	public class ReplaceConfirmForm : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button buttonYes;
		private System.Windows.Forms.Button buttonNo;
		private System.Windows.Forms.Button buttonYesAll;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.TextBox textBoxMessage;

		public ReplaceConfirmForm()
		{
			InitializeComponent();
		}

		public string InformationMessage
		{
			get
			{
				return textBoxMessage.Text;
			}
			set
			{
				// The text box is multiline and read-only, so long paths wrap inside it and cannot
				// be edited.
				textBoxMessage.Text = value;
			}
		}

		private void buttonYes_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Yes;
		}

		private void buttonNo_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.No;
		}

		private void buttonCancel_Click(object sender, System.EventArgs e)
		{
			// Escape reaches this result too through CancelButton, and closing the window also
			// yields Cancel, so the helper stops the run.
			this.DialogResult = DialogResult.Cancel;
		}

		private void buttonYesAll_Click(object sender, System.EventArgs e)
		{
			// OK is reused for the yes-to-all button. PatternEditHelper reads it as switching off
			// further confirmation.
			this.DialogResult = DialogResult.OK;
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

		#region Windows フォーム デザイナ generated code
		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			this.buttonYes = new System.Windows.Forms.Button();
			this.buttonNo = new System.Windows.Forms.Button();
			this.buttonYesAll = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.textBoxMessage = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// buttonYes
			// 
			this.buttonYes.Location = new System.Drawing.Point(12, 97);
			this.buttonYes.Name = "buttonYes";
			this.buttonYes.Size = new System.Drawing.Size(75, 23);
			this.buttonYes.TabIndex = 0;
			this.buttonYes.Text = "はい(&Y)";
			this.buttonYes.UseVisualStyleBackColor = true;
			this.buttonYes.Click += new System.EventHandler(this.buttonYes_Click);
			// 
			// buttonNo
			// 
			this.buttonNo.Location = new System.Drawing.Point(110, 97);
			this.buttonNo.Name = "buttonNo";
			this.buttonNo.Size = new System.Drawing.Size(75, 23);
			this.buttonNo.TabIndex = 1;
			this.buttonNo.Text = "いいえ(&N)";
			this.buttonNo.UseVisualStyleBackColor = true;
			this.buttonNo.Click += new System.EventHandler(this.buttonNo_Click);
			// 
			// buttonYesAll
			// 
			this.buttonYesAll.Location = new System.Drawing.Point(203, 97);
			this.buttonYesAll.Name = "buttonYesAll";
			this.buttonYesAll.Size = new System.Drawing.Size(110, 23);
			this.buttonYesAll.TabIndex = 2;
			this.buttonYesAll.Text = "はい、以降全て(&A)";
			this.buttonYesAll.UseVisualStyleBackColor = true;
			this.buttonYesAll.Click += new System.EventHandler(this.buttonYesAll_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.Location = new System.Drawing.Point(330, 97);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(87, 23);
			this.buttonCancel.TabIndex = 3;
			this.buttonCancel.Text = "キャンセル(&C)";
			this.buttonCancel.UseVisualStyleBackColor = true;
			this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
			// 
			// textBoxMessage
			// 
			this.textBoxMessage.BackColor = System.Drawing.SystemColors.ScrollBar;
			this.textBoxMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.textBoxMessage.Location = new System.Drawing.Point(2, 2);
			this.textBoxMessage.Multiline = true;
			this.textBoxMessage.Name = "textBoxMessage";
			this.textBoxMessage.ReadOnly = true;
			this.textBoxMessage.Size = new System.Drawing.Size(388, 89);
			this.textBoxMessage.TabIndex = 4;
			// 
			// ReplaceConfirmForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(429, 137);
			this.Controls.Add(this.textBoxMessage);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonYesAll);
			this.Controls.Add(this.buttonNo);
			this.Controls.Add(this.buttonYes);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ReplaceConfirmForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "置き換えの確認";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
