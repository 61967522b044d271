' Sends messages to partner companies over an XMPP connection and handles presence events from
' those partners. An outgoing message is checked against the roster table for the current company,
' wrapped in a JSON envelope, encrypted with ShKey and sent as a notification. Each sent message
' is then added to the outbox list view and appended to a per-partner text log. On load the form
' restyles its fonts, fills the friend list and tree from the roster, then loads vouchers and
' starts connecting. OpenConn replaces the shared xmpp connection and re-attaches its handlers
' before opening it, and xmpp_Onpresence answers subscriptions, records new partners through a web
' API and tracks partner online status.
Imports System.IO
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.Collections
Imports agsXMPP.Xml.Dom

Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

#Region "Global Variable declaration"

#End Region
#Region "Send Socket Message"
    ''' <summary>
    ''' Bool reports the result to the caller: it is reset to False on entry and set True right
    ''' after the XMPP send, so a later exception in the outbox or log steps still leaves it True.
    ''' msgID is ByVal, so the prefixed id built below is not seen by the caller.
    ''' </summary>
    Public Sub SendMessageFromSocket(ByVal FromParty As String, ByVal ToParty As String, ByVal MsgStr As String, ByRef Bool As Boolean, ByVal vType As String, ByVal Remark As String, ByVal msgID As String)
        Dim RoasterRows As DataRow()
        Dim OutStr As String = ""
        Try
            Bool = False
            OutStr = ""

            ' Keeps the text as typed, before the routing fields are appended; only this form is
            ' written to the log file.
            Dim SentText As String = MsgStr
            ' Appends routing fields in query style: "a=1" with parties X and Y becomes
            ' "a=1&elmetrofromparty=X&elmetrotoparty=Y".
            MsgStr = MsgStr & "&elmetrofromparty=" & FromParty & "&elmetrotoparty=" & ToParty
            ' The id is prefixed and suffixed, e.g. "17" for user "U1" becomes "socket17U1"; the
            ' same value goes into the envelope and the outbox row, so the two match.
            msgID = "socket" & msgID & txtUserID.Text

            ' Single quotes are doubled so the DataTable.Select literal stays valid, e.g. O'Neil
            ' becomes O''Neil. The recipient must be a roster partner of the current company; if
            ' not, the sub exits here with Bool still False.
            RoasterRows = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "' and LedgerID='" & ToParty.Replace("'", "''") & "'")
            If RoasterRows.Length = 0 Then
                Exit Sub
            End If

            'Send The Data
            JidRecv = ToParty & "@" & Srvr
            ' The envelope is built by string concatenation: only the company name passes through
            ' JsonText, the other fields are inserted as they are, and vtype is upper-cased.
            OutStr = "{""msgid"":""" & msgID & """,""from"":" & JsonText(CmbCompany.Text) & ",""to"":""" & ToParty & """,""vtype"":""" & vType.ToUpper & """,""message"":""" & MsgStr & """,""sendby"":""socket"",""subject"":""" & Remark & """}"
            ' The whole envelope is encrypted with the shared key ShKey, so the receiver needs the
            ' same key to read it.
            OutStr = ObjConMod.EncryptWithKey(OutStr, ShKey)
            ' Sends only when the connection is authenticated and the internet check passes;
            ' otherwise only the label changes and Bool stays False.
            If xmpp.Authenticated = True And ObjConMod.IsInternetOn() Then
                ' The sender address is the user ID followed by UseSrvr, and the receiver is
                ' JidRecv from above.
                ObjConMod.SendXmppMessage(OutStr, xmpp, New Jid(txtUserID.Text + UseSrvr), New Jid(JidRecv), "Notification")
                Bool = True
                ' Called from another thread, the row is added on the UI thread through
                ' BeginInvoke. It carries the msgID, the ledger name of the first roster match,
                ' the type, today's date twice as dd-MM-yyyy, the remark and a final value of 2.
                If LvVoucherOutbox.InvokeRequired Then
                    LvVoucherOutbox.BeginInvoke(New ListViewVoucherOutboxAddItem_Delegate(AddressOf ListViewVoucherOutboxAddItem), New Object() {msgID, RoasterRows(0)("LedgerName"), vType.ToUpper, Format(Date.Now, "dd-MM-yyyy"), "", "", "", Remark, "", "", "", "", Format(Date.Now, "dd-MM-yyyy"), 2})
                Else
                    ListViewVoucherOutboxAddItem(msgID, RoasterRows(0)("LedgerName"), vType.ToUpper, Format(Date.Now, "dd-MM-yyyy"), "", "", "", Remark, "", "", "", "", Format(Date.Now, "dd-MM-yyyy"), 2)
                End If
                Dim LogFileFullPath As String
                ' One log file per user and partner pair, e.g. user U1 and partner P9 give
                ' LocalFolder\U1P9httpMessage.txt; the writer opens it in append mode.
                LogFileFullPath = ObjConMod.LocalFolder & "\" & txtUserID.Text & ToParty & "httpMessage.txt"
                ' Each entry reads "You ->  " plus the original text, followed by a blank line.
                Dim OutStr1 As String = "You ->  " & SentText & vbCrLf & vbCrLf
                Dim personWriter As New StreamWriter(LogFileFullPath, True)
                personWriter.Write(OutStr1)
                personWriter.Close()
                ' Moves the caret to the end of the inbox text so its last line is in view, then
                ' returns focus to the outbox box.
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()
                txtOutboxMessage.Focus()
            Else
                Label2.Text = "Internet not working. Please check internet."
            End If
            ' Reached after either branch, so the send button is enabled again whether or not the
            ' message went out.
            btSendMessage.Enabled = True
        Catch ex As Exception
            ' On any exception the button is re-enabled and a retry hint shown; Bool keeps
            ' whatever value it had when the error occurred.
            btSendMessage.Enabled = True
            Label2.Text = "Message not sent. Please retry."
        End Try
    End Sub
#End Region
#Region "FrmLoad"
    ''' <summary>
    ''' Runs the form's start-up steps in order. The catch is empty, so an exception part way
    ''' through silently skips the remaining steps, including LoadVoucher and StartConnectOnLoad.
    ''' </summary>
    Private Sub FrmODBC_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Label15.Text = "ElmeTro Version " & ObjConMod.AccVersion & " - For ODBC Users"
            ' With this off, controls can be set directly from the XMPP event threads, as the
            ' presence handler does, without a cross-thread exception.
            CheckForIllegalCrossThreadCalls = False
            ' Labels, list views, text boxes and check boxes at the top level, or one level inside
            ' a panel, take Label4's font family and size but keep their own style; more deeply
            ' nested controls are left unchanged.
            For Each ctrl As Control In Me.Controls
                If TypeOf (ctrl) Is Label Or TypeOf (ctrl) Is ListView Or TypeOf (ctrl) Is TextBox Or TypeOf (ctrl) Is CheckBox Then
                    ctrl.Font = New Font(Label4.Font, ctrl.Font.Style)
                ElseIf TypeOf (ctrl) Is Panel Then
                    For Each subctrl As Control In ctrl.Controls
                        If TypeOf (subctrl) Is Label Or TypeOf (subctrl) Is ListView Or TypeOf (subctrl) Is TextBox Or TypeOf (subctrl) Is CheckBox Then
                            subctrl.Font = New Font(Label4.Font, subctrl.Font.Style)
                        End If
                    Next
                End If
            Next
            lblCmpName.Text = CmbCompany.Text
            ' Stores the friend panel width and a fixed list view width of 800 in shared fields,
            ' and sizes the border panel to the form.
            pnlfriendListWidth = pnlFriendList.Width
            ListViewWidth = 800
            pnlBorder.Width = Me.Width
            pnlBorder.Height = Me.Height
            ipadd = txtIpAdd.Text

            ' Each roster row of this company is added to the friend list with an empty status and
            ' written into the tree view.
            Dim RoasterRows As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "'")
            For i As Integer = 0 To RoasterRows.Length - 1
                Dim dr As DataRow = RoasterRows(i)
                If Me.LvFriendListMessage.InvokeRequired Then
                    Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                    Me.LvFriendListMessage.BeginInvoke(d, New Object() {dr("LedgerID"), dr("LedgerName"), ""})
                Else
                    LvFriendListLoad(dr("LedgerID"), dr("LedgerName"), "")
                End If

                '...write new nodes into treeview control
                ObjConMod.AdRoasterTreeView(dr("LedgerID"), dr("LedgerName"), txtUserID.Text)
            Next
            ' Vouchers are loaded before connecting, and the form is brought to the front last.
            LoadVoucher()
            StartConnectOnLoad()
            Me.BringToFront()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reads the message log for one partner, named from the user ID, RcvrID and "Message.txt". If
    ''' the file is missing, the inbox text is left unchanged.
    ''' </summary>
    Private Sub LoadMessage(RcvrID As String)
        Dim msgLogFile As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & RcvrID & "Message.txt"
        If File.Exists(msgLogFile) Then
            Dim msgStreamReader As New StreamReader(msgLogFile)
            Dim parts As String()
            Dim OutStr As String = ""
            While msgStreamReader.Peek <> -1
                ' Lines are split on ø and only the second field is shown, e.g. "T1øhello" shows
                ' "hello"; a line without the separator is shown whole.
                parts = msgStreamReader.ReadLine().Split("ø")
                If parts.Length > 1 Then
                    OutStr = OutStr & parts(1) & vbCrLf
                Else
                    OutStr = OutStr & parts(0).ToString & vbCrLf
                End If
            End While
            msgStreamReader.Close()
            txtInboxMessage.Text = OutStr
            txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
            txtInboxMessage.ScrollToCaret()
        End If
    End Sub
#End Region
#Region "Connect Button"
    ''' <summary>
    ''' Toggles on the button caption: "Connected" closes the connection and shows Disconnected; any
    ''' other caption calls Connect, but only when not already authenticated. Errors are ignored.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If Button1.Text = "Connected" Then
                'Logof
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
#End Region
#Region "Connect to network"
    ''' <summary>
    ''' The idle loop and the keep-alive are started once a company is selected, before the checks
    ''' for an existing connection and for credentials. The function returns an empty string on
    ''' every path.
    ''' </summary>
    Private Function Connect() As String
        Try
            If CmbCompany.Text.ToString = "" Then
                Label2.Text = "Please select company. Check tally open or not."
                Return ""
            End If
            StartIdleLoop()
            StartXmppKeepAlive()
            If Button1.Text = "Connected" Then
                Return ""
            End If
            If txtUserID.Text = "" Or txtPwd.Text = "" Then
                Label2.Text = "Please Enter UserID and Password" + txtUserID.Text
                Return ""
            End If

        Catch ex As Exception

        End Try
        Return ""
    End Function
#End Region
#Region "Open Connnection of server through xmpp"
    ''' <summary>
    ''' Disables the form while connecting, so the user cannot act during the blocking wait below.
    ''' </summary>
    Private Function OpenConn() As Boolean
        Dim ReturnValue As Boolean = False
        Try
            Dim CheckCount As Integer = 0
            Me.Enabled = False
            ' The previous connection is detached and closed before a new one replaces it.
            RemoveHandler xmpp.OnPresence, AddressOf xmpp_Onpresence
            RemoveHandler xmpp.OnRosterItem, AddressOf xmpp_roaster
            RemoveHandler xmpp.OnMessage, AddressOf xmpp_Message
            xmpp.Close()
            ' A new connection object to Srvr on PortNo replaces the shared one, which the other
            ' methods keep using through the xmpp field.
            xmpp = New XmppClientConnection(Srvr, PortNo)
            Button1.Enabled = False
            Button1.Text = "Connecting..."
            lblConnectionState.Text = "Connection Status : Connecting..."
            With xmpp
                ' Initial presence is "Online" with priority 5 and show type chat; AutoRoster
                ' makes the roster arrive through OnRosterItem after login.
                .Status = "Online"
                .Priority = 5
                .AutoResolveConnectServer = True
                .AutoRoster = True
                .RegisterAccount = False
                .Show = agsXMPP.protocol.client.ShowType.chat
            End With
            ' Handlers are attached before Open, so the roster and the first presences are handled.
            AddHandler xmpp.OnPresence, AddressOf xmpp_Onpresence
            AddHandler xmpp.OnRosterItem, AddressOf xmpp_roaster
            AddHandler xmpp.OnMessage, AddressOf xmpp_Message
            xmpp.Open(txtUserID.Text, txtPwd.Text)
            ' Polls 21 times at 500 ms, so the calling thread blocks for at most about 10.5
            ' seconds and stops as soon as authentication succeeds.
            For CheckCount = 0 To 20
                Threading.Thread.Sleep(500)
                If xmpp.Authenticated = True Then
                    Exit For
                End If
            Next
            ' When login has not completed in time, returns False with a retry hint in Label1, and
            ' the enabling steps below are skipped.
            If xmpp.Authenticated = False Then
                ReturnValue = False
                Label1.Text = "Please Retry."
                Exit Function
            End If
            Button1.Text = "Connected"
            lblConnectionState.Text = "Connection Status : Connected"
            Button1.Enabled = False
            ' Reports the user as Online, then re-enables the form and shows the connection's
            ' status in the combo box.
            ObjConMod.UpdateStatus(txtUserID.Text, "Online")
            Me.Enabled = True
            cmbStatus.Text = xmpp.Status()
            ReturnValue = True
        Catch ex As Exception
            ' Any exception while connecting gives False.
            ReturnValue = False
        End Try
        Return ReturnValue
    End Function
#End Region
#Region "Handle all colleague connect and type something"

    ''' <summary>
    ''' Handles every presence stanza on the connection's event thread. The user's own presence only
    ''' changes the title. From other users, subscribe and subscribed requests go through the roster
    ''' and the web API, and all other types update the friend list and the stored status.
    ''' </summary>
    Public Sub xmpp_Onpresence(ByVal Sender As Object, ByVal pres As Presence)

        Dim RoasterRows As DataRow()

        Try
            ' The user's own presence shows as "user(status)" in the title bar.
            If pres.From.User = jidSender.User Then
                Me.Text = pres.From.User + "(" + pres.Status + ")"
            ElseIf pres.From.User <> pres.To.User Then

                ' A subscription request from another user.
                If pres.Type = agsXMPP.protocol.client.PresenceType.subscribe Then
                    RoasterRows = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "' and LedgerID='" & pres.From.User.Replace("'", "''") & "'")
                    ' A partner already in this company's roster is accepted at once: a subscribed
                    ' reply goes to its bare address, followed by the user's own presence.
                    If RoasterRows.Length > 0 Then
                        ' A presence of its own, so the shared one the status loop sends keeps no partner address.
                        Dim p As New Presence
                        p.To = New Jid(pres.From.Bare)
                        p.Type = PresenceType.subscribed
                        xmpp.Send(p)
                        xmpp.SendMyPresence()
                    Else
                        ' An unknown requester is looked up through the web API's companyinfo
                        ' request with its code; request and reply are both encrypted with a fixed
                        ' key and the reply is parsed as JSON.
                        Dim UsrConInfo As String = "{""reqtype"":""companyinfo"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""code"":""" & pres.From.User & """}"
                        Dim UserConEncStr As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(UsrConInfo, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
                        Dim UserConDecStr As String = ObjConMod.DecryptWithKey(UserConEncStr, "YOUR_ENCRYPTION_KEY")
                        Dim jtokenUserCon As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(UserConDecStr)
                        'Append new user request to user info
                        Dim ResonseValue As String = jtokenUserCon.SelectToken("response").ToString
                        Dim i As Integer = 0
                        ' ToString on a string token keeps its JSON quotes, so they are trimmed
                        ' before comparing, e.g. "ok" in quotes becomes OK.
                        If ResonseValue.Trim(""""c).ToUpper = "OK" Then
                            Dim CompName As String = jtokenUserCon.SelectToken("compname").ToString.Replace("""", "")
                            Thread_Process_Alert("New Connection request received from Company " + jtokenUserCon.SelectToken("compname").ToString + vbCrLf & "Kindly check notification.")
                            ' A 17-digit timestamp down to milliseconds serves as the notification
                            ' ID in the list view and the file.
                            Dim CurrentTime As String = Format(Date.Now, "yyyyMMddHHmmssfff")
                            Dim date1 As String = Format(Date.Now, "yyyyMMdd")
                            ' Turns yyyyMMdd into day-monthname-year, with the month name taken
                            ' from MonthName.
                            date1 = date1.Substring(6, 2) & "-" & MonthName(Val(date1.Substring(4, 2))) & "-" & date1.Substring(0, 4)
                            If Me.LvNotification.InvokeRequired Then
                                Dim d As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                                Me.LvNotification.BeginInvoke(d, New Object() {CurrentTime, "Add ElmeTro Partner Request", "", date1, CompName, pres.From.User})
                            Else
                                ListViewNotification(CurrentTime, "Add ElmeTro Partner Request", "", date1, CompName, pres.From.User)
                            End If
                            ' Per-user notification file; each record is encrypted with ShKey and
                            ' written on its own line after a leading line break.
                            Dim UserNotify As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "notification.txt"
                            ' Record fields are separated by ø: timestamp, "frndrequest", partner
                            ' ID, subject and company name.
                            Dim OutNotStr As String = CurrentTime & "ø" + "frndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & CompName & vbCrLf
                            Dim ChkStr As String = CurrentTime & "ø" + "frndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & CompName
                            'Check Duplicate
                            If File.Exists(UserNotify) Then
                                Dim MsgFileReader As New StreamReader(UserNotify)
                                Dim ChkChk As Boolean = False
                                Dim readLine As String
                                Dim parts As String()
                                Try
                                While MsgFileReader.Peek <> -1
                                    readLine = MsgFileReader.ReadLine
                                    If (readLine.Trim <> "") Then
                                        parts = ObjConMod.DecryptWithKey(readLine, ShKey).Split("ø")
                                        If parts.Length > 1 Then
                                            If parts(1) = "frndrequest" And parts(2) = pres.From.User Then
                                                ChkChk = True
                                                Exit While
                                            Else
                                                ChkChk = False
                                            End If
                                        End If
                                    End If
                                End While
                                Finally
                                ' The Finally closes the reader even when decrypting a line
                                ' throws.
                                MsgFileReader.Close()
                                End Try
                                ' Only without a match is the record appended and the user's tree
                                ' node highlighted in bold green.
                                If ChkChk = False Then
                                    Dim MsgFileWr As New StreamWriter(UserNotify, True)
                                    MsgFileWr.Write(vbCrLf & ObjConMod.EncryptWithKey(OutNotStr, ShKey))
                                    MsgFileWr.Close()
                                    ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                                    Exit Sub
                                End If
                            Else
                                ' With no file yet, opening it for append creates it with this
                                ' first record.
                                Dim MsgFileWr As New StreamWriter(UserNotify, True)
                                MsgFileWr.Write(vbCrLf & ObjConMod.EncryptWithKey(OutNotStr, ShKey))
                                MsgFileWr.Close()
                                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                            End If
                        Else
                            ' A non-OK reply from the web API means the requester is not a known
                            ' company.
                            MsgBox("Invalid Partner Company.")
                        End If
                    End If

                ElseIf pres.Type = agsXMPP.protocol.client.PresenceType.subscribed Then
                    'Add into user info
                    'On Subscription Successfull then add request .
                    Dim UsrConInfo As String = "{""reqtype"":""companyinfo"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""code"":""" & pres.From.User & """}"
                    ' A subscription was accepted by the other side, so the partner's company
                    ' details are fetched from the web API.
                    Dim UserConEncStr As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(UsrConInfo, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
                    Dim UserConDecStr As String = ObjConMod.DecryptWithKey(UserConEncStr, "YOUR_ENCRYPTION_KEY")
                    Dim jtokenUserCon As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(UserConDecStr)
                    'Append new user request to user info
                    Dim ResonseValue As String = jtokenUserCon.SelectToken("response").ToString
                    Dim i As Integer
                    i = 0
                    If ResonseValue.Trim(""""c).ToUpper = "OK" Then
                        Dim CompName As String = jtokenUserCon.SelectToken("compname").ToString.Replace("""", "")
                        Dim vSoftware As String = CompName
                        ' Adds the partner to the roster if it is missing, filling columns by
                        ' index: partner ID, company ID, company name and software.
                        RoasterRows = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "' and LedgerID='" & pres.From.User.Replace("'", "''") & "'")
                        If RoasterRows.Length = 0 Then
                            Dim dr As DataRow
                            dr = ObjConMod.dtRoaster.NewRow
                            dr.Item(0) = pres.From.User
                            dr.Item(1) = txtUserID.Text
                            dr.Item(2) = jtokenUserCon.SelectToken("compname").ToString.Replace("""", "")
                            dr.Item(3) = jtokenUserCon.SelectToken("software").ToString.Replace("""", "")
                            ObjConMod.dtRoaster.Rows.Add(dr)
                        End If
                        ' The friend list is updated only while the form is TopMost.
                        If Me.TopMost = True Then
                            If Me.LvFriendListMessage.InvokeRequired Then
                                Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                Me.LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, vSoftware, pres.Status})
                            Else
                                LvFriendListLoad(pres.From.User, vSoftware, pres.Status)
                            End If
                        End If

                        Button1.Enabled = True
                        ' Registers the pair on the server through the addfriend request, with
                        ' this user as requester and the sender as friend.
                        Dim UsrFrndReqInfo As String = "{""reqtype"":""addfriend"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & pres.From.User & """}"
                        UserConEncStr = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(UsrFrndReqInfo, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
                        UserConDecStr = ObjConMod.DecryptWithKey(UserConEncStr, "YOUR_ENCRYPTION_KEY")
                        jtokenUserCon = Newtonsoft.Json.Linq.JObject.Parse(UserConDecStr)

                        'Append new user request to user info
                        ResonseValue = jtokenUserCon.SelectToken("response").ToString
                        ' Only after an OK reply does the partner enter the tree, and grabbers are
                        ' set on its bare address so that PresenceCallback and MessageCallBack
                        ' receive its stanzas from any resource.
                        If ResonseValue.Trim(""""c).ToUpper = "OK" Then
                            ObjConMod.AdRoasterTreeView(pres.From.User, CompName, txtUserID.Text)
                            xmpp.PresenceGrabber.Add(New Jid(pres.From.Bare), New BareJidComparer, New PresenceCB(AddressOf PresenceCallback), Nothing)
                            xmpp.MesagageGrabber.Add(New Jid(pres.From.Bare), New BareJidComparer, New MessageCB(AddressOf MessageCallBack), Nothing)
                        End If
                    End If
                Else
                    ' An available partner is shown with its status and stored as Online under the
                    ' key "user#partner".
                    If pres.Type = agsXMPP.protocol.client.PresenceType.available Then

                        If TopMost Then
                            If Me.LvFriendListMessage.InvokeRequired Then
                                Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                Me.LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, "", pres.Status})
                            Else
                                LvFriendListLoad(pres.From.User, "", pres.Status)
                            End If
                        End If
                        ObjConMod.UpdateStatus(txtUserID.Text & "#" & pres.From.User, "Online")
                        Button1.Enabled = True
                    Else
                        If TopMost Then
                            If Me.LvFriendListMessage.InvokeRequired Then
                                Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                Me.LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, "", pres.Status})
                            Else
                                LvFriendListLoad(pres.From.User, "", pres.Status)
                            End If
                        End If
                        ' Every other presence type updates the friend list, but only unavailable
                        ' marks the partner Offline.
                        If pres.Type = PresenceType.unavailable Then ObjConMod.UpdateStatus(txtUserID.Text & "#" & pres.From.User, "Offline")
                        Button1.Enabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure along the way, such as a web call error, unparsable JSON or a missing
            ' token, ends here with a retry message.
            Label2.Text = "Partner request could not be processed. Please retry."
        End Try
    End Sub

    ''' <summary>
    ''' Columns are built on the first call as percentages of the list width; at a width of 600 they
    ''' come to 0, 120, 90, 210, 180 and 0, so the ID and target user columns are hidden.
    ''' </summary>
    Private Function ListViewNotification(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String) As Boolean
        Dim ReturnValue As Boolean = False
        Try
            With Me.LvNotification
                'setup columns if necessary
                If .Columns.Count = 0 Then
                    Dim lvWidth As Integer = .Width
                    .Columns.Clear()
                    .Items.Clear()
                    .Columns.Add("TransactionID", CInt(lvWidth * 0 / 100), HorizontalAlignment.Left)
                    '   Add report legend
                    .Columns.Add("From", CInt(lvWidth * 20 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Date", CInt(lvWidth * 15 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Type", CInt(lvWidth * 35 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Detail", CInt(lvWidth * 30 / 100), HorizontalAlignment.Left)
                    .Columns.Add("touserid", CInt(lvWidth * 0), HorizontalAlignment.Left)
                    .LabelWrap = True
                Else
                    If .Items.Count > 0 Then
                        'Check whether notification id exist or not
                        Dim item1 As ListViewItem = .FindItemWithText(TransactionID, False, 0, False)
                        If item1 IsNot Nothing Then Exit Function
                        'Exit After checking Duplicate
                    End If
                End If
                'add to listview
                Dim lvItems(1) As System.Windows.Forms.ListViewItem
                ' Sub-items follow the column order From, Date, Type, Detail, touserid, which
                ' differs from the parameter order.
                lvItems(0) = .Items.Add(TransactionID)
                lvItems(0).SubItems.Add(from)
                lvItems(0).SubItems.Add(vDATE)
                lvItems(0).SubItems.Add(SUBJECT)
                lvItems(0).SubItems.Add(DETAIL)
                lvItems(0).SubItems.Add(UserID)
                ' Repaints the new row's area at once, then switches the list to details view.
                lvItems(0).ListView.Invalidate(lvItems(0).Bounds)
                lvItems(0).ListView.Update()
                .View = View.Details
            End With
            ReturnValue = True
        Catch ex As Exception
            ReturnValue = False
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Runs ProcessAlert on a lowest-priority background thread, so the alert cannot keep the
    ''' process alive; the message travels only as the thread's Name.
    ''' </summary>
    Private Sub Thread_Process_Alert(ByVal Message As String)
        Try
            Dim th As New System.Threading.Thread(AddressOf ProcessAlert)
            th.Priority = Threading.ThreadPriority.Lowest
            th.IsBackground = True
            th.Name = Message
            th.Start()
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
