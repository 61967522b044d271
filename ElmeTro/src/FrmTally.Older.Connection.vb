Imports System
Imports System.Data
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports System.Threading
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    Public Sub xmpp_Onpresence(ByVal Sender As Object, ByVal pres As agsXMPP.protocol.client.Presence)
        Try
            ' A presence from the signed-in sender's own account only updates the window title,
            ' shown as user(status), and goes no further.
            If pres.From.User = jidSender.User Then
                Me.Text = pres.From.User & "(" & pres.Status & ")"
            Else
                ' Presences whose sender and recipient share the same user part are ignored; every
                ' other presence is handled by its type: subscribe, subscribed, available, or any
                ' other type.
                If pres.From.User <> pres.To.User Then
                    If pres.Type = PresenceType.subscribe Then
                        ' Single quotes are doubled so the IDs stay literal inside the
                        ' DataTable.Select filter. A row matching this company and the requesting
                        ' ledger means the partner is already in the roster.
                        Dim dr() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "' and LedgerID='" & pres.From.User.Replace("'", "''") & "'")
                        If dr.Length > 0 Then
                            ' For a known partner the request is accepted at once. The form's
                            ' presence object p is readdressed to the requester's bare JID and
                            ' sent as subscribed, then the client's own presence is re-broadcast,
                            ' and no notification is written.
                            p.To = New Jid(pres.From.Bare)
                            p.Type = PresenceType.subscribed
                            xmpp.Send(p)
                            xmpp.SendMyPresence()
                            Exit Sub
                        End If
                        ' Unknown requesters are checked against the web service. The companyinfo
                        ' request carries the global credentials and the requester's user part as
                        ' the code. It is encrypted, posted to ApiUrl, and the reply is decrypted
                        ' before it is parsed.
                        Dim strData As String = New JObject(New JProperty("reqtype", "companyinfo"), New JProperty("userid", GlobleEMail), New JProperty("passwd", GloblePass), New JProperty("code", pres.From.User)).ToString(Newtonsoft.Json.Formatting.None)
                        Dim strJSON As String = GetWebData(EncryptWithKey(strData, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                        Dim obj As JObject = JObject.Parse(DecryptWithKey(strJSON, "YOUR_ENCRYPTION_KEY"))
                        Dim strres As String = obj.SelectToken("response").ToString
                        Dim msgCount As Integer = 0
                        ' ToString on a JSON string token keeps its quotes, so the value is
                        ' compared with a quoted OK. For example, a response of "ok" becomes
                        ' "\"ok\"" and then "\"OK\"" after ToUpper, so it is accepted.
                        If strres.ToUpper = """OK""" Then
                            Dim StrFromCompany As String = obj.SelectToken("compname").ToString.Replace("""", "")
                            Thread_Process_Alert("New Connection request received from Company " & obj.SelectToken("compname").ToString & vbCrLf & "Kindly check notification.")
                            ' The message id is the current time down to milliseconds. The display
                            ' date rearranges the yyyyMMdd text: characters 6–7 give the day, 4–5
                            ' the month (passed through MonthName, so 07 gives July), and 0–3 the
                            ' year, joined as day-Month-year.
                            Dim Strmsgid As String = Format$(DateTime.Now, "yyyyMMddHHmmssfff")
                            Dim strdt As String = Format$(DateTime.Now, "yyyyMMdd")
                            Dim Strmsgdate As String = strdt.Substring(6, 2) & "-" & MonthName(Val(strdt.Substring(4, 2))) & "-" & strdt.Substring(0, 4)

                            ' Presence events may arrive off the UI thread. In that case the
                            ' notification row is queued onto the list view's thread with
                            ' BeginInvoke, which does not wait for the row to be added.
                            If LvNotification.InvokeRequired Then
                                Dim d As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                                LvNotification.BeginInvoke(d, New Object() {Strmsgid, "Add ElmeTro Partner Request", "", Strmsgdate, StrFromCompany, pres.From.User})
                            Else
                                ListViewNotification(Strmsgid, "Add ElmeTro Partner Request", "", Strmsgdate, StrFromCompany, pres.From.User)
                            End If

                            ' Notifications are kept per user ID in LocalFolder. Each record holds
                            ' the fields id, frndrequest, requester, title and company, joined
                            ' with ø, and the whole record is encrypted with ShKey before storage.
                            Dim strnotfile As String = LocalFolder & "\" & txtUserID.Text & "notification.txt"
                            Dim strnnotdatadec As String = Strmsgid & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & StrFromCompany + vbCrLf
                            Dim strnotdatadec_Chk As String = Strmsgid & "øfrndrequestø" & pres.From.User & "øAdd ElmeTro Partner Requestø" & StrFromCompany

                            ' The existing file is scanned so that a requester gets only one
                            ' pending frndrequest record. Each non-blank line is decrypted and
                            ' split on ø. Fields 1 and 2 must match the request type and the
                            ' sender, and the scan stops at the first match.
                            If System.IO.File.Exists(strnotfile) Then
                                Dim rs As System.IO.StreamReader = New StreamReader(strnotfile)
                                Dim chk As Boolean = False
                                Dim mg As String = ""
                                Try
                                Do Until rs.Peek() = -1
                                    mg = rs.ReadLine()
                                    If mg.Trim <> "" Then
                                        Dim msg() As String = DecryptWithKey(mg, ShKey).Split(New Char() {"ø"c})
                                        If msg.Length > 2 Then
                                            If msg(1) = "frndrequest" And msg(2) = pres.From.User Then
                                                chk = True
                                                Exit Do
                                            Else
                                                chk = False
                                            End If
                                        End If
                                    End If
                                Loop
                                Finally
                                    ' Closing in Finally frees the file even if decryption of a
                                    ' line throws. That exception then reaches the outer Catch, so
                                    ' nothing is appended.
                                    rs.Close()
                                End Try
                                If chk = False Then
                                    Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(strnotfile, True)
                                    ' A line break is written before each encrypted record so
                                    ' every record lands on its own line. A blank first line is
                                    ' harmless because the reader skips blank lines.
                                    sw.Write(vbCrLf & EncryptWithKey(strnnotdatadec, ShKey))
                                    sw.Close()
                                    ' Once a new record is stored, the user's tree node is set to
                                    ' green bold to signal an unread notification.
                                    UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                                End If
                            Else
                                ' Opening the StreamWriter in append mode creates the file when it
                                ' is missing, so the first request is written the same way as
                                ' later ones.
                                Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(strnotfile, True)
                                sw.Write(vbCrLf & EncryptWithKey(strnnotdatadec, ShKey))
                                sw.Close()
                                UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                            End If
                        Else
                            MsgBox("Invalid Partner Company.")
                        End If
                    ElseIf pres.Type = PresenceType.subscribed Then
                        Dim strData As String = New JObject(New JProperty("reqtype", "companyinfo"), New JProperty("userid", GlobleEMail), New JProperty("passwd", GloblePass), New JProperty("code", pres.From.User)).ToString(Newtonsoft.Json.Formatting.None)
                        Dim strJSON As String = GetWebData(EncryptWithKey(strData, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                        Dim obj As JObject = JObject.Parse(DecryptWithKey(strJSON, "YOUR_ENCRYPTION_KEY"))
                        Dim strres As String = obj.SelectToken("response").ToString
                        Dim msgCount As Integer = 0
                        If strres.ToUpper = """OK""" Then
                            Dim StrFromCompany As String = obj.SelectToken("compname").ToString.Replace("""", "")
                            Dim CName As String = StrFromCompany
                            Dim newRow As DataRow
                            ' A roster row is added only if none exists for this company and
                            ' ledger. Columns hold the ledger user, the company ID, the company
                            ' name and the software, all read from the reply with quotes stripped.
                            Dim drc() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & pres.From.User & "'")
                            If drc.Length = 0 Then
                                newRow = dtRoaster.NewRow()
                                newRow(0) = pres.From.User
                                newRow(1) = txtUserID.Text
                                newRow(2) = obj.SelectToken("compname").ToString.Replace("""", "")
                                newRow(3) = obj.SelectToken("software").ToString.Replace("""", "")
                                dtRoaster.Rows.Add(newRow)
                            End If
                            ' The friend list is refreshed only while the form is TopMost, and it
                            ' is marshalled to the list's thread when required.
                            If Me.TopMost Then
                                If LvFriendListMessage.InvokeRequired Then
                                    Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                    LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, CName, pres.Status})
                                Else
                                    LvFriendListLoad(pres.From.User, CName, pres.Status)
                                End If
                            End If
                            Button1.Enabled = True

                            ' The friendship is recorded on the service through an addfriend
                            ' request. Only an OK reply adds the tree-view entry and registers the
                            ' grabbers.
                            Dim strAddFriendData As String = New JObject(New JProperty("reqtype", "addfriend"), New JProperty("userid", GlobleEMail), New JProperty("passwd", GloblePass), New JProperty("requestid", txtUserID.Text), New JProperty("friendid", pres.From.User)).ToString(Newtonsoft.Json.Formatting.None)
                            Dim strAddFriendJSON As String = GetWebData(EncryptWithKey(strAddFriendData, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                            Dim Afobj As JObject = JObject.Parse(DecryptWithKey(strAddFriendJSON, "YOUR_ENCRYPTION_KEY"))
                            Dim strAfres As String = Afobj.SelectToken("response").ToString

                            If strAfres.ToUpper = """OK""" Then
                                Call AdRoasterTreeView(pres.From.User, StrFromCompany, txtUserID.Text)
                                ' The grabbers are keyed by bare JID with BareJidComparer, so
                                ' presences and messages from any resource of the partner are
                                ' routed to PresenceCallback and MessageCallBack.
                                xmpp.PresenceGrabber.Add(New Jid(pres.From.Bare), New agsXMPP.Collections.BareJidComparer, New PresenceCB(AddressOf PresenceCallback), Nothing)
                                xmpp.MesagageGrabber.Add(New Jid(pres.From.Bare), New agsXMPP.Collections.BareJidComparer, New MessageCB(AddressOf MessageCallBack), Nothing)
                            End If
                        End If
                    ElseIf pres.Type = PresenceType.available Then
                        If Me.TopMost Then
                            If LvFriendListMessage.InvokeRequired Then
                                Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                                LvFriendListMessage.BeginInvoke(d, New Object() {pres.From.User, "", pres.Status})
                            Else
                                LvFriendListLoad(pres.From.User, "", pres.Status)
                            End If
                        End If
                        Button1.Enabled = True
                    Else
                        If Me.TopMost Then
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
            End If


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Incoming messages are passed on unchanged to ManageMessage together with their sender.
    ''' </summary>
    Private Sub xmpp_Message(ByVal Sender As Object, ByVal msg As agsXMPP.protocol.client.Message)
        ManageMessage(Sender, msg)
    End Sub

    ''' <summary>
    ''' The alert runs on its own STA thread so the popup does not block the caller. The message
    ''' text travels in the thread's Name, which ProcessAlert reads back.
    ''' </summary>
    Private Sub Thread_Process_Alert(ByVal Message As String)
        Try
            Dim thd As New Thread(AddressOf ProcessAlert)
            thd.SetApartmentState(ApartmentState.STA)
            thd.Priority = ThreadPriority.Lowest        'set lowest priority for GUI responsiveness
            thd.IsBackground = True     'must set to True to close form
            thd.Name = Message
            thd.Start()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The popup form gets its own message loop through Application.Run, so it lives and closes on
    ''' the alert thread. The form's Tag carries the thread name, which holds the alert text.
    ''' </summary>
    Private Sub ProcessAlert()
        Dim fm As New frmProcess
        fm.Tag = System.Threading.Thread.CurrentThread.Name
        ' The form is placed in the bottom-right corner, above the strip excluded from the working
        ' area. For a 1920×1080 screen with a 1040-high working area and a 300×100 form, the
        ' position is (1620, 940).
        fm.DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - fm.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - fm.Height)
        Try
            Application.Run(fm)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a status text from the presence, marked Available or Unavailable, and returns early
    ''' when the presence comes from the signed-in user ID.
    ''' </summary>
    Private Sub PresenceCallback(ByVal sender As Object, ByVal pres As agsXMPP.protocol.client.Presence, ByVal data As Object)
        Try
            Dim strPresenceStatus As String = pres.Status & "(" & IIf(pres.Type = PresenceType.available, "Available", "Unavailable") & ")"
            If pres.From.User = txtUserID.Text Then Exit Sub
        Catch ex As Exception
        End Try
    End Sub

End Class
