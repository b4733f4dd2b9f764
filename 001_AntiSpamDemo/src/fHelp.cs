/*
 * A fixed-size dialog whose label lists the demo's usage steps; Close or Escape dismisses it with
 * Cancel.
 */
using System;
using System.Windows.Forms;

namespace AntiSpamDemo
{
	/// <summary>
	/// Tells how to use the demo.
	/// </summary>
	public class fHelp : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lHelp;
		private System.Windows.Forms.Button bClose;

		public fHelp()
		{
			InitializeComponent();
		}

		private void InitializeComponent() {
			this.lHelp = new System.Windows.Forms.Label();
			this.bClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lHelp
			// 
			this.lHelp.Location = new System.Drawing.Point(8, 8);
			this.lHelp.Name = "lHelp";
			this.lHelp.Size = new System.Drawing.Size(464, 232);
			this.lHelp.TabIndex = 0;
			this.lHelp.Text =
				"1. Enter the license key.\r\n\r\n" +
				"2. Choose where the e-mails come from: a local folder of .EML files, an IMAP folder or a POP3 mailbox, " +
				"set how many messages to load, and click Load Messages. Each e-mail is scored from 0 (not spam) to 100 (spam).\r\n\r\n" +
				"3. Train the filter: select e-mails in the list and mark them as spam or not spam, or mark all of them at once. " +
				"Click Just Re-filter to score the loaded e-mails again with what the filter has learned.\r\n\r\n" +
				"4. Select a database folder and click Save Database to keep the training (spam.dat and nonspam.dat), " +
				"or Load Database to use a training saved before.";
			// 
			// bClose
			// 
			this.bClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.bClose.Location = new System.Drawing.Point(200, 248);
			this.bClose.Name = "bClose";
			this.bClose.Size = new System.Drawing.Size(80, 24);
			this.bClose.TabIndex = 1;
			this.bClose.Text = "Close";
			// 
			// fHelp
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.bClose;
			this.ClientSize = new System.Drawing.Size(480, 280);
			this.Controls.Add(this.lHelp);
			this.Controls.Add(this.bClose);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "fHelp";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "How to Use the Demo";
			this.ResumeLayout(false);
		}
	}
}
