/*
 * Drives the demo's main form in-process: it fills the form's controls, calls its event handlers
 * through the Ui helpers, and checks both the dialogs that appear and the text of the PDF written.
 * The constructor gives each test a new temporary folder and a shown form, and Dispose removes
 * both and clears the licence flag, so no state carries over from one test to the next. Most tests
 * follow the same path through Convert: pick a source, fill its box and the output path, click
 * convert while every modal box is answered, then compare Output with Text.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;
using Xunit;

// The jobs of 003_PDFDemo/src/PDF_Demo, through its FormMain as Program.Main starts it; the PDFs'
// text is read with pdftotext (poppler-utils).
public class PdfDemoTests : IDisposable
{
	/// <summary>
	/// Html holds a title, a style block, a script, an entity, a br and a list. Text is the result
	/// the tests expect: no title, style or script text, &amp;amp; decoded, and the br and each li
	/// starting a new line.
	/// </summary>
	public const string Html = "<html><head><title>Title</title><style>p { color: red }</style></head><body>" +
		"<h1>Quarterly Report</h1><p>Sales &amp; costs<br>rose</p><ul><li>North</li><li>South</li></ul><script>go()</script></body></html>";
	public const string Text = "Quarterly Report\nSales & costs\nrose\nNorth\nSouth";
	/// <summary>
	/// xUnit builds a new instance for each test, so each test gets its own folder and out.pdf.
	/// </summary>
	readonly string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
	readonly PDF_Demo.FormMain form = new PDF_Demo.FormMain();

	public PdfDemoTests()
	{
		Directory.CreateDirectory(folder);
		Ui.Licensed(true);
		form.Show();
	}

	public void Dispose()
	{
		form.Dispose();
		// The flag is static, so it must be reset here or it would still be set for the next test
		// in the process.
		Ui.Licensed(false);
		// Recursive delete removes the inputs and out.pdf together with the folder.
		Directory.Delete(folder, true);
	}

	T Control<T>(string name) { return Ui.Get<T>(form, name); }

	string File(string name, string text = Html)
	{
		string path = Path.Combine(folder, name);
		// Code page 1252 writes é as the single byte 0xE9, which the font test relies on.
		System.IO.File.WriteAllText(path, text, Encoding.GetEncoding(1252));
		return path;
	}

	// Converts from File, Url or HtmlSource; returns the messages shown.
	string[] Convert(string source, string value)
	{
		Control<RadioButton>("radioButtonFrom" + source).Checked = true;
		// Maps the source to its box: "File" gives textBoxHtmlFilePath, "Url" gives
		// textBoxHtmlUrl, and "HtmlSource" is left unchanged by the Replace, giving
		// textBoxHtmlSource.
		Control<TextBox>(source == "File" ? "textBoxHtmlFilePath" : "textBox" + source.Replace("Url", "HtmlUrl")).Text = value;
		Control<TextBox>("textBoxPdfFilePath").Text = Path.Combine(folder, "out.pdf");
		// The handler runs synchronously, so every message box it shows is recorded and answered
		// OK before this returns.
		return Ui.Dialogs(() => Ui.Click(form, "buttonConvert_Click")).ToArray();
	}

	// The PDF's text as pdftotext gives it, a line for each line that is not empty.
	public static string PdfText(string pdf)
	{
		// The "-" argument sends the text to standard output. The quotes keep a temp path that
		// contains spaces as one argument.
		Process process = Process.Start(new ProcessStartInfo("pdftotext", "\"" + pdf + "\" -") { RedirectStandardOutput = true, UseShellExecute = false });
		// Standard output is read to the end before waiting for exit, so a full pipe cannot leave
		// both processes waiting on each other.
		string text = process.StandardOutput.ReadToEnd();
		process.WaitForExit();
		// Splitting also on \f removes page breaks, and blank lines are dropped, so the result
		// lines up with Text.
		return string.Join("\n", text.Split('\n', '\f').Where(l => l.Trim().Length > 0));
	}

	string Output() { return PdfText(Path.Combine(folder, "out.pdf")); }

	// Serves the HTML once on 127.0.0.1; returns its URL.
	public static string Serve(string html)
	{
		// Next's upper bound is exclusive, so the port falls between 20000 and 59999. If that port
		// is already taken, Start throws.
		int port = new Random().Next(20000, 60000);
		HttpListener server = new HttpListener();
		server.Prefixes.Add("http://127.0.0.1:" + port + "/");
		server.Start();
		// Only one request is answered; the listener then stops, so a second fetch of the URL gets
		// no reply.
		Task.Run(() => {
			HttpListenerContext context = server.GetContext();
			byte[] body = Encoding.UTF8.GetBytes(html);
			context.Response.ContentType = "text/html; charset=utf-8";
			context.Response.ContentLength64 = body.Length;
			context.Response.OutputStream.Write(body, 0, body.Length);
			context.Response.Close();
			server.Stop();
		});
		// The prefix covers the root, so the page.html path is accepted but does not affect what
		// is served.
		return "http://127.0.0.1:" + port + "/page.html";
	}

	[Fact]
	public void WindowOpensWithBuiltInFontAndConvertDisabled()
	{
		Assert.Equal("Western (Built-in)", Control<ComboBox>("comboBoxSelectLanguage").Text);
		Assert.False(Control<Button>("buttonConvert").Enabled);
	}

	[Fact]
	public void ConvertNeedsTheChosenSourceAndAnOutputPath()
	{
		// Convert becomes enabled only when the output path and the box of the checked source are
		// both non-empty; switching the source re-checks the rule.
		Button convert = Control<Button>("buttonConvert");
		Control<TextBox>("textBoxPdfFilePath").Text = "out.pdf";
		Assert.False(convert.Enabled);
		Control<TextBox>("textBoxHtmlFilePath").Text = "in.html";
		Assert.True(convert.Enabled);
		Control<RadioButton>("radioButtonFromUrl").Checked = true;
		Assert.False(convert.Enabled);
		Control<TextBox>("textBoxHtmlUrl").Text = "http://a";
		Assert.True(convert.Enabled);
		Control<RadioButton>("radioButtonFromHtmlSource").Checked = true;
		Assert.False(convert.Enabled);
		Control<TextBox>("textBoxHtmlSource").Text = "<p>";
		Assert.True(convert.Enabled);
		Control<TextBox>("textBoxPdfFilePath").Text = "";
		Assert.False(convert.Enabled);
	}

	[Fact]
	public void ConvertsFileChosenWithTheFileDialogs()
	{
		Ui.Get<FileDialog>(form, "openFileDialogHtml").FileName = File("page.html");
		Ui.Get<FileDialog>(form, "saveFileDialogPdf").FileName = Path.Combine(folder, "out.pdf");
		// Clicking the dialog's accept button closes it with the preset FileName. Returning None
		// stops Dialogs from setting a result of its own.
		Func<Form, DialogResult> open = dialog => { dialog.AcceptButton.PerformClick(); return DialogResult.None; };
		Ui.Dialogs(() => Ui.Click(form, "buttonSelectFromFile_Click"), open);
		Ui.Dialogs(() => Ui.Click(form, "buttonSelectToFile_Click"), open);
		Assert.Equal(File("page.html"), Control<TextBox>("textBoxHtmlFilePath").Text);
		Assert.Equal(Path.Combine(folder, "out.pdf"), Control<TextBox>("textBoxPdfFilePath").Text);
		Assert.Equal(new[] { "Conversion completed" }, Ui.Dialogs(() => Ui.Click(form, "buttonConvert_Click")));
		Assert.Equal(Text, Output());
	}

	[Fact]
	public void ConvertsUrlAndTypedSource()
	{
		Assert.Equal(new[] { "Conversion completed" }, Convert("Url", Serve(Html)));
		Assert.Equal(Text, Output());
		// This second conversion overwrites out.pdf, so Output reads the new text with West in
		// place of South.
		Assert.Equal(new[] { "Conversion completed" }, Convert("HtmlSource", Html.Replace("South", "West")));
		Assert.Equal(Text.Replace("South", "West"), Output());
	}

	[Fact]
	public void ExternalFontOptionsUseTheirCodePage()
	{
		// 0xE9 is é in the Western, Central European, Turkish, Baltic and Vietnamese code pages;
		// in the Cyrillic and Greek ones it is a letter the built-in PDF font lacks.
		string[] expected = { "café", "caf?", "café", "caf?", "café", "café", "café" };
		ComboBox language = Control<ComboBox>("comboBoxSelectLanguage");
		// Item 0 is the built-in font, which is skipped. expected needs one entry for each
		// remaining item, that is seven.
		for (int i = 1; i < language.Items.Count; i++) {
			language.SelectedIndex = i;
			Assert.Equal(new[] { "Conversion completed" }, Convert("File", File("cafe.html", "<p>café</p>")));
			Assert.Equal(expected[i - 1], Output());
		}
	}

	[Fact]
	public void MissingFileOrSilentUrlShowsErrorAndWindowStays()
	{
		// Single also asserts that exactly one message box appeared.
		Assert.Contains("Could not find file", Convert("File", Path.Combine(folder, "missing.html")).Single());
		// Nothing is expected to listen on port 1, so the connection is refused.
		Assert.Contains("Connection refused", Convert("Url", "http://127.0.0.1:1/").Single());
		Assert.True(form.Visible);
	}

	[Fact]
	public void RefusedLicenceWithTypedKey()
	{
		Ui.Licensed(false);
		Control<TextBox>("textBoxLicenseKey").Text = "MN700-0123456789ABCDEF0123456789AB-CDEF";
		// The expected text is taken from the exception that the library itself throws while the
		// flag is off.
		string refused = Assert.Throws<MailBee.MailBeeLicenseException>(() => MailBee.Global.LicenseKey = "key").Message;
		Assert.Equal(new[] { refused }, Convert("HtmlSource", Html));
		// With the key box empty, the converter's own licence check refuses.
		Control<TextBox>("textBoxLicenseKey").Text = "";
		Assert.Equal(new[] { refused }, Convert("HtmlSource", Html));
		// A refused licence must leave no output file behind.
		Assert.False(System.IO.File.Exists(Path.Combine(folder, "out.pdf")));
	}
}
