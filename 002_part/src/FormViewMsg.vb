''' <summary>
''' A plain read-only view of a downloaded message: its headers and its text body.
''' </summary>
Public Class FormViewMsg
    Inherits System.Windows.Forms.Form

    Friend WithEvents textBoxHeaders As System.Windows.Forms.TextBox
    Friend WithEvents textBoxBody As System.Windows.Forms.TextBox

    ''' <summary>
    ''' InitializeComponent has to run first, because it creates the two text boxes that the next
    ''' lines fill.
    ''' </summary>
    Public Sub New(ByVal msg As MailBee.Mime.MailMessage)
        MyBase.New()
        InitializeComponent()
        Me.textBoxHeaders.Text = "From: " & msg.From.AsString & vbCrLf & _
            "To: " & msg.To.AsString & vbCrLf & _
            "Subject: " & msg.Subject & vbCrLf & _
            "Date: " & msg.Date.ToString()
        ' Only the plain-text body is shown, and both boxes are filled just once, here.
        Me.textBoxBody.Text = msg.BodyPlainText
    End Sub

    Private Sub InitializeComponent()
        Me.textBoxHeaders = New System.Windows.Forms.TextBox
        Me.textBoxBody = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'textBoxHeaders
        '
        Me.textBoxHeaders.Location = New System.Drawing.Point(8, 8)
        Me.textBoxHeaders.Multiline = True
        Me.textBoxHeaders.Name = "textBoxHeaders"
        Me.textBoxHeaders.ReadOnly = True
        Me.textBoxHeaders.Size = New System.Drawing.Size(576, 64)
        Me.textBoxHeaders.TabIndex = 0
        '
        'textBoxBody
        '
        Me.textBoxBody.Location = New System.Drawing.Point(8, 80)
        Me.textBoxBody.Multiline = True
        Me.textBoxBody.Name = "textBoxBody"
        Me.textBoxBody.ReadOnly = True
        Me.textBoxBody.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.textBoxBody.Size = New System.Drawing.Size(576, 280)
        Me.textBoxBody.TabIndex = 1
        '
        'FormViewMsg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 368)
        Me.Controls.Add(Me.textBoxHeaders)
        Me.Controls.Add(Me.textBoxBody)
        Me.Name = "FormViewMsg"
        Me.Text = "View Message"
        Me.ResumeLayout(False)
    End Sub
End Class
