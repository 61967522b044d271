' Connects a company account to an XMPP server and records the notifications that arrive over it.
' Notifications are kept one per line in a per-user text file under LocalFolder, with fields
' separated by the "ø" character and usually encrypted with ShKey. LoadNotifications replays that
' file into LvNotification, and the presence handler appends new partner requests to the same
' file. OpenConn builds a fresh connection, attaches the presence, roster and message handlers,
' then polls until it is authenticated; after that, presence events drive roster rows, web API
' calls and list view updates. Updates to list views from a non-UI thread go through BeginInvoke.
Imports System.IO
Imports FlexCell
Imports System.Threading
Imports System.Web
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.disco
Imports agsXMPP.Data
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient.SqlException
Imports Microsoft.VisualBasic.ApplicationServices
Imports Newtonsoft.Json.Linq
Imports System.Linq
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replays stored notifications into LvNotification. Field 1 of each line, with quotes removed,
    ''' picks one of three layouts; lines of any other kind, or with fewer than two fields, are
    ''' skipped. Any exception, such as a field index past the end of a short line, ends the whole
    ''' load silently, so later lines are not shown.
    ''' </summary>
    Private Sub LoadNotifications()
        Try
            ' The same path is built in xmpp_Onpresence when a partner request is saved, so both
            ' must change together.
            Dim LocalFile As String = LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "notification.txt"
            Dim SndCount As Integer = 0
            If System.IO.File.Exists(LocalFile) Then
                Using file As New System.IO.StreamReader(LocalFile)
                Dim stemp As String
                While file.Peek() <> -1
                    SndCount = SndCount + 1
                    stemp = file.ReadLine()
                    Dim actString As String = ""


                    ' A line that already holds the separator is taken as plain text; otherwise it
                    ' is decrypted with ShKey. A line that fails to decrypt becomes empty, splits
                    ' into a single field and is skipped below.
                    If stemp.Contains("ø") Then
                        actString = stemp
                    Else
                        Try
                            actString = DecryptWithKey(stemp, ShKey)
                        Catch ex As Exception
                            actString = ""
                        End Try

                    End If

                    ' For "frndrequest" lines, the layout written by xmpp_Onpresence is: 0
                    ' timestamp (yyyyMMddHHmmssfff), 1 kind, 2 sender user, 3 title, 4 company
                    ' name.
                    Dim SepStr() As String = actString.Split("ø")
                    If SepStr.Length > 1 Then
                        Dim procCharValue As String = SepStr(1)
                        procCharValue = Replace(procCharValue, """", "")
                        Dim Msgtmp As String = ""
                        Msgtmp = SepStr(0)
                        If procCharValue = "frndrequest" Then
                            Dim FrDt As String = Msgtmp
                            ' Turns the leading yyyyMMdd of the timestamp into day-MonthName-year:
                            ' characters 6–7 give the day, 4–5 the month number passed to
                            ' MonthName, and 0–3 the year.
                            FrDt = (FrDt.Substring(6, 2) & "-" & MonthName(Val(FrDt.Substring(4, 2))) & "-" & FrDt.Substring(0, 4))
                            ' When called off the UI thread, the row is queued with BeginInvoke
                            ' and this loop does not wait for it. The argument order must match
                            ' what ListViewNotification expects, the same order used in
                            ' xmpp_Onpresence.
                            If LvNotification.InvokeRequired Then
                                Dim dlg As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                                LvNotification.BeginInvoke(dlg, New Object() {SepStr(0), SepStr(3), "", FrDt, SepStr(4), SepStr(2)})
                            Else
                                ListViewNotification(SepStr(0), SepStr(3), "", FrDt, SepStr(4), SepStr(2))
                            End If
                        ElseIf procCharValue = "statementreq" Then
                            ' Fields 4 and 5 hold the period's start and end as yyyyMMdd, possibly
                            ' quoted, so quotes are removed before slicing. Field 6 fills the name
                            ' column.
                            Dim FrDt, ToDt, RCDt As String
                            FrDt = SepStr(4).Replace("""", "")
                            FrDt = (FrDt.Substring(6, 2) & "-" & MonthName(Val(FrDt.Substring(4, 2))) & "-" & FrDt.Substring(0, 4))
                            ToDt = SepStr(5).Replace("""", "")
                            ToDt = (ToDt.Substring(6, 2) & "-" & MonthName(Val(ToDt.Substring(4, 2))) & "-" & ToDt.Substring(0, 4))
                            RCDt = SepStr(0)
                            RCDt = (RCDt.Substring(6, 2) & "-" & MonthName(Val(RCDt.Substring(4, 2))) & "-" & RCDt.Substring(0, 4))
                            If LvNotification.InvokeRequired Then
                                Dim dlg As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                                LvNotification.BeginInvoke(dlg, New Object() {SepStr(0), SepStr(3), "Period:" & FrDt & "->" & ToDt, RCDt, SepStr(6), SepStr(2)})
                            Else
                                ListViewNotification(SepStr(0), SepStr(3), "Period:" & FrDt & "->" & ToDt, RCDt, SepStr(6), SepStr(2))
                            End If
                        ElseIf procCharValue = "statement" Then
                            Dim FrDt, ToDt, RCDt As String
                            ' Field 4 already holds text shaped like "Period:from->to". The
                            ' two-character arrow is swapped for a single character so Split can
                            ' cut it into exactly two parts.
                            FrDt = SepStr(4).Replace("Period:", "").Replace("->", "ÿ").Split("ÿ")(0)
                            ToDt = SepStr(4).Replace("Period:", "").Replace("->", "ÿ").Split("ÿ")(1)
                            RCDt = SepStr(0)
                            RCDt = (RCDt.Substring(6, 2) & "-" & MonthName(Val(RCDt.Substring(4, 2))) & "-" & RCDt.Substring(0, 4))
                            If LvNotification.InvokeRequired Then
                                Dim dlg As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                                ' The last column takes field 5 with quotes removed and
                                ' URL-decoded, unlike the other kinds, which pass field 2 there.
                                LvNotification.BeginInvoke(dlg, New Object() {SepStr(0), SepStr(3), "Period:" & FrDt & "->" & ToDt, RCDt, SepStr(6), System.Web.HttpUtility.UrlDecode(SepStr(5).Replace("""", ""))})
                            Else
                                ListViewNotification(SepStr(0), SepStr(3), "Period:" & FrDt & "->" & ToDt, RCDt, SepStr(6), System.Web.HttpUtility.UrlDecode(SepStr(5).Replace("""", "")))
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
    ''' Uses the button caption as the connection state. "Connected" closes the session and relabels
    ''' the button; any other caption calls Connect, but only when the current connection is not
    ''' authenticated.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If Button1.Text = "Connected" Then
                Call xmpp.Close()
                Button1.Text = "Disconnected"
                lblConnectionState.Text = "Connection Status : " & "Disconnected"
            Else
                If xmpp.Authenticated = False Then
                    Connect()
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns early with a message when no company is selected. Otherwise it calls the balance
    ''' refresh, voucher polling and keep-alive starters before checking the caption and
    ''' credentials, so those run even when it then returns for missing credentials. The result is
    ''' always an empty string.
    ''' </summary>
    Private Function Connect() As String
        Try

            If CmbCompany.Text.ToString = "" Then
                Label2.Text = "Please select company. Check tally open or not."
                Return ""
            End If

            StartPartyBalanceRefresh()
            StartVoucherPolling()
            StartXmppKeepAlive()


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
    ''' Returns True only after the server authenticates the user and the UI has been switched to
    ''' the connected state. Each call replaces xmpp, so handlers attached to an earlier connection
    ''' object stay on that object.
    ''' </summary>
    Private Function OpenConn() As Boolean
        OpenConn = False
        Dim conCount As Integer
        Try
            conCount = 0
            ' Each call creates a new connection object, so its handlers are attached before it
            ' opens: stored messages arrive as soon as it authenticates.
            xmpp = New agsXMPP.XmppClientConnection(Srvr, PortNo)
            AddHandler xmpp.OnPresence, New PresenceHandler(AddressOf xmpp_Onpresence)
            AddHandler xmpp.OnRosterItem, New XmppClientConnection.RosterHandler(AddressOf xmpp_roaster)
            AddHandler xmpp.OnMessage, New MessageHandler(AddressOf xmpp_Message)

            Button1.Enabled = False
            Button1.Text = "Connecting..."
            lblConnectionState.Text = "Connection Status : " & Button1.Text
            ' AutoRoster and AutoAgents are off, so the roster and agents are not requested
            ' automatically after login. Contacts come from dtRoaster and the presence events
            ' handled below.
            With xmpp
                .Status = "Online"
                .Priority = 5
                .AutoResolveConnectServer = True
                .AutoRoster = False
                .AutoAgents = False
                .RegisterAccount = False
                .Show = ShowType.chat
                .KeepAlive = True
            End With
            Dim tmpUserID As String = txtUserID.Text
            xmpp.Open(txtUserID.Text, txtPwd.Text)

            Dim FileUserId As String = txtUserID.Text
            conCount = 0

            ' Blocks the calling thread while polling: the loop sleeps 500 ms, checks
            ' authentication and counts. It stops once conCount reaches 21, so it gives up after
            ' about 10.5 seconds (21 × 500 ms).
            Do
                Thread.Sleep(500)
                If xmpp.Authenticated Then Exit Do
                conCount = conCount + 1
            Loop Until conCount > 20

            ' On timeout the function returns False, and Label1 asks the user to retry.
            If xmpp.Authenticated = False Then
                OpenConn = False
                Label1.Text = "Please Retry."
                Exit Function
            End If

            Button1.Text = "Connected"
            lblConnectionState.Text = "Connection Status : " & Button1.Text
            ' The button stays disabled after connecting; the presence handler re-enables it when
            ' a contact's presence arrives.
            Button1.Enabled = False
            cmbStatus.Text = xmpp.Status
            ObjConMod.UpdateStatus(txtUserID.Text, "Online")



            pnlVoucher.Enabled = True
            OpenConn = True
        Catch ex As Exception
            OpenConn = False
        End Try
    End Function
#Region " XMPP Events "
    ''' <summary>
    ''' Presence from the user in jidSender only updates the form title. Presence whose sender
    ''' differs from its recipient is handled by type: subscribe, subscribed, available, or any
    ''' other type.
    ''' </summary>
    Public Sub xmpp_Onpresence(ByVal Sender As Object, ByVal pres As agsXMPP.protocol.client.Presence)
        Try
            If pres.From.User = jidSender.User Then
                Me.Text = pres.From.User & "(" & pres.Status & ")"
            ElseIf Not pres.From.User = pres.To.User Then
                If pres.Type = PresenceType.subscribe Then
                    ' A subscribe from a ledger already in dtRoaster for this company is approved
                    ' at once with a "subscribed" reply, and our own presence is sent again so the
                    ' contact sees us.
                    Dim dr() As DataRow = dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerID='" & EscapeFilterValue(pres.From.User) & "'")
                    If dr.Length > 0 Then
                        Dim pSub As New Presence()
                        pSub.To = New Jid(pres.From.Bare)
                        pSub.Type = PresenceType.subscribed
                        xmpp.Send(pSub)
                        xmpp.SendMyPresence()
                    Else

                        ' For an unknown sender, company details are fetched from the web API. The
                        ' JSON request is encrypted, the reply is decrypted and parsed, and the
                        ' work continues only if "response" is OK once quotes are trimmed and case
                        ' is ignored.
                        Dim mSendStr As String = "{""reqtype"":""" & "companyinfo" & """,""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""code"":""" & pres.From.User & """}"
                        Dim data As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(mSendStr, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                        Dim dParsed As JObject = JObject.Parse(ObjConMod.DecryptWithKey(data, "YOUR_ENCRYPTION_KEY"))
                        Dim dRes As String = dParsed.SelectToken("response").ToString()
                        Dim dic As Integer = 0

                        If dRes.Trim(""""c).ToUpper = "OK" Then

                            Dim compname As String = dParsed.SelectToken("compname").ToString().Replace("""", "")

                            ' The pop-up runs on its own thread, so this handler is not held up
                            ' while it is shown.
                            Me.Thread_Process_Alert("New Connection request received from Company " & dParsed.SelectToken("compname").ToString() & vbNewLine & "Kindly check notification.")

                            ' RcDt uses the same yyyyMMddHHmmssfff layout that LoadNotifications
                            ' slices for the date column. FrDt is reduced to day-MonthName-year
                            ' here in the same way.
                            Dim RcDt As String = Format(DateTime.Now, "yyyyMMddHHmmssfff")
                            Dim FrDt As String = Format(DateTime.Now, "yyyyMMdd")

                            FrDt = FrDt.Substring(6, 2) & "-" & MonthName(Val(FrDt.Substring(4, 2))) & "-" & FrDt.Substring(0, 4)
                            If LvNotification.InvokeRequired Then
                                Dim dlg As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                                LvNotification.BeginInvoke(dlg, New Object() {RcDt, "Add ElmeTro Partner Request", "", FrDt, compname, pres.From.User})
                            Else
                                ListViewNotification(RcDt, "Add ElmeTro Partner Request", "", FrDt, compname, pres.From.User)
                            End If

                            Dim LocalFile As String = LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "notification.txt"
                            ' The record keeps the field order LoadNotifications reads for
                            ' "frndrequest": timestamp, kind, sender, title, company name.
                            Dim msgRe As String = RcDt & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & compname & vbCrLf
                            Dim msgTcg As String = RcDt & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & compname
                            ' Avoids duplicates: if any non-blank stored line decrypts to a
                            ' "frndrequest" from the same sender, nothing is appended. A line that
                            ' fails to decrypt throws out to the outer handler, and the request is
                            ' then not saved.
                            If File.Exists(LocalFile) Then
                                Dim NtExst As Boolean = False
                                Using reader As StreamReader = New StreamReader(LocalFile)
                                Dim MsgTmp As String = ""
                                Dim DtLine As String
                                While reader.Peek() <> -1
                                    DtLine = reader.ReadLine()
                                    If Not DtLine.Trim = "" Then
                                        MsgTmp = DecryptWithKey(DtLine, ShKey)

                                        Dim Sp() As String = MsgTmp.Split("ø")
                                        If Sp.Length > 1 Then
                                            If Sp(1) = "frndrequest" And Sp(2) = pres.From.User Then
                                                NtExst = True
                                                Exit While
                                            Else
                                                NtExst = False
                                            End If
                                        End If
                                    End If
                                End While
                                End Using

                                If NtExst = False Then
                                    Dim wr As StreamWriter
                                    wr = New StreamWriter(LocalFile, True)
                                    ' Each record is written as a newline followed by the
                                    ' encrypted text, so every entry starts on its own line. A
                                    ' leading blank line in a new file is skipped by the scan
                                    ' above.
                                    wr.Write(vbNewLine & EncryptWithKey(msgRe, ShKey))
                                    wr.Close()
                                    ' Marks this user's tree node green and bold to show that an
                                    ' unread notification exists.
                                    ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                                End If
                            Else
                                Dim wr As StreamWriter
                                wr = New StreamWriter(LocalFile, True)
                                wr.Write(vbNewLine & EncryptWithKey(msgRe, ShKey))
                                wr.Close()
                                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                            End If
                        End If
                    End If

                ElseIf pres.Type = PresenceType.subscribed Then
                    ' The contact accepted our request. Its company details are fetched again the
                    ' same way, and a roster row is added only if no row exists for this company
                    ' and ledger. The columns are 0 ledger, 1 company, 2 name, 3 software.
                    Dim mSendStr As String = "{""reqtype"":""" & "companyinfo" & """,""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""code"":""" & pres.From.User & """}"
                    Dim data As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(mSendStr, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                    Dim dParsed As JObject = JObject.Parse(ObjConMod.DecryptWithKey(data, "YOUR_ENCRYPTION_KEY"))
                    Dim dRes As String = dParsed.SelectToken("response").ToString()
                    Dim dic As Integer = 0

                    If dRes.Trim(""""c).ToUpper = "OK" Then

                        Dim compname As String = dParsed.SelectToken("compname").ToString().Replace("""", "")
                        Dim ShowText As String = compname

                        Dim dr() As DataRow = dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerID='" & EscapeFilterValue(pres.From.User) & "'")
                        If dr.Length = 0 Then
                            Dim dRow As DataRow = dtRoaster.NewRow()
                            dRow(0) = pres.From.User
                            dRow(1) = txtUserID.Text
                            dRow(2) = dParsed.SelectToken("compname").ToString.Replace("""", "")
                            dRow(3) = dParsed.SelectToken("software").ToString.Replace("""", "")

                            dtRoaster.Rows.Add(dRow)
                        End If

                        ' The friend list is refreshed only while the form is TopMost.
                        If Me.TopMost Then
                            If LvFriendListMessage.InvokeRequired Then
                                Dim dlg As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                LvFriendListMessage.BeginInvoke(dlg, New Object() {pres.From.User, ShowText, pres.Status})
                            Else
                                Me.LvFriendListLoad(pres.From.User, ShowText, pres.Status)
                            End If
                        End If

                        Button1.Enabled = True


                        ' Registers the pairing with the web API: requestid is our user and
                        ' friendid is the peer.
                        mSendStr = "{""reqtype"":""" & "addfriend" & """,""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & pres.From.User & """}"
                        data = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(mSendStr, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                        dParsed = JObject.Parse(ObjConMod.DecryptWithKey(data, "YOUR_ENCRYPTION_KEY"))
                        dRes = dParsed.SelectToken("response").ToString()

                        If dRes.Trim(""""c).ToUpper = "OK" Then

                            Call ObjConMod.AdRoasterTreeView(pres.From.User, compname, txtUserID.Text)

                            ' The grabbers send later presence and message stanzas from this peer
                            ' to the callbacks. They compare bare JIDs, so any resource of the
                            ' peer matches.
                            xmpp.PresenceGrabber.Add(New Jid(pres.From.Bare), New agsXMPP.Collections.BareJidComparer(), New PresenceCB(AddressOf PresenceCallback), Nothing)
                            xmpp.MesagageGrabber.Add(New Jid(pres.From.Bare), New agsXMPP.Collections.BareJidComparer(), New MessageCB(AddressOf MessageCallBack), Nothing)
                        End If
                    End If

                ElseIf pres.Type = PresenceType.available Then
                    If Me.TopMost Then
                        If LvFriendListMessage.InvokeRequired Then
                            Dim dlg As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                            LvFriendListMessage.BeginInvoke(dlg, New Object() {pres.From.User, "", pres.Status})
                        Else
                            Me.LvFriendListLoad(pres.From.User, "", pres.Status)
                        End If
                    End If
                    ' The status key is "ownUser#peer", one entry for each pairing.
                    ObjConMod.UpdateStatus(txtUserID.Text & "#" & pres.From.User, "Online")
                    Button1.Enabled = True
                Else
                    If Me.TopMost Then
                        If LvFriendListMessage.InvokeRequired Then
                            Dim dlg As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                            LvFriendListMessage.BeginInvoke(dlg, New Object() {pres.From.User, "", pres.Status})
                        Else
                            Me.LvFriendListLoad(pres.From.User, "", pres.Status)
                        End If
                    End If
                    ' Other presence types only refresh the list; only "unavailable" also marks
                    ' the pairing Offline.
                    If pres.Type = PresenceType.unavailable Then ObjConMod.UpdateStatus(txtUserID.Text & "#" & pres.From.User, "Offline")
                    Button1.Enabled = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub xmpp_Message(ByVal Sender As Object, ByVal msg As agsXMPP.protocol.client.Message)
        ManageMessage(Sender, msg)
    End Sub

#End Region

    ''' <summary>
    ''' ProcessAlert takes no parameters, so the alert text travels in the thread's Name and is read
    ''' back from Thread.CurrentThread. The thread is a background thread, so it does not keep the
    ''' application running on exit.
    ''' </summary>
    Private Sub Thread_Process_Alert(ByVal Message As String)
        Try
            Dim newThread As New Thread(AddressOf ProcessAlert)

            newThread.Priority = ThreadPriority.Lowest
            newThread.IsBackground = True
            newThread.Name = Message
            ' Start thread
            newThread.Start()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub ProcessAlert()
        Dim processalert As New frmProcess
        ' Pass the alert text to the form
        processalert.Tag = Thread.CurrentThread.Name
        ' Places the form at the bottom-right, just above the taskbar. The y value is screen
        ' height minus taskbar height minus form height; for example, 1080 − (1080 − 1040) − 200 =
        ' 840.
        processalert.DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - processalert.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - processalert.Height)
        Try
            ' ShowDialog runs its own message loop on this thread, so the thread lives until the
            ' alert is closed.
            processalert.ShowDialog()
        Catch ex As Exception
            ' Thread Ended or failed
        End Try
    End Sub

    ''' <summary>
    ''' Called by the presence grabber set up in xmpp_Onpresence for an accepted contact. It builds
    ''' a status text from the presence and returns early when the presence comes from the signed-in
    ''' user.
    ''' </summary>
    Private Sub PresenceCallback(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        Try
            Dim status As String = pres.Status & "(" & IIf(CInt(pres.Type) = -1, "Available", "Unavailable") & ")"

            If pres.From.User = txtUserID.Text Then Exit Sub
        Catch ex As Exception

        End Try
    End Sub
End Class
