' Lists Inbox message headers from an IMAP server and opens a chosen message in a viewer dialog.
' The list button creates the Imap object once, then starts an asynchronous connect whose callback
' does the following in order: log in, select Inbox, search UIDs, download envelopes with body
' structure, disconnect, and marshal list filling to the UI thread through Invoke. Activating a
' row reconnects the same way, passing the row index as async state, and downloads that message in
' full. The envelopes collection, currentMsgIndex and the aborted flag are shared between UI
' handlers and callbacks, and row indices line up with envelope positions because rows are added
' in envelope order.
Option Strict On

Imports MailBee
Imports MailBee.Global
Imports MailBee.ImapMail

Partial Public Class FormMain

    ''' <summary>
    ''' STAThread puts the UI thread in a single-threaded apartment, which Windows Forms requires.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New FormMain())
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Created lazily by InitializeMailBee and reused for every connection; stays Nothing until the
    ''' first successful creation, which the Closing handler checks before aborting.
    ''' </summary>
    Private imp As Imap = Nothing
    ''' <summary>
    ''' Reset to Nothing at the start of each list request, so an empty search result skips list
    ''' filling.
    ''' </summary>
    Private envelopes As EnvelopeCollection = Nothing
    ''' <summary>
    ''' Set only when the form closes; callbacks and FillMessageList read it to stop work instead of
    ''' reporting errors or re-enabling controls.
    ''' </summary>
    Private aborted As Boolean = False
    ''' <summary>
    ''' Set before the full-message connect so the chunk progress handler can look up the expected
    ''' size.
    ''' </summary>
    Private currentMsgIndex As Integer
    Private msgCountTotal As Integer
    Private msgCountDownloaded As Integer

    ''' <summary>
    ''' Status text changes from connect callbacks go through Invoke with this delegate; every
    ''' caller passes a String.
    ''' </summary>
    Private Delegate Sub UpdateUIDelegate(ByVal ctl As Control, _
        ByVal propertyValue As Object)

    Private Delegate Sub UnlockControlsDelegate()

    Private Sub UpdateControlText(ByVal ctl As Control, ByVal propertyValue As Object)
        ctl.Text = CType(propertyValue, String)
    End Sub

    ''' <summary>
    ''' Reverses the disabling done when a request starts; called from the callbacks' Finally
    ''' blocks.
    ''' </summary>
    Private Sub UnlockControls()
        buttonGetMailList.Enabled = True
        listViewMsgs.Enabled = True
    End Sub

    Private Delegate Sub FillMessageListDelegate()

    ''' <summary>
    ''' Runs on the UI thread through Invoke and adds one row per envelope, in collection order,
    ''' leaving the first column empty and putting From, To, Subject, Date and Size in subitems. A
    ''' part marks the message as having an attachment if its disposition is "attachment" in any
    ''' case, or it has a non-empty filename, or its type is message/rfc822. For example, an inline
    ''' part named "logo.png" fails the first test but passes the filename test.
    ''' </summary>
    Private Sub FillMessageList()
        Dim newEnvelope As Envelope
        Dim newItem As System.Windows.Forms.ListViewItem
        For Each newEnvelope In envelopes
            newItem = New System.Windows.Forms.ListViewItem
            Dim newStruct As ImapBodyStructure
            Dim foundAttachment As Boolean = False
            For Each newStruct In newEnvelope.BodyStructure.GetAllParts
                If (Not newStruct.Disposition Is Nothing) AndAlso _
                   (newStruct.Disposition.ToLower = "attachment") Then
                    foundAttachment = True
                    Exit For
                End If
                ' Skips parts that have neither a filename nor an embedded-message content type.
                If Not (((Not newStruct.Filename Is Nothing) AndAlso _
                        (newStruct.Filename <> System.String.Empty)) OrElse _
                        ((Not newStruct.ContentType Is Nothing) AndAlso _
                        (newStruct.ContentType.ToLower = "message/rfc822"))) Then Continue For
                foundAttachment = True
                Exit For
            Next
            ' State image 0 is the attachment icon; rows without attachments keep the default
            ' state image.
            If foundAttachment Then newItem.StateImageIndex = 0
            newItem.SubItems.Add(newEnvelope.From.AsString)
            newItem.SubItems.Add(newEnvelope.To.AsString)
            newItem.SubItems.Add(newEnvelope.Subject)
            newItem.SubItems.Add(newEnvelope.Date.ToString)
            newItem.SubItems.Add(newEnvelope.Size.ToString)
            listViewMsgs.Items.Add(newItem)
            ' DoEvents keeps the form responsive during a long fill, so a close click can set
            ' aborted and stop further rows.
            Application.DoEvents()
            If (aborted) Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Raised once per envelope during DownloadEnvelopes; with 10 UIDs the label reads "3 of 10"
    ''' after the third envelope.
    ''' </summary>
    Private Sub OnEnvelopeDownloaded(ByVal sender As Object, _
        ByVal e As MailBee.ImapMail.ImapEnvelopeDownloadedEventArgs)
        msgCountDownloaded += 1
        labelStatus.Text = System.String.Format _
            ("Downloading message headers list, approx. {0} of {1} received", _
            msgCountDownloaded, msgCountTotal)
    End Sub

    ''' <summary>
    ''' Each step runs synchronously on the callback's thread, and only status text is pushed to the
    ''' form through Invoke.
    ''' </summary>
    Private Sub ConnectCallbackAndGetMessageList(ByVal result As IAsyncResult)
        Dim uids As UidCollection = Nothing
        Try
            Try
                ' EndConnect raises any connection failure here, so it lands in the Catch blocks
                ' below.
                imp.EndConnect()
                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Logging in an account...")

                ' IIf returns Object, so CType is required under Option Strict; All lets secure
                ' methods be tried, while Regular restricts login to plain methods.
                Dim AuthMethods As AuthenticationMethods = _
                  CType(IIf(checkBoxTrySecureAuth.Checked, _
                  AuthenticationMethods.All, AuthenticationMethods.Regular), _
                  AuthenticationMethods)
                imp.Login(textBoxImapUser.Text, textBoxImapPassword.Text, AuthMethods)

                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Selecting Inbox...")
                imp.SelectFolder("Inbox")

                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Message Search...")
                ' The first argument True makes Search return UIDs instead of sequence numbers,
                ' which is why the result is cast to UidCollection.
                If checkBoxNewOnly.Checked Then
                    uids = CType(imp.Search(True, "NEW", Nothing), UidCollection)
                Else
                    uids = CType(imp.Search(True, "ALL", Nothing), UidCollection)
                End If
                If uids.Count > 0 Then
                    msgCountTotal = uids.Count
                    msgCountDownloaded = 0

                    ' The handler is attached only for this download, and the Finally block
                    ' removes it even if the download throws. This keeps later requests from
                    ' counting twice.
                    AddHandler imp.EnvelopeDownloaded, _
                        New ImapEnvelopeDownloadedEventHandler(AddressOf OnEnvelopeDownloaded)
                    'EnvelopePart.BodyStructure flag should be specified 
                    'if attachments icons are required.
                    Try
                        ' BodyStructure is requested because FillMessageList needs it for
                        ' attachment detection.
                        envelopes = imp.DownloadEnvelopes(uids.ToString(), True, _
                            EnvelopeParts.MailBeeEnvelope Or EnvelopeParts.BodyStructure, 0)
                    Finally
                        RemoveHandler imp.EnvelopeDownloaded, _
                            New ImapEnvelopeDownloadedEventHandler(AddressOf OnEnvelopeDownloaded)
                    End Try
                    If checkBoxNewerFirst.Checked Then
                        ' Reversal happens before the list is filled, so row order and envelope
                        ' indices stay matched.
                        envelopes.Reverse()
                    End If
                ElseIf checkBoxNewOnly.Checked Then
                    System.Windows.Forms.MessageBox.Show("Inbox contains no new messages")
                Else
                    System.Windows.Forms.MessageBox.Show("Inbox contains no messages")
                End If

                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Disconnecting...")
                ' Disconnecting before filling the list means the connection is not held open
                ' while rows are built.
                imp.Disconnect()

                If (Not envelopes Is Nothing) Then
                    Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                        labelStatus, "Populating the list with messages...")
                    ' Invoke blocks until FillMessageList returns, so "Completed successfully"
                    ' only appears after the list is full.
                    Me.Invoke(New FillMessageListDelegate(AddressOf FillMessageList))
                End If

                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Completed successfully")
            Catch e As MailBeeException
                ' When the form is closing, the exception is treated as the result of Abort, and
                ' the application exits without touching the form.
                If aborted Then
                    Application.Exit()
                    Exit Sub
                ElseIf imp.IsConnected Then
                    Try
                        imp.Disconnect()
                    Catch e2 As MailBeeException
                        MessageBox.Show(e2.Message, "Error")
                    End Try
                End If

                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Failed")
                MessageBox.Show(e.Message, "Error")
            Catch e As Exception
                MessageBox.Show(e.Message)
                If imp.IsConnected Then
                    Try
                        imp.Disconnect()
                    Catch e2 As MailBeeException
                        MessageBox.Show(e2.Message, "Error")
                    End Try
                End If
            End Try
        Finally
            ' Controls are re-enabled after both success and failure, but not while closing. This
            ' Finally still runs after the Exit Sub in the abort path.
            If Not aborted Then
                Me.Invoke(New UnlockControlsDelegate(AddressOf UnlockControls))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Controls are disabled before connecting so that a second session cannot start while one is
    ''' running. BeginConnect returns immediately and continues in ConnectCallbackAndGetMessageList.
    ''' </summary>
    Private Sub buttonGetMailList_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles buttonGetMailList.Click

        'Initialize and unlock IMAP object
        envelopes = Nothing
        If Not InitializeMailBee() Then Exit Sub

        If textBoxImapServer.Text.Length = 0 Then
            textBoxImapServer.Text = "localhost"
        End If
        buttonGetMailList.Enabled = False
        listViewMsgs.Enabled = False
        listViewMsgs.Items.Clear()
        labelStatus.Text = "Connecting..."

        ' Initiate IMAP connection to the server Port 143, no proxy servers
        imp.BeginConnect(textBoxImapServer.Text, 143, Nothing, Nothing, _
            AddressOf ConnectCallbackAndGetMessageList, Nothing)
    End Sub

    ''' <summary>
    ''' Shows received bytes against the envelope's reported size, for example "4096 bytes of
    ''' 20000".
    ''' </summary>
    Private Sub OnEnvelopeDataChunkReceived(ByVal sender As Object, _
        ByVal e As ImapEnvelopeDataChunkReceivedEventArgs)
        labelStatus.Text = System.String.Format _
            ("Downloading entire message, approx. {0} bytes of {1} received", _
            e.TotalBytesReceived, envelopes(currentMsgIndex).Size)
    End Sub

    ''' <summary>
    ''' Follows the list callback's connect, login and select sequence; result.AsyncState carries
    ''' the boxed row index given to BeginConnect.
    ''' </summary>
    Private Sub ConnectCallbackAndGetEntireMessage(ByVal result As IAsyncResult)
        Dim Msg As MailBee.Mime.MailMessage = Nothing
        Try
            Try
                imp.EndConnect()
                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Logging in an account...")

                Dim AuthMethods As AuthenticationMethods = _
                    CType(IIf(checkBoxTrySecureAuth.Checked, _
                    AuthenticationMethods.All, AuthenticationMethods.Regular), _
                    AuthenticationMethods)
                imp.Login(textBoxImapUser.Text, textBoxImapPassword.Text, AuthMethods)
                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Selecting Inbox...")
                imp.SelectFolder("Inbox")

                AddHandler imp.EnvelopeDataChunkReceived, _
                    New ImapEnvelopeDataChunkReceivedEventHandler _
                    (AddressOf OnEnvelopeDataChunkReceived)
                Try
                    ' The True argument makes the envelope's Uid be treated as a UID, not a
                    ' sequence number.
                    Msg = imp.DownloadEntireMessage(envelopes(CType _
                        (result.AsyncState, Integer)).Uid, True)
                Finally
                    RemoveHandler imp.EnvelopeDataChunkReceived, _
                        New ImapEnvelopeDataChunkReceivedEventHandler _
                        (AddressOf OnEnvelopeDataChunkReceived)
                End Try

                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Disconnecting...")
                imp.Disconnect()

                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Completed successfully")
            Catch e As MailBeeException
                If aborted Then
                    Application.Exit()
                    Exit Sub
                ElseIf imp.IsConnected Then
                    Try
                        imp.Disconnect()
                    Catch e2 As MailBeeException
                        MessageBox.Show(e2.Message, "Error")
                    End Try
                End If
                Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), _
                    labelStatus, "Failed")
                MessageBox.Show(e.Message, "Error")
            Catch e As Exception
                MessageBox.Show(e.Message)
                If imp.IsConnected Then
                    Try
                        imp.Disconnect()
                    Catch e2 As MailBeeException
                        MessageBox.Show(e2.Message, "Error")
                    End Try
                End If
            End Try
        Finally
            If Not aborted Then
                Me.Invoke(New UnlockControlsDelegate(AddressOf UnlockControls))
            End If
        End Try

        ' Msg is set only when the download succeeded, and the abort path exits before this point.
        ' Invoke blocks this thread until the dialog is closed.
        If Not Msg Is Nothing Then
            'Show the message on the UI thread, owned by this form.
            Me.Invoke(New MethodInvoker(Sub()
                                            Dim vm As FormViewMsg = New FormViewMsg(Msg)
                                            vm.ShowDialog(Me)
                                        End Sub))
        End If
    End Sub

    Private Sub listViewMsgs_ItemActivate(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles listViewMsgs.ItemActivate

        buttonGetMailList.Enabled = False
        listViewMsgs.Enabled = False
        labelStatus.Text = "Connecting..."
        ' Uses the first selected row, whose index matches the envelope's position in envelopes.
        currentMsgIndex = CType(sender, ListView).SelectedIndices(0)
        imp.BeginConnect(textBoxImapServer.Text, 143, Nothing, Nothing, _
            AddressOf ConnectCallbackAndGetEntireMessage, currentMsgIndex)
    End Sub

    ' Processing Windows Form close event handler
    Private Sub FormMain_Closing(ByVal sender As Object, _
        ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The flag is set before Abort so the Catch blocks that see the resulting exception
        ' already know the form is closing.
        aborted = True
        If Not imp Is Nothing Then imp.Abort()
    End Sub

    Private Sub buttonAbortAndClose_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles buttonAbortAndClose.Click
        ' Close raises the Closing handler, which aborts any running IMAP operation.
        Me.Close()
    End Sub

    ''' <summary>
    ''' The license key is assigned before the Imap object is constructed. On failure imp stays
    ''' Nothing, so the next click retries with the current key text; after a success, later key
    ''' edits are ignored.
    ''' </summary>
    Private Function InitializeMailBee() As Boolean
        If imp Is Nothing Then
            Try
                MailBee.Global.LicenseKey = textBoxKey.Text

                ' Create Imap object
                imp = New Imap
            Catch e As MailBeeException
                MessageBox.Show(e.Message, "Error")
                Return False
            End Try
        End If
        Return True
    End Function
End Class
