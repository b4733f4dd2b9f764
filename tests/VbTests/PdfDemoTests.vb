Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Text

' The jobs of 003_PDFDemo/src (the PDF demo in Visual Basic), through FormMain as its Main starts
' it; the PDFs' text is read with pdftotext (poppler-utils).
Public Class PdfDemoTests
    Implements IDisposable

    ''' <summary>
    ''' The title, style and script must not reach the PDF text; &amp;amp; must become &amp;, and
    ''' the br must split the paragraph into two lines.
    ''' </summary>
    Const Html As String = "<html><head><title>Title</title><style>p { color: red }</style></head><body>" &
        "<h1>Quarterly Report</h1><p>Sales &amp; costs<br>rose</p><ul><li>North</li><li>South</li></ul><script>go()</script></body></html>"
    ''' <summary>
    ''' Expected pdftotext output with blank lines dropped: the heading, the paragraph split at the
    ''' br, then each list item.
    ''' </summary>
    Const Text As String = "Quarterly Report" & vbLf & "Sales & costs" & vbLf & "rose" & vbLf & "North" & vbLf & "South"
    ''' <summary>
    ''' A unique temporary folder for each test instance, deleted with everything in it by Dispose.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly form As Form = NewForm("PdfDemoVB")

    Public Sub New()
        Directory.CreateDirectory(folder)
        Licensed(True)
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Licensed(False)
        Directory.Delete(folder, True)
    End Sub

    Private Function Control(Of T)(ByVal name As String) As T
        Return CType(Member(form, name), T)
    End Function

    Private Function HtmlFile(ByVal name As String, Optional ByVal content As String = Html) As String
        Dim file As String = Path.Combine(folder, name)
        ' Code page 1252 stores é as the single byte 0xE9, which the code-page test relies on.
        IO.File.WriteAllText(file, content, Encoding.GetEncoding(1252))
        Return file
    End Function

    ' Converts from File, Url or HtmlSource; returns the messages shown.
    Private Function Convert(ByVal source As String, ByVal value As String) As String()
        Control(Of RadioButton)("radioButtonFrom" & source).Checked = True
        ' File uses textBoxHtmlFilePath; Url maps to textBoxHtmlUrl and HtmlSource to
        ' textBoxHtmlSource.
        Control(Of TextBox)(If(source = "File", "textBoxHtmlFilePath", "textBox" & source.Replace("Url", "HtmlUrl"))).Text = value
        Control(Of TextBox)("textBoxPdfFilePath").Text = Path.Combine(folder, "out.pdf")
        ' With no done check, Dialogs returns once the click handler returns, answering each
        ' message box shown meanwhile with OK.
        Return Dialogs(Sub() Click(form, "buttonConvert_Click")).ToArray()
    End Function

    ' The text of out.pdf as pdftotext gives it, a line for each line that is not empty.
    Private Function Output() As String
        ' The trailing "-" makes pdftotext write the text to standard output.
        Dim info As New ProcessStartInfo("pdftotext", """" & Path.Combine(folder, "out.pdf") & """ -")
        info.RedirectStandardOutput = True
        info.UseShellExecute = False
        Dim process As Process = Diagnostics.Process.Start(info)
        ' Reads all output before WaitForExit, so a full pipe cannot stall the child process.
        Dim result As String = process.StandardOutput.ReadToEnd()
        process.WaitForExit()
        ' Splits at line feeds and form feeds (page breaks) and drops blank lines; for example
        ' "A\n\n\fB\n" becomes "A\nB".
        Return String.Join(vbLf, result.Split(ChrW(10), ChrW(12)).Where(Function(l) l.Trim().Length > 0))
    End Function

    ' Serves the HTML once on 127.0.0.1; returns its URL.
    Private Shared Function Serve(ByVal page As String) As String
        ' Next's upper bound is exclusive, so the port lies between 20000 and 59999; a port
        ' already in use makes Start throw.
        Dim url As String = "http://127.0.0.1:" & New Random().Next(20000, 60000) & "/"
        Dim server As New HttpListener()
        server.Prefixes.Add(url)
        server.Start()
        ' Answers exactly one request, then stops the listener, so the URL serves the page only
        ' once.
        Threading.Tasks.Task.Run(Sub()
                                      Dim context As HttpListenerContext = server.GetContext()
                                      Dim body As Byte() = Encoding.UTF8.GetBytes(page)
                                      context.Response.ContentType = "text/html; charset=utf-8"
                                      context.Response.ContentLength64 = body.Length
                                      context.Response.OutputStream.Write(body, 0, body.Length)
                                      context.Response.Close()
                                      server.Stop()
                                  End Sub)
        Return url & "page.html"
    End Function

    <Fact>
    Public Sub WindowOpensWithBuiltInFontAndConvertDisabled()
        Assert.Equal("Western (Built-in)", Control(Of ComboBox)("comboBoxSelectLanguage").Text)
        Assert.False(Control(Of Button)("buttonConvert").Enabled)
    End Sub

    <Fact>
    Public Sub ConvertNeedsTheChosenSourceAndAnOutputPath()
        ' Convert is enabled only when both the chosen source's box and the output path are
        ' filled, as each step below toggles.
        Dim convertButton As Button = Control(Of Button)("buttonConvert")
        Control(Of TextBox)("textBoxPdfFilePath").Text = "out.pdf"
        Assert.False(convertButton.Enabled)
        Control(Of TextBox)("textBoxHtmlFilePath").Text = "in.html"
        Assert.True(convertButton.Enabled)
        Control(Of RadioButton)("radioButtonFromUrl").Checked = True
        Assert.False(convertButton.Enabled)
        Control(Of TextBox)("textBoxHtmlUrl").Text = "http://a"
        Assert.True(convertButton.Enabled)
        Control(Of RadioButton)("radioButtonFromHtmlSource").Checked = True
        Assert.False(convertButton.Enabled)
        Control(Of TextBox)("textBoxHtmlSource").Text = "<p>"
        Assert.True(convertButton.Enabled)
        Control(Of TextBox)("textBoxPdfFilePath").Text = ""
        Assert.False(convertButton.Enabled)
    End Sub

    <Fact>
    Public Sub ConvertsFileChosenWithTheFileDialogs()
        ' Presetting FileName makes the dialogs return these paths when accepted.
        CType(Member(form, "openFileDialogHtml"), FileDialog).FileName = HtmlFile("page.html")
        CType(Member(form, "saveFileDialogPdf"), FileDialog).FileName = Path.Combine(folder, "out.pdf")
        ' Clicks the dialog's accept button and returns None, so Dialogs leaves DialogResult alone
        ' and the dialog closes itself.
        Dim open As Func(Of Form, DialogResult) = Function(dialog)
                                                      dialog.AcceptButton.PerformClick()
                                                      Return DialogResult.None
                                                  End Function
        Dialogs(Sub() Click(form, "buttonSelectFromFile_Click"), answer:=open)
        Dialogs(Sub() Click(form, "buttonSelectToFile_Click"), answer:=open)
        Assert.Equal(HtmlFile("page.html"), Control(Of TextBox)("textBoxHtmlFilePath").Text)
        Assert.Equal(Path.Combine(folder, "out.pdf"), Control(Of TextBox)("textBoxPdfFilePath").Text)
        ' No radio button is set, so the default From File source is used, with the paths the
        ' dialogs filled in.
        Assert.Equal({"Conversion completed"}, Dialogs(Sub() Click(form, "buttonConvert_Click")))
        Assert.Equal(Text, Output())
    End Sub

    <Fact>
    Public Sub ConvertsUrlAndTypedSource()
        Assert.Equal({"Conversion completed"}, Convert("Url", Serve(Html)))
        Assert.Equal(Text, Output())
        ' The second conversion overwrites out.pdf; only the changed list item differs in the
        ' text.
        Assert.Equal({"Conversion completed"}, Convert("HtmlSource", Html.Replace("South", "West")))
        Assert.Equal(Text.Replace("South", "West"), Output())
    End Sub

    <Fact>
    Public Sub ExternalFontOptionsUseTheirCodePage()
        ' 0xE9 is é in the Western, Central European, Turkish, Baltic and Vietnamese code pages; in
        ' the Cyrillic and Greek ones it is a letter the built-in PDF font lacks.
        Dim expected As String() = {"café", "caf?", "café", "caf?", "café", "café", "café"}
        Dim language As ComboBox = Control(Of ComboBox)("comboBoxSelectLanguage")
        ' Starts at index 1 to skip the built-in font, so expected(i - 1) belongs to option i.
        For i As Integer = 1 To language.Items.Count - 1
            language.SelectedIndex = i
            ' cafe.html is rewritten on each pass, with the same 1252 bytes.
            Assert.Equal({"Conversion completed"}, Convert("File", HtmlFile("cafe.html", "<p>café</p>")))
            Assert.Equal(expected(i - 1), Output())
        Next
    End Sub

    <Fact>
    Public Sub MissingFileOrSilentUrlShowsErrorAndWindowStays()
        ' Single requires exactly one message box per failure, and the window stays open after
        ' each one.
        Assert.Contains("Could not find file", Convert("File", Path.Combine(folder, "missing.html")).Single())
        ' Port 1 is expected to refuse the connection.
        Assert.Contains("Connection refused", Convert("Url", "http://127.0.0.1:1/").Single())
        Assert.Contains("Invalid URI", Convert("Url", "not a url").Single())
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub RefusedLicenceWithTypedKey()
        Licensed(False)
        Control(Of TextBox)("textBoxLicenseKey").Text = "MN700-0123456789ABCDEF0123456789AB-CDEF"
        Dim refused As String = Assert.Throws(Of MailBee.MailBeeLicenseException)(Sub() MailBee.Global.LicenseKey = "key").Message
        ' The key typed in the form is applied before converting, and the library's refusal is the
        ' only message shown.
        Assert.Equal({refused}, Convert("HtmlSource", Html))
        ' With the key box empty, the converter's own licence check refuses.
        Control(Of TextBox)("textBoxLicenseKey").Text = ""
        Assert.Equal({refused}, Convert("HtmlSource", Html))
        ' Neither refused attempt writes a PDF.
        Assert.False(File.Exists(Path.Combine(folder, "out.pdf")))
    End Sub
End Class
