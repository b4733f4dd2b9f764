// Stand-in for the MailBee library (which can't be had here): HTML to PDF. A renderer is not
// rebuilt: this plain stand-in takes the text of the HTML (tags, scripts and styles dropped,
// entities decoded, block elements and <br> as line breaks) and writes it into a valid PDF, in
// the built-in Helvetica font. It reads no fonts folder.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace MailBee.Pdf
{
	public class HtmlToPdf
	{
		private const int CharsPerLine = 90, LinesPerPage = 50;
		private static readonly Encoding WinAnsi = Encoding.GetEncoding(1252);

		// Decodes input bytes that declare no charset of their own.
		private readonly Encoding codePage;

		public HtmlToPdf() : this(Encoding.Default) { }

		/// <summary>Uses codePage for HTML bytes without a charset; unicode, encoding and fontsFolder are not used here.</summary>
		public HtmlToPdf(bool unicode, Encoding encoding, string codePage, string fontsFolder) : this(Encoding.GetEncoding(codePage)) { }

		private HtmlToPdf(Encoding codePage)
		{
			Global.CheckLicense();
			this.codePage = codePage;
		}

		public void ConvertFile(string htmlPath, string pdfPath)
		{
			Write(Decode(Do(() => File.ReadAllBytes(htmlPath)), null), pdfPath);
		}

		public void Convert(Uri uri, string pdfPath)
		{
			using (WebClient web = new WebClient()) {
				byte[] data = Do(() => web.DownloadData(uri));
				Write(Decode(data, web.ResponseHeaders["Content-Type"]), pdfPath);
			}
		}

		public void Convert(string htmlSource, string pdfPath)
		{
			Write(htmlSource, pdfPath);
		}

		private static T Do<T>(Func<T> step)
		{
			try {
				return step();
			} catch (Exception e) {
				throw new MailBeeException(e.Message, e);
			}
		}

		// The charset of the Content-Type header, else of a <meta> tag, else the code page.
		private string Decode(byte[] data, string contentType)
		{
			Match charset = Regex.Match((contentType ?? "") + " " + Encoding.ASCII.GetString(data), @"charset\s*=\s*[""']?([\w-]+)", RegexOptions.IgnoreCase);
			Encoding encoding = codePage;
			if (charset.Success)
				try { encoding = Encoding.GetEncoding(charset.Groups[1].Value); } catch (ArgumentException) { }
			return encoding.GetString(data);
		}

		private static IEnumerable<string> TextLines(string html)
		{
			string text = Regex.Replace(html, @"<(script|style|title)\b.*?</\1\s*>|<!--.*?-->", "", RegexOptions.Singleline | RegexOptions.IgnoreCase);
			text = Regex.Replace(text, @"\s+", " ");
			text = Regex.Replace(text, @"<(br|/?(p|div|h[1-6]|li|ul|ol|dl|dt|dd|table|tr|pre|blockquote|hr|address|center))\b[^>]*>", "\n", RegexOptions.IgnoreCase);
			text = WebUtility.HtmlDecode(Regex.Replace(text, @"<[^>]*>", ""));
			foreach (string line in text.Split('\n').Select(l => l.Trim()).Where(l => l.Length > 0))
				for (int i = 0; i < line.Length; i += CharsPerLine)
					yield return line.Substring(i, Math.Min(CharsPerLine, line.Length - i));
		}

		// Writes the text lines into a PDF of as many pages as they need.
		private static void Write(string html, string pdfPath)
		{
			List<string> lines = TextLines(html).ToList();
			int pages = Math.Max(1, (lines.Count + LinesPerPage - 1) / LinesPerPage);
			// Objects: 1 catalog, 2 page tree, 3 font, then a page and its content for each page.
			List<string> objects = new List<string> {
				"<< /Type /Catalog /Pages 2 0 R >>",
				"<< /Type /Pages /Kids [" + string.Join(" ", Enumerable.Range(0, pages).Select(p => (4 + 2 * p) + " 0 R")) + "] /Count " + pages + " >>",
				"<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>" };
			for (int p = 0; p < pages; p++) {
				string content = "BT /F1 11 Tf 14 TL 56 786 Td\n" + string.Concat(lines.Skip(p * LinesPerPage).Take(LinesPerPage)
					.Select(l => "(" + l.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)") + ") Tj T*\n")) + "ET";
				objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (5 + 2 * p) + " 0 R >>");
				objects.Add("<< /Length " + WinAnsi.GetByteCount(content) + " >>\nstream\n" + content + "\nendstream");
			}
			StringBuilder pdf = new StringBuilder("%PDF-1.4\n");
			List<int> offsets = new List<int>();
			for (int i = 0; i < objects.Count; i++) {
				offsets.Add(WinAnsi.GetByteCount(pdf.ToString()));
				pdf.Append(i + 1).Append(" 0 obj\n").Append(objects[i]).Append("\nendobj\n");
			}
			int xref = WinAnsi.GetByteCount(pdf.ToString());
			pdf.Append("xref\n0 ").Append(objects.Count + 1).Append("\n0000000000 65535 f \n");
			offsets.ForEach(o => pdf.Append(o.ToString("D10")).Append(" 00000 n \n"));
			pdf.Append("trailer\n<< /Size ").Append(objects.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
			Do(() => { File.WriteAllBytes(pdfPath, WinAnsi.GetBytes(pdf.ToString())); return 0; });
		}
	}
}
