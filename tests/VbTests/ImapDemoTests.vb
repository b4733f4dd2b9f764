Imports System.IO
Imports System.Net
Imports System.Net.Sockets

' The jobs of 002_part (the IMAP demo), through FormMain as its Main starts it, against the mail
' server of mailserver/start.sh.
Public Class ImapDemoTests
    Implements IDisposable

    ''' <summary>
    ''' Mailbox of the demo user: Deliver writes into its "new" folder, and the cleanup deletes
    ''' matching files from any of its subfolders.
    ''' </summary>
    Const Maildir As String = "/tmp/mailbee-mailserver/home/demo/Maildir"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh form, which the
    ''' constructor shows and Dispose disposes.
    ''' </summary>
    Private ReadOnly form As Form = NewForm("ImapDemo2")

    Public Sub New()
        ' The licence is granted for each test and revoked in Dispose, so a test that revokes it
        ' itself leaves the next test unaffected.
        Licensed(True)
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Licensed(False)
    End Sub

    ''' <summary>
    ''' Looks the member up through Member (a property for WithEvents controls, otherwise a field)
    ''' and casts it; a name that matches neither throws.
    ''' </summary>
    Private Function Control(Of T)(ByVal name As String) As T
        Return CType(Member(form, name), T)
    End Function

    Private Function Status() As String
        Return Control(Of Label)("labelStatus").Text
    End Function

    Private Function Rows() As List(Of ListViewItem)
        Return Control(Of ListView)("listViewMsgs").Items.Cast(Of ListViewItem)().ToList()
    End Function

    ''' <summary>
    ''' Column 3 holds the subject; the rows hold, in order, an empty first column, sender,
    ''' recipient, subject, date and size.
    ''' </summary>
    Private Function Subjects() As String()
        Return Rows().Select(Function(r) r.SubItems(3).Text).ToArray()
    End Function

    ' Fills the boxes, clicks Get List of Messages and waits until the controls unlock.
    Private Function GetList(ByVal server As String, Optional ByVal password As String = "demo") As List(Of String)
        Control(Of TextBox)("textBoxImapServer").Text = server
        Control(Of TextBox)("textBoxImapUser").Text = "demo"
        Control(Of TextBox)("textBoxImapPassword").Text = password
        ' The click returns before the work ends, so this pumps messages until the button is
        ' enabled again; the list holds the text of each message box shown, and is empty when none
        ' appeared.
        Return Dialogs(Sub() Click(form, "buttonGetMailList_Click"), Function() Control(Of Button)("buttonGetMailList").Enabled)
    End Function

    <Fact>
    Public Sub WindowOpensNotConnected()
        Assert.Equal("Not Connected...", Status())
    End Sub

    <Fact>
    Public Sub ListsInboxWithAttachmentIconAndNewerFirst()
        ' The server box is left empty, and the form falls back to localhost, as the next
        ' assertion checks.
        Assert.Empty(GetList(""))
        Assert.Equal("localhost", Control(Of TextBox)("textBoxImapServer").Text)
        Assert.Equal("Completed successfully", Status())
        Assert.True(Control(Of ListView)("listViewMsgs").Enabled)
        Dim bob As ListViewItem = Rows()(1)
        ' The date column must equal the default ToString of the local time of a UTC instant, so
        ' the test follows the machine's culture and time zone.
        Assert.Equal({"", """Bob Green"" <bob@example.com>", """Demo User"" <demo@localhost>", "Quarterly report draft",
                      New DateTimeOffset(2026, 12, 8, 14, 30, 0, TimeSpan.Zero).LocalDateTime.ToString(), "587"},
                     bob.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))
        ' StateImageIndex 0 is the attachment icon, shown here only on the second row; -1 means no
        ' image.
        Assert.Equal({-1, 0, -1, -1}, Rows().Select(Function(r) r.StateImageIndex))

        Dim oldestFirst As String() = Subjects()
        ' Checking the box does not reorder the list; only a new listing reverses it.
        Control(Of CheckBox)("checkBoxNewerFirst").Checked = True
        GetList("localhost")
        Assert.Equal(oldestFirst.Reverse(), Subjects())
    End Sub

    ' Writes a new message into the Inbox, as a mail delivery does; returns its file name.
    Private Shared Function Deliver(ByVal subject As String, ByVal body As String) As String
        ' The "N" format gives 32 hex digits without dashes, a unique name that the cleanup later
        ' matches by prefix.
        Dim name As String = Guid.NewGuid().ToString("N")
        ' Files in new/ count as unseen mail under Maildir rules. The body's parts follow the
        ' first text part, and body must end with CRLF because the closing boundary is appended
        ' directly.
        File.WriteAllText(Path.Combine(Maildir, "new", name),
            "From: tester@example.com" & vbCrLf & "To: demo@localhost" & vbCrLf & "Subject: " & subject & vbCrLf &
            "MIME-Version: 1.0" & vbCrLf & "Content-Type: multipart/mixed; boundary=""b""" & vbCrLf & vbCrLf &
            "--b" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "Text" & vbCrLf & body & "--b--" & vbCrLf)
        Return name
    End Function

    <Fact>
    Public Sub NewOnlyListsNewMessagesWithTheirAttachmentIcons()
        GetList("localhost")
        Control(Of CheckBox)("checkBoxNewOnly").Checked = True
        ' Once nothing new is left, the form reports this in one message box and leaves the list
        ' empty.
        Assert.Equal({"Inbox contains no new messages"}, GetList("localhost"))
        Assert.Empty(Rows())

        ' Three cases for the icon: a part with a file name, an inline embedded message and an
        ' inline text part.
        Dim delivered As String() = {
            Deliver("named part", "--b" & vbCrLf & "Content-Type: application/octet-stream; name=""data.bin""" & vbCrLf & vbCrLf & "AAAA" & vbCrLf),
            Deliver("embedded message", "--b" & vbCrLf & "Content-Type: message/rfc822" & vbCrLf & "Content-Disposition: inline" & vbCrLf & vbCrLf &
                    "Subject: inner" & vbCrLf & vbCrLf & "inner text" & vbCrLf),
            Deliver("inline text", "--b" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Content-Disposition: inline" & vbCrLf & vbCrLf & "more" & vbCrLf)}
        Try
            Assert.Empty(GetList("localhost"))
            ' Sorted because the test does not fix the server's order; a named part and an
            ' embedded message get icon 0, and an inline text part gets none.
            Assert.Equal({"embedded message 0", "inline text -1", "named part 0"},
                         Rows().Select(Function(r) r.SubItems(3).Text & " " & r.StateImageIndex).OrderBy(Function(r) r))
        Finally
            ' The server may have moved each file to cur/ with flags appended to its name, so all
            ' subfolders are searched by prefix, leaving the Inbox as it was for later tests.
            For Each name As String In delivered
                For Each file As String In Directory.GetFiles(Maildir, name & "*", SearchOption.AllDirectories)
                    IO.File.Delete(file)
                Next
            Next
        End Try
    End Sub

    <Fact>
    Public Sub ActivatedRowOfNewerFirstListShowsItsMessage()
        Control(Of CheckBox)("checkBoxNewerFirst").Checked = True
        GetList("localhost")
        Dim statuses As New List(Of String)
        ' Each status text is recorded as it is set, because the progress text is later
        ' overwritten by the final status.
        AddHandler Control(Of Label)("labelStatus").TextChanged, Sub(sender, e) statuses.Add(CType(sender, Label).Text)
        Dim list As ListView = Control(Of ListView)("listViewMsgs")
        ' The activate handler opens the selected row, which is the newest message in this order.
        list.Items(0).Selected = True
        Dim shown As String = Nothing
        Dim owner As Form = Nothing
        ' Done once the list is enabled again and the viewer has been read; the answer copies both
        ' viewer boxes and closes the viewer with Cancel.
        Dialogs(Sub() Click(form, "listViewMsgs_ItemActivate", list), Function() list.Enabled AndAlso shown IsNot Nothing,
                Function(dialog)
                    shown = CType(Member(dialog, "textBoxHeaders"), TextBox).Text & vbCrLf & CType(Member(dialog, "textBoxBody"), TextBox).Text
                    ' Owner is read only on the viewer's own thread; if it ran on another thread,
                    ' owner stays Nothing and the Same check fails.
                    If Not dialog.InvokeRequired Then owner = dialog.Owner
                    Return DialogResult.Cancel
                End Function)
        ' The viewer opens on the window's own thread, owned by it.
        Assert.Same(form, owner)
        Assert.Contains("Subject: Cheap pills, no prescription needed - limited offer", shown)
        Assert.Contains("Buy cheap pills online", shown)
        ' The progress text has the form "... approx. N bytes of 425 received", where 425 is the
        ' total size.
        Assert.Contains(statuses, Function(s) s.StartsWith("Downloading entire message, approx. ") AndAlso s.EndsWith(" bytes of 425 received"))
        Assert.Equal("Completed successfully", Status())
    End Sub

    <Fact>
    Public Sub FailedLoginOrConnectionShowsErrorAndUnlocks()
        ' A wrong password gives exactly one message box with the server's error, after which the
        ' form unlocks.
        Assert.Equal({"Authentication failed."}, GetList("localhost", "wrong"))
        Assert.Equal("Failed", Status())
        Assert.True(Control(Of Button)("buttonGetMailList").Enabled)

        ' Nothing is expected to listen on this address, so the connect is refused.
        Assert.Equal({"Connection refused"}, GetList("127.0.0.3"))
        Assert.Equal("Failed", Status())
        Assert.True(Control(Of Button)("buttonGetMailList").Enabled)
    End Sub

    <Fact>
    Public Sub AbortAndCloseEndsPendingConnect()
        ' A server that takes the connection and never greets: the connect stays pending.
        Dim server As New TcpListener(IPAddress.Parse("127.0.0.2"), 143)
        ' The listener takes the form's connection but sends no greeting, so the form stays in
        ' Connecting.
        server.Start()
        Try
            Control(Of TextBox)("textBoxImapServer").Text = "127.0.0.2"
            Click(form, "buttonGetMailList_Click")
            ' AcceptSocket blocks until the form has connected, so the status check runs while the
            ' connect is still pending.
            Dim client As Socket = server.AcceptSocket()
            Assert.Equal("Connecting...", Status())
            ' Abort and Close has to dispose the form and drop the pending connection.
            Click(form, "buttonAbortAndClose_Click")
            Assert.True(form.IsDisposed)
            client.ReceiveTimeout = 10000
            ' Receive returns 0 once the peer has closed the connection; the 10 s timeout makes a
            ' connection that is still open throw instead of hanging. New Byte(10) is an 11-byte
            ' buffer.
            Assert.Equal(0, client.Receive(New Byte(10) {}))
        Finally
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub RefusedLicenceConnectsNothing()
        ' With the licence revoked, the key typed in the form is what gets checked.
        Licensed(False)
        Control(Of TextBox)("textBoxKey").Text = "MN700-0123456789ABCDEF0123456789AB-CDEF"
        ' Gets the library's message for a refused key, to compare it with the form's message box.
        Dim refused As String = Assert.Throws(Of MailBee.MailBeeLicenseException)(Sub() MailBee.Global.LicenseKey = "key").Message
        Assert.Equal({refused}, GetList("localhost"))
        ' The status never leaves its start text, so no connection was tried.
        Assert.Equal("Not Connected...", Status())
    End Sub
End Class
