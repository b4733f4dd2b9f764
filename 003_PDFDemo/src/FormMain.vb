' Converts HTML into a PDF file with MailBee's HtmlToPdf from a Windows Forms window. The user
' picks an HTML source (file, URL or pasted markup) and an output path. Every radio-button and
' text-box change calls EnableConvertButton, which keeps Convert enabled only when the chosen
' source and the PDF path are both filled. Clicking Convert first applies the license key, then
' builds a converter for the language chosen in the combo box. It then calls the Convert overload
' that matches the source, and shows any MailBee or URL-format error in a message box.
Imports System.Text

Imports MailBee
Imports MailBee.Pdf

Public Class FormMain

    ''' <summary>
    ''' Replaced with a new converter on every Convert click, and InitializeMailBee also reads it:
    ''' while it is Nothing, the license key is still applied.
    ''' </summary>
    Dim conv As MailBee.Pdf.HtmlToPdf = Nothing

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New FormMain())
    End Sub

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only an OK result overwrites the path, so cancelling keeps the old text; the TextChanged
    ''' handler then re-runs EnableConvertButton.
    ''' </summary>
    Private Sub buttonSelectFromFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSelectFromFile.Click

        If Me.openFileDialogHtml.ShowDialog() = DialogResult.OK Then
            Me.textBoxHtmlFilePath.Text = Me.openFileDialogHtml.FileName
        End If

    End Sub

    Private Sub buttonSelectToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSelectToFile.Click

        If Me.saveFileDialogPdf.ShowDialog() = DialogResult.OK Then
            Me.textBoxPdfFilePath.Text = Me.saveFileDialogPdf.FileName
        End If

    End Sub

    ''' <summary>
    ''' Returns False only when assigning the key throws MailBeeException. An empty key box leaves
    ''' Global.LicenseKey untouched, and once a conversion has set conv, later edits to the key box
    ''' are never applied.
    ''' </summary>
    Private Function InitializeMailBee() As Boolean
        If Me.conv Is Nothing Then
            Try

                If Me.textBoxLicenseKey.Text.Length > 0 Then
                    MailBee.Global.LicenseKey = Me.textBoxLicenseKey.Text
                End If

            Catch ex As MailBeeException
                MessageBox.Show(ex.Message, "Error")
                Return False
            End Try
        End If

        Return True
    End Function

    Private Sub buttonConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonConvert.Click

        If Not InitializeMailBee() Then
            Return
        End If

        Try
            ' Index 0 is selected on load and uses the parameterless constructor. Other entries
            ' map to one Windows code page, passed along with True, UTF-8 and the fonts folder.
            ' Any unmatched item text also falls back to the parameterless constructor.
            If Me.comboBoxSelectLanguage.SelectedIndex = 0 Then
                conv = New HtmlToPdf
            Else
                ' Built from the system directory, so C:\Windows\System32 gives
                ' C:\Windows\System32\..\Fonts, which resolves to C:\Windows\Fonts.
                Dim fontFolder As String = Environment.SystemDirectory & "\..\Fonts"

                Select Case CStr(Me.comboBoxSelectLanguage.SelectedItem)
                    Case "Central European (External)"
                        conv = New HtmlToPdf(True, Encoding.UTF8, "windows-1250", fontFolder)
                    Case "Cyrillic (External)"
                        conv = New HtmlToPdf(True, Encoding.UTF8, "windows-1251", fontFolder)
                    Case "Western (External)"
                        conv = New HtmlToPdf(True, Encoding.UTF8, "windows-1252", fontFolder)
                    Case "Greek (External)"
                        conv = New HtmlToPdf(True, Encoding.UTF8, "windows-1253", fontFolder)
                    Case "Turkish (External)"
                        conv = New HtmlToPdf(True, Encoding.UTF8, "windows-1254", fontFolder)
                    Case "Baltic (External)"
                        conv = New HtmlToPdf(True, Encoding.UTF8, "windows-1257", fontFolder)
                    Case "Vietnamese (External)"
                        conv = New HtmlToPdf(True, Encoding.UTF8, "windows-1258", fontFolder)
                    Case Else
                        conv = New HtmlToPdf
                End Select
            End If
        Catch ex As MailBeeException
            MessageBox.Show(ex.Message, "Error")
            Return
        End Try

        ' The checked radio button chooses the source, and every path writes to the same PDF path.
        Try
            If Me.radioButtonFromFile.Checked Then
                conv.ConvertFile(Me.textBoxHtmlFilePath.Text, Me.textBoxPdfFilePath.Text)
            ElseIf Me.radioButtonFromUrl.Checked Then
                ' The Uri constructor throws UriFormatException for malformed text, which the
                ' second Catch reports.
                conv.Convert(New System.Uri(Me.textBoxHtmlUrl.Text), Me.textBoxPdfFilePath.Text)
            ElseIf Me.radioButtonFromHtmlSource.Checked Then
                conv.Convert(Me.textBoxHtmlSource.Text, Me.textBoxPdfFilePath.Text)
            End If

            MessageBox.Show("Conversion completed")
        Catch ex As MailBeeException
            MessageBox.Show(ex.Message, "Error")
        Catch ex As UriFormatException
            MessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' These seven handlers only re-evaluate whether Convert may be clicked.
    ''' </summary>
    Private Sub radioButtonFromFile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioButtonFromFile.CheckedChanged
        EnableConvertButton()
    End Sub

    Private Sub radioButtonFromUrl_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioButtonFromUrl.CheckedChanged
        EnableConvertButton()
    End Sub

    Private Sub radioButtonFromHtmlSource_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioButtonFromHtmlSource.CheckedChanged
        EnableConvertButton()
    End Sub

    Private Sub textBoxHtmlFilePath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textBoxHtmlFilePath.TextChanged
        EnableConvertButton()
    End Sub

    Private Sub textBoxHtmlUrl_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textBoxHtmlUrl.TextChanged
        EnableConvertButton()
    End Sub

    Private Sub textBoxHtmlSource_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textBoxHtmlSource.TextChanged
        EnableConvertButton()
    End Sub

    Private Sub textBoxPdfFilePath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textBoxPdfFilePath.TextChanged
        EnableConvertButton()
    End Sub

    Private Sub EnableConvertButton()
        Me.buttonConvert.Enabled = ((Me.radioButtonFromFile.Checked AndAlso Me.textBoxHtmlFilePath.Text.Length > 0) OrElse _
                                       (Me.radioButtonFromUrl.Checked AndAlso Me.textBoxHtmlUrl.Text.Length > 7) OrElse _
                                        (Me.radioButtonFromHtmlSource.Checked AndAlso Me.textBoxHtmlSource.Text.Length > 0)) AndAlso _
                                       Me.textBoxPdfFilePath.Text.Length > 0
    End Sub

    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Makes the default converter the starting choice, so a Convert click never sees
        ' SelectedIndex -1.
        Me.comboBoxSelectLanguage.SelectedIndex = 0
    End Sub
End Class
