Partial Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents checkBoxTrySecureAuth As System.Windows.Forms.CheckBox
    Friend WithEvents buttonAbortAndClose As System.Windows.Forms.Button
    Friend WithEvents labelStatus As System.Windows.Forms.Label
    Friend WithEvents checkBoxNewOnly As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxNewerFirst As System.Windows.Forms.CheckBox
    Friend WithEvents columnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents imageListMsgIcons As System.Windows.Forms.ImageList
    Friend WithEvents listViewMsgs As System.Windows.Forms.ListView
    Friend WithEvents columnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents buttonGetMailList As System.Windows.Forms.Button
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents textBoxKey As System.Windows.Forms.TextBox
    Friend WithEvents textBoxImapServer As System.Windows.Forms.TextBox
    Friend WithEvents textBoxImapUser As System.Windows.Forms.TextBox
    Friend WithEvents textBoxImapPassword As System.Windows.Forms.TextBox
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents label4 As System.Windows.Forms.Label
    Private components As System.ComponentModel.IContainer
    'REQUIRED BY THE WINDOWS FORM DESIGNER
    'DO NOT MODIFY THE CODE BELOW WITH THE CODE EDITOR - USE THE DESIGNER INSTEAD
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormMain))
        Me.checkBoxTrySecureAuth = New System.Windows.Forms.CheckBox
        Me.buttonAbortAndClose = New System.Windows.Forms.Button
        Me.labelStatus = New System.Windows.Forms.Label
        Me.checkBoxNewOnly = New System.Windows.Forms.CheckBox
        Me.checkBoxNewerFirst = New System.Windows.Forms.CheckBox
        Me.columnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.imageListMsgIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.listViewMsgs = New System.Windows.Forms.ListView
        Me.columnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.buttonGetMailList = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.textBoxKey = New System.Windows.Forms.TextBox
        Me.textBoxImapServer = New System.Windows.Forms.TextBox
        Me.textBoxImapUser = New System.Windows.Forms.TextBox
        Me.textBoxImapPassword = New System.Windows.Forms.TextBox
        Me.label2 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'checkBoxTrySecureAuth
        '
        Me.checkBoxTrySecureAuth.Location = New System.Drawing.Point(296, 60)
        Me.checkBoxTrySecureAuth.Name = "checkBoxTrySecureAuth"
        Me.checkBoxTrySecureAuth.Size = New System.Drawing.Size(216, 20)
        Me.checkBoxTrySecureAuth.TabIndex = 21
        Me.checkBoxTrySecureAuth.Text = "Use Secure Authentication if possible"
        '
        'buttonAbortAndClose
        '
        Me.buttonAbortAndClose.Location = New System.Drawing.Point(496, 8)
        Me.buttonAbortAndClose.Name = "buttonAbortAndClose"
        Me.buttonAbortAndClose.Size = New System.Drawing.Size(96, 23)
        Me.buttonAbortAndClose.TabIndex = 24
        Me.buttonAbortAndClose.Text = "Abort and Close"
        '
        'labelStatus
        '
        Me.labelStatus.Location = New System.Drawing.Point(8, 112)
        Me.labelStatus.Name = "labelStatus"
        Me.labelStatus.Size = New System.Drawing.Size(592, 23)
        Me.labelStatus.TabIndex = 20
        Me.labelStatus.Text = "Not Connected..."
        Me.labelStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'checkBoxNewOnly
        '
        Me.checkBoxNewOnly.Location = New System.Drawing.Point(296, 34)
        Me.checkBoxNewOnly.Name = "checkBoxNewOnly"
        Me.checkBoxNewOnly.Size = New System.Drawing.Size(168, 20)
        Me.checkBoxNewOnly.TabIndex = 19
        Me.checkBoxNewOnly.Text = "Display New Messages Only"
        '
        'checkBoxNewerFirst
        '
        Me.checkBoxNewerFirst.Location = New System.Drawing.Point(296, 8)
        Me.checkBoxNewerFirst.Name = "checkBoxNewerFirst"
        Me.checkBoxNewerFirst.Size = New System.Drawing.Size(168, 20)
        Me.checkBoxNewerFirst.TabIndex = 18
        Me.checkBoxNewerFirst.Text = "List Newer Messages First"
        '
        'columnHeader3
        '
        Me.columnHeader3.Text = "To"
        Me.columnHeader3.Width = 120
        '
        'imageListMsgIcons
        '
        Me.imageListMsgIcons.ImageSize = New System.Drawing.Size(13, 14)
        Me.imageListMsgIcons.ImageStream = CType(resources.GetObject("imageListMsgIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageListMsgIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'listViewMsgs
        '
        Me.listViewMsgs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnHeader1, Me.columnHeader2, Me.columnHeader3, Me.columnHeader4, Me.columnHeader5, Me.columnHeader6})
        Me.listViewMsgs.FullRowSelect = True
        Me.listViewMsgs.Location = New System.Drawing.Point(0, 136)
        Me.listViewMsgs.MultiSelect = False
        Me.listViewMsgs.Name = "listViewMsgs"
        Me.listViewMsgs.Size = New System.Drawing.Size(592, 232)
        Me.listViewMsgs.StateImageList = Me.imageListMsgIcons
        Me.listViewMsgs.TabIndex = 23
        Me.listViewMsgs.View = System.Windows.Forms.View.Details
        '
        'columnHeader1
        '
        Me.columnHeader1.Text = ""
        Me.columnHeader1.Width = 12
        '
        'columnHeader2
        '
        Me.columnHeader2.Text = "From"
        Me.columnHeader2.Width = 120
        '
        'columnHeader4
        '
        Me.columnHeader4.Text = "Subject"
        Me.columnHeader4.Width = 120
        '
        'columnHeader5
        '
        Me.columnHeader5.Text = "Date"
        Me.columnHeader5.Width = 120
        '
        'columnHeader6
        '
        Me.columnHeader6.Text = "Size"
        Me.columnHeader6.Width = 72
        '
        'buttonGetMailList
        '
        Me.buttonGetMailList.Location = New System.Drawing.Point(296, 86)
        Me.buttonGetMailList.Name = "buttonGetMailList"
        Me.buttonGetMailList.Size = New System.Drawing.Size(168, 20)
        Me.buttonGetMailList.TabIndex = 22
        Me.buttonGetMailList.Text = "Get List of Messages"
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(8, 8)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(120, 20)
        Me.label1.TabIndex = 14
        Me.label1.Text = "MailBee License Key:"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'textBoxKey
        '
        Me.textBoxKey.Location = New System.Drawing.Point(136, 8)
        Me.textBoxKey.Name = "textBoxKey"
        Me.textBoxKey.Size = New System.Drawing.Size(144, 20)
        Me.textBoxKey.TabIndex = 10
        Me.textBoxKey.Text = ""
        '
        'textBoxImapServer
        '
        Me.textBoxImapServer.Location = New System.Drawing.Point(136, 40)
        Me.textBoxImapServer.Name = "textBoxImapServer"
        Me.textBoxImapServer.Size = New System.Drawing.Size(144, 20)
        Me.textBoxImapServer.TabIndex = 11
        Me.textBoxImapServer.Text = ""
        '
        'textBoxImapUser
        '
        Me.textBoxImapUser.Location = New System.Drawing.Point(136, 64)
        Me.textBoxImapUser.Name = "textBoxImapUser"
        Me.textBoxImapUser.Size = New System.Drawing.Size(144, 20)
        Me.textBoxImapUser.TabIndex = 12
        Me.textBoxImapUser.Text = ""
        '
        'textBoxImapPassword
        '
        Me.textBoxImapPassword.Location = New System.Drawing.Point(136, 88)
        Me.textBoxImapPassword.Name = "textBoxImapPassword"
        Me.textBoxImapPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.textBoxImapPassword.Size = New System.Drawing.Size(144, 20)
        Me.textBoxImapPassword.TabIndex = 17
        Me.textBoxImapPassword.Text = ""
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(8, 60)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(120, 20)
        Me.label2.TabIndex = 13
        Me.label2.Text = "IMAP4 UserName:"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(8, 34)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(120, 20)
        Me.label3.TabIndex = 15
        Me.label3.Text = "IMAP4 Server:"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(8, 86)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(120, 20)
        Me.label4.TabIndex = 16
        Me.label4.Text = "IMAP4 Password:"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 366)
        Me.Controls.Add(Me.buttonAbortAndClose)
        Me.Controls.Add(Me.labelStatus)
        Me.Controls.Add(Me.checkBoxNewOnly)
        Me.Controls.Add(Me.checkBoxNewerFirst)
        Me.Controls.Add(Me.listViewMsgs)
        Me.Controls.Add(Me.buttonGetMailList)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.textBoxKey)
        Me.Controls.Add(Me.textBoxImapServer)
        Me.Controls.Add(Me.textBoxImapUser)
        Me.Controls.Add(Me.textBoxImapPassword)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.checkBoxTrySecureAuth)
        Me.Name = "FormMain"
        Me.Text = "MailBee.NET IMAP Demo 2 VB.NET"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
