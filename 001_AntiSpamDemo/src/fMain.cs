/*
 * A Windows Forms window that trains and tests a Bayesian spam filter from the MailBee library on
 * e-mails loaded from a folder of .EML files, an IMAP folder or a POP3 mailbox. Loading fills the
 * shared msgs collection. FilterMessages then scores each message into a list row whose position
 * matches its index in msgs, and the training handlers use those row positions to feed the same
 * messages back to the filter. The isOperationInProgress flag is set before each long loop and
 * checked after every Application.DoEvents call, so closing the form can stop the work. SetLicense
 * must succeed before the filter object exists, which is why every handler that touches bayes
 * calls it first.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;

namespace AntiSpamDemo
{
	/// <summary>
	/// Main form of the demo.
	/// </summary>
	public class fMain : System.Windows.Forms.Form
	{
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Button bLoadMessages;

		private System.Windows.Forms.TabControl tcSrcSelector;
		private System.Windows.Forms.TabPage tpLocalFolder;
		private System.Windows.Forms.TabPage tpImapFolder;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TabPage tpPop3Mailbox;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.GroupBox groupBox3;

		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.NumericUpDown nudMaxMsgCount;
		private System.Windows.Forms.TextBox tbLocalFolder;

		private System.Windows.Forms.CheckBox cbUseImapSsl;
		private System.Windows.Forms.Button bListImapFolders;
		private System.Windows.Forms.TextBox tbImapPassword;
		private System.Windows.Forms.TextBox tbImapLogin;
		private System.Windows.Forms.TextBox tbImapFolderName;
		private System.Windows.Forms.TextBox tbImapServerName;
		private System.Windows.Forms.TextBox tbLicenseKey;
		private System.Windows.Forms.TextBox tbDatabaseFolder;

		private System.Windows.Forms.Button bSaveDatabase;
		private System.Windows.Forms.Button bLoadDatabase;
		private System.Windows.Forms.Button bHelp;

		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label10;

		private System.Windows.Forms.CheckBox cbUsePop3Ssl;
		private System.Windows.Forms.TextBox tbPop3Login;
		private System.Windows.Forms.TextBox tbPop3ServerName;
		private System.Windows.Forms.TextBox tbPop3Password;
		private System.Windows.Forms.Button bMarkSelectedAsNotSpam;

		private System.Windows.Forms.Button bMarkSelectedAsSpam;
		private System.Windows.Forms.Button bMarkAllAsSpam;
		private System.Windows.Forms.Button bMarkAllAsNotSpam;
		private System.Windows.Forms.ListView lvMessages;
		private System.Windows.Forms.ColumnHeader chNumber;
		private System.Windows.Forms.ColumnHeader chScore;
		private System.Windows.Forms.ColumnHeader chOutcome;
		private System.Windows.Forms.ColumnHeader chYouSay;
		private System.Windows.Forms.ColumnHeader chFrom;
		private System.Windows.Forms.ColumnHeader chTo;
		private System.Windows.Forms.ColumnHeader chSubject;
		
		private System.Windows.Forms.FolderBrowserDialog fbdDatabaseFolder;
		private System.Windows.Forms.FolderBrowserDialog fbdLocalFolder;

		private System.Windows.Forms.ProgressBar pbLoading;
		private System.Windows.Forms.Button bRefilter;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label lStatus;
		private System.Windows.Forms.Button bSelectDatabaseFolder;
		private System.Windows.Forms.Button bSelectLocalFolder;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label lDatabaseStatus;

		/// <summary>
		/// Kept equal to the text box contents by the TextChanged handlers, so typed paths and
		/// browsed paths end up in the same place.
		/// </summary>
		private string databaseFolder = string.Empty;
		private string localFolder = string.Empty;

		/// <summary>
		/// Stays null until SetLicense first succeeds for anti-spam, and is then reused for the
		/// life of the form, so trained and loaded data accumulate in this one object.
		/// </summary>
		private MailBee.AntiSpam.BayesFilter bayes = null;
		/// <summary>
		/// Each client is assigned only for the duration of a server operation and reset to null
		/// afterwards, so fMain_Closing can tell whether there is a connection to abort.
		/// </summary>
		private MailBee.ImapMail.Imap imp = null;
		private MailBee.Pop3Mail.Pop3 pop = null;
		/// <summary>
		/// Shared by the loaders, FilterMessages and TrainFilter; the IMAP and POP3 loaders replace
		/// the instance with the collection the server call returns.
		/// </summary>
		private MailBee.Mime.MailMessageCollection msgs = new MailBee.Mime.MailMessageCollection();

		/// <summary>
		/// Each flag records that the license key was applied for that component, so the key is set
		/// at most once per component.
		/// </summary>
		private bool isAntiSpamLicensed = false;
		private bool isImapLicensed = false;
		private bool isPop3Licensed = false;

		/// <summary>
		/// Set by training and cleared only by a successful save; it drives the unsaved-changes
		/// prompts on load and on close.
		/// </summary>
		private bool isTrainingNotSaved = false;
		/// <summary>
		/// Cleared by an abort exception or by closing the form; loops test it after each DoEvents
		/// call and stop when it is false.
		/// </summary>
		private bool isOperationInProgress = false;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public fMain()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The designer code never assigns components, so the null check is what keeps this
			// from calling Dispose on null.
			if(disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		/// <summary>
		/// Builds the layout and wires each button's Click handler. The tab pages are added as
		/// local folder, IMAP, POP3, and that order is the SelectedIndex mapping used in
		/// bLoadMessages_Click. The count spinner is limited to 1–1000 and starts at 100.
		/// </summary>
		private void InitializeComponent() {
			this.fbdDatabaseFolder = new System.Windows.Forms.FolderBrowserDialog();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.lStatus = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.bRefilter = new System.Windows.Forms.Button();
			this.pbLoading = new System.Windows.Forms.ProgressBar();
			this.label7 = new System.Windows.Forms.Label();
			this.nudMaxMsgCount = new System.Windows.Forms.NumericUpDown();
			this.bLoadMessages = new System.Windows.Forms.Button();
			this.tcSrcSelector = new System.Windows.Forms.TabControl();
			this.tpLocalFolder = new System.Windows.Forms.TabPage();
			this.tbLocalFolder = new System.Windows.Forms.TextBox();
			this.bSelectLocalFolder = new System.Windows.Forms.Button();
			this.tpImapFolder = new System.Windows.Forms.TabPage();
			this.cbUseImapSsl = new System.Windows.Forms.CheckBox();
			this.bListImapFolders = new System.Windows.Forms.Button();
			this.tbImapPassword = new System.Windows.Forms.TextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.tbImapLogin = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.tbImapFolderName = new System.Windows.Forms.TextBox();
			this.tbImapServerName = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.tpPop3Mailbox = new System.Windows.Forms.TabPage();
			this.tbPop3Password = new System.Windows.Forms.TextBox();
			this.label10 = new System.Windows.Forms.Label();
			this.cbUsePop3Ssl = new System.Windows.Forms.CheckBox();
			this.tbPop3Login = new System.Windows.Forms.TextBox();
			this.label8 = new System.Windows.Forms.Label();
			this.tbPop3ServerName = new System.Windows.Forms.TextBox();
			this.label9 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.tbLicenseKey = new System.Windows.Forms.TextBox();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.label4 = new System.Windows.Forms.Label();
			this.bMarkSelectedAsNotSpam = new System.Windows.Forms.Button();
			this.bMarkSelectedAsSpam = new System.Windows.Forms.Button();
			this.bMarkAllAsSpam = new System.Windows.Forms.Button();
			this.bMarkAllAsNotSpam = new System.Windows.Forms.Button();
			this.lvMessages = new System.Windows.Forms.ListView();
			this.chNumber = new System.Windows.Forms.ColumnHeader();
			this.chScore = new System.Windows.Forms.ColumnHeader();
			this.chOutcome = new System.Windows.Forms.ColumnHeader();
			this.chYouSay = new System.Windows.Forms.ColumnHeader();
			this.chFrom = new System.Windows.Forms.ColumnHeader();
			this.chTo = new System.Windows.Forms.ColumnHeader();
			this.chSubject = new System.Windows.Forms.ColumnHeader();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.lDatabaseStatus = new System.Windows.Forms.Label();
			this.tbDatabaseFolder = new System.Windows.Forms.TextBox();
			this.bSelectDatabaseFolder = new System.Windows.Forms.Button();
			this.bSaveDatabase = new System.Windows.Forms.Button();
			this.bLoadDatabase = new System.Windows.Forms.Button();
			this.bHelp = new System.Windows.Forms.Button();
			this.fbdLocalFolder = new System.Windows.Forms.FolderBrowserDialog();
			this.groupBox2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudMaxMsgCount)).BeginInit();
			this.tcSrcSelector.SuspendLayout();
			this.tpLocalFolder.SuspendLayout();
			this.tpImapFolder.SuspendLayout();
			this.tpPop3Mailbox.SuspendLayout();
			this.groupBox3.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.lStatus);
			this.groupBox2.Controls.Add(this.label2);
			this.groupBox2.Controls.Add(this.bRefilter);
			this.groupBox2.Controls.Add(this.pbLoading);
			this.groupBox2.Controls.Add(this.label7);
			this.groupBox2.Controls.Add(this.nudMaxMsgCount);
			this.groupBox2.Controls.Add(this.bLoadMessages);
			this.groupBox2.Controls.Add(this.tcSrcSelector);
			this.groupBox2.Location = new System.Drawing.Point(4, 92);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(624, 136);
			this.groupBox2.TabIndex = 3;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Load spam and non-spam e-mails from a local folder, IMAP folder or POP3 mailbox";
			// 
			// lStatus
			// 
			this.lStatus.Location = new System.Drawing.Point(432, 96);
			this.lStatus.Name = "lStatus";
			this.lStatus.Size = new System.Drawing.Size(184, 16);
			this.lStatus.TabIndex = 22;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(360, 96);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(80, 16);
			this.label2.TabIndex = 21;
			this.label2.Text = "Current status:";
			// 
			// bRefilter
			// 
			this.bRefilter.Location = new System.Drawing.Point(520, 56);
			this.bRefilter.Name = "bRefilter";
			this.bRefilter.Size = new System.Drawing.Size(96, 24);
			this.bRefilter.TabIndex = 20;
			this.bRefilter.Text = "Just Re-filter";
			this.bRefilter.Click += new System.EventHandler(this.bRefilter_Click);
			// 
			// pbLoading
			// 
			this.pbLoading.Location = new System.Drawing.Point(360, 120);
			this.pbLoading.Name = "pbLoading";
			this.pbLoading.Size = new System.Drawing.Size(256, 8);
			this.pbLoading.TabIndex = 19;
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(400, 32);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(152, 24);
			this.label7.TabIndex = 18;
			this.label7.Text = "How many messages to load";
			this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// nudMaxMsgCount
			// 
			this.nudMaxMsgCount.Location = new System.Drawing.Point(560, 32);
			this.nudMaxMsgCount.Maximum = new decimal(new int[] {
																	1000,
																	0,
																	0,
																	0});
			this.nudMaxMsgCount.Minimum = new decimal(new int[] {
																	1,
																	0,
																	0,
																	0});
			this.nudMaxMsgCount.Name = "nudMaxMsgCount";
			this.nudMaxMsgCount.Size = new System.Drawing.Size(56, 20);
			this.nudMaxMsgCount.TabIndex = 1;
			this.nudMaxMsgCount.Value = new decimal(new int[] {
																  100,
																  0,
																  0,
																  0});
			// 
			// bLoadMessages
			// 
			this.bLoadMessages.Location = new System.Drawing.Point(416, 56);
			this.bLoadMessages.Name = "bLoadMessages";
			this.bLoadMessages.Size = new System.Drawing.Size(96, 24);
			this.bLoadMessages.TabIndex = 2;
			this.bLoadMessages.Text = "Load Messages";
			this.bLoadMessages.Click += new System.EventHandler(this.bLoadMessages_Click);
			// 
			// tcSrcSelector
			// 
			this.tcSrcSelector.Controls.Add(this.tpLocalFolder);
			this.tcSrcSelector.Controls.Add(this.tpImapFolder);
			this.tcSrcSelector.Controls.Add(this.tpPop3Mailbox);
			this.tcSrcSelector.Location = new System.Drawing.Point(4, 16);
			this.tcSrcSelector.Name = "tcSrcSelector";
			this.tcSrcSelector.SelectedIndex = 0;
			this.tcSrcSelector.Size = new System.Drawing.Size(348, 112);
			this.tcSrcSelector.TabIndex = 0;
			// 
			// tpLocalFolder
			// 
			this.tpLocalFolder.Controls.Add(this.tbLocalFolder);
			this.tpLocalFolder.Controls.Add(this.bSelectLocalFolder);
			this.tpLocalFolder.Location = new System.Drawing.Point(4, 22);
			this.tpLocalFolder.Name = "tpLocalFolder";
			this.tpLocalFolder.Size = new System.Drawing.Size(340, 86);
			this.tpLocalFolder.TabIndex = 0;
			this.tpLocalFolder.Text = "Local Folder";
			// 
			// tbLocalFolder
			// 
			this.tbLocalFolder.Location = new System.Drawing.Point(8, 8);
			this.tbLocalFolder.Name = "tbLocalFolder";
			this.tbLocalFolder.Size = new System.Drawing.Size(256, 20);
			this.tbLocalFolder.TabIndex = 0;
			this.tbLocalFolder.Text = "";
			this.tbLocalFolder.TextChanged += new System.EventHandler(this.tbLocalFolder_TextChanged);
			// 
			// bSelectLocalFolder
			// 
			this.bSelectLocalFolder.Location = new System.Drawing.Point(272, 8);
			this.bSelectLocalFolder.Name = "bSelectLocalFolder";
			this.bSelectLocalFolder.Size = new System.Drawing.Size(56, 24);
			this.bSelectLocalFolder.TabIndex = 1;
			this.bSelectLocalFolder.Text = "Browse";
			this.bSelectLocalFolder.Click += new System.EventHandler(this.bSelectLocalFolder_Click);
			// 
			// tpImapFolder
			// 
			this.tpImapFolder.Controls.Add(this.cbUseImapSsl);
			this.tpImapFolder.Controls.Add(this.bListImapFolders);
			this.tpImapFolder.Controls.Add(this.tbImapPassword);
			this.tpImapFolder.Controls.Add(this.label6);
			this.tpImapFolder.Controls.Add(this.tbImapLogin);
			this.tpImapFolder.Controls.Add(this.label5);
			this.tpImapFolder.Controls.Add(this.tbImapFolderName);
			this.tpImapFolder.Controls.Add(this.tbImapServerName);
			this.tpImapFolder.Controls.Add(this.label3);
			this.tpImapFolder.Location = new System.Drawing.Point(4, 22);
			this.tpImapFolder.Name = "tpImapFolder";
			this.tpImapFolder.Size = new System.Drawing.Size(340, 86);
			this.tpImapFolder.TabIndex = 1;
			this.tpImapFolder.Text = "IMAP Folder";
			this.tpImapFolder.Visible = false;
			// 
			// cbUseImapSsl
			// 
			this.cbUseImapSsl.Location = new System.Drawing.Point(200, 8);
			this.cbUseImapSsl.Name = "cbUseImapSsl";
			this.cbUseImapSsl.Size = new System.Drawing.Size(136, 20);
			this.cbUseImapSsl.TabIndex = 3;
			this.cbUseImapSsl.Text = "Use SSL and port 993";
			// 
			// bListImapFolders
			// 
			this.bListImapFolders.Location = new System.Drawing.Point(200, 56);
			this.bListImapFolders.Name = "bListImapFolders";
			this.bListImapFolders.Size = new System.Drawing.Size(128, 24);
			this.bListImapFolders.TabIndex = 5;
			this.bListImapFolders.Text = "Select Folder from List";
			this.bListImapFolders.Click += new System.EventHandler(this.bListImapFolders_Click);
			// 
			// tbImapPassword
			// 
			this.tbImapPassword.Location = new System.Drawing.Point(64, 56);
			this.tbImapPassword.Name = "tbImapPassword";
			this.tbImapPassword.PasswordChar = '*';
			this.tbImapPassword.Size = new System.Drawing.Size(124, 20);
			this.tbImapPassword.TabIndex = 2;
			this.tbImapPassword.Text = "";
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(4, 56);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(56, 24);
			this.label6.TabIndex = 10;
			this.label6.Text = "Password";
			this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// tbImapLogin
			// 
			this.tbImapLogin.Location = new System.Drawing.Point(64, 32);
			this.tbImapLogin.Name = "tbImapLogin";
			this.tbImapLogin.Size = new System.Drawing.Size(124, 20);
			this.tbImapLogin.TabIndex = 1;
			this.tbImapLogin.Text = "";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(20, 32);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(40, 24);
			this.label5.TabIndex = 8;
			this.label5.Text = "Login";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// tbImapFolderName
			// 
			this.tbImapFolderName.Location = new System.Drawing.Point(200, 32);
			this.tbImapFolderName.Name = "tbImapFolderName";
			this.tbImapFolderName.Size = new System.Drawing.Size(128, 20);
			this.tbImapFolderName.TabIndex = 4;
			this.tbImapFolderName.Text = "Inbox";
			// 
			// tbImapServerName
			// 
			this.tbImapServerName.Location = new System.Drawing.Point(64, 8);
			this.tbImapServerName.Name = "tbImapServerName";
			this.tbImapServerName.Size = new System.Drawing.Size(124, 20);
			this.tbImapServerName.TabIndex = 0;
			this.tbImapServerName.Text = "";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(20, 8);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(40, 24);
			this.label3.TabIndex = 0;
			this.label3.Text = "Server";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// tpPop3Mailbox
			// 
			this.tpPop3Mailbox.Controls.Add(this.tbPop3Password);
			this.tpPop3Mailbox.Controls.Add(this.label10);
			this.tpPop3Mailbox.Controls.Add(this.cbUsePop3Ssl);
			this.tpPop3Mailbox.Controls.Add(this.tbPop3Login);
			this.tpPop3Mailbox.Controls.Add(this.label8);
			this.tpPop3Mailbox.Controls.Add(this.tbPop3ServerName);
			this.tpPop3Mailbox.Controls.Add(this.label9);
			this.tpPop3Mailbox.Location = new System.Drawing.Point(4, 22);
			this.tpPop3Mailbox.Name = "tpPop3Mailbox";
			this.tpPop3Mailbox.Size = new System.Drawing.Size(340, 86);
			this.tpPop3Mailbox.TabIndex = 2;
			this.tpPop3Mailbox.Text = "POP3 Mailbox";
			this.tpPop3Mailbox.Visible = false;
			// 
			// tbPop3Password
			// 
			this.tbPop3Password.Location = new System.Drawing.Point(64, 56);
			this.tbPop3Password.Name = "tbPop3Password";
			this.tbPop3Password.PasswordChar = '*';
			this.tbPop3Password.Size = new System.Drawing.Size(124, 20);
			this.tbPop3Password.TabIndex = 2;
			this.tbPop3Password.Text = "";
			// 
			// label10
			// 
			this.label10.Location = new System.Drawing.Point(4, 56);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(56, 24);
			this.label10.TabIndex = 19;
			this.label10.Text = "Password";
			this.label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cbUsePop3Ssl
			// 
			this.cbUsePop3Ssl.Location = new System.Drawing.Point(200, 8);
			this.cbUsePop3Ssl.Name = "cbUsePop3Ssl";
			this.cbUsePop3Ssl.Size = new System.Drawing.Size(136, 20);
			this.cbUsePop3Ssl.TabIndex = 3;
			this.cbUsePop3Ssl.Text = "Use SSL and port 995";
			// 
			// tbPop3Login
			// 
			this.tbPop3Login.Location = new System.Drawing.Point(64, 32);
			this.tbPop3Login.Name = "tbPop3Login";
			this.tbPop3Login.Size = new System.Drawing.Size(124, 20);
			this.tbPop3Login.TabIndex = 1;
			this.tbPop3Login.Text = "";
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(20, 32);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(40, 24);
			this.label8.TabIndex = 16;
			this.label8.Text = "Login";
			this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// tbPop3ServerName
			// 
			this.tbPop3ServerName.Location = new System.Drawing.Point(64, 8);
			this.tbPop3ServerName.Name = "tbPop3ServerName";
			this.tbPop3ServerName.Size = new System.Drawing.Size(124, 20);
			this.tbPop3ServerName.TabIndex = 0;
			this.tbPop3ServerName.Text = "";
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(20, 8);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(40, 24);
			this.label9.TabIndex = 14;
			this.label9.Text = "Server";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(136, 24);
			this.label1.TabIndex = 22;
			this.label1.Text = "MailBee.NET License Key";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tbLicenseKey
			// 
			this.tbLicenseKey.Location = new System.Drawing.Point(144, 8);
			this.tbLicenseKey.Name = "tbLicenseKey";
			this.tbLicenseKey.Size = new System.Drawing.Size(240, 20);
			this.tbLicenseKey.TabIndex = 0;
			this.tbLicenseKey.Text = "";
			// 
			// groupBox3
			// 
			this.groupBox3.Controls.Add(this.label4);
			this.groupBox3.Controls.Add(this.bMarkSelectedAsNotSpam);
			this.groupBox3.Controls.Add(this.bMarkSelectedAsSpam);
			this.groupBox3.Controls.Add(this.bMarkAllAsSpam);
			this.groupBox3.Controls.Add(this.bMarkAllAsNotSpam);
			this.groupBox3.Controls.Add(this.lvMessages);
			this.groupBox3.Location = new System.Drawing.Point(4, 236);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(624, 216);
			this.groupBox3.TabIndex = 4;
			this.groupBox3.TabStop = false;
			this.groupBox3.Text = "To train the filter, mark the e-mails as spam or not spam";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(504, 16);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(112, 24);
			this.label4.TabIndex = 5;
			this.label4.Text = "You say:";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// bMarkSelectedAsNotSpam
			// 
			this.bMarkSelectedAsNotSpam.Location = new System.Drawing.Point(504, 152);
			this.bMarkSelectedAsNotSpam.Name = "bMarkSelectedAsNotSpam";
			this.bMarkSelectedAsNotSpam.Size = new System.Drawing.Size(112, 24);
			this.bMarkSelectedAsNotSpam.TabIndex = 4;
			this.bMarkSelectedAsNotSpam.Text = "Selected Not Spam";
			this.bMarkSelectedAsNotSpam.Click += new System.EventHandler(this.bMarkSelectedAsNotSpam_Click);
			// 
			// bMarkSelectedAsSpam
			// 
			this.bMarkSelectedAsSpam.Location = new System.Drawing.Point(504, 80);
			this.bMarkSelectedAsSpam.Name = "bMarkSelectedAsSpam";
			this.bMarkSelectedAsSpam.Size = new System.Drawing.Size(112, 24);
			this.bMarkSelectedAsSpam.TabIndex = 2;
			this.bMarkSelectedAsSpam.Text = "Selected Spam";
			this.bMarkSelectedAsSpam.Click += new System.EventHandler(this.bMarkSelectedAsSpam_Click);
			// 
			// bMarkAllAsSpam
			// 
			this.bMarkAllAsSpam.Location = new System.Drawing.Point(504, 48);
			this.bMarkAllAsSpam.Name = "bMarkAllAsSpam";
			this.bMarkAllAsSpam.Size = new System.Drawing.Size(112, 24);
			this.bMarkAllAsSpam.TabIndex = 1;
			this.bMarkAllAsSpam.Text = "All Spam";
			this.bMarkAllAsSpam.Click += new System.EventHandler(this.bMarkAllAsSpam_Click);
			// 
			// bMarkAllAsNotSpam
			// 
			this.bMarkAllAsNotSpam.Location = new System.Drawing.Point(504, 120);
			this.bMarkAllAsNotSpam.Name = "bMarkAllAsNotSpam";
			this.bMarkAllAsNotSpam.Size = new System.Drawing.Size(112, 24);
			this.bMarkAllAsNotSpam.TabIndex = 3;
			this.bMarkAllAsNotSpam.Text = "All Not Spam";
			this.bMarkAllAsNotSpam.Click += new System.EventHandler(this.bMarkAllAsNotSpam_Click);
			// 
			// lvMessages
			// 
			this.lvMessages.AutoArrange = false;
			this.lvMessages.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						 this.chNumber,
																						 this.chScore,
																						 this.chOutcome,
																						 this.chYouSay,
																						 this.chFrom,
																						 this.chTo,
																						 this.chSubject});
			this.lvMessages.FullRowSelect = true;
			this.lvMessages.GridLines = true;
			this.lvMessages.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lvMessages.HideSelection = false;
			this.lvMessages.Location = new System.Drawing.Point(8, 16);
			this.lvMessages.Name = "lvMessages";
			this.lvMessages.Size = new System.Drawing.Size(488, 192);
			this.lvMessages.TabIndex = 0;
			this.lvMessages.View = System.Windows.Forms.View.Details;
			// 
			// chNumber
			// 
			this.chNumber.Text = "#";
			this.chNumber.Width = 30;
			// 
			// chScore
			// 
			this.chScore.Text = "Score";
			this.chScore.Width = 40;
			// 
			// chOutcome
			// 
			this.chOutcome.Text = "Outcome";
			// 
			// chYouSay
			// 
			this.chYouSay.Text = "You Say";
			// 
			// chFrom
			// 
			this.chFrom.Text = "From";
			this.chFrom.Width = 80;
			// 
			// chTo
			// 
			this.chTo.Text = "To";
			this.chTo.Width = 80;
			// 
			// chSubject
			// 
			this.chSubject.Text = "Subject";
			this.chSubject.Width = 110;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.lDatabaseStatus);
			this.groupBox1.Controls.Add(this.tbDatabaseFolder);
			this.groupBox1.Controls.Add(this.bSelectDatabaseFolder);
			this.groupBox1.Controls.Add(this.bSaveDatabase);
			this.groupBox1.Controls.Add(this.bLoadDatabase);
			this.groupBox1.Location = new System.Drawing.Point(4, 32);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(624, 52);
			this.groupBox1.TabIndex = 2;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Select the folder for a spam filter database ";
			// 
			// lDatabaseStatus
			// 
			this.lDatabaseStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lDatabaseStatus.Location = new System.Drawing.Point(296, 20);
			this.lDatabaseStatus.Name = "lDatabaseStatus";
			this.lDatabaseStatus.Size = new System.Drawing.Size(112, 24);
			this.lDatabaseStatus.TabIndex = 4;
			this.lDatabaseStatus.Text = "No database loaded";
			this.lDatabaseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// tbDatabaseFolder
			// 
			this.tbDatabaseFolder.Location = new System.Drawing.Point(8, 20);
			this.tbDatabaseFolder.Name = "tbDatabaseFolder";
			this.tbDatabaseFolder.Size = new System.Drawing.Size(216, 20);
			this.tbDatabaseFolder.TabIndex = 0;
			this.tbDatabaseFolder.Text = "";
			this.tbDatabaseFolder.TextChanged += new System.EventHandler(this.tbDatabaseFolder_TextChanged);
			// 
			// bSelectDatabaseFolder
			// 
			this.bSelectDatabaseFolder.Location = new System.Drawing.Point(232, 20);
			this.bSelectDatabaseFolder.Name = "bSelectDatabaseFolder";
			this.bSelectDatabaseFolder.Size = new System.Drawing.Size(56, 24);
			this.bSelectDatabaseFolder.TabIndex = 1;
			this.bSelectDatabaseFolder.Text = "Browse";
			this.bSelectDatabaseFolder.Click += new System.EventHandler(this.bSelectDatabaseFolder_Click);
			// 
			// bSaveDatabase
			// 
			this.bSaveDatabase.Location = new System.Drawing.Point(520, 20);
			this.bSaveDatabase.Name = "bSaveDatabase";
			this.bSaveDatabase.Size = new System.Drawing.Size(96, 24);
			this.bSaveDatabase.TabIndex = 3;
			this.bSaveDatabase.Text = "Save Database";
			this.bSaveDatabase.Click += new System.EventHandler(this.bSaveDatabase_Click);
			// 
			// bLoadDatabase
			// 
			this.bLoadDatabase.Location = new System.Drawing.Point(416, 20);
			this.bLoadDatabase.Name = "bLoadDatabase";
			this.bLoadDatabase.Size = new System.Drawing.Size(96, 24);
			this.bLoadDatabase.TabIndex = 2;
			this.bLoadDatabase.Text = "Load Database";
			this.bLoadDatabase.Click += new System.EventHandler(this.bLoadDatabase_Click);
			// 
			// bHelp
			// 
			this.bHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.bHelp.Location = new System.Drawing.Point(524, 8);
			this.bHelp.Name = "bHelp";
			this.bHelp.Size = new System.Drawing.Size(96, 24);
			this.bHelp.TabIndex = 1;
			this.bHelp.Text = "? - How to Use";
			this.bHelp.Click += new System.EventHandler(this.bHelp_Click);
			// 
			// fMain
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(632, 453);
			this.Controls.Add(this.bHelp);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.groupBox3);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.tbLicenseKey);
			this.Controls.Add(this.groupBox2);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "fMain";
			this.Text = "MailBee.NET AntiSpam + IMAP + POP3 + SSL Demo C#";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.fMain_Closing);
			this.groupBox2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.nudMaxMsgCount)).EndInit();
			this.tcSrcSelector.ResumeLayout(false);
			this.tpLocalFolder.ResumeLayout(false);
			this.tpImapFolder.ResumeLayout(false);
			this.tpPop3Mailbox.ResumeLayout(false);
			this.groupBox3.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// Runs the message loop until the form closes; the STAThread attribute is needed for
			// dialogs such as FolderBrowserDialog.
			Application.Run(new fMain());
		}


		/*** Filtering routines ***/

		/// <summary>
		/// Initializes MailBee.Global.LicenseKey property with the license
		/// </summary>
		private bool SetLicense(bool needAntiSpam, bool needImap, bool needPop3) {

			// If assigning the key or creating the filter throws a license exception, the matching
			// flag stays false, so a later call retries with whatever the text box then holds.
			try {

				if (needAntiSpam && !isAntiSpamLicensed) {
					MailBee.Global.LicenseKey = tbLicenseKey.Text;
					// The filter is created only once licensing succeeds, so its constructor runs
					// after the key is set.
					bayes = new MailBee.AntiSpam.BayesFilter();
					isAntiSpamLicensed = true;
				}

				if (needImap && !isImapLicensed) {
					MailBee.Global.LicenseKey = tbLicenseKey.Text;
					// No object to create yet
					isImapLicensed = true;
				}

				if (needPop3 && !isPop3Licensed) {
					MailBee.Global.LicenseKey = tbLicenseKey.Text;
					// No object to create yet
					isPop3Licensed = true;
				}
			}
			catch (MailBee.MailBeeLicenseException exc){
				// Demo license or trial period has expired
				MessageBox.Show(exc.Message);
				return false;
			}
			return true;
		}

		/// <summary>
		/// Helper function to format the selected folder path
		/// </summary>
		/// <param name="path">Path name to process</param>
		private string RTrimBackSlash(string path) {
			// Drops one trailing backslash so the "\\spam.dat" suffix does not double it. For
			// example, "C:\Data\" becomes "C:\Data", giving "C:\Data\spam.dat", and "C:\" becomes
			// "C:", giving "C:\spam.dat".
			if (path.EndsWith("\\"))
				return path.Substring(0, path.Length - 1);

			return path;
		}

		/// <summary>
		/// Select folder for database
		/// </summary>
		/// <param name="ask">True to ask the user if it's necessary to select the folder, false otherwise</param>
		private bool SelectDatabaseFolder(bool ask) {

			// With ask true, the user can decline before the browser opens; returns true only when
			// a folder was actually chosen.
			if (ask && (MessageBox.Show(this, "The database folder not specified. Select it?", "Question", MessageBoxButtons.YesNo) == DialogResult.No)) {
				return false;
			}
			
			if (fbdDatabaseFolder.ShowDialog() == DialogResult.OK) {
				this.databaseFolder = fbdDatabaseFolder.SelectedPath;
				// Setting the text also fires tbDatabaseFolder_TextChanged, which writes the same
				// path back into databaseFolder.
				tbDatabaseFolder.Text = fbdDatabaseFolder.SelectedPath;
				return true;
			}
			return false;
		}

		private void bSelectDatabaseFolder_Click(object sender, System.EventArgs e) {
			SelectDatabaseFolder(false);
		}

		private void bLoadDatabase_Click(object sender, System.EventArgs e) {

			// Licensing comes first because it is what creates bayes, which LoadDatabase below
			// needs.
			if (!SetLicense(true, false, false)) {
				return;
			}

			if (isTrainingNotSaved && MessageBox.Show(this, "The results of the training have not yet been saved into the database.\r\nDiscard the changes and open another database?", "Warning", MessageBoxButtons.YesNo) == DialogResult.No) {
				return;
			}

			// An empty path makes the user browse; declining or cancelling ends the load.
			if (databaseFolder == string.Empty && !SelectDatabaseFolder(true)) {
				return;
			}

			if (!Directory.Exists(databaseFolder)) {
				MessageBox.Show("The folder does not exist");
				return;
			}

			// The trimmed path is stored back, so later appends stay well-formed.
			databaseFolder = RTrimBackSlash(databaseFolder);

			// The load proceeds if at least one of the two files exists; it stops only when both
			// are missing.
			if (!File.Exists(databaseFolder + "\\spam.dat") && !File.Exists(databaseFolder + "\\nonspam.dat")) {
				MessageBox.Show("No database files found.");
				return;
			}

			bayes.LoadDatabase(databaseFolder + "\\spam.dat", databaseFolder + "\\nonspam.dat");
			lDatabaseStatus.Text = "Database loaded";
		}

		private void bSaveDatabase_Click(object sender, System.EventArgs e) {

			if (!SetLicense(true, false, false)) {
				return;
			}

			// A save is refused unless training has happened since the last save.
			if (!isTrainingNotSaved) {
				MessageBox.Show("Nothing trained yet.");
				return;
			}

			if (databaseFolder == string.Empty && !SelectDatabaseFolder(true)) {
				return;
			}

			if (!Directory.Exists(databaseFolder)) {
				MessageBox.Show("The folder does not exist");
				return;
			}

			databaseFolder = RTrimBackSlash(databaseFolder);

			bayes.SaveDatabase(databaseFolder + "\\spam.dat", databaseFolder + "\\nonspam.dat");
			lDatabaseStatus.Text = "Database saved";

			// Cleared only after SaveDatabase returns, so an exception from the save leaves the
			// unsaved state in place.
			isTrainingNotSaved = false;
		}


		/// <summary>
		/// Select local folder with messages
		/// </summary>
		/// <param name="ask">True to ask the user if it's necessary to select the folder, false otherwise</param>
		private bool SelectLocalFolder(bool ask) {

			if (ask && (MessageBox.Show(this, "The local folder with .EML files not specified. Select it?", "Question", MessageBoxButtons.YesNo) == DialogResult.No)) {
				return false;
			}
			
			if (fbdLocalFolder.ShowDialog() == DialogResult.OK) {
				this.localFolder = fbdLocalFolder.SelectedPath;
				tbLocalFolder.Text = fbdLocalFolder.SelectedPath;
				return true;
			}
			return false;
		}

		private void bSelectLocalFolder_Click(object sender, System.EventArgs e) {
			SelectLocalFolder(false);
		}

		private void LoadFromLocalFolder() {

			// Same browse-on-empty rule as the database folder, with its own dialog and field.
			if (localFolder == string.Empty && !SelectLocalFolder(true)) {
				return;
			}

			if (!Directory.Exists(localFolder)) {
				MessageBox.Show("The folder does not exist");
				return;
			}

			string[] emlFiles = Directory.GetFiles(localFolder, "*.EML");
			// Loads the smaller of the spinner value and the file count. With 250 files and a
			// spinner of 100, countToLoad is 100.
			int countToLoad = (nudMaxMsgCount.Value > emlFiles.Length) ? emlFiles.Length : (int)nudMaxMsgCount.Value;
			// A folder without .EML files only shows a note; the loop below then runs zero times.
			if (countToLoad == 0)
				MessageBox.Show("The folder does not contain .EML files.");

			pbLoading.Maximum = countToLoad;
			lStatus.Text = "Reading " + countToLoad.ToString() + " .EML file(s)";
			Application.DoEvents();

			// Starts at emlFiles.Length - countToLoad, so the last entries of the returned array
			// are read; with the numbers above that is indices 150 to 249.
			for (int i = emlFiles.Length - countToLoad; i < emlFiles.Length; i++) {
				MailBee.Mime.MailMessage msg = new MailBee.Mime.MailMessage();
				msg.LoadMessage(emlFiles[i]);
				msgs.Add(msg);
				pbLoading.Value++;
				Application.DoEvents();
				// Checked after DoEvents so a close request processed during that call stops the
				// loop after the current file.
				if (!isOperationInProgress)
					break;
			}
		}

		private void bListImapFolders_Click(object sender, System.EventArgs e) {

			if (!SetLicense(false, true, false)) {
				return;
			}
				
			// Kept in the imp field, so closing the form aborts the folder listing.
			imp = new MailBee.ImapMail.Imap();
			// Stays null if connecting, logging in or listing fails, which skips the selection
			// dialog below.
			MailBee.ImapMail.FolderCollection folders = null;
				
			// Enable logging for errors messages
			imp.Log.Enabled = true;
			imp.Log.MemoryLog = true;
			// We keep all log in memory, but it's better to limit the log size
			imp.Log.MaxSize = 4096;

			lStatus.Text = "Connecting to IMAP server";
			// Controls are disabled before the flag is set, so no other button can start a second
			// operation while this one runs.
			LockControls(false);
			Application.DoEvents();
			isOperationInProgress = true;

			try {
				if (cbUseImapSsl.Checked) {
					// Use the SSL
					imp.SslMode = MailBee.Security.SslStartupMode.OnConnect;
					// Use the port 993, which is assigned to IMAP over SSL by IANA
					imp.Connect(tbImapServerName.Text, 993);

				} else {
					imp.Connect(tbImapServerName.Text);
				}

				lStatus.Text = "Logging in IMAP account";
				Application.DoEvents();
				// Login our account
				imp.Login(tbImapLogin.Text, tbImapPassword.Text, MailBee.AuthenticationMethods.All, MailBee.AuthenticationOptions.AuthForResumeSession, null);

				lStatus.Text = "Listing IMAP folders";
				Application.DoEvents();
				// Retrieve all folders
				folders = imp.DownloadFolders();

				lStatus.Text = "Disconnecting from server";
				Application.DoEvents();
				// Disconnect from the server when work is done
				imp.Disconnect();

			} catch (MailBee.MailBeeUserAbortException){
				// Reached when the operation is aborted; clearing the flag makes
				// SetStatusAfterOperation report "Aborted".
				isOperationInProgress = false;

			} catch (MailBee.MailBeeException exc) {
				// The memory log is read before Dispose so the error report can include it.
				string log = imp.Log.GetMemoryLog();
				imp.Dispose();

				ShowErrorReport(exc.Message, log);
			}

			// Cleared on every path so fMain_Closing no longer tries to abort this client.
			imp = null;
			// Must run before the flag is cleared, because it reads the flag to choose between an
			// empty status and "Aborted".
			SetStatusAfterOperation();
			isOperationInProgress = false;
			LockControls(true);
				
			// Fill the dialog list with folders
			if (folders != null) {

				fSelectImapFolder dlg = new fSelectImapFolder();
				foreach (MailBee.ImapMail.Folder folder in folders) {
					dlg.lbImapFolderList.Items.Add(folder.Name);
				}
					
				// The list box shows folder names in the same order as the collection, so the
				// selected list index also indexes folders.
				if (dlg.ShowDialog(this) == DialogResult.OK && dlg.lbImapFolderList.SelectedIndex > -1) {
					// Select the folder in the text box
					tbImapFolderName.Text = folders[dlg.lbImapFolderList.SelectedIndex].Name;
				}

				dlg.Dispose();
			}
		}

		private void LoadFromImapFolder() {

			if (!SetLicense(false, true, false)) {
				return;
			}

			imp = new MailBee.ImapMail.Imap();
			// Enable logging for errors messages
			imp.Log.Enabled = true;
			imp.Log.MemoryLog = true;
			// We keep all log in memory, but it's better to limit the log size
			imp.Log.MaxSize = 4096;

			lStatus.Text = "Connecting to IMAP server";
			Application.DoEvents();

			try {

				if (cbUseImapSsl.Checked) {
					// Use the SSL
					imp.SslMode = MailBee.Security.SslStartupMode.OnConnect;
					// Use the port 993, which is assigned to IMAP over SSL by IANA
					imp.Connect(tbImapServerName.Text, 993);

				} else {
					imp.Connect(tbImapServerName.Text);
				}

				lStatus.Text = "Logging in IMAP account";
				Application.DoEvents();
				// Login our account
				imp.Login(tbImapLogin.Text, tbImapPassword.Text, MailBee.AuthenticationMethods.All, 
					MailBee.AuthenticationOptions.AuthForResumeSession, null);

				// Select the folder
				lStatus.Text = "Selecting IMAP folder";
				Application.DoEvents();
				// Selecting the folder is what makes MessageCount below refer to this folder.
				imp.SelectFolder(tbImapFolderName.Text);

				// Takes the newest messages by sequence number. With 250 messages and a spinner of
				// 100, the download range is "151:250".
				int countToLoad = (nudMaxMsgCount.Value > imp.MessageCount) ? imp.MessageCount : (int)nudMaxMsgCount.Value;
				if (countToLoad > 0) {
					// Add our handler for event
					pbLoading.Maximum = countToLoad;
					// The handler is attached to a freshly created client, so each load subscribes
					// it only once.
					imp.EnvelopeDownloaded += new MailBee.ImapMail.ImapEnvelopeDownloadedEventHandler(this.OnEnvelopeDownloaded);
					lStatus.Text = "Downloading e-mails";
					Application.DoEvents();
					// Retrieve recent messages
					msgs = imp.DownloadEntireMessages((imp.MessageCount - countToLoad + 1) + ":" + imp.MessageCount, false);
				}

				lStatus.Text = "Disconnecting from server";
				Application.DoEvents();
				// Disconnect from the server when work is done
				imp.Disconnect();

				if (countToLoad == 0) {
					MessageBox.Show("The selected IMAP folder does not contain any messages.");
				}

			} catch (MailBee.MailBeeUserAbortException){
				isOperationInProgress = false;

			} catch (MailBee.MailBeeException exc) {
				string log = imp.Log.GetMemoryLog();
				imp.Dispose();

				ShowErrorReport(exc.Message, log);
			}

			// Unlike folder listing, status and control locking are left to bLoadMessages_Click,
			// which calls this method.
			imp = null;
		}

		private void LoadFromPop3Mailbox() {
			
			if (!SetLicense(false, false, true)) {
				return;
			}
				
			pop = new MailBee.Pop3Mail.Pop3();
				
			pop.Log.Enabled = true;
			pop.Log.MemoryLog = true;
			pop.Log.MaxSize = 4096;
				
			lStatus.Text = "Connecting to POP3 server";
			Application.DoEvents();

			try {
					
				if (cbUsePop3Ssl.Checked) {
					// Use the SSL
					pop.SslMode = MailBee.Security.SslStartupMode.OnConnect;
					// Use the port 995, which is assigned to Pop3 over SSL by IANA
					pop.Connect(tbPop3ServerName.Text, 995);
				} else {
					pop.Connect(tbPop3ServerName.Text);
				}

				lStatus.Text = "Logging in POP3 account";
				Application.DoEvents();
				// Login our account
				pop.Login(tbPop3Login.Text, tbPop3Password.Text, MailBee.AuthenticationMethods.All, MailBee.AuthenticationOptions.AuthForResumeSession, null);
					
				// Same newest-first rule as IMAP. With 250 inbox messages and a spinner of 100,
				// the download starts at index 151 and fetches 100 messages.
				int countToLoad = (nudMaxMsgCount.Value > pop.InboxMessageCount) ? pop.InboxMessageCount : (int)nudMaxMsgCount.Value;
				if (countToLoad > 0) {
					// Add our handler for downloading event
					pbLoading.Maximum = countToLoad;
					// Advances the progress bar once per message as the library reports each
					// download.
					pop.MessageDownloaded += new MailBee.Pop3Mail.Pop3MessageDownloadedEventHandler(this.OnMessageDownloaded);
					
					lStatus.Text = "Downloading e-mails";
					Application.DoEvents();
					// Retrieve messages
					msgs = pop.DownloadEntireMessages(pop.InboxMessageCount - countToLoad + 1, countToLoad);
				}

				lStatus.Text = "Disconnecting from server";
				Application.DoEvents();
				// Disconnect from the server when work is done
				pop.Disconnect();

				if (countToLoad == 0) {
					MessageBox.Show("The POP3 mailbox does not contain any messages.");
				}

			} catch (MailBee.MailBeeUserAbortException){
				isOperationInProgress = false;

			} catch (MailBee.MailBeeException exc) {
				string log = pop.Log.GetMemoryLog();
				pop.Dispose();
				
				ShowErrorReport(exc.Message, log);
			}
				
			// Cleared on every path so closing the form no longer aborts a finished client.
			pop = null;
		}

		private void AddMessageToListView(int index, int score, MailBee.Mime.MailMessage msg) {
					
			string outcome;
			// Scores above 66 count as spam and scores below 34 as not spam; 34 through 66 is
			// unsure. For example, 70 gives "Spam", 50 gives "Unsure" and 10 gives "Not spam".
			if (score > 66)
				outcome = "Spam";
			else if (score < 34)
				outcome = "Not spam";
			else
				outcome = "Unsure";

			// Column order matches the headers; the empty fourth cell is the "You Say" column that
			// SetYouSay later writes by position 3.
			ListViewItem item = new ListViewItem(new string[] {
				index.ToString(), 
				score.ToString(), 
				outcome, 
				string.Empty,	// Means "You Say" is empty
				msg.From.AsString, 	
				msg.To.AsString, 
				msg.Subject
			});
			lvMessages.Items.Add(item);
		}

		private void FilterMessages() {
			
			lStatus.Text = "Scoring e-mails";
			Application.DoEvents();

			// The bar is reset to zero by the caller before this runs, so it counts from 0 up to
			// msgs.Count.
			pbLoading.Maximum = msgs.Count;

			// Row i of the list always holds msgs[i]; the number shown is i + 1. Stopping early
			// leaves fewer rows than messages.
			for (int i = 0; i < msgs.Count; i++) {
				int score = bayes.ScoreMessage(msgs[i]);
				AddMessageToListView(i + 1, score, msgs[i]);
				pbLoading.Value++;
				Application.DoEvents();
				if (!isOperationInProgress)
					break;
			}
		}



		/// <summary>
		/// Loads the messages from the specified source
		/// </summary>
		private void bLoadMessages_Click(object sender, System.EventArgs e) {

			// The filter is needed for scoring after the load, so anti-spam licensing is checked
			// here even for the local-folder source.
			if (!SetLicense(true, false, false)) {
				return;
			}

			msgs.Clear();
			lvMessages.Items.Clear();
			pbLoading.Value = 0;
			LockControls(false);
			Application.DoEvents();
			isOperationInProgress = true;

			// The cases follow the tab order: 0 is local folder, 1 is IMAP, 2 is POP3.
			switch (tcSrcSelector.SelectedIndex) {

				// Local folder
				case 0:
					LoadFromLocalFolder();
					break;
				// IMAP folder
				case 1:
					LoadFromImapFolder();
					break;
				// POP3 mailbox
				case 2:
					LoadFromPop3Mailbox();
					break;
			}

			// The loader and the scorer share one progress bar, so it is zeroed between them.
			pbLoading.Value = 0;
			Application.DoEvents();

			// Scoring is skipped if the load was aborted or the form is closing.
			if (isOperationInProgress) {
			 	FilterMessages();
			}

			// Called while the flag still reflects whether the work finished, then the flag is
			// cleared.
			SetStatusAfterOperation();
			isOperationInProgress = false;
			pbLoading.Value = 0;

			LockControls(true);
		}
		
		private void bRefilter_Click(object sender, System.EventArgs e) {

			if (!SetLicense(true, false, false)) {
				return;
			}

			// Scores the messages already in msgs again without reloading, for example after
			// training has changed the filter.
			lvMessages.Items.Clear();
			pbLoading.Value = 0;
			LockControls(false);
			Application.DoEvents();
			isOperationInProgress = true;
			FilterMessages();
			SetStatusAfterOperation();
			isOperationInProgress = false;
			pbLoading.Value = 0;

			LockControls(true);
		}

		private void TrainFilter(IList msgIndices, bool isSpam) {

			if (!SetLicense(true, false, false)) {
				return;
			}

			// Shares the lock, flag and progress pattern with loading and scoring, so closing the
			// form can also stop training between messages.
			pbLoading.Value = 0;
			lStatus.Text = "Training the filter";
			LockControls(false);
			Application.DoEvents();
			isOperationInProgress = true;

			// A null list means train on every listed message (an aborted scoring lists fewer rows
			// than msgs holds); otherwise the list holds selected row positions, used as indices
			// into msgs.
			if (msgIndices == null) {
				pbLoading.Maximum = lvMessages.Items.Count;
				for (int i = 0; i < lvMessages.Items.Count; i++) {
					bayes.TrainFilter(msgs[i], isSpam);
					SetYouSay(i, isSpam);
					pbLoading.Value++;
					Application.DoEvents();
					if (!isOperationInProgress)
						break;
				}
				// The unsaved flag is set whenever rows existed, even if the loop stopped part
				// way.
				if (lvMessages.Items.Count > 0)
					isTrainingNotSaved = true;
			}
			else {
				pbLoading.Maximum = msgIndices.Count;
				// SelectedIndices holds list row positions, which match indices into msgs because
				// of how FilterMessages builds the rows.
				foreach (int i in msgIndices) {
					bayes.TrainFilter(msgs[i], isSpam);
					SetYouSay(i, isSpam);
					pbLoading.Value++;
					Application.DoEvents();
					if (!isOperationInProgress)
						break;
				}
				// With an empty selection nothing is trained and the unsaved state is left as it
				// was.
				if (msgIndices.Count > 0)
					isTrainingNotSaved = true;
			}

			SetStatusAfterOperation();
			isOperationInProgress = false;
			pbLoading.Value = 0;
			// Shows the unsaved state whenever it is set, including when it was already set before
			// this call.
			if (isTrainingNotSaved)
				lDatabaseStatus.Text = "Unsaved changes";
			
			LockControls(true);
		}

		private void SetYouSay(int index, bool isSpam) {
			// Position 3 is the "You Say" column set up in AddMessageToListView.
			lvMessages.Items[index].SubItems[3].Text = (isSpam) ? "Spam" : "Not spam";
		}								 

		private void bMarkAllAsSpam_Click(object sender, System.EventArgs e) {
			TrainFilter(null, true);
		}

		private void bMarkAllAsNotSpam_Click(object sender, System.EventArgs e) {
			TrainFilter(null, false);
		}

		private void bMarkSelectedAsSpam_Click(object sender, System.EventArgs e) {
			TrainFilter(lvMessages.SelectedIndices, true);
		}

		private void bMarkSelectedAsNotSpam_Click(object sender, System.EventArgs e) {
			TrainFilter(lvMessages.SelectedIndices, false);
		}


		private void ShowErrorReport(string excMessage, string logContents) {
			fErrorReport dlg = new fErrorReport();
			// The "4KB" wording corresponds to the 4096 MaxSize set on each client's log.
			dlg.tbReport.Text = excMessage + "\r\n\r\nLast 4KB of the log file follows:\r\n" + logContents;
			dlg.ShowDialog();
			dlg.Dispose();
		}

		/// <summary>
		/// Only buttons are toggled; text boxes, tabs and the form's close button stay usable while
		/// work runs.
		/// </summary>
		private void LockControls(bool enable) {
			bLoadMessages.Enabled = enable;
			bRefilter.Enabled = enable;

			bMarkAllAsSpam.Enabled = enable;
			bMarkSelectedAsSpam.Enabled = enable;
			bMarkAllAsNotSpam.Enabled = enable;
			bMarkSelectedAsNotSpam.Enabled = enable;

			bLoadDatabase.Enabled = enable;
			bSaveDatabase.Enabled = enable;

			bListImapFolders.Enabled = enable;
		}

		/// <summary>
		/// Reads the flag before the caller clears it: still true means the work ran to the end,
		/// false means it was aborted or the form is closing.
		/// </summary>
		private void SetStatusAfterOperation() {
			if (isOperationInProgress)
				lStatus.Text = string.Empty;
			else
				lStatus.Text = "Aborted";
		}

		private void bHelp_Click(object sender, System.EventArgs e) {
			fHelp dlg = new fHelp();
			dlg.ShowDialog(this);
			dlg.Dispose();
		}

		private void fMain_Closing(object sender, System.ComponentModel.CancelEventArgs e) {

			// Display confirmation warning if training performed but not saved
			if (isTrainingNotSaved) {
				// Answering No cancels the close so the user can save first.
				e.Cancel = (MessageBox.Show(this, "Discard the training results and exit without saving?\r\nClick 'No' to return and save the database.", "Warning", MessageBoxButtons.YesNo) == DialogResult.No);
			}
			// Whatever the answer, an active POP3 client, or else an active IMAP client, is
			// aborted.
			if (pop != null) {
				pop.Abort();
			}
			else if (imp != null) {
				imp.Abort();
			}
			// Clearing the flag makes any running loop stop at its next check and makes the status
			// read "Aborted".
			if (isOperationInProgress)
				isOperationInProgress = false;
		}

		private void tbDatabaseFolder_TextChanged(object sender, System.EventArgs e) {
			// Keeps the path field in step with manual edits, since the load and save handlers
			// read the field, not the box.
			databaseFolder = tbDatabaseFolder.Text;
		}

		private void tbLocalFolder_TextChanged(object sender, System.EventArgs e) {
			localFolder = tbLocalFolder.Text;
		}

		private void OnEnvelopeDownloaded(object sender, MailBee.ImapMail.ImapEnvelopeDownloadedEventArgs e) {
            // The check keeps Value from going above Maximum, which ProgressBar rejects with an
            // exception.
            if (pbLoading.Value < pbLoading.Maximum) {
				pbLoading.Value++;
            }
		}

		private void OnMessageDownloaded(object sender, MailBee.Pop3Mail.Pop3MessageDownloadedEventArgs e) {
			// Counts each downloaded POP3 message on the bar whose Maximum was set to the
			// requested count.
			pbLoading.Value++;
		}
	}
}
