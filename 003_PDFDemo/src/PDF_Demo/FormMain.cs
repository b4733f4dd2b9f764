/*
 * A form that converts HTML to a PDF file with MailBee: the user picks a file, URL or typed
 * source, an output path and a font code page, then presses Convert. Every input change runs
 * EnableConvertButton, which gates the Convert button. Pressing Convert first applies the license
 * key through InitializeMailBee, then builds a new converter for the chosen code page, then runs
 * the conversion that matches the checked radio button. Errors from MailBee and bad URLs are shown
 * in a message box.
 */
using System;
using System.Text;
using System.Windows.Forms;

namespace PDF_Demo
{
    public partial class FormMain : Form
    {
        /// <summary>
        /// Stays null until the first Convert click builds a converter. After that,
        /// InitializeMailBee no longer applies the license key.
        /// </summary>
        private MailBee.Pdf.HtmlToPdf conv = null;

        public FormMain()
        {
            InitializeComponent();
        }

        private void buttonSelectFromFile_Click(object sender, EventArgs e)
        {
            if (openFileDialogHtml.ShowDialog() == DialogResult.OK)
                textBoxHtmlFilePath.Text = openFileDialogHtml.FileName;
        }

        private void buttonSelectToFile_Click(object sender, EventArgs e)
        {
            if (saveFileDialogPdf.ShowDialog() == DialogResult.OK)
                textBoxPdfFilePath.Text = saveFileDialogPdf.FileName;
        }

        /// <summary>
        /// Returns false only when setting the key throws a MailBeeException. An empty key box
        /// skips the assignment and returns true.
        /// </summary>
        private bool InitializeMailBee()
        {
            if (conv == null)
            {
                try
                {
                    if (textBoxLicenseKey.Text.Length > 0)
                        MailBee.Global.LicenseKey = textBoxLicenseKey.Text;
                }
                catch (MailBee.MailBeeException ex)
                {
                    MessageBox.Show(ex.Message, "Error");
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// A new converter is built on every click, so a change of language takes effect on the
        /// next conversion.
        /// </summary>
        private void buttonConvert_Click(object sender, EventArgs e)
        {
            if (!InitializeMailBee())
                return;

            try
            {
                // Create HTML to PDF converter for current OS code page, with Unicode support
                if (comboBoxSelectLanguage.SelectedIndex == 0)
                {
                    // Western language - no external fonts
                    conv = new MailBee.Pdf.HtmlToPdf();
                }
                else
                {
                    // Different codepage, support for it must be manually initialized 
                    string pathToFonts = System.Environment.SystemDirectory + @"\..\Fonts";

                    // Encoding.UTF8 - Unicode flag 
                    // codepage-string - codepage, which can be used to convert non-Unicode encoded strings, specified in HTML heads
                    // pathToFonts - path to folder with fonts to be embedded into PDF document

                    switch ((string)comboBoxSelectLanguage.SelectedItem)
                    {
                        // Each case maps the list text to a Windows code page. The text must match
                        // the designer's combo items exactly; any text that matches no case falls
                        // to the default built-in converter.
                        case "Central European (External)":
                            conv = new MailBee.Pdf.HtmlToPdf(true, System.Text.Encoding.UTF8, "windows-1250", pathToFonts);
                            break;
                        case "Cyrillic (External)":
                            conv = new MailBee.Pdf.HtmlToPdf(true, System.Text.Encoding.UTF8, "windows-1251", pathToFonts);
                            break;
                        case "Western (External)":
                            conv = new MailBee.Pdf.HtmlToPdf(true, System.Text.Encoding.UTF8, "windows-1252", pathToFonts);
                            break;
                        case "Greek (External)":
                            conv = new MailBee.Pdf.HtmlToPdf(true, System.Text.Encoding.UTF8, "windows-1253", pathToFonts);
                            break;
                        case "Turkish (External)":
                            conv = new MailBee.Pdf.HtmlToPdf(true, System.Text.Encoding.UTF8, "windows-1254", pathToFonts);
                            break;
                        case "Baltic (External)":
                            conv = new MailBee.Pdf.HtmlToPdf(true, System.Text.Encoding.UTF8, "windows-1257", pathToFonts);
                            break;
                        case "Vietnamese (External)":
                            conv = new MailBee.Pdf.HtmlToPdf(true, System.Text.Encoding.UTF8, "windows-1258", pathToFonts);
                            break;
                        default:
                            conv = new MailBee.Pdf.HtmlToPdf();
                            break;
                    }
                }
            }
            catch (MailBee.MailBeeException ex)
            {
                MessageBox.Show(ex.Message, "Error");
                return;
            }

            // Only one of the three radio buttons can be checked, since they share a group box.
            // The Convert button stays disabled unless the checked source has text.
            try
            {
                if (radioButtonFromFile.Checked)
                    conv.ConvertFile(textBoxHtmlFilePath.Text, textBoxPdfFilePath.Text);
                else if (radioButtonFromUrl.Checked)
                    conv.Convert(new Uri(textBoxHtmlUrl.Text), textBoxPdfFilePath.Text);
                else if (radioButtonFromHtmlSource.Checked)
                    conv.Convert(textBoxHtmlSource.Text, textBoxPdfFilePath.Text);
                
                MessageBox.Show("Conversion completed");
            }
            catch (MailBee.MailBeeException ex)
            {
                MessageBox.Show(ex.Message, "Error");
            }
            catch (UriFormatException ex)
            {
                MessageBox.Show(ex.Message, "Error");
            }
        }

        private void radioButtonFromFile_CheckedChanged(object sender, EventArgs e)
        {
            EnableConvertButton();
        }

        private void radioButtonFromUrl_CheckedChanged(object sender, EventArgs e)
        {
            EnableConvertButton();
        }

        private void radioButtonFromHtmlSource_CheckedChanged(object sender, EventArgs e)
        {
            EnableConvertButton();
        }

        private void textBoxHtmlFilePath_TextChanged(object sender, EventArgs e)
        {
            EnableConvertButton();
        }

        private void textBoxHtmlUrl_TextChanged(object sender, EventArgs e)
        {
            EnableConvertButton();
        }

        private void textBoxHtmlSource_TextChanged(object sender, EventArgs e)
        {
            EnableConvertButton();
        }

        private void textBoxPdfFilePath_TextChanged(object sender, EventArgs e)
        {
            EnableConvertButton();
        }

        private void EnableConvertButton()
        {
            buttonConvert.Enabled = 
                (((radioButtonFromFile.Checked && textBoxHtmlFilePath.Text.Length > 0)
                    || (radioButtonFromUrl.Checked && textBoxHtmlUrl.Text.Length > 7)
                    || (radioButtonFromHtmlSource.Checked && textBoxHtmlSource.Text.Length > 0)) 
                && textBoxPdfFilePath.Text.Length > 0);
        }

        /// <summary>
        /// Sets a selection at startup. The list uses DropDownList style, so SelectedIndex is never
        /// -1 when Convert runs, and index 0 picks the built-in converter.
        /// </summary>
        private void FormMain_Load(object sender, EventArgs e)
        {
            comboBoxSelectLanguage.SelectedIndex = 0;
        }
    }
}
