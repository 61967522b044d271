' Runs the chat side of the form: an XMPP client connection built from the user ID and password
' fields, handlers for presence and messages, and a per-user notification file of pending partner
' and statement requests. OpenConn opens the session and attaches the handlers. xmpp_Onpresence
' then answers subscription requests, asks the web API for the sender's company, appends encrypted
' records to the notification file and registers per-contact grabbers once a subscription is
' accepted. LoadNotifications replays that file into the notification list view, so both must
' agree on the ø-separated field layout whose first field begins with a yyyyMMdd timestamp. List
' view updates from other threads go through BeginInvoke, and alert popups run on their own
' background threads.
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.extensions.filetransfer
Imports System.IO
Imports System.Data
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Web
Imports System.Data.Odbc
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports System.Threading
Imports FlexCell
Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the user's notification file line by line and adds one list view entry per recognised
    ''' record. Lines containing ø are taken as plain text; any other line is decrypted with ShKey.
    ''' A failed decryption leaves an empty string whose split has one element, so that line is
    ''' skipped. Any other exception, such as a record with fewer fields than its branch indexes,
    ''' ends the whole load silently, and later lines are not shown.
    ''' </summary>
    Private Sub LoadNotifications()
        Try

            ' Same path that xmpp_Onpresence appends to, so records written there are read back
            ' here.
            Dim FilePathNotify As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "notification.txt"
            Dim SrNo As Integer = 0
            If IO.File.Exists(FilePathNotify) Then
                Using STR As New StreamReader(FilePathNotify)
                While STR.Peek <> -1
                    SrNo = SrNo + 1
                    Dim s As String = STR.ReadLine()
                    Dim json As String = ""

                    If s.Contains("ø") Then
                        json = s

                    Else
                        Try
                            json = DecryptWithKey(s, ShKey)
                        Catch ex As Exception
                            json = ""
                        End Try

                    End If

                    Dim dataArray() As String
                    dataArray = json.Split("ø")
                    Dim request As String
                    ' Field 0 is the record ID and field 1 the request type; quotes are stripped
                    ' from the type so quoted values still match.
                    If dataArray.Length > 1 Then
                        request = dataArray(1)

                        request = Replace(request, """", "")
                        Dim data As String = ""
                        data = dataArray(0)
                        ' Friend-request layout, as written by xmpp_Onpresence: ID ø type ø sender
                        ' user ø title ø company name. The ID's first eight characters are
                        ' yyyyMMdd and are rearranged to day-MonthName-year: characters 6–7 give
                        ' the day, the month number in 4–5 goes through MonthName, and 0–3 give
                        ' the year.
                        If request = "frndrequest" Then


                            ' Off the UI thread the same arguments are queued with BeginInvoke, so
                            ' the entry may appear after this method has moved on; both branches
                            ' pass identical values.
                            If LvNotification.InvokeRequired Then
                                Dim MyDelegate As New ListViewNotification_Delegate(AddressOf ListViewNotification)


                                Me.LvNotification.BeginInvoke(MyDelegate, dataArray(0), dataArray(3), "", data.Substring(6, 2) & "-" & MonthName(Val(data.Substring(4, 2))) & "-" & data.Substring(0, 4), dataArray(4), dataArray(2))
                            Else
                                ListViewNotification(dataArray(0), dataArray(3), "", data.Substring(6, 2) & "-" & MonthName(Val(data.Substring(4, 2))) & "-" & data.Substring(0, 4), dataArray(4), dataArray(2))
                            End If

                        ElseIf request = "statementreq" Then
                            ' Statement request: fields 4 and 5 hold the from and to dates as
                            ' quoted yyyyMMdd strings and are rebuilt into a Period:from->to
                            ' label. Fields 6 and 2 fill the last two arguments, the raw ID goes
                            ' first and the formatted ID date goes fourth.
                            If LvNotification.InvokeRequired Then
                                Dim FmDate As String = dataArray(4).Replace("""", "")
                                FmDate = FmDate.Substring(6, 2) & "-" & MonthName(Val(FmDate.Substring(4, 2))) & "-" & FmDate.Substring(0, 4)
                                Dim ToDate As String = dataArray(5).Replace("""", "")
                                ToDate = ToDate.Substring(6, 2) & "-" & MonthName(Val(ToDate.Substring(4, 2))) & "-" & ToDate.Substring(0, 4)
                                Dim dated As String = dataArray(0)
                                dated = dated.Substring(6, 2) & "-" & MonthName(Val(dated.Substring(4, 2))) & "-" & dated.Substring(0, 4)
                                Dim MyDelegate As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                                Me.LvNotification.BeginInvoke(MyDelegate, dataArray(0), dataArray(3), "Period:" & FmDate & "->" & ToDate, dated, dataArray(6), dataArray(2))
                            Else
                                Dim FmDate As String = dataArray(4).Replace("""", "")
                                FmDate = FmDate.Substring(6, 2) & "-" & MonthName(Val(FmDate.Substring(4, 2))) & "-" & FmDate.Substring(0, 4)
                                Dim ToDate As String = dataArray(5).Replace("""", "")
                                ToDate = ToDate.Substring(6, 2) & "-" & MonthName(Val(ToDate.Substring(4, 2))) & "-" & ToDate.Substring(0, 4)
                                Dim dated As String = dataArray(0)
                                dated = dated.Substring(6, 2) & "-" & MonthName(Val(dated.Substring(4, 2))) & "-" & dated.Substring(0, 4)
                                ListViewNotification(dataArray(0), dataArray(3), "Period:" & FmDate & "->" & ToDate, dated, dataArray(6), dataArray(2))
                            End If

                        ElseIf request = "statement" Then
                            ' Statement record: field 4 already holds the Period:from->to label,
                            ' so it is split rather than reformatted, with the arrow swapped to ÿ
                            ' so a one-character split separates the two dates. Field 5 is
                            ' unquoted and URL-decoded before it is passed as the last argument.
                            If LvNotification.InvokeRequired Then
                                Dim FmDate As String = dataArray(4).Replace("Period:", "").Replace("->", "ÿ").Split("ÿ")(0)
                                Dim ToDate As String = dataArray(4).Replace("Period:", "").Replace("->", "ÿ").Split("ÿ")(1)
                                Dim dated As String = dataArray(0)
                                dated = dated.Substring(6, 2) & "-" & MonthName(Val(dated.Substring(4, 2))) & "-" & dated.Substring(0, 4)
                                Dim MyDelegate As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                                Me.LvNotification.BeginInvoke(MyDelegate, dataArray(0), dataArray(3), "Period:" & FmDate & "->" & ToDate, dated, dataArray(6), HttpUtility.UrlDecode(dataArray(5).Replace("""", "")))
                            Else
                                Dim FmDate As String = dataArray(4).Replace("Period:", "").Replace("->", "ÿ").Split("ÿ")(0)
                                Dim ToDate As String = dataArray(4).Replace("Period:", "").Replace("->", "ÿ").Split("ÿ")(1)
                                Dim dated As String = dataArray(0)
                                dated = dated.Substring(6, 2) & "-" & MonthName(Val(dated.Substring(4, 2))) & "-" & dated.Substring(0, 4)
                                ListViewNotification(dataArray(0), dataArray(3), "Period:" & FmDate & "->" & ToDate, dated, dataArray(6), HttpUtility.UrlDecode(dataArray(5).Replace("""", "")))
                            End If

                        End If

                    End If

                End While
                End Using
            End If


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Toggles the connection based on the button caption. When the caption reads Connected, the
    ''' session is closed and both captions are reset; otherwise Connect runs only if the client is
    ''' not authenticated. Errors are swallowed, so a failing Close leaves the captions unchanged.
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
    ''' Checks that a company is selected, then calls StartPartyBalanceRefresh, StartVoucherPolling
    ''' and StartXmppKeepAlive. These calls come before the Connected-caption and credential checks,
    ''' so they run even when those checks return early. Every path returns an empty string.
    ''' </summary>
    Private Function Connect() As String
        Try
            If CmbCompany.Text.ToString = "" Then
                Label2.Text = "Please select company. Check Busy open or not."
                Return ""
            End If

            StartPartyBalanceRefresh()
            StartVoucherPolling()
            StartXmppKeepAlive()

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
    ''' Creates a fresh client connection to Srvr on PortNo, logs in with the text-box credentials
    ''' and blocks the calling thread while polling for authentication. On success it returns True,
    ''' sets the captions to Connected, publishes Online through ObjConMod and enables the voucher
    ''' panel. Button1 stays disabled until a presence event in xmpp_Onpresence re-enables it. On
    ''' timeout it returns False and leaves the button disabled with the Connecting... caption.
    ''' </summary>
    Private Function OpenConn() As Boolean
        OpenConn = False
        Try

            Dim Iter As Integer = 0
            ' Replaces any earlier client object; the handlers added below are attached to this
            ' new instance only.
            xmpp = New agsXMPP.XmppClientConnection(Srvr, PortNo)
            Button1.Enabled = False
            Button1.Text = "Connecting..."
            lblConnectionState.Text = "Connection Status : Connecting..."

            With xmpp
                .Status = "Online"
                .Priority = 5
                .AutoResolveConnectServer = True
                .AutoRoster = False
                .AutoAgents = False
                .RegisterAccount = False
                .Show = agsXMPP.protocol.client.ShowType.chat
                .KeepAlive = True

            End With
            Dim m_MyJID As String = txtUserID.Text
            ' Handlers are attached before Open, so the roster and the first presences are handled.
            AddHandler xmpp.OnPresence, AddressOf xmpp_Onpresence
            AddHandler xmpp.OnRosterItem, AddressOf xmpp_roaster
            AddHandler xmpp.OnMessage, AddressOf xmpp_Message
            xmpp.Open(txtUserID.Text, txtPwd.Text)
            Dim m_MyID As String = txtUserID.Text
            Iter = 0
            ' Polls 21 times at 500 ms, so login waits at most about 10.5 seconds before it is
            ' treated as failed; the loop exits as soon as Authenticated turns true.
            For Iter = 0 To 20
                Threading.Thread.Sleep(500)
                If xmpp.Authenticated = True Then
                    Exit For
                End If
            Next
            If xmpp.Authenticated = False Then

                OpenConn = False
                Label1.Text = "Please Retry."

                Exit Function
            End If
            Button1.Text = "Connected"
            lblConnectionState.Text = "Connection Status : Connected"
            Button1.Enabled = False
            cmbStatus.Text = xmpp.Status
            ' The account's own status is recorded under the plain user ID, whereas contact
            ' statuses in xmpp_Onpresence use userID#contact keys.
            ObjConMod.UpdateStatus(txtUserID.Text, "Online")
            pnlVoucher.Enabled = True
            OpenConn = True
        Catch ex As Exception
            OpenConn = False
        End Try
        Return OpenConn
    End Function

    ''' <summary>
    ''' Handles every presence. A presence from jidSender's user only updates the window title, and
    ''' presences whose sender and recipient users match are ignored. All others are dispatched by
    ''' type. Any exception, including an unreadable API reply, ends the handler silently.
    ''' </summary>
    Public Sub xmpp_Onpresence(Sender As Object, pres As Presence)
        Try
            If pres.From.User = jidSender.User Then
                Me.Text = pres.From.User & "(" & pres.Status & ")"
            ElseIf pres.From.User <> pres.To.User Then
                If pres.Type = agsXMPP.protocol.client.PresenceType.subscribe Then
                    ' Apostrophes are doubled so user IDs can sit inside DataTable.Select string
                    ' literals; a match means the sender is already a known contact for this
                    ' account.
                    Dim roaslen1 As DataRow() = dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "' and LedgerID='" & pres.From.User.Replace("'", "''") & "'")


                    If roaslen1.Length > 0 Then
                        ' A known contact is approved at once by sending a subscribed presence
                        ' through the shared p object, followed by our own presence.
                        p.To = New Jid(pres.From.Bare)
                        p.Type = agsXMPP.protocol.client.PresenceType.subscribed
                        xmpp.Send(p)
                        xmpp.SendMyPresence()
                    Else
                        ' Unknown senders are looked up through the web API: the companyinfo
                        ' request is encrypted and posted, and the reply is decrypted before
                        ' parsing.
                        Dim json As String = "{""reqtype"":""companyinfo"",""userid"":""" &
                                 GlobleEMail & """,""passwd"":""" & GloblePass & """,""code"":""" & pres.From.User & """" & "}"
                        Dim CheckPW = GetWebData(EncryptWithKey(json, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                        ' The two replaces normalise backslashes before parsing: doubled ones are
                        ' first collapsed, then every single one is doubled. Both a\\b and a\b
                        ' therefore become a\\b, and the parser sees escaped backslashes.
                        Dim m_JsonObject_Temp = JObject.Parse(DecryptWithKey(CheckPW, "YOUR_ENCRYPTION_KEY").Replace("\\", "\").Replace("\", "\\"))
                        Dim Response = m_JsonObject_Temp.SelectToken("response").ToString

                        Dim rowNo As Integer = 0
                        ' Quotes are trimmed and case is ignored, so ok and OK both pass; any
                        ' other reply drops the request without a notification.
                        If Response.Trim(""""c).ToUpper = "OK" Then
                            Dim FromCompanyName As String = m_JsonObject_Temp.SelectToken("compname").ToString.Replace("""", "")
                            Thread_Process_Alert("New Connection request received from Company " & m_JsonObject_Temp.SelectToken("compname").ToString & vbNewLine & "Kindly check notification.")

                            ' NID is a millisecond timestamp whose first eight characters are
                            ' yyyyMMdd, the prefix LoadNotifications later reformats; dats applies
                            ' the same day-MonthName-year layout to today.
                            Dim NID As String = Format(Date.Now(), "yyyyMMddHHmmssfff")
                            Dim dats As String = Format(Date.Now(), "yyyyMMdd")
                            dats = dats.Substring(6, 2) & "-" & MonthName(Val(dats.Substring(4, 2))) & "-" & dats.Substring(0, 4)
                            ' The list entry is added before the file is checked, so a repeated
                            ' request still shows in the list even when it is not written again.
                            If LvNotification.InvokeRequired Then
                                Dim MyDelegate As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                                Me.LvNotification.BeginInvoke(MyDelegate, NID, "Add ElmeTro Partner Request", "", dats, FromCompanyName, pres.From.User)
                            Else
                                ListViewNotification(NID, "Add ElmeTro Partner Request", "", dats, FromCompanyName, pres.From.User)
                            End If
                            Dim FilePathNotify As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "notification.txt"
                            ' Same field order that the frndrequest branch of LoadNotifications
                            ' reads: ID, type, sender user, title, company name.
                            Dim strData As String = "" & NID & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & FromCompanyName & vbNewLine
                            Dim strDataSave As String = "" & NID & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & FromCompanyName
                            ' An existing file is scanned for a friend request from the same
                            ' sender; a match stops the scan, and nothing is appended.
                            If IO.File.Exists(FilePathNotify) Then
                                Dim found As Boolean = False
                                Using STR As New StreamReader(FilePathNotify)
                                Dim strresponse = ""

                                While STR.Peek() <> -1
                                    strresponse = STR.ReadLine()
                                    If strresponse.Trim() <> "" Then
                                        Dim dataArray() As String
                                        ' Any line that cannot be decrypted throws out of the
                                        ' whole handler (the reader is closed). When that happens
                                        ' the new request is neither written nor marked in the
                                        ' tree view.
                                        dataArray = DecryptWithKey(strresponse, ShKey).Split("ø")
                                        If dataArray.Length > 1 Then
                                            If dataArray(1) = "frndrequest" And dataArray(2) = pres.From.User Then
                                                found = True
                                                Exit While
                                            Else
                                                found = False
                                            End If
                                        End If
                                    End If

                                End While
                                End Using
                                If found = False Then
                                    Dim sw As New System.IO.StreamWriter(FilePathNotify, True)
                                    ' The record is encrypted with ShKey and appended after a line
                                    ' break, so each record sits on its own line for
                                    ' LoadNotifications. The tree view entry for this account is
                                    ' then drawn green and bold to flag the new notification.
                                    sw.Write(vbNewLine & EncryptWithKey(strData, ShKey))
                                    sw.Close()
                                    UpdateTreeViewDetail(txtUserID.Text, Drawing.Color.Green, FontStyle.Bold)
                                End If

                            Else
                                Dim sw As New System.IO.StreamWriter(FilePathNotify, True)
                                sw.Write(vbNewLine & EncryptWithKey(strData, ShKey))
                                sw.Close()
                                UpdateTreeViewDetail(txtUserID.Text, Drawing.Color.Green, FontStyle.Bold)
                            End If


                        Else

                        End If

                    End If
                ElseIf pres.Type = agsXMPP.protocol.client.PresenceType.subscribed Then

                    ' Subscription accepted by the other side: the company details are fetched
                    ' again, and the contact is added to dtRoaster if missing (contact user, own
                    ' user ID, company name, software).
                    Dim json As String = "{""reqtype"":""companyinfo"",""userid"":""" &
                             GlobleEMail & """,""passwd"":""" & GloblePass & """,""code"":""" & pres.From.User & """" & "}"
                    Dim CheckPW = GetWebData(EncryptWithKey(json, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                    Dim m_JsonObject_Temp = JObject.Parse(DecryptWithKey(CheckPW, "YOUR_ENCRYPTION_KEY"))
                    Dim Response = m_JsonObject_Temp.SelectToken("response").ToString

                    Dim rowNo As Integer = 0
                    If Response.Trim(""""c).ToUpper = "OK" Then
                        Dim FromCompanyName As String = m_JsonObject_Temp.SelectToken("compname").ToString.Replace("""", "")

                        Dim roasData As DataRow() = dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "' and LedgerID='" & pres.From.User.Replace("'", "''") & "'")
                        If roasData.Length = 0 Then

                            Dim toRoaster As DataRow
                            toRoaster = dtRoaster.NewRow()
                            toRoaster(0) = pres.From.User
                            toRoaster(1) = txtUserID.Text
                            toRoaster(2) = m_JsonObject_Temp.SelectToken("compname").ToString.Replace("""", "")
                            toRoaster(3) = m_JsonObject_Temp.SelectToken("software").ToString.Replace("""", "")
                            dtRoaster.Rows.Add(toRoaster)
                        End If

                        ' Friend-list updates here and in the branches below happen only while the
                        ' form is TopMost.
                        If Me.TopMost = True Then
                            If LvFriendListMessage.InvokeRequired Then
                                Dim MyDelegate As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                Me.LvFriendListMessage.BeginInvoke(MyDelegate, New Object() {pres.From.User, FromCompanyName, pres.Status})
                            Else
                                LvFriendListLoad(pres.From.User, FromCompanyName, pres.Status)
                            End If
                        End If
                        ' Re-enables the connect button that OpenConn left disabled.
                        Button1.Enabled = True


                        ' The partnership is registered with the API; only on an OK reply is the
                        ' contact added to the tree view and given grabbers.
                        json = "{""reqtype"":""addfriend"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & pres.From.User & """" & "}"
                        CheckPW = GetWebData(EncryptWithKey(json, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                        m_JsonObject_Temp = JObject.Parse(DecryptWithKey(CheckPW, "YOUR_ENCRYPTION_KEY"))
                        Response = m_JsonObject_Temp.SelectToken("response").ToString
                        If Response.Trim(""""c).ToUpper = "OK" Then
                            AdRoasterTreeView(pres.From.User, FromCompanyName, txtUserID.Text)
                            ' Grabbers keyed on the bare JID with BareJidComparer match any
                            ' resource of that contact, routing its presences to PresenceCallback
                            ' and its messages to MessageCallBack.
                            xmpp.PresenceGrabber.Add(New Jid(pres.From.Bare), New agsXMPP.Collections.BareJidComparer, AddressOf PresenceCallback, Nothing)
                            xmpp.MesagageGrabber.Add(New Jid(pres.From.Bare), New agsXMPP.Collections.BareJidComparer, AddressOf MessageCallBack, Nothing)
                        End If
                    End If

                ElseIf pres.Type = agsXMPP.protocol.client.PresenceType.available Then
                    If Me.TopMost = True Then
                        If LvFriendListMessage.InvokeRequired Then
                            Dim MyDelegate As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                            Me.LvFriendListMessage.BeginInvoke(MyDelegate, New Object() {pres.From.User, "", pres.Status})
                        Else
                            LvFriendListLoad(pres.From.User, "", pres.Status)

                        End If
                    End If
                    ' Contact status is stored under ownUser#contactUser, separate from the
                    ' account's own status key.
                    ObjConMod.UpdateStatus(txtUserID.Text & "#" & pres.From.User, "Online")
                    Button1.Enabled = True

                Else
                    If Me.TopMost = True Then

                        If LvFriendListMessage.InvokeRequired Then
                            Dim MyDelegate As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                            Me.LvFriendListMessage.BeginInvoke(MyDelegate, New Object() {pres.From.User, "", pres.Status})

                        Else
                            LvFriendListLoad(pres.From.User, "", pres.Status)

                        End If
                    End If
                    ' Only unavailable records Offline; other types, such as errors or unsubscribe
                    ' requests, just refresh the list row.
                    If pres.Type = agsXMPP.protocol.client.PresenceType.unavailable Then ObjConMod.UpdateStatus(txtUserID.Text & "#" & pres.From.User, "Offline")
                    Button1.Enabled = True

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Passes every incoming message to ManageMessage unchanged.
    ''' </summary>
    Private Sub xmpp_Message(Sender As Object, msg As Message)
        ManageMessage(Sender, msg)
    End Sub
    ''' <summary>
    ''' ThreadStart takes no argument, so the alert text travels as the thread's Name and
    ''' ProcessAlert reads it back. The thread is a low-priority background thread, so an open alert
    ''' does not keep the application running.
    ''' </summary>
    Private Sub Thread_Process_Alert(ByVal Message As String)
        Try


            Dim m_Thread As Thread

            m_Thread = New Thread(New ThreadStart(AddressOf ProcessAlert))
            m_Thread.Priority = ThreadPriority.Lowest
            m_Thread.IsBackground = True
            m_Thread.Name = Message
            m_Thread.Start()
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Shows the alert form modally on the alert thread with the message in Tag, which gives the
    ''' form its own message loop apart from the main form.
    ''' </summary>
    Private Sub ProcessAlert()
        Dim frm As New frmProcess
        frm.Tag = Thread.CurrentThread.Name
        ' Places the form in the bottom-right corner above the taskbar. Y reduces to working-area
        ' height minus form height: for example, a 1080 screen with a 1040 working area and a form
        ' 200 high gives 1080 − 40 − 200 = 840.
        frm.DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - frm.Width,
                      My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height -
                                                          My.Computer.Screen.WorkingArea.Height) - frm.Height)
        Try
            frm.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reached through the presence grabber that xmpp_Onpresence registers for one contact's bare
    ''' JID. The status text labels any presence type other than available as Unavailable.
    ''' </summary>
    Private Sub PresenceCallback(sender As Object, pres As agsXMPP.protocol.client.Presence, data As Object)
        Try
            Dim strPRes As String = pres.Status & "(" & IIf(pres.Type = agsXMPP.protocol.client.PresenceType.available, "Available", "Unavailable") & ")"
            If pres.From.User = txtUserID.Text Then

            End If

        Catch ex As Exception

        End Try


    End Sub

End Class
