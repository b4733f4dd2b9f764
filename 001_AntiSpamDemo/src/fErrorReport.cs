/*
 * A fixed-size dialog with a read-only, unwrapped, scrollable text box that the caller fills;
 * Close or Escape dismisses it with Cancel.
 */
using System;
using System.Windows.Forms;

namespace AntiSpamDemo
{
	/// <summary>
	/// Shows an error message with the last part of the protocol log; the caller fills tbReport.
	/// </summary>
	public class fErrorReport : System.Windows.Forms.Form
	{
		public System.Windows.Forms.TextBox tbReport;
		private System.Windows.Forms.Button bClose;

		public fErrorReport()
		{
			InitializeComponent();
		}

		private void InitializeComponent() {
			this.tbReport = new System.Windows.Forms.TextBox();
			this.bClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// tbReport
			// 
			this.tbReport.Location = new System.Drawing.Point(8, 8);
			this.tbReport.Multiline = true;
			this.tbReport.Name = "tbReport";
			this.tbReport.ReadOnly = true;
			this.tbReport.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.tbReport.Size = new System.Drawing.Size(480, 288);
			this.tbReport.TabIndex = 0;
			this.tbReport.Text = "";
			this.tbReport.WordWrap = false;
			// 
			// bClose
			// 
			this.bClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.bClose.Location = new System.Drawing.Point(208, 304);
			this.bClose.Name = "bClose";
			this.bClose.Size = new System.Drawing.Size(80, 24);
			this.bClose.TabIndex = 1;
			this.bClose.Text = "Close";
			// 
			// fErrorReport
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.bClose;
			this.ClientSize = new System.Drawing.Size(496, 336);
			this.Controls.Add(this.tbReport);
			this.Controls.Add(this.bClose);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "fErrorReport";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Error Report";
			this.ResumeLayout(false);
		}
	}
}
