' Connects the form to an XMPP server, keeps a roster of partner companies in sync with presence
' events, and sends encrypted chat messages to those partners. The form's load handler fills the
' friend list and tree from dtRoaster, and Connect or OpenConn authenticates and wires the xmpp
' event handlers. Incoming subscription requests are checked against a web API, written as
' encrypted lines to a per-user notification file, and shown in LvNotification. Accepted
' subscriptions add a roster row and register per-contact callbacks. Cross-thread checks are
' turned off at load, so the event handlers can touch controls from the client's threads.
Imports System.Data.SqlClient

Imports System.IO
Imports agsXMPP
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports agsXMPP.Collections
Imports agsXMPP.Xml.Dom
Imports System.Threading
Imports Newtonsoft.json
Imports Newtonsoft.Json.Linq

Imports Microsoft.Win32
Imports System.Net.Mail
Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form




    ''' <summary>
    ''' Sends MsgStr only to a contact that has a dtRoaster row where CompanyID is the logged-in
    ''' user and LedgerID is ToParty; otherwise it returns at once and sends nothing. Bool is
    ''' cleared on entry and any exception is swallowed, so btSendMessage stays in whatever state it
    ''' had.
    ''' </summary>
    Public Sub SendMessageFromSocket(ByVal FromParty As String, ByVal ToParty As String, ByVal MsgStr As String, ByRef Bool As Boolean, ByVal vType As String, ByVal Remark As String, ByVal msgID As String)
        Try
            Bool = False
            Dim str As String = ""

            Dim FriendRow() As DataRow
            ' The message id becomes "socket" + msgID + user id, so msgID "42" for user "U1" gives
            ' "socket42U1".
            msgID = "socket" & msgID & txtUserID.Text
            FriendRow = dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerID='" & EscapeFilterValue(ToParty) & "'")
            If FriendRow.Length = 0 Then Exit Sub
            JidRecv = ToParty + "@" + Srvr

            ' The payload is a JSON object built by string concatenation and then encrypted with
            ' ShKey before it goes over XMPP.
            str = "{""msgid"":""" & msgID & """,""from"":""" & CmbCompany.Text & """,""to"":""" & ToParty & """,""vtype"":""" & vType.ToUpper & """,""message"":""" & MsgStr & """,""sendby"":""socket"",""subject"":""" & Remark & """}"
            str = ObjConMod.EncryptWithKey(str, ShKey)
            ' The send happens only when the session is authenticated and the internet check
            ' passes; the transcript file is appended only on that path.
            If xmpp.Authenticated = True And IsInternetOn() Then
                SendXmppMessage(str, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                Dim filepath, Msg As String
                ' The transcript file name is the user id, the receiver id and "httpMessage.txt"
                ' joined with no separator, inside LocalFolder.
                filepath = LocalFolder & "\" & txtUserID.Text & ToParty & "httpMessage.txt"
                ' The logged text comes from txtOutboxMessage, not from MsgStr, and the outbox is
                ' cleared afterwards.
                Msg = "You ->  " & txtOutboxMessage.Text & vbCrLf & vbCrLf
                Dim objftp As New StreamWriter(filepath, True)
                objftp.Write(Msg)
                objftp.Close()
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()
                txtOutboxMessage.Text = ""
                txtOutboxMessage.Focus()
            Else
                Label2.Text = "Internet not working. Please check internet."
            End If
            ' Re-enabled after both the send and the offline branch, but not when an exception is
            ' thrown.
            btSendMessage.Enabled = True
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Load handler. It applies Label4's font family and size to labels, list views, text boxes and
    ''' check boxes, keeping each control's own style, then fills the friend list and roster tree
    ''' from dtRoaster.
    ''' </summary>
    Private Sub FrmQuery_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' With this off, controls may be updated directly from the XMPP event threads used by
            ' the handlers below.
            System.Windows.Forms.Form.CheckForIllegalCrossThreadCalls = False
            For Each frmObjControl As Control In Me.Controls
                If TypeOf frmObjControl Is Label Or TypeOf frmObjControl Is ListView Or _
                    TypeOf frmObjControl Is TextBox Or TypeOf frmObjControl Is CheckBox Then
                    frmObjControl.Font = New Font(Label4.Font, frmObjControl.Font.Style)
                ElseIf TypeOf frmObjControl Is Panel Then
                        ' Only controls directly inside a top-level Panel are restyled; deeper
                        ' nesting is not visited.
                        For Each pnlObjControl As Control In frmObjControl.Controls
                            If TypeOf pnlObjControl Is Label Or TypeOf pnlObjControl Is ListView Or _
                                TypeOf pnlObjControl Is TextBox Or TypeOf pnlObjControl Is CheckBox Then
                                pnlObjControl.Font = New Font(Label4.Font, pnlObjControl.Font.Style)
                            End If
                        Next
                    End If
            Next
            lblCmpName.Text = CmbCompany.Text
            pnlfriendListWidth = pnlFriendList.Width
            ListViewWidth = 800
            pnlBorder.Width = Me.Width
            pnlBorder.Height = Me.Height

            ipadd = txtIpAdd.Text
            Dim frndRow, FriendRow() As DataRow
            ' Every roster row for the current user is loaded; the status column starts empty
            ' until presence arrives.
            FriendRow = dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "'")

            For Each frndRow In FriendRow
                If LvFriendListMessage.InvokeRequired Then
                    Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                    LvFriendListMessage.BeginInvoke(d, New Object() {frndRow("LedgerID"), frndRow("LedgerName"), ""})
                Else
                    LvFriendListLoad(frndRow("LedgerID"), frndRow("LedgerName"), "")
                End If


                AdRoasterTreeView(frndRow("LedgerID"), frndRow("LedgerName"), txtUserID.Text)
            Next
            LoadVoucher()
            PhraseBuilder_Thread_LoadFrom()
            Me.BringToFront()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the inbox text from the per-contact message file. Each line is split on "ø": with
    ''' two or more fields only the second is shown, so "123øhello" shows "hello", while a line with
    ''' no separator is shown whole. The caret is then moved to the end so the newest text is
    ''' visible.
    ''' </summary>
    Private Sub LoadMessage(ByVal RcvrID As String)
        Dim FileName As String = LocalFolder + "\" & txtUserID.Text & RcvrID & "Message.txt"
        If System.IO.File.Exists(FileName) = True Then
            Dim objftp As New StreamReader(FileName)
            Dim fstr As String = ""
            While objftp.Peek <> -1
                Dim str As String = objftp.ReadLine()
                Dim myFields() As String = str.Split("ø")
                If myFields.Length > 1 Then
                    fstr = fstr & myFields(1) & vbCrLf
                Else
                    fstr = fstr & myFields(0).ToString & vbCrLf
                End If
            End While
            objftp.Close()
            txtInboxMessage.Text = fstr
            txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
            txtInboxMessage.ScrollToCaret()
        End If
    End Sub


    ''' <summary>
    ''' The button caption acts as the connection state. "Connected" closes the session, and any
    ''' other caption starts Connect only when xmpp is not authenticated.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If Button1.Text = "Connected" Then
                xmpp.Close()
                Button1.Text = "Disconnected"
                lblConnectionState.Text = "Connection Status : Disconnected"


            Else

                If xmpp.Authenticated = False Then
                    Connect()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string on every path. It requires a selected company before it starts
    ''' PhraseBuilder_Thread and PhraseBuilder_Thread_xmpp; the user id and password check runs
    ''' after those calls.
    ''' </summary>
    Private Function Connect() As String

        Try
            If CmbCompany.Text.ToString = "" Then
                Label2.Text = "Please select company. Check tally open or not."
                Return ""
            End If
            PhraseBuilder_Thread()
            PhraseBuilder_Thread_xmpp()
            If Button1.Text = "Connected" Then Return ""
            If txtUserID.Text = "" Or txtPwd.Text = "" Then
                Label2.Text = "Please Enter UserID and Password" & txtUserID.Text
                Return ""
            End If


        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Creates a fresh XmppClientConnection, opens it and polls for authentication. It returns True
    ''' once handlers are attached, and False on timeout or exception.
    ''' </summary>
    Private Function OpenConn() As Boolean
        Dim blnXmpp As Boolean = False
        Dim myCounter As Integer
        Try
            myCounter = 0
            ' The form stays disabled while it waits. On the timeout path it is not re-enabled,
            ' and Button1 keeps the "Connecting..." text.
            Me.Enabled = False

            xmpp = New XmppClientConnection(Srvr, PortNo)
            Button1.Enabled = False
            Button1.Text = "Connecting..."
            lblConnectionState.Text = "Connection Status : Connecting..."
            With xmpp
                .Status = "Online"
                .Priority = 5
                .AutoResolveConnectServer = True
                .AutoRoster = True
                .RegisterAccount = False
                .Show = ShowType.chat

            End With
            xmpp.Open(txtUserID.Text, txtPwd.Text)
            ' Polls 21 times at 500 ms, so it waits about 10.5 seconds at most on the calling
            ' thread.
            For myCounter = 0 To 20
                System.Threading.Thread.Sleep(500)
                If xmpp.Authenticated = True Then
                    Exit For
                End If
            Next
            ' Exit Function here returns the function's default value, False.
            If xmpp.Authenticated = False Then blnXmpp = False : Label1.Text = "Please Retry." : Exit Function

            Button1.Text = "Connected"
            lblConnectionState.Text = "Connection Status : Connected"
            Button1.Enabled = False
            ' Handlers are attached only after authentication, so presence, roster and message
            ' events raised before this point do not reach them.
            AddHandler xmpp.OnPresence, AddressOf xmpp_Onpresence
            AddHandler xmpp.OnRosterItem, AddressOf xmpp_roaster
            AddHandler xmpp.OnMessage, AddressOf xmpp_Message

            Me.Enabled = True
            cmbStatus.Text = xmpp.Status
            blnXmpp = True






        Catch ex As Exception
            blnXmpp = False
        End Try
        Return (blnXmpp)
    End Function

    ''' <summary>
    ''' Handles presence in this order. The user's own presence sets the window title. A subscribe
    ''' request from a known roster contact is accepted at once, and one from an unknown sender is
    ''' validated through the web API and stored as a notification. A subscribed reply adds the
    ''' contact, and any other type only refreshes the friend list. Presence whose sender and
    ''' receiver user are equal is ignored.
    ''' </summary>
    Public Sub xmpp_Onpresence(ByVal Sender As Object, ByVal pres As Presence)
        Dim FriendRow() As DataRow
        Try
            If pres.From.User = jidSender.User Then
                Me.Text = pres.From.User & "(" & pres.Status & ")"
            ElseIf pres.From.User <> pres.To.User Then
                If pres.Type = PresenceType.subscribe Then


                    FriendRow = dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerID='" & EscapeFilterValue(pres.From.User) & "'")
                    If FriendRow.Length > 0 Then

                        ' p is a shared Presence object reused for the reply; it is readdressed
                        ' and retyped before each send.
                        p.To = New Jid(pres.From.Bare)
                        p.Type = PresenceType.subscribed
                        xmpp.Send(p)
                        xmpp.SendMyPresence()
                        Exit Sub

                    End If

                    ' Asks the web API for company details about the requesting user; the request
                    ' and the reply both go through EncryptWithKey and DecryptWithKey.
                    Dim Str1 As String = "{""reqtype"":""companyinfo"",""userid"":""" + GlobleEMail + """,""passwd"":""" + GloblePass + """,""code"":""" + pres.From.User + """}"
                    Dim sFormattedString As String = GetWebData(EncryptWithKey(Str1, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                    Dim jResults As JObject = JObject.Parse(DecryptWithKey(sFormattedString, "YOUR_ENCRYPTION_KEY"))
                    Dim ApiResponce As String = jResults.SelectToken("response").ToString
                    Dim ApiArrayLength As Integer = 0
                    ' The response token's text is compared with the quoted form "OK", ignoring
                    ' case.
                    If ApiResponce.ToUpper = """OK""" Then
                        Dim cmpname As String = jResults.SelectToken("compname").ToString.Replace("""", "")
                        Thread_Process_Alert("New Connection request received from Company " & jResults.SelectToken("compname").ToString & vbCrLf & "Kindly check notification.")
                        Dim TimeDate, TransactionID As String
                        ' TransactionID is the current time to the millisecond
                        ' (yyyyMMddHHmmssfff), which makes each notification row unique in
                        ' LvNotification.
                        TransactionID = (Format(Date.Now, "yyyyMMddHHmmssfff"))
                        TimeDate = Format(Date.Now, "yyyyMMdd")
                        ' Turns the yyyyMMdd text into day-MonthName-year: characters 6–7 are the
                        ' day, 4–5 the month passed through Val to MonthName (so "03" becomes 3),
                        ' and 0–3 the year.
                        TimeDate = TimeDate.Substring(6, 2) & "-" & MonthName(Val(TimeDate.Substring(4, 2))) & "-" & TimeDate.Substring(0, 4)
                        If LvNotification.InvokeRequired Then
                            Dim d As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                            LvNotification.BeginInvoke(d, New Object() {TransactionID, "Add ElmeTro Partner Request", "", TimeDate, cmpname, pres.From.User})
                        Else
                            ListViewNotification(TransactionID, "Add ElmeTro Partner Request", "", TimeDate, cmpname, pres.From.User)
                        End If

                        Dim FileName As String = LocalFolder + "\" & txtUserID.Text & "notification.txt"

                        ' Notification record fields, split on "ø": 0 transaction id, 1 the
                        ' "frndrequest" tag, 2 the requesting user, 3 the subject, 4 the company
                        ' name.
                        Dim str As String = TransactionID & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & cmpname & vbCrLf
                        Dim reqStr As String = TransactionID & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & cmpname

                        If System.IO.File.Exists(FileName) = True Then
                            Dim objftp As New StreamReader(FileName)
                            Dim reqfound As Boolean = False
                            Dim fstr As String = ""
                            While objftp.Peek <> -1
                                Dim line As String = objftp.ReadLine()
                                ' Blank lines are skipped. Each write below starts with a line
                                ' break and the record already ends with one, so the file contains
                                ' empty lines.
                                If line.Trim <> "" Then
                                    Dim myFields() As String = DecryptWithKey(line, ShKey).Split("ø")
                                    If myFields.Length > 1 Then
                                        ' A stored request of the same type from the same user
                                        ' counts as a repeat, and then nothing is written.
                                        If myFields(1) = "frndrequest" And myFields(2) = pres.From.User Then
                                            reqfound = True                       '---- Check Repeatation 
                                            Exit While
                                        Else
                                            reqfound = False
                                        End If
                                    End If
                                End If
                            End While
                            objftp.Close()
                            If reqfound = False Then
                                Dim objftp1 As New StreamWriter(FileName, True)
                                objftp1.Write(vbCrLf & EncryptWithKey(str, ShKey))
                                objftp1.Close()
                                ' Marks the user's tree node green and bold to show a pending
                                ' notification.
                                UpdateTreeViewDetail(txtUserID.Text, Drawing.Color.Green, FontStyle.Bold)
                                Exit Sub
                            End If


                        Else
                            Dim objftp2 As StreamWriter = New StreamWriter(FileName, True)
                            objftp2.Write(vbCrLf & EncryptWithKey(str, ShKey))
                            objftp2.Close()
                            UpdateTreeViewDetail(txtUserID.Text, Drawing.Color.Green, FontStyle.Bold)
                            Exit Sub
                        End If
                    Else
                        ' Shown from the presence event thread when the API does not answer OK.
                        MsgBox("Invalid Partner Company.")
                    End If

                ElseIf pres.Type = PresenceType.subscribed Then
                    Dim Str1 As String = "{""reqtype"":""companyinfo"",""userid"":""" + GlobleEMail + """,""passwd"":""" & GloblePass & """,""code"":""" + pres.From.User + """}"
                    Dim sFormattedString As String = GetWebData(EncryptWithKey(Str1, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                    Dim jResults As JObject = JObject.Parse(DecryptWithKey(sFormattedString, "YOUR_ENCRYPTION_KEY"))
                    Dim ApiResponce As String = jResults.SelectToken("response").ToString
                    Dim ApiArrayLength As Integer = 0
                    If ApiResponce.ToUpper = """OK""" Then
                        Dim cmpname As String = jResults.SelectToken("compname").ToString.Replace("""", "")
                        Dim NewFriend As String = cmpname
                        ' A roster row is added only when none exists for this user and contact,
                        ' so repeated subscribed events do not duplicate it.
                        FriendRow = dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerID='" & EscapeFilterValue(pres.From.User) & "'")

                        If FriendRow.Length = 0 Then
                            Dim dRow As DataRow
                            dRow = dtRoaster.NewRow
                            ' Values are set by column position: 0 contact id (LedgerID), 1 own
                            ' user id (CompanyID), 2 company name, 3 software, so dtRoaster's
                            ' column order must match.
                            dRow(0) = pres.From.User
                            dRow(1) = txtUserID.Text
                            dRow(2) = jResults.SelectToken("compname").ToString.Replace("""", "")
                            dRow(3) = jResults.SelectToken("software").ToString.Replace("""", "")
                            dtRoaster.Rows.Add(dRow)
                        End If
                        ' The friend list is refreshed only while the form is TopMost.
                        If TopMost = True Then

                            If LvFriendListMessage.InvokeRequired Then
                                Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, NewFriend, pres.Status})
                            Else
                                LvFriendListLoad(pres.From.User, NewFriend, pres.Status)
                            End If
                        End If
                        Button1.Enabled = True
                        ' Registers the friendship with the web API. The tree node and callbacks
                        ' are added only when that call also returns OK.
                        Str1 = "{""reqtype"":""addfriend"",""userid"":""" + GlobleEMail + """,""passwd"":""" + GloblePass + """,""requestid"":""" + txtUserID.Text + """,""friendid"":""" + pres.From.User + """}"
                        sFormattedString = GetWebData(EncryptWithKey(Str1, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                        jResults = JObject.Parse(DecryptWithKey(sFormattedString, "YOUR_ENCRYPTION_KEY"))
                        ApiResponce = jResults.SelectToken("response").ToString
                        If ApiResponce.ToUpper = """OK""" Then
                            ObjConMod.AdRoasterTreeView(pres.From.User, cmpname, txtUserID.Text)
                            ' The grabbers match on the bare JID with BareJidComparer, so presence
                            ' and messages from any resource of this contact reach
                            ' PresenceCallback and MessageCallBack.
                            xmpp.PresenceGrabber.Add(New Jid(pres.From.Bare), New BareJidComparer(), New PresenceCB(AddressOf PresenceCallback), Nothing)
                            xmpp.MesagageGrabber.Add(New Jid(pres.From.Bare), New BareJidComparer(), New MessageCB(AddressOf MessageCallBack), Nothing)

                        End If
                    End If
                ElseIf pres.Type = PresenceType.available Then
                    If TopMost = True Then

                        If LvFriendListMessage.InvokeRequired Then
                            Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                            LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, "", pres.Status})
                        Else
                            LvFriendListLoad(pres.From.User, "", pres.Status)
                        End If
                    End If
                    Button1.Enabled = True

                Else
                    If TopMost = True Then

                        If LvFriendListMessage.InvokeRequired Then
                            Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                            LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, "", pres.Status})
                        Else
                            LvFriendListLoad(pres.From.User, "", pres.Status)
                        End If
                    End If
                    Button1.Enabled = True
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Adds one notification row and builds the columns on first use. It returns True when a row is
    ''' added and False when the TransactionID already exists (Exit Function leaves the default) or
    ''' an exception occurs.
    ''' </summary>
    Private Function ListViewNotification(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String) As Boolean


        Try
            With LvNotification
                If .Columns.Count = 0 Then
                    Dim tempWdth As Integer
                    tempWdth = .Width
                    .Columns.Clear()
                    .Items.Clear()
                    ' Widths are integer percentages of the list width, so 600 pixels gives From
                    ' 120, Date 90, Type 210 and Detail 150. TransactionID and touserid get width
                    ' 0, so they stay hidden but remain readable.
                    .Columns.Add("TransactionID", (tempWdth * 0 \ 100), HorizontalAlignment.Left)
                    .Columns.Add("From", (tempWdth * 20 \ 100), HorizontalAlignment.Left)
                    .Columns.Add("Date", (tempWdth * 15 \ 100), HorizontalAlignment.Left)
                    .Columns.Add("Type", (tempWdth * 35 \ 100), HorizontalAlignment.Left)
                    .Columns.Add("Detail", (tempWdth * 30 \ 100), HorizontalAlignment.Left)
                    .Columns.Add("touserid", (tempWdth * 0), HorizontalAlignment.Left)
                    .LabelWrap = True

                ' The duplicate check runs only when the columns already exist; on the very first
                ' call the list is empty anyway.
                ElseIf .Items.Count > 0 Then
                    Dim listitem As ListViewItem = .FindItemWithText(TransactionID, False, 0, False)
                    If Not listitem Is Nothing Then
                        Exit Function
                    End If
                End If
                Dim lvi(1) As ListViewItem
                lvi(0) = .Items.Add(TransactionID)
                lvi(0).SubItems.Add(from)
                lvi(0).SubItems.Add(vDATE)
                ' SUBJECT fills the "Type" column and DETAIL fills "Detail", following the column
                ' order above.
                lvi(0).SubItems.Add([SUBJECT])
                lvi(0).SubItems.Add(DETAIL)
                lvi(0).SubItems.Add(UserID)
                lvi(0).ListView.Invalidate(lvi(0).Bounds)
                lvi(0).ListView.Update()
                .View = View.Details

            End With
            Return True
        Catch ex As Exception
            Return False
        End Try



    End Function

    ''' <summary>
    ''' Makes a value usable inside a single-quoted DataTable.Select literal by doubling quotes, so
    ''' A'B becomes A''B. Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Shows an alert without blocking the caller. The message travels to ProcessAlert through the
    ''' thread's Name, and the thread is a low-priority background thread, so it does not keep the
    ''' process alive.
    ''' </summary>
    Private Sub Thread_Process_Alert(ByVal Message As String)
        Try
            Dim th As Thread
            th = New Thread(AddressOf ProcessAlert)
            th.Priority = ThreadPriority.Lowest
            th.IsBackground = True
            th.Name = Message
            th.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs on the alert thread. ShowDialog gives that thread its own message loop for frmProcess,
    ''' which receives the message through Tag.
    ''' </summary>
    Private Sub ProcessAlert()
        Dim df As New frmProcess
        df.Tag = Threading.Thread.CurrentThread.Name
        With df
            ' Places the form at the bottom-right above the taskbar. With a 1080-pixel screen, a
            ' 1040-pixel working area and a 200-pixel form, y = 1080 - 40 - 200 = 840.
            .DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - df.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - df.Height)
        End With
        Try
            df.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' All incoming chat messages are passed unchanged to ManageMessage, together with the sender
    ''' object.
    ''' </summary>
    Private Sub xmpp_Message(ByVal Sender As Object, ByVal msg As Message)
        ManageMessage(Sender, msg)

    End Sub

    
End Class
