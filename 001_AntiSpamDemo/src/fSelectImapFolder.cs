/*
 * A fixed-size dialog with a public list box that the caller fills; Enter or OK closes it with OK,
 * and Escape or Cancel closes it with Cancel.
 */
using System;
using System.Windows.Forms;

namespace AntiSpamDemo
{
	/// <summary>
	/// Lets the user pick one of the IMAP account's folders; the caller fills the list and reads
	/// SelectedIndex after OK.
	/// </summary>
	public class fSelectImapFolder : System.Windows.Forms.Form
	{
		public System.Windows.Forms.ListBox lbImapFolderList;
		private System.Windows.Forms.Button bOK;
		private System.Windows.Forms.Button bCancel;

		public fSelectImapFolder()
		{
			InitializeComponent();
		}

		private void InitializeComponent() {
			this.lbImapFolderList = new System.Windows.Forms.ListBox();
			this.bOK = new System.Windows.Forms.Button();
			this.bCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lbImapFolderList
			// 
			this.lbImapFolderList.Location = new System.Drawing.Point(8, 8);
			this.lbImapFolderList.Name = "lbImapFolderList";
			this.lbImapFolderList.Size = new System.Drawing.Size(216, 160);
			this.lbImapFolderList.TabIndex = 0;
			// 
			// bOK
			// 
			this.bOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.bOK.Location = new System.Drawing.Point(40, 176);
			this.bOK.Name = "bOK";
			this.bOK.Size = new System.Drawing.Size(80, 24);
			this.bOK.TabIndex = 1;
			this.bOK.Text = "OK";
			// 
			// bCancel
			// 
			this.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.bCancel.Location = new System.Drawing.Point(128, 176);
			this.bCancel.Name = "bCancel";
			this.bCancel.Size = new System.Drawing.Size(80, 24);
			this.bCancel.TabIndex = 2;
			this.bCancel.Text = "Cancel";
			// 
			// fSelectImapFolder
			// 
			this.AcceptButton = this.bOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.bCancel;
			this.ClientSize = new System.Drawing.Size(232, 208);
			this.Controls.Add(this.lbImapFolderList);
			this.Controls.Add(this.bOK);
			this.Controls.Add(this.bCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "fSelectImapFolder";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Select IMAP Folder";
			this.ResumeLayout(false);
		}
	}
}
