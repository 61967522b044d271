Imports agsXMPP.protocol.client
Imports agsXMPP
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Threading

Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends a message to a roster partner over XMPP and records it in the voucher outbox and a
    ''' local history file. Bool is the only result the caller sees: it is True once the message is
    ''' handed to SendXmppMessage and False on every exit before that.
    ''' </summary>
    Public Sub SendMessageFromSocket(ByVal FromParty As String, ByVal ToParty As String, ByVal MsgStr As String, ByRef Bool As Boolean, ByVal vType As String, ByVal Remark As String, ByVal msgID As String)
        Try
            ' Reset first so that an early exit or an exception before the send leaves the
            ' caller's flag False.
            Bool = False
            Dim tempjson As String = ""

            Dim SentText As String = MsgStr
            ' Both parties are appended in query-string form, so a MsgStr of a=1 from x to y
            ' becomes a=1&elmetrofromparty=x&elmetrotoparty=y. SentText keeps the text without
            ' these fields for the history file.
            MsgStr = MsgStr & "&elmetrofromparty=" & FromParty & "&elmetrotoparty=" & ToParty
            ' msgID is passed ByVal, so only the local copy changes. For example, 123 sent by user
            ' abc becomes socket123abc, which is used both in the payload and as the outbox row
            ' ID.
            msgID = "socket" & msgID & txtUserID.Text
            Dim dr() As DataRow
            ' Only partners with a roster row under the user's own ID can receive a message. For
            ' anyone else the method exits with Bool still False.
            dr = ObjConMod.dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerID='" & EscapeFilterValue(ToParty) & "'")
            If dr.Length = 0 Then
                Exit Sub
            End If
            ' JidRecv is a shared field that SendMessage also sets. Srvr is joined with "@", while
            ' UseSrvr is appended to the sender ID without one.
            JidRecv = ToParty & "@" & Srvr
            ' The payload adds sendby and subject fields that the chat path does not send. vtype
            ' is upper-cased here and again in the outbox row.
            tempjson = "{""msgid"":""" & msgID & """,""from"":" & Newtonsoft.Json.JsonConvert.ToString(CmbCompany.Text) & ",""to"":""" & ToParty & """,""vtype"":""" & vType.ToUpper & """,""message"":""" & MsgStr & """,""sendby"":""" & "socket" & """,""subject"":""" & Remark & """}"

            ' The payload is always encrypted with ShKey, whereas SendMessage skips encryption for
            ' numeric recipient IDs.
            tempjson = ObjConMod.EncryptWithKey(tempjson, ShKey)

            ' And evaluates both checks, so IsInternetOn runs even when the connection is not
            ' authenticated.
            If xmpp.Authenticated = True And ObjConMod.IsInternetOn = True Then
                ObjConMod.SendXmppMessage(tempjson, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                Bool = True
                If LvVoucherOutbox.InvokeRequired Then
                    ' The outbox row takes 14 values: the partner name from the roster's
                    ' LedgerName column, today's date in dd-MM-yyyy form twice, and the integer 2
                    ' last. BeginInvoke queues the row on the UI thread when the caller runs on
                    ' another thread.
                    LvVoucherOutbox.BeginInvoke(New ListViewVoucherOutboxAddItem_Delegate(AddressOf ListViewVoucherOutboxAddItem), New Object() {msgID, dr(0)("LedgerName"), vType.ToUpper, Format(Date.Now, "dd-MM-yyyy"), "", "", "", Remark, "", "", "", "", Format(Date.Now, "dd-MM-yyyy"), 2})
                Else
                    ListViewVoucherOutboxAddItem(msgID, dr(0)("LedgerName"), vType.ToUpper, Format(Date.Now, "dd-MM-yyyy"), "", "", "", Remark, "", "", "", "", Format(Date.Now, "dd-MM-yyyy"), 2)
                End If
                ' The file name ends in httpMessage.txt, for example abcxyzhttpMessage.txt for abc
                ' and xyz. LoadMessage reads only the Message.txt file, so this history is not
                ' shown in the chat pane.
                Dim path As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & ToParty & "httpMessage.txt"

                Dim strdetail As String = "You ->  " & SentText & vbCrLf & vbCrLf
                ' The file is opened in append mode and receives the typed text followed by a
                ' blank line.
                Dim objWriter1 As New System.IO.StreamWriter(path, True)
                objWriter1.Write(strdetail)
                objWriter1.Close()
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()
                txtOutboxMessage.Focus()
            Else
                Label2.Text = "Internet not working. Please check internet."
            End If
            ' The send button is re-enabled on both branches, whether or not the message was sent.
            btSendMessage.Enabled = True
        Catch ex As Exception

        End Try
    End Sub



    ''' <summary>
    ''' On load the form applies fonts, sizes its panels, fills the friend list and tree from the
    ''' roster, loads vouchers, and then starts the connection. The roster must therefore already be
    ''' filled before the form loads.
    ''' </summary>
    Private Sub FrmURL_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            Label15.Text = "ElmeTro Version " & AccVersion & " - For URL/HTTP Post Users"
            ' This turns off the cross-thread check, so XMPP callbacks that touch controls
            ' directly do not throw.
            Control.CheckForIllegalCrossThreadCalls = False

            ' Labels, list views, text boxes and check boxes get Label4's font family and size but
            ' keep their own style. This reaches the form's direct children and one level of
            ' children inside panels only.
            For Each frm As Control In Me.Controls
                If TypeOf frm Is Label Or TypeOf frm Is ListView Or TypeOf frm Is TextBox Or TypeOf frm Is CheckBox Then
                    frm.Font = New Font(Label4.Font, frm.Font.Style)
                Else
                    If TypeOf frm Is Panel Then
                        For Each frmChild As Control In frm.Controls
                            If TypeOf frmChild Is Label Or TypeOf frmChild Is ListView Or TypeOf frmChild Is TextBox Or TypeOf frmChild Is CheckBox Then
                                frmChild.Font = New Font(Label4.Font, frmChild.Font.Style)
                            End If
                        Next
                    End If
                End If
            Next

            lblCmpName.Text = CmbCompany.Text
            ' The friend list's width at load is captured here. OpenSelectedPartnerChat subtracts
            ' this value when it hands the width over to the chat panels.
            pnlfriendListWidth = pnlFriendList.Width
            ListViewWidth = 800
            pnlBorder.Width = Me.Width
            pnlBorder.Height = Me.Height
            ipadd = txtIpAdd.Text

            Dim dr() As DataRow
            ' Every roster row for the user's own ID goes to the friend list with an empty
            ' presence and to the tree. Live presence fills in the status later.
            dr = ObjConMod.dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "'")
            For I As Integer = 0 To dr.Length - 1
                If LvFriendListMessage.InvokeRequired Then
                    Dim x As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                    LvFriendListMessage.BeginInvoke(x, dr(I)("LedgerID"), dr(I)("LedgerName"), "")
                Else
                    LvFriendListLoad(dr(I)("LedgerID"), dr(I)("LedgerName"), "")
                End If
                ObjConMod.AdRoasterTreeView(dr(I)("LedgerID"), dr(I)("LedgerName"), txtUserID.Text)
            Next
            LoadVoucher()
            Call StartConnectOnLoad()

            Me.BringToFront()


        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Fills the chat pane from ownID+partnerID+Message.txt. When no file exists the pane is left
    ''' as is; OpenSelectedPartnerChat has already cleared it.
    ''' </summary>
    Private Sub LoadMessage(ByVal RcvrID As String)
        Dim filepath As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & RcvrID & "Message.txt"
        If System.IO.File.Exists(filepath) Then
            Dim lineOfText As String
            Dim objReader As New System.IO.StreamReader(filepath)
            lineOfText = ""
            Do While objReader.Peek() <> -1
                Dim spArr() As String
                ' Lines holding a 'ø' show only their second field, so 123øHello shows Hello.
                ' Plain lines such as the "You ->" entries show whole, and blank lines are kept as
                ' blank.
                spArr = objReader.ReadLine.Split("ø")
                If spArr.Length > 1 Then
                    lineOfText = lineOfText & spArr(1) & vbCrLf
                Else
                    lineOfText = lineOfText & spArr(0).ToString & vbCrLf
                End If
            Loop
            objReader.Close()
            txtInboxMessage.Text = lineOfText
            txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
            txtInboxMessage.ScrollToCaret()
        End If
    End Sub
    ''' <summary>
    ''' The button's caption doubles as the state flag. Connected closes the session; any other
    ''' caption connects, but only when the connection is not already authenticated.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If Button1.Text = "Connected" Then
                xmpp.Close()
                Button1.Text = "Disconnected"
                lblConnectionState.Text = "Connection Status : Disconnected"
            Else
                If xmpp.Authenticated = False Then Call Connect()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string on every path. The idle loop and keep-alive start before the company
    ''' check is passed and before the credential check runs.
    ''' </summary>
    Private Function Connect() As String
        Try
            If CmbCompany.Text.ToString = "" Then
                Label2.Text = "Please select company. Check tally open or not."
                Return ""
            End If
            Call StartIdleLoop()
            Call StartXmppKeepAlive()
            ' An already connected session returns here, after the two loops have been started.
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
    ''' Replaces the XMPP connection with a new one and waits for authentication, returning True
    ''' only when authenticated. The form is disabled while it waits.
    ''' </summary>
    Private Function OpenConn() As Boolean
        Dim Sucess As Boolean = False
        Dim atmpt As Integer = 0
        Try
            atmpt = 0
            Me.Enabled = False
            ' The previous connection is detached and closed before a new one replaces it.
            RemoveHandler xmpp.OnPresence, AddressOf xmpp_Onpresence
            ' The old handlers are removed before the object is replaced, so events from the
            ' closed connection no longer reach this form.
            RemoveHandler xmpp.OnRosterItem, AddressOf xmpp_roaster
            RemoveHandler xmpp.OnMessage, AddressOf xmpp_Message
            xmpp.Close()
            ' A fresh connection object is built from Srvr and PortNo each time rather than
            ' reusing the previous one.
            xmpp = New XmppClientConnection(Srvr, PortNo)
            Button1.Enabled = False
            Button1.Text = "Connecting..."
            lblConnectionState.Text = "Connection Status : Connecting..."
            With xmpp
                .Status = "Online"
                .Priority = 5
                ' AutoRoster requests the roster after login, so OnRosterItem fires.
                ' RegisterAccount False means the login uses an existing account.
                .AutoResolveConnectServer = True
                .AutoRoster = True
                .RegisterAccount = False
                .Show = ShowType.chat
            End With

            ' Handlers are attached before Open, so the roster and the first presences are handled.
            AddHandler xmpp.OnPresence, AddressOf xmpp_Onpresence
            AddHandler xmpp.OnRosterItem, AddressOf xmpp_roaster
            AddHandler xmpp.OnMessage, AddressOf xmpp_Message
            xmpp.Open(txtUserID.Text, txtPwd.Text)
            atmpt = 0
            ' Authentication is polled every 500 ms. atmpt runs from 1 to 21, so the wait lasts at
            ' most 21 sleeps, about 10.5 seconds, and blocks the calling thread.
            Do
                Thread.Sleep(500)
                If xmpp.Authenticated = True Then Exit Do
                atmpt = atmpt + 1
            Loop While atmpt <= 20

            If xmpp.Authenticated = False Then
                Sucess = False
                Label1.Text = "Please Retry."
                Exit Function
            End If

            Button1.Text = "Connected"
            lblConnectionState.Text = "Connection Status : Connected"
            Button1.Enabled = False
            ' The own ID is the status key here. Partner statuses use the key ownID#partnerID, as
            ' in the presence handler.
            ObjConMod.UpdateStatus(txtUserID.Text, "Online")
            Me.Enabled = True
            cmbStatus.Text = xmpp.Status
            Sucess = True
        Catch ex As Exception
            Sucess = False
        End Try
        Return Sucess
    End Function
    ''' <summary>
    ''' Sorts incoming presence by type. A subscribe is approved at once for known partners and
    ''' otherwise stored as a request notification. A subscribed adds the partner and registers the
    ''' friendship. Other types update partner status.
    ''' </summary>
    Sub xmpp_Onpresence(ByVal Sender As Object, ByVal pres As Presence)
        Try
            ' Presence from jidSender's user only retitles the form, for example abc(Online).
            If pres.From.User = jidSender.User Then
                Me.Text = pres.From.User & "(" & pres.Status & ")"
            ElseIf Not pres.From.User = pres.To.User Then
                If pres.Type = PresenceType.subscribe Then

                    Dim dr() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerID='" & EscapeFilterValue(pres.From.User) & "'")
                    ' A requester already in the roster is approved silently, with no notification
                    ' or server call.
                    If dr.Length > 0 Then
                        ' A presence of its own, so the shared one the status loop sends keeps no partner address.
                        Dim p As New Presence
                        p.To = New Jid(pres.From.Bare)
                        p.Type = PresenceType.subscribed
                        xmpp.Send(p)
                        Call xmpp.SendMyPresence()
                        Exit Sub
                    End If

                    ' A companyinfo lookup by the requester's user part supplies the company name
                    ' shown in the alert and the notification.
                    Dim bodyjsn As String = "{""reqtype"":""companyinfo"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""code"":""" & pres.From.User & """}"
                    Dim result As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(bodyjsn, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                    Dim json As JObject = JObject.Parse(ObjConMod.DecryptWithKey(result, "YOUR_ENCRYPTION_KEY"))
                    Dim responseval As String = json.SelectToken("response").ToString
                    Dim msgcounterExtraFile As Integer = 0
                    If responseval.Trim(""""c).ToUpper = "OK" Then
                        Dim compnm As String = json.SelectToken("compname").ToString.Replace("""", "")
                        Call Thread_Process_Alert("New Connection request received from Company " & json.SelectToken("compname").ToString & vbCrLf & "Kindly check notification.")

                        ' This 17-digit timestamp is the notification's ID and the first field of
                        ' its stored line. Button9 and Button10 match on it when they remove an
                        ' accepted or rejected request.
                        Dim dtt As String = Format(Date.Now, "yyyyMMddHHmmssfff")
                        Dim strdate As String = Format(Date.Now, "yyyyMMdd")
                        ' yyyyMMdd is reordered into day, full month name from MonthName, and
                        ' four-digit year, joined with hyphens.
                        strdate = Microsoft.VisualBasic.Right(strdate, 2) & "-" & MonthName(Val(strdate.Substring(4, 2))) & "-" & Microsoft.VisualBasic.Left(strdate, 4)
                        If LvNotification.InvokeRequired Then
                            Dim x As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                            LvNotification.BeginInvoke(x, dtt, "Add ElmeTro Partner Request", "", strdate, compnm, pres.From.User)
                        Else
                            Call ListViewNotification(dtt, "Add ElmeTro Partner Request", "", strdate, compnm, pres.From.User)
                        End If

                        Dim filepathnotification As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "notification.txt"
                        ' The stored line's fields, in order, are ID, frndrequest, requester user,
                        ' subject and company name, separated by 'ø'. The whole line, with its
                        ' trailing CrLf, is encrypted with ShKey.
                        Dim strdetailNotifiactionToSave As String = dtt & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & compnm & vbCrLf
                        Dim strdetailNotifiaction As String = dtt & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & compnm
                        If System.IO.File.Exists(filepathnotification) Then
                            Dim lineOfTextnotification As String
                            Dim objReader11 As New System.IO.StreamReader(filepathnotification)
                            Dim isfound As Boolean = False
                            lineOfTextnotification = ""
                            ' A request is treated as a duplicate only when field 2 is frndrequest
                            ' and field 3 is the same user. The loop stops at the first match, so
                            ' isfound reflects that match.
                            Do While objReader11.Peek() <> -1
                                Dim spArr() As String
                                lineOfTextnotification = objReader11.ReadLine
                                If lineOfTextnotification.Trim <> "" Then
                                    spArr = ObjConMod.DecryptWithKey(lineOfTextnotification, ShKey).Split("ø")
                                    If spArr.Length > 1 Then
                                        If spArr(1) = "frndrequest" And spArr(2) = pres.From.User Then
                                            isfound = True
                                            Exit Do
                                        Else
                                            isfound = False
                                        End If
                                    End If
                                End If

                            Loop
                            objReader11.Close()

                            If isfound = False Then
                                Dim objWriter11 As New System.IO.StreamWriter(filepathnotification, True)
                                ' Each entry is written after a line break, so entries sit on
                                ' separate lines. The readers skip the resulting blank lines.
                                objWriter11.Write(vbCrLf & EncryptWithKey(strdetailNotifiactionToSave, ShKey))
                                objWriter11.Close()
                                ' The own-ID tree node turns green and bold to flag the request.
                                ' OpenSelectedPartnerChat resets it to black.
                                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                            End If
                        Else
                            Dim objWriter11 As New System.IO.StreamWriter(filepathnotification, True)
                            objWriter11.Write(vbCrLf & EncryptWithKey(strdetailNotifiactionToSave, ShKey))
                            objWriter11.Close()
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                        End If
                    Else
                        MsgBox("Invalid Partner Company.")
                    End If
                ElseIf pres.Type = PresenceType.subscribed Then

                    ' A subscribed presence means the partner accepted this user's request, so the
                    ' company is looked up again to name them.
                    Dim bodyjsn As String = "{""reqtype"":""companyinfo"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""code"":""" & pres.From.User & """}"
                    Dim result As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(bodyjsn, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                    Dim json As JObject = JObject.Parse(ObjConMod.DecryptWithKey(result, "YOUR_ENCRYPTION_KEY"))
                    Dim responseval As String = json.SelectToken("response").ToString
                    Dim companyname As String
                    Dim msgcounterExtraFile As Integer = 0
                    If responseval.Trim(""""c).ToUpper = "OK" Then
                        companyname = json.SelectToken("compname").ToString.Replace("""", "")

                        Dim companyname1 As String = companyname

                        Dim dr() As DataRow
                        dr = ObjConMod.dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerID='" & EscapeFilterValue(pres.From.User) & "'")
                        ' The roster row is added only when missing. Its fourth column takes the
                        ' reply's software value, whereas Button9 leaves that column empty.
                        If dr.Length = 0 Then
                            Dim it As DataRow = ObjConMod.dtRoaster.NewRow
                            it.Item(0) = pres.From.User
                            it.Item(1) = txtUserID.Text
                            it.Item(2) = json.SelectToken("compname").ToString.Replace("""", "")
                            it.Item(3) = json.SelectToken("software").ToString.Replace("""", "")
                            ObjConMod.dtRoaster.Rows.Add(it)
                        End If

                        ' The friend list is refreshed only while the form is TopMost, but the
                        ' roster row above is added either way.
                        If Me.TopMost = True Then
                            If LvFriendListMessage.InvokeRequired Then
                                Dim x As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                LvFriendListMessage.BeginInvoke(x, pres.From.User, companyname1, pres.Status)
                            Else
                                LvFriendListLoad(pres.From.User, companyname1, pres.Status)
                            End If
                        End If

                        Button1.Enabled = True

                        ' The friendship is registered with the server. The tree node and the
                        ' message and presence callbacks are added only when this second reply is
                        ' OK.
                        bodyjsn = "{""reqtype"":""addfriend"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & pres.From.User & """}"
                        result = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(bodyjsn, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                        json = JObject.Parse(ObjConMod.DecryptWithKey(result, "YOUR_ENCRYPTION_KEY"))
                        responseval = json.SelectToken("response").ToString
                        If responseval.Trim(""""c).ToUpper = "OK" Then
                            Call ObjConMod.AdRoasterTreeView(pres.From.User, companyname, txtUserID.Text)
                            ' BareJidComparer matches the partner from any resource, so every
                            ' session of that partner reaches the callbacks.
                            xmpp.PresenceGrabber.Add(New Jid(pres.From.Bare), New agsXMPP.Collections.BareJidComparer, AddressOf PresenceCallback, Nothing)
                            xmpp.MesagageGrabber.Add(New Jid(pres.From.Bare), New agsXMPP.Collections.BareJidComparer, AddressOf MessageCallBack, Nothing)
                        End If

                    End If
                ElseIf pres.Type = PresenceType.available Then
                    ' An available presence updates the list entry with an empty name, which
                    ' LvFriendListLoad receives, and marks the partner Online.
                    If Me.TopMost = True Then
                        If LvFriendListMessage.InvokeRequired Then
                            Dim x As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                            LvFriendListMessage.BeginInvoke(x, pres.From.User, "", pres.Status)
                        Else
                            LvFriendListLoad(pres.From.User, "", pres.Status)
                        End If
                    End If
                    ObjConMod.UpdateStatus(txtUserID.Text & "#" & pres.From.User, "Online")
                    Button1.Enabled = True
                Else
                    If Me.TopMost = True Then
                        If LvFriendListMessage.InvokeRequired Then
                            Dim x As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                            LvFriendListMessage.BeginInvoke(x, pres.From.User, "", pres.Status)
                        Else
                            LvFriendListLoad(pres.From.User, "", pres.Status)
                        End If
                    End If
                    ' Of the remaining types, only unavailable marks the partner Offline. The
                    ' others just refresh the list.
                    If pres.Type = PresenceType.unavailable Then ObjConMod.UpdateStatus(txtUserID.Text & "#" & pres.From.User, "Offline")
                    Button1.Enabled = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds a notification row and returns True when it is added. A duplicate ID exits with the
    ''' function's default value, False.
    ''' </summary>
    Private Function ListViewNotification(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String) As Boolean
        Dim Sucess As Boolean = False
        Try
            With LvNotification
                ' The first call builds the columns. For a width of 500: From 100, Date 75, Type
                ' 175, Detail 150, while TransactionID and touserid get 0 and stay hidden.
                If .Columns.Count = 0 Then
                    Dim ListViewWidth As Integer = .Width
                    .Columns.Clear()
                    .Items.Clear()
                    .Columns.Add("TransactionID", CInt(ListViewWidth * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("From", CInt(ListViewWidth * 20 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Date", CInt(ListViewWidth * 15 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Type", CInt(ListViewWidth * 35 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Detail", CInt(ListViewWidth * 30 / 100), HorizontalAlignment.Left)
                    .Columns.Add("touserid", ListViewWidth * 0, HorizontalAlignment.Left)
                    .LabelWrap = True
                ' FindItemWithText matches the item text only and exactly, so a repeated timestamp
                ' ID is not added twice.
                ElseIf .Items.Count > 0 Then
                    Dim item As ListViewItem = .FindItemWithText(TransactionID, False, 0, False)
                    If Not item Is Nothing Then Exit Function
                End If
                Dim ArrayListViewitem(1) As ListViewItem
                ArrayListViewitem(0) = .Items.Add(TransactionID)
                ' Subitems follow the column order, so SubItems(1) holds the company and
                ' SubItems(5) the requester ID that Button9 and Button10 read.
                ArrayListViewitem(0).SubItems.Add(from)
                ArrayListViewitem(0).SubItems.Add(vDATE)
                ArrayListViewitem(0).SubItems.Add(SUBJECT)
                ArrayListViewitem(0).SubItems.Add(DETAIL)
                ArrayListViewitem(0).SubItems.Add(UserID)
                ' The new row's bounds are invalidated and repainted at once rather than at the
                ' next paint cycle.
                ArrayListViewitem(0).ListView.Invalidate(ArrayListViewitem(0).Bounds)
                ArrayListViewitem(0).ListView.Update()
                .View = View.Details
            End With
            Sucess = True
        Catch ex As Exception
            Sucess = False
        End Try
        Return Sucess
    End Function
    ''' <summary>
    ''' Shows an alert on a background thread of lowest priority. The thread does not keep the
    ''' process alive.
    ''' </summary>
    Private Sub Thread_Process_Alert(ByVal Message As String)
        Try
            Dim oThread As New Thread(AddressOf ProcessAlert)
            oThread.Priority = ThreadPriority.Lowest
            oThread.IsBackground = True
            ' The message travels only as the thread's Name, because Start passes no argument to
            ' ProcessAlert.
            oThread.Name = Message
            oThread.Start()
        Catch ex As Exception

        End Try
    End Sub


End Class
