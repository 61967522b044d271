' A Windows Forms chat client that logs in to an XMPP server through agsXMPP, lists roster
' contacts in a grid, and sends and shows chat messages. The login button builds the user's Jid
' and calls OpenConn, which creates a fresh connection, attaches presence and roster handlers,
' polls until authenticated and then starts a background keep-alive thread. Each roster item adds
' a grid row and registers per-contact presence and message grabbers, whose callbacks fill the
' status cell and the conversation box. The shared Presence p is changed by buttons and key
' handlers and resent by the keep-alive loop, which the stThraed flag stops.
Imports System.Threading
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol.iq.roster
Imports System.Net.Sockets
Imports agsXMPP.protocol.x.sim
Public Class FrmMain
    ''' <summary>
    ''' Set at login; its User part identifies the user's own presence in xmpp_Onpresence and labels
    ''' outgoing lines in the conversation box.
    ''' </summary>
    Dim jidSender As Jid = New Jid("")
    Dim Srvr As String = "chat.example"
    Dim UseSrvr As String = "@chat.example"
    Dim PortNo As Integer = 5222
    Dim xmpp As XmppClientConnection = New XmppClientConnection(Srvr, PortNo)
    Dim outMessage As String = "Hello!"
    ''' <summary>
    ''' Shared presence resent on every keep-alive pass, so a Show or Status change made by the UI
    ''' goes out within about 500 ms.
    ''' </summary>
    Dim p As Presence = New Presence(ShowType.chat, "Online")
    Dim p2 As String = ""
    Dim JidRecv As String = ""
    ''' <summary>
    ''' "Y" ends the keep-alive loop on its next pass; login resets it to "N".
    ''' </summary>
    Dim stThraed As String = "N"
    Dim i As Integer

    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With cross-thread checks off, the keep-alive thread can set labels, panels and the grid
        ' directly.
        CheckForIllegalCrossThreadCalls = False
        CheckForIllegalCrossThreadCalls = False
        Button1.Enabled = False
        ' Height 123 shows only the login area; OpenConn grows the form to 354 and logout shrinks
        ' it by 231, back to 123.
        Me.Height = 123

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If txtUserID.Text = "" Or txtPwd.Text = "" Then
            MsgBox("Please Enter UserID and Password")
            Exit Sub
        End If
        jidSender = New Jid(txtUserID.Text & UseSrvr)
        stThraed = "N"
        OpenConn()
    End Sub

    Private Sub xmpp_roaster(ByVal sender As Object, ByVal Msg As RosterItem)
        Dim j As Integer
        ' A row whose key already equals the item's bare Jid ends the method, so a repeated roster
        ' push adds no second row and no second pair of grabbers.
        For i = 0 To DGUsers.Rows.Count - 1
            If DGUsers.Rows(i).Cells(0).Value <> Nothing Then
                Dim val As String = DGUsers.Rows(i).Cells(0).Value.ToString
                If val = Msg.Jid.Bare Then
                    Exit Sub
                Else
                    val = ""
                End If
            End If

        Next
        j = DGUsers.Rows.Add
        ' Column 0 holds the full address that the callbacks match on, column 1 the display name,
        ' and column 2 the status written by PresenceCallback.
        DGUsers.Rows(j).Cells(0).Value = Msg.Jid.User & UseSrvr
        DGUsers.Rows(j).Cells(1).Value = Msg.Jid.User
        DGUsers.Columns(0).Visible = False
        ' With subscription "from" the contact sees this user but not the reverse, so a subscribe
        ' request is sent back to receive their presence too.
        If Msg.Subscription = agsXMPP.protocol.iq.roster.SubscriptionType.from Then
            Dim pres As New Presence()
            pres.To = New Jid(Msg.Jid.User & UseSrvr)
            pres.Type = PresenceType.subscribe
            xmpp.Send(pres)
            xmpp.SendMyPresence()
            TextBox1.Text = ""
        End If

        ' The bare-Jid comparer lets presence and messages from any resource of the contact reach
        ' the callbacks.
        xmpp.PresenceGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New agsXMPP.Collections.BareJidComparer(), New PresenceCB(AddressOf PresenceCallback), Nothing)
        xmpp.MesagageGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New agsXMPP.Collections.BareJidComparer(), New MessageCB(AddressOf MessageCallBack), Nothing)
        DGUsers.Focus()



    End Sub


    Private Sub MessageCallBack(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.client.Message, ByVal data As Object)

        If Msg.Body IsNot Nothing Then
            Dim sndr As String = Msg.From.User
            Dim cnt As Integer = 0
            Dim info() As String = Nothing
            For cnt = 0 To DGUsers.Rows.Count - 1
                ' Each row key is split at "@" and its local part compared with the sender; on a
                ' match the display name from column 1 replaces the raw user name, which is shown
                ' when no row matches.
                info = DGUsers.Rows(cnt).Cells(0).Value.ToString.Split("@")
                If info(0) = Msg.From.User Then
                    sndr = DGUsers.Rows(cnt).Cells(1).Value
                    Exit For
                End If
            Next
            txtInMessage.Text = txtInMessage.Text & vbNewLine & sndr & " : " & Msg.Body
            txtInMessage.ScrollToCaret()
        End If
    End Sub

    Private Sub PresenceCallback(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        ' For example Status "Busy" with type available gives "Busy(Available)"; any type other
        ' than available shows "Unavailable".
        Dim PresentStatus As String = pres.Status & "(" & IIf(pres.Type = PresenceType.available, "Available", "Unavailable") & ")"
        For i = 0 To DGUsers.Rows.Count - 1
            If DGUsers.Rows(i).Cells(0).Value <> Nothing Then
                ' Matches the key form written by xmpp_roaster, user plus UseSrvr.
                If DGUsers.Rows(i).Cells(0).Value.ToString = pres.From.User & UseSrvr Then
                    DGUsers.Rows(i).Cells(2).Value = PresentStatus
                    Exit For
                End If
            End If
        Next

    End Sub

    Private Sub PresenceCallbackSelf(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        Me.Label1.Text = "Connected"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim info() As String
        Try
            ' Reads the key of the row holding the current cell and keeps the text before any "*";
            ' with no row or an empty cell the exception goes to the Catch, which asks for a
            ' contact.
            info = DGUsers.Rows(DGUsers.CurrentCellAddress.Y).Cells(0).Value.ToString.Split("*")
            JidRecv = IIf(info(0).ToString.Contains("@"), info(0), info(0) & "@" & Srvr)
        Catch ex As Exception
            MsgBox("Please Select A Contact")
            ListBox1.Focus()
            Exit Sub
        End Try

        outMessage = txtOutMessage.Text
        ' The outgoing line is echoed locally before the message is sent.
        txtInMessage.Text = txtInMessage.Text & vbNewLine & jidSender.User.ToString & " : " & outMessage
        txtInMessage.ScrollToCaret()
        txtOutMessage.Text = ""
        txtOutMessage.Clear()
        txtOutMessage.Focus()
        ' Send stays disabled until the text changes to non-blank text.
        Button1.Enabled = False
        xmpp.Send(New agsXMPP.protocol.client.Message(New Jid(JidRecv), MessageType.chat, outMessage))
    End Sub

    Private Function OpenConn() As Boolean
        Dim conn As Boolean = False
        Try
            Me.Panel2.Enabled = False
            Me.ListBox1.Items.Clear()
            Me.DGUsers.Rows.Clear()
            ' A new connection on every call, so the handlers below attach to this instance only.
            xmpp = New XmppClientConnection(Srvr, PortNo)
            With xmpp
                .Status = "Online"
                .Priority = 5
                .AutoResolveConnectServer = True
                ' AutoRoster makes the library fetch the roster after login, which raises
                ' OnRosterItem and so calls xmpp_roaster once per contact.
                .AutoRoster = True
                .RegisterAccount = chkRegister.Checked
                .Show = ShowType.chat

            End With

            ' Handlers are attached before Open, so roster items that arrive while waiting for
            ' authentication are not missed.
            AddHandler xmpp.OnPresence, AddressOf xmpp_Onpresence
            AddHandler xmpp.OnRosterItem, AddressOf xmpp_roaster
            Me.Label1.Text = "Please Wait..."
            xmpp.Open(txtUserID.Text, txtPwd.Text)
            ' Polls up to 21 times at 500 ms, about 10.5 seconds at most, blocking the calling
            ' thread meanwhile.
            For i = 0 To 20
                Thread.Sleep(500)
                If xmpp.Authenticated = True Then
                    Exit For

                End If
            Next
            If xmpp.Authenticated = False Then
                conn = False
                Me.Panel2.Enabled = True
                Me.Panel1.Enabled = False
                Me.Label1.Text = "Please Retry."
                Return conn
            End If

            Me.Label1.Text = "Connected"

            Me.Panel1.Visible = True
            Me.Panel2.Enabled = False
            Me.Panel1.Enabled = True
            Me.DGUsers.Enabled = True
            Me.Button2.Enabled = True
            Me.Button3.Enabled = True
            Me.Height = 354
            ' The keep-alive starts only after authentication; when it reconnects through OpenConn
            ' a new keep-alive thread starts here and the old one exits.
            StartXmppKeepAlive()
            conn = True
        Catch ex As Exception
            conn = False
            Me.Panel2.Enabled = True
            Me.Label1.Text = "Please Retry."
            MsgBox(ex.Message)
        End Try
        Return conn
    End Function
    Private Sub xmpp_Onpresence(ByVal Sender As Object, ByVal pres As agsXMPP.protocol.client.Presence)
        Try
            If pres.From.User = jidSender.User Then
                Me.Text = pres.From.User & "(" & pres.Status & ")"
            Else
                ' Subscribe requests are left unanswered, a "subscribed" reply adds a presence
                ' grabber for that contact, and an available presence from anyone else enables
                ' Send.
                If pres.Type = PresenceType.subscribe Then
                ElseIf pres.Type = agsXMPP.protocol.client.PresenceType.subscribed Then
                    xmpp.PresenceGrabber.Add(New Jid(pres.From.Bare), New agsXMPP.Collections.BareJidComparer(), New PresenceCB(AddressOf PresenceCallback), Nothing)
                ElseIf pres.Type = agsXMPP.protocol.client.PresenceType.available Then
                    Me.Button1.Enabled = True
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    Public Sub KeepXmppConnectionAlive()

        Dim Quiting As Boolean = False
        ' Each pass sends p, sleeps 500 ms and checks the stop flag; when authentication is lost
        ' it probes the network with a TCP connection to a public web host on port 80, and if that
        ' works it reconnects through OpenConn and ends this thread, otherwise it shows
        ' "Disconnect" and loops again.
        While Quiting = False
            xmpp.Send(p)
            System.Threading.Thread.Sleep(500)
            If stThraed = "Y" Then Exit Sub
            Try
                If Not xmpp.Authenticated Then
                    Dim client As New TcpClient("www.google.com", 80)
                    client.Close()
                    Me.DGUsers.Enabled = False
                    OpenConn()
                    Exit Sub
                End If
            Catch ex As Exception
                Me.Label1.Text = "Disconnect"
                Me.Panel2.Enabled = False
            End Try
        End While

    End Sub
    Public Sub StartXmppKeepAlive()
        Dim workerThread As System.Threading.Thread
        workerThread = New System.Threading.Thread(AddressOf KeepXmppConnectionAlive)
        ' Lowest priority keeps the loop from competing with the UI thread.
        workerThread.Priority = Threading.ThreadPriority.Lowest
        workerThread.Start()
    End Sub

    Private Sub txtInMessage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInMessage.TextChanged
        With txtInMessage
            ' Moving the caret to the end before scrolling keeps the newest line in view.
            .SelectionStart = Len(.Text)
            .ScrollToCaret()
        End With
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Like the other handlers that edit p, this takes effect at the keep-alive loop's next
        ' send.
        p.Show = ShowType.chat
        p.Status = "I am Online"
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        p.Show = ShowType.Away
        p.Status = "Away"
    End Sub

    Private Sub txtOutMessage_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOutMessage.Leave
        p.Show = ShowType.chat
        p.Status = "Online"
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim pres As New Presence()
        pres.To = New Jid(TextBox1.Text & UseSrvr)
        pres.Type = PresenceType.subscribe
        xmpp.Send(pres)
        xmpp.SendMyPresence()
        TextBox1.Text = ""

    End Sub

    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Set first so the keep-alive loop of this window stops on its next pass.
        stThraed = "Y"
        ' Threads made with New Thread are foreground threads. A secondary window ends its own
        ' keep-alive loop through the stop flag. Ending the process from the main window also
        ' stops the keep-alive loop, which would otherwise keep running after the window closes.
        If Me.Name = "Frm1" Then
            If xmpp.Authenticated Then xmpp.Close()
            Exit Sub
        End If
        Environment.Exit(-1)

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        If MsgBox("Are You Sure ?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            xmpp.Close()
            ListBox1.Items.Clear()
            txtInMessage.Clear()
            txtOutMessage.Clear()
            TextBox1.Text = ""
            txtUserID.Clear()
            txtPwd.Clear()
            txtUserID.Focus()
            Panel2.Enabled = True
            Panel1.Visible = False
            ' 354 minus 231 returns the form to the login-only height of 123.
            Me.Height = Me.Height - 231
            ' Stops the keep-alive loop, which would otherwise see the closed connection as
            ' unauthenticated and reconnect.
            stThraed = "Y"

        End If
    End Sub

    Private Sub txtOutMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutMessage.KeyDown
        p.Show = ShowType.chat
        ' "typing..." lasts while a key is held; KeyUp restores "Online".
        p.Status = "typing..."

    End Sub

    Private Sub ListBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtOutMessage.Focus()
        End If
    End Sub

    Private Sub txtOutMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutMessage.KeyUp
        p.Show = ShowType.chat
        p.Status = "Online"
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' A second, independent FrmMain with its own connection and fields; the name "Frm1" keeps
        ' its closing from ending the process.
        Dim f1 As Form = New FrmMain
        f1.Name = "Frm1"
        ' send form to back of z-order
        f1.SendToBack()
        f1.Show()
    End Sub

    Private Sub txtOutMessage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOutMessage.TextChanged
        ' TextChanged fires after the keystroke is applied, so this tests the current text.
        If Len(Trim(Replace(txtOutMessage.Text, vbCrLf, ""))) = 0 Then
            ' For example text holding only "  " and a line break becomes "" after Replace and
            ' Trim, length 0, so Send stays disabled.
            Button1.Enabled = False
        Else
            Button1.Enabled = True
        End If
    End Sub
End Class
