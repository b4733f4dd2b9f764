/*
 * Drives the demo's main window through its control names and click handlers, and checks what it
 * lists, what its status labels show and which dialogs it raises. Each test gets its own fMain,
 * shown in the constructor and disposed in Dispose, where the temporary folders made during the
 * test are also deleted. Ui.Licensed(true) in the constructor is paired with Ui.Licensed(false) in
 * Dispose. Shared helpers load, train and read the list back as text, and the tests compare the
 * returned lists with the dialog texts they expect, with an empty list expected on success.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AntiSpamDemo;
using Xunit;

// The jobs of 001_AntiSpamDemo, through fMain as its Main starts it; the IMAP and POP3 ones need
// the mail server of mailserver/start.sh.
public class AntiSpamDemoTests : IDisposable
{
	/// <summary>
	/// From an output folder such as tests/CSharpTests/bin/Debug/&lt;framework&gt;/, the five steps
	/// up reach the folder that holds both tests and mailserver.
	/// </summary>
	static readonly string Samples = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../mailserver/samples"));
	/// <summary>
	/// Every folder made by TempFolder, deleted with all its contents in Dispose.
	/// </summary>
	readonly List<string> folders = new List<string>();
	/// <summary>
	/// This field is not readonly because the database test replaces the window mid-test, and
	/// Dispose then disposes whichever window is current.
	/// </summary>
	fMain form = new fMain();

	public AntiSpamDemoTests()
	{
		Ui.Licensed(true);
		form.Show();
	}

	public void Dispose()
	{
		form.Dispose();
		Ui.Licensed(false);
		folders.ForEach(f => Directory.Delete(f, true));
	}

	string TempFolder()
	{
		// A GUID name keeps each test's folder apart from every other.
		string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
		Directory.CreateDirectory(folder);
		folders.Add(folder);
		return folder;
	}

	T Control<T>(string name) { return Ui.Get<T>(form, name); }

	void Set(string textBox, string text) { Control<TextBox>(textBox).Text = text; }

	List<string> Click(string handler, Func<Form, DialogResult> answer = null)
	{
		return Ui.Dialogs(() => Ui.Click(form, handler), answer);
	}

	// The list as the form shows it: the column texts of each row.
	List<string[]> Rows()
	{
		// From the assertions below, the columns are: 0 the row number, 1 the score, 2 the
		// outcome, 3 the training mark, 4 From, 5 To and 6 Subject.
		return Control<ListView>("lvMessages").Items.Cast<ListViewItem>()
			.Select(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text).ToArray()).ToList();
	}

	/// <summary>
	/// A sample counts as spam-like by its subject column alone.
	/// </summary>
	static bool IsSpam(string[] row) { return row[6].Contains("WINNER") || row[6].Contains("pills"); }

	List<string> Load(string folder)
	{
		Set("tbLocalFolder", folder);
		return Click("bLoadMessages_Click");
	}

	List<string> LoadFromServer(int tab, string folder, string password = "demo", bool ssl = false, Func<Form, DialogResult> answer = null)
	{
		Control<TabControl>("tcSrcSelector").SelectedIndex = tab;
		// Tab 1 is IMAP and tab 2 is POP3, and the control names are built from that choice.
		string prefix = tab == 1 ? "tbImap" : "tbPop3";
		Set(prefix + "ServerName", "localhost");
		Set(prefix + "Login", "demo");
		Set(prefix + "Password", password);
		Control<CheckBox>(tab == 1 ? "cbUseImapSsl" : "cbUsePop3Ssl").Checked = ssl;
		// A null folder keeps the current folder name, as after picking one from the IMAP folder
		// list.
		if (folder != null)
			Set("tbImapFolderName", folder);
		return Click("bLoadMessages_Click", answer);
	}

	// Loads the samples, marks the spam-like ones as spam and the others as not spam.
	void Train()
	{
		Load(Samples);
		ListView list = Control<ListView>("lvMessages");
		// There are two passes, first selecting exactly the spam-like rows and marking them as
		// spam, then the other rows and marking them as not spam, so every loaded row gets a mark.
		foreach (bool spam in new[] { true, false }) {
			list.SelectedIndices.Clear();
			foreach (ListViewItem item in list.Items)
				item.Selected = IsSpam(Rows()[item.Index]) == spam;
			Click(spam ? "bMarkSelectedAsSpam_Click" : "bMarkSelectedAsNotSpam_Click");
		}
	}

	[Fact]
	public void WindowOpensWithThreeSourceTabs()
	{
		Assert.Equal(new[] { "Local Folder", "IMAP Folder", "POP3 Mailbox" },
			Control<TabControl>("tcSrcSelector").TabPages.Cast<TabPage>().Select(p => p.Text));
	}

	[Fact]
	public void LocalFolderListsLastFilesUpToTheLimit()
	{
		// With a limit of 3, the test expects the folder's .EML files after the first one in
		// GetFiles order, numbered from 1. That is the last three when the folder holds four, as
		// the training test's four-row check assumes. Untrained scores are expected to be 50,
		// "Unsure", with no mark.
		Control<NumericUpDown>("nudMaxMsgCount").Value = 3;
		Assert.Empty(Load(Samples));
		string[] files = Directory.GetFiles(Samples, "*.EML").Skip(1).ToArray();
		List<string[]> rows = Rows();
		Assert.Equal(3, rows.Count);
		for (int i = 0; i < 3; i++) {
			MailBee.Mime.MailMessage msg = new MailBee.Mime.MailMessage();
			msg.LoadMessage(files[i]);
			Assert.Equal(new[] { (i + 1).ToString(), "50", "Unsure", "", msg.From.AsString, msg.To.AsString, msg.Subject }, rows[i]);
		}
	}

	[Fact]
	public void LocalFolderErrorsAreShown()
	{
		string empty = TempFolder();
		// A missing folder and a folder without .EML files each give their own message, and the
		// list stays empty.
		Assert.Equal(new[] { "The folder does not exist" }, Load(Path.Combine(empty, "missing")));
		Assert.Equal(new[] { "The folder does not contain .EML files." }, Load(empty));
		Assert.Empty(Rows());
	}

	[Theory]
	[InlineData(67, "Spam")]
	[InlineData(66, "Unsure")]
	[InlineData(34, "Unsure")]
	[InlineData(33, "Not spam")]
	public void OutcomeFollowsScoreThresholds(int score, string outcome)
	{
		// The boundary pairs 66/67 and 33/34 pin the bands: 67 and up is Spam, 33 and down is Not
		// spam, and 34 to 66 is Unsure.
		Ui.Call(form, "AddMessageToListView", 1, score, new MailBee.Mime.MailMessage());
		Assert.Equal(outcome, Rows()[0][2]);
	}

	[Fact]
	public void TrainingMarksOnlySelectedRowsAndRefilterScoresByIt()
	{
		Load(Samples);
		ListView list = Control<ListView>("lvMessages");
		list.Items[0].Selected = true;
		Click("bMarkSelectedAsSpam_Click");
		// Only the selected first row gets a mark in column 3; the other rows stay blank.
		Assert.Equal(new[] { "Spam", "", "", "" }, Rows().Select(r => r[3]));
		Assert.Equal("Unsaved changes", Control<Label>("lDatabaseStatus").Text);

		Train();
		Assert.Equal(Rows().Select(r => IsSpam(r) ? "Spam" : "Not spam"), Rows().Select(r => r[3]));
		Click("bRefilter_Click");
		Assert.Equal(4, Rows().Count);
		// After re-filtering, every row must fall outside the Unsure band on the side its subject
		// suggests; the joined row is the failure message.
		foreach (string[] row in Rows())
			Assert.True(IsSpam(row) ? int.Parse(row[1]) > 66 : int.Parse(row[1]) < 34, string.Join(" | ", row));
	}

	[Fact]
	public void DatabaseIsSavedAndLoadedInAFreshWindow()
	{
		string folder = TempFolder();
		Set("tbDatabaseFolder", folder);
		// Saving before any training is expected to be refused with a message and to write no
		// files.
		Assert.Equal(new[] { "Nothing trained yet." }, Click("bSaveDatabase_Click"));

		Train();
		Click("bRefilter_Click");
		List<string[]> trained = Rows();
		Assert.Empty(Click("bSaveDatabase_Click"));
		Assert.True(File.Exists(Path.Combine(folder, "spam.dat")) && File.Exists(Path.Combine(folder, "nonspam.dat")));

		// A fresh window holds no training of its own, so rows matching the trained ones, scores
		// included, show that the scores come from the saved files.
		form.Dispose();
		form = new fMain();
		form.Show();
		Set("tbDatabaseFolder", folder);
		Assert.Empty(Click("bLoadDatabase_Click"));
		Assert.Equal("Database loaded", Control<Label>("lDatabaseStatus").Text);
		Load(Samples);
		Assert.Equal(trained, Rows());
	}

	[Fact]
	public void DatabaseLoadNeedsOneOfTheTwoFiles()
	{
		string folder = TempFolder();
		Set("tbDatabaseFolder", folder);
		Assert.Equal(new[] { "No database files found." }, Click("bLoadDatabase_Click"));

		// This writes a not-spam file only, with one trained message containing "meeting", in the
		// count-then-word-TAB-count format. With the BayesFilter shown here, the empty spam class
		// gives a spam rate of 0 and "meeting" a not-spam rate of 1, seen once. So p = (0.5 + 0) /
		// 2 = 0.25, the log-odds are ln(1/3), and the score is 100 / (1 + 3) = 25, which falls in
		// the Not spam band.
		File.WriteAllLines(Path.Combine(folder, "nonspam.dat"), new[] { "1", "meeting\t1" });
		Assert.Empty(Click("bLoadDatabase_Click"));
		Assert.Equal("Database loaded", Control<Label>("lDatabaseStatus").Text);
		Load(Samples);
		Assert.Equal("Not spam", Rows().Single(r => r[6].Contains("meeting"))[2]);
	}

	[Fact]
	public void ImapLoadsInboxAndFoldersChosenFromTheList()
	{
		Control<NumericUpDown>("nudMaxMsgCount").Value = 2;
		Assert.Empty(LoadFromServer(1, "Inbox"));
		// Only two rows are expected, and the test checks which two and in what order.
		Assert.Equal(new[] { "You are a WINNER! Claim your free cash prize now", "Cheap pills, no prescription needed - limited offer" }, Rows().Select(r => r[6]));

		List<string> listed = null;
		// The answer reads what the dialog lists, picks Spam and confirms with OK.
		Click("bListImapFolders_Click", dialog => {
			ListBox list = ((fSelectImapFolder)dialog).lbImapFolderList;
			listed = list.Items.Cast<string>().ToList();
			list.SelectedItem = "Spam";
			return DialogResult.OK;
		});
		// Sorting makes the check independent of the server's folder order.
		Assert.Equal(new[] { "INBOX", "Spam", "Trash" }, listed.OrderBy(f => f));
		Assert.Equal("Spam", Control<TextBox>("tbImapFolderName").Text);
		// No folder name is passed, so the load uses "Spam" as set by the dialog.
		Assert.Empty(LoadFromServer(1, null));
		Assert.True(Rows().Count == 2 && Rows().All(IsSpam));

		// An empty folder gives a message and leaves no rows from the previous load.
		Assert.Equal(new[] { "The selected IMAP folder does not contain any messages." }, LoadFromServer(1, "Trash"));
		Assert.Empty(Rows());
	}

	[Theory]
	[InlineData(1)]
	[InlineData(2)]
	public void WrongPasswordShowsErrorReportWithLog(int tab)
	{
		string report = null;
		// A wrong password is answered by capturing the report text and closing with Cancel.
		LoadFromServer(tab, "Inbox", "wrong", false, dialog => {
			report = ((fErrorReport)dialog).tbReport.Text;
			return DialogResult.Cancel;
		});
		Assert.StartsWith("Authentication failed", report);
		// The log part must begin with the connect line, which with the Logger shown here is
		// "Connected to " plus the server URI.
		Assert.Contains("Last 4KB of the log file follows:\r\nConnected to ", report);
		Assert.Empty(Rows());
	}

	[Theory]
	[InlineData(1, false)]
	[InlineData(2, false)]
	[InlineData(1, true)]
	[InlineData(2, true)]
	public void ServerLoadsWholeMailboxWithAndWithoutSsl(int tab, bool ssl)
	{
		Assert.Empty(LoadFromServer(tab, "Inbox", "demo", ssl));
		Assert.Equal(Directory.GetFiles(Samples).Length, Rows().Count);
		Assert.Equal("Project meeting on Thursday", Rows()[0][6]);
	}

	[Fact]
	public void HelpOpens()
	{
		Assert.Equal(new[] { "How to Use the Demo" }, Click("bHelp_Click"));
	}

	[Fact]
	public void ClosingWithUnsavedTrainingAsksFirst()
	{
		Train();
		// Answering No to the discard question must keep the window open.
		List<string> asked = Ui.Dialogs(form.Close, dialog => DialogResult.No);
		Assert.StartsWith("Discard the training results", asked.Single());
		Assert.False(form.IsDisposed);

		// Closing during scoring, answered No, stops the scoring; Mark All then marks the rows listed.
		Control<Label>("lStatus").TextChanged += (sender, e) => { if (((Label)sender).Text == "Scoring e-mails") form.Close(); };
		Assert.Single(Click("bLoadMessages_Click", dialog => DialogResult.No));
		Assert.Single(Rows());
		// Mark All is expected to raise no dialog and to mark the single listed row.
		Assert.Empty(Click("bMarkAllAsSpam_Click"));
		Assert.Equal("Spam", Rows().Single()[3]);
		// Answering Yes discards the training, so the window closes and is disposed.
		Ui.Dialogs(form.Close, dialog => DialogResult.Yes);
		Assert.True(form.IsDisposed);
	}

	[Fact]
	public void RefusedLicenceStopsLoading()
	{
		Ui.Licensed(false);
		Set("tbLicenseKey", "MN700-0123456789ABCDEF0123456789AB-CDEF");
		// The expected text is taken from the library's own refusal, so the test does not depend
		// on its wording.
		string refused = Assert.Throws<MailBee.MailBeeLicenseException>(() => MailBee.Global.LicenseKey = "key").Message;
		Assert.Equal(new[] { refused }, Load(Samples));
		Assert.Empty(Rows());
	}
}
