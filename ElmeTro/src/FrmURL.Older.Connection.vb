' Ties a chat-style client built on agsXMPP to the dtRoaster table, to a web API and to per-user
' text files under LocalFolder. Button1's caption stands for the connection state, and it decides
' whether a click closes or opens the connection. OpenConn creates a fresh XmppClientConnection
' and polls until it is authenticated. Only then does it attach the presence, roster and message
' handlers, which later drive the friend list, the notification list and the tree view. Outgoing
' messages are JSON strings encrypted with ShKey, sent over xmpp and appended to a local log. The
' shared state is xmpp, dtRoaster, LocalFolder and txtUserID.Text, which serves as this side's own
' ID and CompanyID.
Imports System.Threading
Imports System.IO
Imports ag = agsXMPP
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Security
Imports System.Security.Cryptography
Imports System.Math
Imports System.ComponentModel.DefaultValueAttribute
Imports System.Data.SqlClient
Imports System.Web
Imports System.Linq
Imports agsXMPP.protocol

Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

    Public Sub SendMessageFromSocket(ByVal FromParty As String, ByVal ToParty As String, ByVal MsgStr As String, ByRef Bool As Boolean, ByVal vType As String, ByVal Remark As String, ByVal msgID As String)
        Try
            Bool = False
            Dim DataStr As String = ""
            ' msgID is a ByVal parameter, so the prefixed form stays local to this call. A msgID
            ' of "17" with user "ABC" becomes "socket17ABC".
            msgID = "socket" & msgID & txtUserID.Text

            ' Only a party listed in the roster under this user's CompanyID can receive. Otherwise
            ' the method returns at once, and neither btSendMessage nor Label2 is touched.
            Dim Rows() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & ToParty & "'")
            If Rows.Length = 0 Then
                Exit Sub
            End If

            ' The receiver JID is built on Srvr, while the sender JID below is built on UseSrvr.
            JidRecv = ToParty & "@" & Srvr

            ' vtype is upper-cased and sendby is always "socket". The whole payload is encrypted
            ' with ShKey, so the receiving side must decrypt with the same key.
            DataStr = "{""msgid"":""" & msgID & """,""from"":""" & CmbCompany.Text & """,""to"":""" & ToParty & """,""vtype"":""" & vType.ToUpper & """,""message"":""" & MsgStr & """,""sendby"":""" & "socket" & """,""subject"":""" & Remark & """}"
            DataStr = ObjConMod.EncryptWithKey(DataStr, ShKey)
            ' And does not short-circuit, so IsInternetOn runs even when xmpp is not
            ' authenticated.
            If xmpp.Authenticated = True And IsInternetOn() = True Then

                SendXmppMessage(DataStr, xmpp, New ag.Jid(txtUserID.Text & UseSrvr), New ag.Jid(JidRecv))
                ' The log line holds txtOutboxMessage.Text rather than MsgStr. LoadMessage reads a
                ' file ending in "Message.txt" without the "http" part, so lines appended here are
                ' not the ones it displays.
                Dim strMsgfile As String = LocalFolder & "\" & txtUserID.Text & ToParty & "httpMessage.txt"
                Dim strMsg As String = "You ->  " & txtOutboxMessage.Text & vbCrLf & vbCrLf
                ' Append mode creates the file when it does not exist yet.
                Dim SWMsg As New StreamWriter(strMsgfile, True)
                SWMsg.Write(strMsg)
                SWMsg.Close()
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()
                txtOutboxMessage.Text = ""
                txtOutboxMessage.Focus()
            Else
                Label2.Text = "Internet not working. Please check internet."
            End If

            ' The send button is re-enabled after both branches, but not after the early roster
            ' exit or an exception.
            btSendMessage.Enabled = True
        Catch ex As Exception

        End Try

    End Sub
    Private Sub FrmQuery_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Turning this off for the whole process lets the xmpp event handlers, which can run
            ' off the UI thread, write to controls directly.
            Control.CheckForIllegalCrossThreadCalls = False
            ' Each control gets Label4's font family and size while keeping its own style. Only
            ' top-level controls and the direct children of top-level panels are reached.
            For Each ctrls As Control In Me.Controls
                If TypeOf ctrls Is Label Or TypeOf ctrls Is ListView Or TypeOf ctrls Is TextBox Or TypeOf ctrls Is CheckBox Then
                    ctrls.Font = New Font(Label4.Font, ctrls.Font.Style)
                ElseIf TypeOf ctrls Is Panel Then
                    Dim pnls As Panel = CType(ctrls, Panel)
                    For Each ctrl As Control In pnls.Controls
                        If TypeOf ctrl Is Label Or TypeOf ctrl Is ListView Or TypeOf ctrl Is TextBox Or TypeOf ctrl Is CheckBox Then
                            ctrl.Font = New Font(Label4.Font, ctrl.Font.Style)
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
            Dim Rows() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "'")
            For Each rw As DataRow In Rows
                ' Load runs on the UI thread, so the direct call is the usual path here. The
                ' BeginInvoke branch matches the pattern the presence handler uses.
                If LvFriendListMessage.InvokeRequired Then
                    Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                    LvFriendListMessage.BeginInvoke(d, New Object() {rw("LedgerID"), rw("LedgerName"), ""})
                Else
                    LvFriendListLoad(rw("LedgerID"), rw("LedgerName"), "")
                End If

                ' Every roster row for this company is also added to the tree view, in addition to
                ' the friend list.
                ObjConMod.AdRoasterTreeView(rw("LedgerID"), rw("LedgerName"), txtUserID.Text)
            Next
            ' The voucher load and the phrase-builder thread start only after the friend list has
            ' been filled.
            LoadVoucher()
            PhraseBuilder_Thread_LoadFrom()
            Me.BringToFront()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The inbox is rebuilt from the per-party file. When a line holds "ø", only its second field
    ''' is shown, so "IDøHelloøX" shows "Hello". A line without the separator is shown whole. If the
    ''' file is missing, the inbox keeps its current text.
    ''' </summary>
    Private Sub LoadMessage(ByVal RcvrID As String)
        Dim strMsgfile As String = LocalFolder & "\" & txtUserID.Text & RcvrID & "Message.txt"
        If System.IO.File.Exists(strMsgfile) Then
            Dim StreamRead As New StreamReader(strMsgfile)
            Dim srMsg As String = ""
            Do While StreamRead.Peek <> -1
                Dim MsgStr As String = StreamRead.ReadLine
                Dim MsgArray() As String = MsgStr.Split("ø")
                If MsgArray.Length > 1 Then
                    srMsg = srMsg & MsgArray(1) & vbCrLf
                Else
                    srMsg = srMsg & MsgArray(0).ToString & vbCrLf
                End If
            Loop
            StreamRead.Close()
            txtInboxMessage.Text = srMsg
            txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
            txtInboxMessage.ScrollToCaret()
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try

            ' The caption is the state flag. "Connected" closes the session, and any other caption
            ' tries to connect, but only while xmpp is not authenticated.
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
    ''' Always returns an empty string. The two phrase-builder threads start before the caption and
    ''' credential checks, so they run even when those checks stop the method.
    ''' </summary>
    Private Function Connect() As String

        Try

            If CmbCompany.Text.ToString = "" Then
                Label2.Text = "Please select company. Check tally open or not."

                Return ""
            End If
            PhraseBuilder_Thread()
            PhraseBuilder_Thread_xmpp()
            If Button1.Text = "Connected" Then
                Return ""
            End If
            If txtUserID.Text = "" Or txtPwd.Text = "" Then
                Label2.Text = "Please Enter UserID and Password" & txtUserID.Text


                Return ""
            End If

        Catch ex As Exception
        End Try

        Return ""

    End Function


    ''' <summary>
    ''' Each call replaces xmpp with a new client, so handlers attached to an earlier instance do
    ''' not carry over. The form and Button1 are disabled while the connection is attempted.
    ''' </summary>
    Private Function OpenConn() As Boolean

        Dim bln As Boolean
        Dim connected As Boolean = False
        Dim connectionTries = 0
        Try
            connectionTries = 0
            Enabled = False
            xmpp = New agsXMPP.XmppClientConnection(Srvr, PortNo)
            Button1.Enabled = False
            Button1.Text = "Connecting..."
            lblConnectionState.Text = "Connection Status : Connecting..."
            With xmpp
                .Status = "Online"
                .Priority = 5
                .AutoResolveConnectServer = True
                .AutoRoster = True
                .RegisterAccount = False
                .Show = agsXMPP.protocol.client.ShowType.chat
            End With
            ' Open returns before login finishes. Authentication is learned by polling the
            ' Authenticated flag below.
            xmpp.Open(txtUserID.Text, txtPwd.Text)
            connectionTries = 0
            ' The loop runs 21 times at 500 ms each, so the calling thread blocks for up to about
            ' 10.5 seconds.
            For connectionTries = 0 To 20
                Threading.Thread.Sleep(500)
                If xmpp.Authenticated Then
                    Exit For
                End If
            Next
            ' bln has never been assigned at this point, so the result is False. On this path the
            ' form stays disabled and Button1 keeps the "Connecting..." caption.
            If Not xmpp.Authenticated Then
                connected = False
                Label1.Text = "Please Retry."
                Return bln
            End If
            Button1.Text = "Connected"
            lblConnectionState.Text = "Connection Status : Connected"
            ' Button1 stays disabled after connecting. The presence handler re-enables it when
            ' presence arrives.
            Button1.Enabled = False

            ' The handlers are attached only after authentication succeeds, so presence or roster
            ' events raised earlier on this client are not handled here.
            AddHandler xmpp.OnPresence, AddressOf xmpp_Onpresence
            AddHandler xmpp.OnRosterItem, AddressOf xmpp_roaster
            AddHandler xmpp.OnMessage, AddressOf xmpp_Message
            Enabled = True
            cmbStatus.Text = xmpp.Status
            connected = True

        Catch ex As Exception
            connected = False

        End Try

        bln = connected
        Return bln
    End Function

    Public Sub xmpp_Onpresence(ByVal Sender As Object, ByVal pres As agsXMPP.protocol.client.Presence)
        Try

            ' Presence from jidSender's user only updates the form title, as in "user(status)".
            ' Presence whose sender and receiver users match is ignored.
            If pres.From.User = jidSender.User Then
                Text = pres.From.User & "(" & pres.Status & ")"
            ElseIf pres.From.User <> pres.To.User Then
                If pres.Type = agsXMPP.protocol.client.PresenceType.subscribe Then
                    Dim Rows() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & pres.From.User & "'")
                    ' A subscribe request from a party already in the roster is approved at once
                    ' through the shared presence object p, and this side's own presence is then
                    ' resent.
                    If Rows.Length > 0 Then
                        p.To = New agsXMPP.Jid(pres.From.Bare)
                        p.Type = agsXMPP.protocol.client.PresenceType.subscribed
                        xmpp.Send(p)

                        xmpp.SendMyPresence()
                        Exit Sub

                    End If
                    ' An unknown requester is checked with the API. SelectToken(...).ToString
                    ' keeps the JSON quotes, which is why the value is compared against """OK"""
                    ' and the company name is stripped of quotes.
                    Dim DataString As String = "{""reqtype"":""companyinfo"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""code"":""" & pres.From.User & """}"
                    Dim ResponseStreamStr As String = GetWebData(EncryptWithKey(DataString, "ENCRYPTION_KEY_PLACEHOLDER"), ApiUrl)
                    Dim jsonobj As JObject = JObject.Parse(DecryptWithKey(ResponseStreamStr, "ENCRYPTION_KEY_PLACEHOLDER"))
                    Dim response As String = jsonobj.SelectToken("response").ToString
                    Dim ImageString As Integer = 0
                    If response.ToUpper = """OK""" Then
                        Dim CompanyName As String = jsonobj.SelectToken("compname").ToString.Replace("""", "")
                        Thread_Process_Alert("New Connection request received from Company " & jsonobj.SelectToken("compname").ToString & vbCrLf & "Kindly check notification.")

                        ' The timestamp, down to milliseconds, is the notification key, used both
                        ' in LvNotification and in the notification file.
                        Dim TranstionID As String = Format(Date.Now, "yyyyMMddHHmmssfff")
                        Dim VDATE As String = Format(Date.Now, "yyyyMMdd")
                        ' The day (chars 6-7), the month name from the month number (chars 4-5)
                        ' and the year (chars 0-3) are joined with hyphens.
                        VDATE = VDATE.Substring(6, 2) & "-" & MonthName(Val(VDATE.Substring(4, 2))) & "-" & VDATE.Substring(0, 4)
                        If LvNotification.InvokeRequired Then
                            Dim d As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                            LvNotification.BeginInvoke(d, New Object() {TranstionID, "Add ElmeTro Partner Request", "", VDATE, CompanyName, pres.From.User})
                        Else
                            ListViewNotification(TranstionID, "Add ElmeTro Partner Request", "", VDATE, CompanyName, pres.From.User)
                        End If


                        ' Each record in the notification file is encrypted on its own with ShKey.
                        ' Decrypted, it holds ID, "frndrequest", the requester, the subject and
                        ' the company name, separated by "ø".
                        Dim strMsgFile As String = LocalFolder & "\" & txtUserID.Text & "notification.txt"
                        Dim strMsg As String = TranstionID & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & CompanyName & vbCrLf
                        Dim strMsg1 As String = TranstionID & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & CompanyName
                        If System.IO.File.Exists(strMsgFile) Then
                            Dim readMsg As New StreamReader(strMsgFile)
                            Dim flag As Boolean = False
                            Dim sreadMsg As String = ""
                            ' The existing records are scanned so that a repeated request from the
                            ' same user is written only once. Blank lines are skipped, which
                            ' covers the leading newline each write adds.
                            Do While readMsg.Peek <> -1
                                Dim decreadStr As String = readMsg.ReadLine
                                If decreadStr.Trim <> "" Then
                                    Dim arrdecryptrequst() As String = DecryptWithKey(decreadStr, ShKey).Split("ø")
                                    If arrdecryptrequst.Length > 1 Then
                                        If arrdecryptrequst(1) = "frndrequest" And arrdecryptrequst(2) = pres.From.User Then
                                            flag = True
                                            Exit Do
                                        Else
                                            flag = False
                                        End If
                                    End If
                                End If
                            Loop

                            readMsg.Close()


                            If flag = False Then
                                Dim strWriteMsgfile As New StreamWriter(strMsgFile, True)
                                strWriteMsgfile.Write(vbCrLf & EncryptWithKey(strMsg, ShKey))
                                strWriteMsgfile.Close()
                                ' The tree node for the user's own ID turns green and bold to flag
                                ' the new notification.
                                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                            End If
                        Else
                            Dim strWriteMsgfile As New StreamWriter(strMsgFile, True)
                            strWriteMsgfile.Write(vbCrLf & EncryptWithKey(strMsg, ShKey))
                            strWriteMsgfile.Close()
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                        End If

                    Else
                        ' The message box is shown on whichever thread raised the presence event.
                        MsgBox("Invalid Partner Company.")
                    End If
                    Exit Sub
                ElseIf pres.Type = agsXMPP.protocol.client.PresenceType.subscribed Then
                    Dim DataString As String = "{""reqtype"":""companyinfo"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""code"":""" & pres.From.User & """}"
                    Dim ResponseStreamStr As String = GetWebData(EncryptWithKey(DataString, "ENCRYPTION_KEY_PLACEHOLDER"), ApiUrl)
                    Dim jsonobj As JObject = JObject.Parse(DecryptWithKey(ResponseStreamStr, "ENCRYPTION_KEY_PLACEHOLDER"))
                    Dim response As String = jsonobj.SelectToken("response").ToString
                    Dim ImageString As Integer = 0
                    ' A "subscribed" reply means the partner accepted. Company info is fetched
                    ' again to get its name and software.
                    If response.ToUpper = """OK""" Then
                        Dim CompanyName As String = jsonobj.SelectToken("compname").ToString.Replace("""", "")
                        Dim Arows() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & pres.From.User & "'")
                        ' A roster row is added only if it is missing. The row is filled by index,
                        ' so the column order of dtRoaster is assumed to be the partner ID, the
                        ' own ID, the company name, then the software.
                        If Arows.Length = 0 Then

                            Dim InRows As DataRow
                            InRows = dtRoaster.NewRow
                            InRows(0) = pres.From.User
                            InRows(1) = txtUserID.Text
                            InRows(2) = jsonobj.SelectToken("compname").ToString.Replace("""", "")
                            InRows(3) = jsonobj.SelectToken("software").ToString.Replace("""", "")

                            dtRoaster.Rows.Add(InRows)

                        End If
                        ' The friend list is refreshed from presence only while the form is
                        ' TopMost.
                        If Me.TopMost = True Then
                            If LvFriendListMessage.InvokeRequired Then
                                Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, CompanyName, pres.Status})
                            Else
                                LvFriendListLoad(pres.From.User, CompanyName, pres.Status)
                            End If
                        End If

                        Button1.Enabled = True

                        ' The friendship is registered with the API. Only an OK reply adds the
                        ' tree node and hooks the grabbers.
                        Dim DataString1 As String = "{""reqtype"":""addfriend"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & pres.From.User & """}"
                        Dim ResponseStreamStr1 As String = GetWebData(EncryptWithKey(DataString1, "ENCRYPTION_KEY_PLACEHOLDER"), ApiUrl)
                        Dim jsonobj1 As JObject = JObject.Parse(DecryptWithKey(ResponseStreamStr1, "ENCRYPTION_KEY_PLACEHOLDER"))
                        Dim response1 As String = jsonobj1.SelectToken("response").ToString
                        If response1.ToUpper = """OK""" Then
                            AdRoasterTreeView(pres.From.User, CompanyName, txtUserID.Text)

                            ' BareJidComparer makes the callbacks match every resource of the
                            ' partner's bare JID.
                            xmpp.PresenceGrabber.Add(New agsXMPP.Jid(pres.From.Bare),
                                                      New agsXMPP.Collections.BareJidComparer(),
                                                      New agsXMPP.PresenceCB(AddressOf PresenceCallback), Nothing)
                            xmpp.MesagageGrabber.Add(New agsXMPP.Jid(pres.From.Bare),
                                                      New agsXMPP.Collections.BareJidComparer(),
                                                      New agsXMPP.MessageCB(AddressOf MessageCallBack), Nothing)
                        End If
                    End If

                ElseIf pres.Type = agsXMPP.protocol.client.PresenceType.available Then

                    ' Plain availability and all other presence types only update the status,
                    ' passing an empty company name.
                    If Me.TopMost = True Then
                        If LvFriendListMessage.InvokeRequired Then
                            Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                            LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, "", pres.Status})
                        Else
                            LvFriendListLoad(pres.From.User, "", pres.Status)
                        End If
                    End If
                    Button1.Enabled = True
                Else
                    If Me.TopMost = True Then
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
    ''' Returns True when a row is added and False on an exception. A duplicate hits Exit Function
    ''' before bln is returned, so it also yields False.
    ''' </summary>
    Private Function ListViewNotification(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String) As Boolean
        Dim bln As Boolean = False
        Try
            With LvNotification
                ' The first call builds the columns. TransactionID and touserid get zero width, so
                ' they stay hidden but can still be searched. With a width of 600, From is 120,
                ' Date 90, Type 210 and Detail 180.
                If .Columns.Count = 0 Then
                    Dim ListWidth As Integer = .Width
                    .Columns.Clear()
                    .Items.Clear()
                    .Columns.Add("TransactionID", ListWidth * 0 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("From", ListWidth * 20 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("Date", ListWidth * 15 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("Type", ListWidth * 35 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("Detail", ListWidth * 30 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("touserid", ListWidth * 0, HorizontalAlignment.Left)
                    .LabelWrap = True
                Else
                    If .Items.Count > 0 Then

                        ' This is an exact, whole-text match on the first column, starting at item
                        ' 0, and it skips subitems.
                        Dim lvItem1 As ListViewItem = .FindItemWithText(TransactionID, False, 0, False)
                        If lvItem1 IsNot Nothing Then
                            Exit Function
                        End If

                    End If
                End If

                Dim lvItem(1) As ListViewItem


                ' The subitems must follow the column order, so SUBJECT goes under "Type" and
                ' DETAIL under "Detail".
                lvItem(0) = .Items.Add(TransactionID)
                lvItem(0).SubItems.Add(from)
                lvItem(0).SubItems.Add(vDATE)
                lvItem(0).SubItems.Add(SUBJECT)
                lvItem(0).SubItems.Add(DETAIL)
                lvItem(0).SubItems.Add(UserID)

                lvItem(0).ListView.Invalidate(lvItem(0).Bounds)
                lvItem(0).ListView.Update()

                .View = View.Details

            End With

            bln = True
        Catch ex As Exception
            bln = False
        End Try

        Return bln
    End Function
    ''' <summary>
    ''' ThreadStart takes no arguments, so the message travels in the thread's Name and ProcessAlert
    ''' reads it back. Being a background thread, it does not keep the process alive.
    ''' </summary>
    Private Sub Thread_Process_Alert(ByVal Message As String)
        Try
            Dim newThread As New Thread(New ThreadStart(AddressOf ProcessAlert))

            newThread.Priority = ThreadPriority.Lowest
            newThread.IsBackground = True
            newThread.Name = Message
            newThread.Start()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' ShowDialog runs a modal loop on this worker thread, so the alert does not block the thread
    ''' that raised it.
    ''' </summary>
    Private Sub ProcessAlert()
        Dim Pr As New frmProcess

        Pr.Tag = Thread.CurrentThread.Name
        ' The alert sits in the bottom-right corner above the taskbar. With a screen height of
        ' 1080, a working area of 1040 and a form height of 200, y = 1080 - 40 - 200 = 840.
        Pr.DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - Pr.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - Pr.Height)
        Try
            Pr.ShowDialog()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every incoming message is handed unchanged to ManageMessage.
    ''' </summary>
    Private Sub xmpp_Message(ByVal Sender As Object, ByVal msg As agsXMPP.protocol.client.Message)
        ManageMessage(Sender, msg)
    End Sub

End Class
