namespace PDF_Demo
{
    partial class FormMain
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.buttonSelectFromFile = new System.Windows.Forms.Button();
            this.openFileDialogHtml = new System.Windows.Forms.OpenFileDialog();
            this.radioButtonFromFile = new System.Windows.Forms.RadioButton();
            this.groupBoxHtml = new System.Windows.Forms.GroupBox();
            this.textBoxHtmlSource = new System.Windows.Forms.TextBox();
            this.radioButtonFromHtmlSource = new System.Windows.Forms.RadioButton();
            this.textBoxHtmlUrl = new System.Windows.Forms.TextBox();
            this.radioButtonFromUrl = new System.Windows.Forms.RadioButton();
            this.textBoxHtmlFilePath = new System.Windows.Forms.TextBox();
            this.groupBoxPdf = new System.Windows.Forms.GroupBox();
            this.comboBoxSelectLanguage = new System.Windows.Forms.ComboBox();
            this.labelLanguage = new System.Windows.Forms.Label();
            this.buttonSelectToFile = new System.Windows.Forms.Button();
            this.textBoxPdfFilePath = new System.Windows.Forms.TextBox();
            this.labelPdf = new System.Windows.Forms.Label();
            this.saveFileDialogPdf = new System.Windows.Forms.SaveFileDialog();
            this.buttonConvert = new System.Windows.Forms.Button();
            this.labelLicenseKey = new System.Windows.Forms.Label();
            this.textBoxLicenseKey = new System.Windows.Forms.TextBox();
            this.labelLanguageRemark = new System.Windows.Forms.Label();
            this.groupBoxHtml.SuspendLayout();
            this.groupBoxPdf.SuspendLayout();
            this.SuspendLayout();
            // 
            // buttonSelectFromFile
            // 
            this.buttonSelectFromFile.Location = new System.Drawing.Point(606, 28);
            this.buttonSelectFromFile.Name = "buttonSelectFromFile";
            this.buttonSelectFromFile.Size = new System.Drawing.Size(75, 23);
            this.buttonSelectFromFile.TabIndex = 0;
            this.buttonSelectFromFile.Text = "Open File";
            this.buttonSelectFromFile.UseVisualStyleBackColor = true;
            this.buttonSelectFromFile.Click += new System.EventHandler(this.buttonSelectFromFile_Click);
            // 
            // radioButtonFromFile
            // 
            this.radioButtonFromFile.AutoSize = true;
            this.radioButtonFromFile.Checked = true;
            this.radioButtonFromFile.Location = new System.Drawing.Point(16, 31);
            this.radioButtonFromFile.Name = "radioButtonFromFile";
            this.radioButtonFromFile.Size = new System.Drawing.Size(67, 17);
            this.radioButtonFromFile.TabIndex = 1;
            this.radioButtonFromFile.TabStop = true;
            this.radioButtonFromFile.Text = "From File";
            this.radioButtonFromFile.UseVisualStyleBackColor = true;
            this.radioButtonFromFile.CheckedChanged += new System.EventHandler(this.radioButtonFromFile_CheckedChanged);
            // 
            // groupBoxHtml
            // 
            this.groupBoxHtml.Controls.Add(this.textBoxHtmlSource);
            this.groupBoxHtml.Controls.Add(this.radioButtonFromHtmlSource);
            this.groupBoxHtml.Controls.Add(this.textBoxHtmlUrl);
            this.groupBoxHtml.Controls.Add(this.radioButtonFromUrl);
            this.groupBoxHtml.Controls.Add(this.textBoxHtmlFilePath);
            this.groupBoxHtml.Controls.Add(this.buttonSelectFromFile);
            this.groupBoxHtml.Controls.Add(this.radioButtonFromFile);
            this.groupBoxHtml.Location = new System.Drawing.Point(12, 53);
            this.groupBoxHtml.Name = "groupBoxHtml";
            this.groupBoxHtml.Size = new System.Drawing.Size(695, 311);
            this.groupBoxHtml.TabIndex = 2;
            this.groupBoxHtml.TabStop = false;
            this.groupBoxHtml.Text = "Select HTML Source";
            // 
            // textBoxHtmlSource
            // 
            this.textBoxHtmlSource.Location = new System.Drawing.Point(140, 129);
            this.textBoxHtmlSource.Multiline = true;
            this.textBoxHtmlSource.Name = "textBoxHtmlSource";
            this.textBoxHtmlSource.Size = new System.Drawing.Size(541, 162);
            this.textBoxHtmlSource.TabIndex = 6;
            this.textBoxHtmlSource.TextChanged += new System.EventHandler(this.textBoxHtmlSource_TextChanged);
            // 
            // radioButtonFromHtmlSource
            // 
            this.radioButtonFromHtmlSource.AutoSize = true;
            this.radioButtonFromHtmlSource.Location = new System.Drawing.Point(16, 130);
            this.radioButtonFromHtmlSource.Name = "radioButtonFromHtmlSource";
            this.radioButtonFromHtmlSource.Size = new System.Drawing.Size(118, 17);
            this.radioButtonFromHtmlSource.TabIndex = 5;
            this.radioButtonFromHtmlSource.TabStop = true;
            this.radioButtonFromHtmlSource.Text = "From HTML Source";
            this.radioButtonFromHtmlSource.UseVisualStyleBackColor = true;
            this.radioButtonFromHtmlSource.CheckedChanged += new System.EventHandler(this.radioButtonFromHtmlSource_CheckedChanged);
            // 
            // textBoxHtmlUrl
            // 
            this.textBoxHtmlUrl.Location = new System.Drawing.Point(140, 76);
            this.textBoxHtmlUrl.Name = "textBoxHtmlUrl";
            this.textBoxHtmlUrl.Size = new System.Drawing.Size(541, 20);
            this.textBoxHtmlUrl.TabIndex = 4;
            this.textBoxHtmlUrl.Text = "http://";
            this.textBoxHtmlUrl.TextChanged += new System.EventHandler(this.textBoxHtmlUrl_TextChanged);
            // 
            // radioButtonFromUrl
            // 
            this.radioButtonFromUrl.AutoSize = true;
            this.radioButtonFromUrl.Location = new System.Drawing.Point(16, 79);
            this.radioButtonFromUrl.Name = "radioButtonFromUrl";
            this.radioButtonFromUrl.Size = new System.Drawing.Size(73, 17);
            this.radioButtonFromUrl.TabIndex = 3;
            this.radioButtonFromUrl.TabStop = true;
            this.radioButtonFromUrl.Text = "From URL";
            this.radioButtonFromUrl.UseVisualStyleBackColor = true;
            this.radioButtonFromUrl.CheckedChanged += new System.EventHandler(this.radioButtonFromUrl_CheckedChanged);
            // 
            // textBoxHtmlFilePath
            // 
            this.textBoxHtmlFilePath.Location = new System.Drawing.Point(140, 28);
            this.textBoxHtmlFilePath.Name = "textBoxHtmlFilePath";
            this.textBoxHtmlFilePath.Size = new System.Drawing.Size(460, 20);
            this.textBoxHtmlFilePath.TabIndex = 2;
            this.textBoxHtmlFilePath.TextChanged += new System.EventHandler(this.textBoxHtmlFilePath_TextChanged);
            // 
            // groupBoxPdf
            // 
            this.groupBoxPdf.Controls.Add(this.labelLanguageRemark);
            this.groupBoxPdf.Controls.Add(this.comboBoxSelectLanguage);
            this.groupBoxPdf.Controls.Add(this.labelLanguage);
            this.groupBoxPdf.Controls.Add(this.buttonSelectToFile);
            this.groupBoxPdf.Controls.Add(this.textBoxPdfFilePath);
            this.groupBoxPdf.Controls.Add(this.labelPdf);
            this.groupBoxPdf.Location = new System.Drawing.Point(12, 370);
            this.groupBoxPdf.Name = "groupBoxPdf";
            this.groupBoxPdf.Size = new System.Drawing.Size(695, 103);
            this.groupBoxPdf.TabIndex = 3;
            this.groupBoxPdf.TabStop = false;
            this.groupBoxPdf.Text = "Select PDF Output";
            // 
            // comboBoxSelectLanguage
            // 
            this.comboBoxSelectLanguage.AccessibleName = "";
            this.comboBoxSelectLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxSelectLanguage.Items.AddRange(new object[] {
            "Western (Built-in)",
            "Central European (External)",
            "Cyrillic (External)",
            "Western (External)",
            "Greek (External)",
            "Turkish (External)",
            "Baltic (External)",
            "Vietnamese (External)"});
            this.comboBoxSelectLanguage.Location = new System.Drawing.Point(140, 62);
            this.comboBoxSelectLanguage.Name = "comboBoxSelectLanguage";
            this.comboBoxSelectLanguage.Size = new System.Drawing.Size(156, 21);
            this.comboBoxSelectLanguage.TabIndex = 7;
            // 
            // labelLanguage
            // 
            this.labelLanguage.AutoSize = true;
            this.labelLanguage.Location = new System.Drawing.Point(13, 65);
            this.labelLanguage.Name = "labelLanguage";
            this.labelLanguage.Size = new System.Drawing.Size(103, 13);
            this.labelLanguage.TabIndex = 6;
            this.labelLanguage.Text = "PDF Font Language";
            // 
            // buttonSelectToFile
            // 
            this.buttonSelectToFile.Location = new System.Drawing.Point(606, 23);
            this.buttonSelectToFile.Name = "buttonSelectToFile";
            this.buttonSelectToFile.Size = new System.Drawing.Size(75, 23);
            this.buttonSelectToFile.TabIndex = 5;
            this.buttonSelectToFile.Text = "Select File";
            this.buttonSelectToFile.UseVisualStyleBackColor = true;
            this.buttonSelectToFile.Click += new System.EventHandler(this.buttonSelectToFile_Click);
            // 
            // textBoxPdfFilePath
            // 
            this.textBoxPdfFilePath.Location = new System.Drawing.Point(140, 25);
            this.textBoxPdfFilePath.Name = "textBoxPdfFilePath";
            this.textBoxPdfFilePath.Size = new System.Drawing.Size(460, 20);
            this.textBoxPdfFilePath.TabIndex = 4;
            this.textBoxPdfFilePath.TextChanged += new System.EventHandler(this.textBoxPdfFilePath_TextChanged);
            // 
            // labelPdf
            // 
            this.labelPdf.AutoSize = true;
            this.labelPdf.Location = new System.Drawing.Point(13, 32);
            this.labelPdf.Name = "labelPdf";
            this.labelPdf.Size = new System.Drawing.Size(39, 13);
            this.labelPdf.TabIndex = 0;
            this.labelPdf.Text = "To File";
            // 
            // buttonConvert
            // 
            this.buttonConvert.Enabled = false;
            this.buttonConvert.Location = new System.Drawing.Point(252, 492);
            this.buttonConvert.Name = "buttonConvert";
            this.buttonConvert.Size = new System.Drawing.Size(221, 39);
            this.buttonConvert.TabIndex = 6;
            this.buttonConvert.Text = "Convert HTML To PDF";
            this.buttonConvert.UseVisualStyleBackColor = true;
            this.buttonConvert.Click += new System.EventHandler(this.buttonConvert_Click);
            // 
            // labelLicenseKey
            // 
            this.labelLicenseKey.AutoSize = true;
            this.labelLicenseKey.Location = new System.Drawing.Point(12, 21);
            this.labelLicenseKey.Name = "labelLicenseKey";
            this.labelLicenseKey.Size = new System.Drawing.Size(134, 13);
            this.labelLicenseKey.TabIndex = 7;
            this.labelLicenseKey.Text = "MailBee.NET License Key:";
            // 
            // textBoxLicenseKey
            // 
            this.textBoxLicenseKey.Location = new System.Drawing.Point(152, 18);
            this.textBoxLicenseKey.Name = "textBoxLicenseKey";
            this.textBoxLicenseKey.Size = new System.Drawing.Size(541, 20);
            this.textBoxLicenseKey.TabIndex = 8;
            // 
            // labelLanguageRemark
            // 
            this.labelLanguageRemark.AutoSize = true;
            this.labelLanguageRemark.Location = new System.Drawing.Point(314, 65);
            this.labelLanguageRemark.Name = "labelLanguageRemark";
            this.labelLanguageRemark.Size = new System.Drawing.Size(351, 13);
            this.labelLanguageRemark.TabIndex = 8;
            this.labelLanguageRemark.Text = "To use external fonts, the app must have access to Windows fonts folder";
            // 
            // FormMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(723, 549);
            this.Controls.Add(this.textBoxLicenseKey);
            this.Controls.Add(this.labelLicenseKey);
            this.Controls.Add(this.buttonConvert);
            this.Controls.Add(this.groupBoxPdf);
            this.Controls.Add(this.groupBoxHtml);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMain";
            this.Text = "Convert HTML to PDF";
            this.Load += new System.EventHandler(this.FormMain_Load);
            this.groupBoxHtml.ResumeLayout(false);
            this.groupBoxHtml.PerformLayout();
            this.groupBoxPdf.ResumeLayout(false);
            this.groupBoxPdf.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button buttonSelectFromFile;
        private System.Windows.Forms.OpenFileDialog openFileDialogHtml;
        private System.Windows.Forms.RadioButton radioButtonFromFile;
        private System.Windows.Forms.GroupBox groupBoxHtml;
        private System.Windows.Forms.TextBox textBoxHtmlFilePath;
        private System.Windows.Forms.RadioButton radioButtonFromUrl;
        private System.Windows.Forms.RadioButton radioButtonFromHtmlSource;
        private System.Windows.Forms.TextBox textBoxHtmlUrl;
        private System.Windows.Forms.TextBox textBoxHtmlSource;
        private System.Windows.Forms.GroupBox groupBoxPdf;
        private System.Windows.Forms.Label labelPdf;
        private System.Windows.Forms.TextBox textBoxPdfFilePath;
        private System.Windows.Forms.SaveFileDialog saveFileDialogPdf;
        private System.Windows.Forms.Button buttonConvert;
        private System.Windows.Forms.Button buttonSelectToFile;
        private System.Windows.Forms.Label labelLicenseKey;
        private System.Windows.Forms.Label labelLanguage;
        private System.Windows.Forms.ComboBox comboBoxSelectLanguage;
        private System.Windows.Forms.Label labelLanguageRemark;
        private System.Windows.Forms.TextBox textBoxLicenseKey;
    }
}
