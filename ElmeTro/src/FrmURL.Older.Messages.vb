Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.Base
Imports agsXMPP.Xml.Dom
Imports Newtonsoft.Json.Linq
Imports System.Data
Imports System.IO
Imports System.Security.Cryptography
Imports System.Net.Dns
Imports System.Data.SQLite
Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

#Region "XMPP Presence And Connections"
    ''' <summary>
    ''' Receives partner presence through the PresenceGrabber entries that xmpp_roaster and
    ''' AddContact register for each partner's bare JID. Presence from the user's own ID stops here,
    ''' and any exception is swallowed.
    ''' </summary>
    Private Sub PresenceCallback(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        Try
            ' Builds a label such as "Busy(Available)". Only the available type maps to
            ' "Available", and every other presence type maps to "Unavailable".
            Dim s As String = pres.Status & "(" & IIf(pres.Type = PresenceType.available, "Available", "Unavailable") & ")"
            If pres.From.User = txtUserID.Text Then
                Exit Sub
            End If
        Catch ex As Exception
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Forwards a voucher received as JSON to a partner over XMPP. Bool is the result: it starts
    ''' False and becomes True only after the message is sent while authenticated and online. A
    ''' partner missing from the roster, an absent token or any exception leaves it False.
    ''' </summary>
    Public Sub PostVoucherFromSocket(ByRef json As JObject, ByRef Bool As Boolean)
        Bool = False
        Try
            ' The recipient JID is the "to" value with quotes stripped, then "@" and Srvr. It is
            ' kept in the shared JidRecv field.
            JidRecv = json.SelectToken("to").ToString().Replace("""", "") & "@" & Srvr
            Dim decMSG As String = ObjConMod.DecryptWithKey(json.SelectToken("apikey").ToString().Replace("""", ""), "YOUR_DECRYPTION_KEY")
            ' The decrypted apikey is split on "#". More than three parts means the payload
            ' carries its own partyname. Otherwise the name must come from the roster row, and the
            ' method gives up if there is none.
            Dim arr() As String = decMSG.Split("#")
            ' The roster is looked up by the current company (txtUserID) and by the partner's
            ' ledger ID taken from "to".
            Dim arrRow() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & json.SelectToken("to").ToString().Replace("""", "") & "'")
            Dim partyname As String = ""
            If arr.Length > 3 Then
                partyname = json.SelectToken("partyname").ToString().Replace("""", "")
            Else
                If arrRow.Length = 0 Then
                    Bool = False
                    Exit Sub
                Else
                    partyname = arrRow(0)("LedgerName")
                End If
            End If
            ' The transaction ID is the user ID, the recipient ID and the message id joined with
            ' no separator. Example: "A1" + "B2" + "7" gives "A1B27".
            Dim trid As String = txtUserID.Text & json.SelectToken("to").ToString().Replace("""", "") & json.SelectToken("id").ToString().Replace("""", "")
            ' outstr is a text snapshot, so the edits below are plain substitutions over the whole
            ' JSON string. Each one changes every occurrence of the value, in any field.
            Dim outstr As String = json.ToString()
            json.SelectToken("from").Replace(CmbCompany.Text)
            outstr = outstr.Replace(json.SelectToken("to").ToString().Replace("""", ""), partyname)
            ' Renames the "id" key to "msgid", which is the key ManageMessage reads when a voucher
            ' arrives.
            outstr = outstr.Replace("""id""", """msgid""")
            outstr = outstr.Replace(json.SelectToken("id").ToString().Replace("""", ""), trid)
            ' The voucher type is mirrored for the receiving side: Sales and Purchase swap, and
            ' Payment and Receipt swap. The match ignores case. Any other type passes through
            ' unchanged.
            If json.SelectToken("vtype").ToString().Replace("""", "").ToUpper() = "SALES" Then
                outstr = outstr.Replace(json.SelectToken("vtype").ToString().Replace("""", ""), "Purchase")
            ElseIf json.SelectToken("vtype").ToString().Replace("""", "").ToUpper() = "PURCHASE" Then
                outstr = outstr.Replace(json.SelectToken("vtype").ToString().Replace("""", ""), "Sales")
            ElseIf json.SelectToken("vtype").ToString().Replace("""", "").ToUpper() = "PAYMENT" Then
                outstr = outstr.Replace(json.SelectToken("vtype").ToString().Replace("""", ""), "Receipt")
            ElseIf json.SelectToken("vtype").ToString().Replace("""", "").ToUpper() = "RECEIPT" Then
                outstr = outstr.Replace(json.SelectToken("vtype").ToString().Replace("""", ""), "Payment")
            End If
            ' The encrypted apikey text is replaced by its decrypted form. Then the whole message
            ' is encrypted with ShKey, the same key ManageMessage uses for bodies that do not
            ' start with "***".
            outstr = outstr.Replace(json.SelectToken("apikey").ToString().Replace("""", ""), decMSG)
            ' outMessage is a form-level field that ManageMessage also writes when it sends a
            ' DELVACK.
            outMessage = outstr
            outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
            Dim mSaveInc As Integer = 1
            ' VB's And does not short-circuit, so IsInternetOn runs even when the session is not
            ' authenticated.
            If xmpp.Authenticated And IsInternetOn() Then
                Dim message As Message = New Message(New Jid(JidRecv), MessageType.chat, outMessage)
                xmpp.Send(message)
                Label2.Text = "Posted Successfully."
                Bool = True
            Else
                Bool = False
            End If
        Catch ex As Exception
            Bool = False
        End Try

    End Sub
    ''' <summary>
    ''' Handles each chat message passed on by MessageCallBack. A body-less message with a
    ''' "displayed" receipt is answered with a "chatsuccess" receipt. A message with a body is
    ''' acknowledged, deduplicated by packet Id, decoded and then routed by vtype: MESSAGE goes to a
    ''' chat log file, DELVACK marks the outbox, and other types go to the inbox. No path assigns
    ''' the result, so it returns the default False. Exceptions are appended to the user's
    ''' errorlog.txt.
    ''' </summary>
    Private Function ManageMessage(ByRef Sender As Object, ByRef Msg As Message) As Boolean
        Try

            ' In VB, comparing a string with = Nothing is also True for an empty string, so an
            ' empty body is handled here as well.
            If Msg.Body = Nothing Then
                If ((CType(Msg, Node)).ToString.Contains("<received xmlns=""urn:xmpp:receipts"" type=""displayed""")) Then
                    Dim ipDom As MSXML2.DOMDocument30Class
                    Dim strMessage As String

                    Try
                        ' With async off, loadXML finishes before it is read. With
                        ' resolveExternals off, no external resources are fetched while parsing.
                        ipDom = New MSXML2.DOMDocument30Class
                        ipDom.async = False
                        ipDom.resolveExternals = False
                        ipDom.loadXML(CType(Msg, Node).ToString)
                        ' The reply id is the value of the third attribute of the received
                        ' element, so it depends on the attribute order in the incoming stanza.
                        strMessage = "<message from=""" + txtUserID.Text + UseSrvr + """ to=""" + CType(Msg, XmppPacket).From.ToString + """ type=""chatsuccess""" + " id=""" + ipDom.getElementsByTagName("message/received").Item(0).attributes.Item(2).text + """>" + "<received xmlns=""urn:xmpp:receipts""></received></message>"
                        xmpp.Send(strMessage)
                    Catch ex As Exception
                    End Try

                    Exit Function
                End If

            Else
                Dim sm As String
                ' The displayed receipt is sent before the duplicate check, so a repeated message
                ' is still acknowledged even though its processing stops below.
                sm = "<message from='" + txtUserID.Text + UseSrvr + "' to='" + CType(Msg, XmppPacket).From.ToString + "'>" + "<received xmlns='urn:xmpp:receipts' type='displayed' id='" + CType(Msg, XmppPacket).Id + "'></received></message>"
                xmpp.Send(sm)
                ' The table name is the user ID in brackets. Single quotes in the Id are doubled
                ' for the SQL string literal.
                Dim str As String = "Select msgid from [" + txtUserID.Text + "] where msgid='" + Replace(CType(Msg, XmppPacket).Id, "'", "''") + "'"
                ' An Id not yet stored is saved as both msgid and transid. An Id already present
                ' ends processing, so a redelivered message does nothing more.
                If ExecuteScalar(str) = 0 Then
                    str = "Insert into [" + txtUserID.Text + "](msgid,transid) values('" + Replace(CType(Msg, XmppPacket).Id, "'", "''") + "','" + Replace(CType(Msg, XmppPacket).Id, "'", "''") + "')"
                    ExecuteNonQuery(str)
                Else
                    Exit Function
                End If
            End If

            ' Body-less messages that were not displayed receipts reach this test and are skipped.
            If Msg.Body Is Nothing = False Then
                Dim strPartyCode As String = CType(Msg, XmppPacket).From.User
                Dim confMsgid As Integer = 0
                Dim arrsub() As String = Nothing
                Dim dataRows() As DataRow
                Dim mJObject As JObject

                ' A body starting with "***" is plain JSON after that marker. Any other body is
                ' decrypted with ShKey first. A body shorter than three characters makes Substring
                ' throw, and the error is logged.
                If Msg.Body.Substring(0, 3) = "***" Then
                    mJObject = JObject.Parse(Msg.Body.Replace("***{", "{"))
                Else
                    mJObject = JObject.Parse(DecryptWithKey(Msg.Body, ShKey))
                End If
                Dim str1 As String = mJObject.SelectToken("vtype").ToString()
                ' The roster filter uses the packet's To user as the company and its From user as
                ' the ledger. A sender without a row is dropped silently.
                dataRows = ObjConMod.dtRoaster.Select("CompanyID='" + CType(Msg, XmppPacket).To.User + "' and LedgerID='" + CType(Msg, XmppPacket).From.User + "'")
                Dim PartyName As String = ""
                PartyName = Replace(PartyName, """", "")
                If dataRows.Length = 0 Then
                    Exit Function
                Else
                    PartyName = dataRows(0)("LedgerName")
                End If

                ' JToken.ToString keeps the JSON quotes on string values, so they are stripped
                ' before vtype and msgid are compared.
                str1 = Replace(str1, """", "")
                Dim VoucherNo As String = ""
                VoucherNo = mJObject.SelectToken("msgid").ToString()
                VoucherNo = Replace(VoucherNo, """", "")


                ' Chat text is appended to LocalFolder\<user><partner>Message.txt. Each entry
                ' starts after a blank line as msgid, "ø", the party name, " ->  " and the text,
                ' with a literal "\n" turned into a line break. Example: "42øAcme ->  hi".
                If str1.ToUpper = "MESSAGE" Then
                    UpdateTreeViewDetail(txtUserID.Text + "#" + CType(Msg, XmppPacket).From.User, Drawing.Color.DarkMagenta, Drawing.FontStyle.Bold)
                    UpdateTreeViewDetail(txtUserID.Text, Drawing.Color.DarkMagenta, Drawing.FontStyle.Bold)
                    Dim fileString As String = LocalFolder + "\" + txtUserID.Text + CType(Msg, XmppPacket).From.User + "Message.txt"
                    Dim strAppend As String = vbCrLf + vbCrLf + mJObject.SelectToken("msgid").ToString().Replace("""", "") + "ø" + PartyName + " ->  " + Replace(mJObject.SelectToken("message").ToString().Replace("""", ""), "\n", vbCrLf)
                    Dim strStore As String = vbCrLf + vbCrLf + mJObject.SelectToken("msgid").ToString().Replace("""", "") + "ø" + PartyName + " ->  " + Replace(mJObject.SelectToken("message").ToString().Replace("""", ""), "\n", vbCrLf)
                    ' Each line of the existing log is split on "ø". A line whose first piece
                    ' equals this msgid marks the message as already logged, so it is neither
                    ' written nor shown again.
                    If System.IO.File.Exists(fileString) Then
                        Dim file As New System.IO.StreamReader(fileString)
                        Dim ReadTransIdString As Boolean = False
                        Dim stringToAdd As String = ""
                        Do While (file.Peek() <> -1)
                            Dim myString As String = file.ReadLine()
                            Dim myArry() As String = myString.Split("ø")
                            If myArry.Length > 1 Then
                                If CType(myArry(0), String) = mJObject.SelectToken("msgid").ToString().Replace("""", "") Then
                                    ReadTransIdString = True
                                    Exit Do
                                Else
                                    ReadTransIdString = False
                                End If
                            End If
                        Loop
                        file.Close()
                        If ReadTransIdString = False Then
                            Dim sw As New StreamWriter(fileString, True)
                            sw.Write(strAppend)
                            sw.Close()
                            txtInboxMessage.Text = txtInboxMessage.Text + vbCrLf + vbCrLf + PartyName + " ->  " + mJObject.SelectToken("message").ToString().Replace("""", "")
                            Exit Function
                        End If
                    Else
                        System.IO.File.AppendAllText(fileString, strAppend)
                        txtInboxMessage.Text = txtInboxMessage.Text + vbCrLf + vbCrLf + PartyName + " ->  " + mJObject.SelectToken("message").ToString().Replace("""", "")
                        Exit Function
                    End If
                End If

                Dim lv As ListView
                lv = LvVoucherOutbox
                ' DELVACK is the acknowledgement sent further below. It turns the outbox row whose
                ' text exactly matches the msgid light green. Every DELVACK ends processing here,
                ' whether or not a row matched.
                If str1.ToUpper = "DELVACK" Then
                    If lv.Items.Count > 0 Then
                        Dim item As ListViewItem = lv.FindItemWithText(VoucherNo, False, 0, False)
                        If item IsNot Nothing Then
                            lv.Items(item.Index).BackColor = Drawing.Color.LightGreen
                            Exit Function
                        Else
                            item = Nothing
                        End If
                    End If
                    Exit Function
                End If
                lv = Nothing

                lv = LvVoucherInbox
                ' A voucher already listed in the inbox (exact msgid match) is ignored, and no
                ' further DELVACK is sent.
                If lv.Items.Count > 0 Then
                    VoucherNo = mJObject.SelectToken("msgid").ToString()
                    VoucherNo = Replace(VoucherNo, """", "")
                    Dim item As ListViewItem = lv.FindItemWithText(VoucherNo, False, 0, False)
                    If item IsNot Nothing Then
                        Exit Function
                    Else
                        item = Nothing
                    End If
                End If
                ' The acknowledgement goes to the sender's bare JID. It holds only msgid and vtype
                ' DELVACK, is encrypted with ShKey and is sent only while authenticated.
                JidRecv = CType(Msg, XmppPacket).From.Bare
                outMessage = "{""msgid"":""" + VoucherNo + """,""vtype"":""DELVACK""}"
                outMessage = EncryptWithKey(outMessage, ShKey)
                If xmpp.Authenticated Then
                    SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text + UseSrvr), New Jid(JidRecv))
                End If

                Dim vinBox As String = LocalFolder + "\" + txtUserID.Text + "VoucherInbox.txt"
                ' A stored inbox line is the encrypted msgid, a comma and the body exactly as
                ' received. LoadVoucher later splits this text on "," and decrypts both parts.
                Dim str As String = EncryptWithKey(mJObject.SelectToken("msgid").ToString(), ShKey) + "," + Msg.Body
                ' A line identical to this entry means it was already handled. Otherwise only URL
                ' vouchers are posted. A "FAILED" reply keeps the entry in the file, and any other
                ' reply is shown in the inbox.
                If System.IO.File.Exists(vinBox) Then
                    Dim file As New System.IO.StreamReader(vinBox)
                    Dim matchstr As Boolean = False
                    Dim myString As String = ""
                    Do While (file.Peek() <> -1)
                        Dim myStr As String = file.ReadLine()
                        If myStr = str Then
                            matchstr = True
                            Exit Do
                        Else
                            myString = myString + vbCrLf + myStr
                        End If
                    Loop
                    file.Close()
                    If Not matchstr Then
                        If str1.ToUpper = "URL" Then
                            Dim URL As String = PostWebData(mJObject.SelectToken("message").ToString(), lblDsnName.Text, lblUid.Text)
                            If URL <> "FAILED" Then
                                ' The list may be touched from the XMPP thread, so it is updated
                                ' through BeginInvoke when the control requires it.
                                If LvVoucherInbox.InvokeRequired Then

                                    Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                    ' The subject column shows the post reply, then " --> " and
                                    ' the subject, e.g. "OK --> Invoice 12".
                                    LvVoucherInbox.BeginInvoke(d, New Object() {VoucherNo, PartyName, URL + " --> " + mJObject.SelectToken("subject").ToString().Replace("""", ""), mJObject.SelectToken("message").ToString()})


                                Else
                                    ListViewVoucherInboxAddItem(VoucherNo, PartyName, URL + " --> " + mJObject.SelectToken("subject").ToString().Replace("""", ""), mJObject.SelectToken("message").ToString())
                                End If
                            Else
                                ' The entry is appended after a line break, so it starts on its
                                ' own line.
                                Dim wrFile As New StreamWriter(vinBox, True)

                                wrFile.Write(vbCrLf + str)
                                wrFile.Close()
                            End If
                        End If
                    End If
                Else
                    If str1.ToUpper = "URL" Then
                        Dim blnByApiKey As Boolean = False
                        Dim apikey As String
                        Try
                            apikey = mJObject.SelectToken("apikey").ToString().Replace("""", "")
                            blnByApiKey = True
                        Catch ex As Exception
                            blnByApiKey = False
                        End Try
                        Dim URL As String = PostWebData(mJObject.SelectToken("message").ToString(), lblDsnName.Text, lblUid.Text)
                        If URL <> "FAILED" Then
                            If LvVoucherInbox.InvokeRequired Then

                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                LvVoucherInbox.BeginInvoke(d, New Object() {VoucherNo, PartyName, URL + " --> " + mJObject.SelectToken("subject").ToString().Replace("""", ""), mJObject.SelectToken("message").ToString()})


                            Else
                                ListViewVoucherInboxAddItem(VoucherNo, PartyName, URL + " --> " + mJObject.SelectToken("subject").ToString().Replace("""", ""), mJObject.SelectToken("message").ToString())
                            End If
                        Else
                            ' Without the append flag this creates the file. This branch runs only
                            ' when the file does not exist yet.
                            Dim wrFile As New StreamWriter(vinBox)
                            wrFile.Write(str)
                            wrFile.Close()
                        End If
                    End If
                End If
                ' After an inbox voucher, both the partner's node (user#partner) and the user's
                ' own node are drawn blue and bold.
                UpdateTreeViewDetail(txtUserID.Text + "#" + CType(Msg, XmppPacket).From.User, Drawing.Color.Blue, Drawing.FontStyle.Bold)
                UpdateTreeViewDetail(txtUserID.Text, Drawing.Color.Blue, Drawing.FontStyle.Bold)
                lv = Nothing
            End If
        Catch ex As Exception
            Dim wr As New StreamWriter(LocalFolder + "\" + txtUserID.Text + "errorlog.txt", True)
            wr.Write("IncomingMsg" & ex.Message & vbCrLf)
            wr.Close()
        End Try

    End Function

    ''' <summary>
    ''' Adds one row to the inbox list. The first call builds four columns from 90% of
    ''' ListViewWidth: TransactionID and QUERY are zero-width and hidden, NAME OF ACCOUNT gets 40%
    ''' and SUBJECT gets 60%. Example: 1000 gives 900, so the columns are 360 and 540 px.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal SUBJECT As String, ByVal QUERY As String)
        With LvVoucherInbox
            Dim arritem(1) As ListViewItem
            If LvVoucherInbox.Columns.Count = 0 Then
                ' The / operator yields a Double that is rounded on assignment. Example: 955 * 90
                ' / 100 = 859.5 rounds to 860.
                Dim width As Integer = ListViewWidth * 90 / 100
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", width * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", width * 40 \ 100, HorizontalAlignment.Left)
                .Columns.Add("SUBJECT", width * 60 \ 100, HorizontalAlignment.Left)
                .Columns.Add("QUERY", width * 0 \ 100, HorizontalAlignment.Left)

            End If
            Dim str As String
            str = ""
            If .Items.Count > 0 Then
                str = TransactionID
                ' The lookup key has quotes removed and commas turned into "$", the same form
                ' LoadVoucher builds. If a row already has that text, the new one is skipped.
                str = Replace(Replace(str, """", ""), ",", "$")
                Dim item As ListViewItem = LvVoucherInbox.FindItemWithText(str, False, 0, False)
                If item IsNot Nothing Then
                    Exit Sub
                Else
                    item = Nothing
                End If
            End If
            arritem(0) = .Items.Add(TransactionID.Replace("""", ""))
            arritem(0).SubItems.Add(NAMEOFACCOUNT.Replace("""", ""))
            arritem(0).SubItems.Add(SUBJECT.Replace("""", ""))
            ' QUERY loses its first and last characters, which removes the quotes of a JSON string
            ' value. A QUERY shorter than two characters makes Substring throw.
            arritem(0).SubItems.Add(QUERY.Substring(1, QUERY.Length - 2))
            ' Invalidating the new row's bounds and calling Update repaints it at once.
            arritem(0).ListView.Invalidate(arritem(0).Bounds)
            arritem(0).ListView.Update()
            .View = View.Details
        End With

    End Sub
    ''' <summary>
    ''' Fills the inbox list from &lt;user&gt;VoucherInbox.txt. Each line is split on ",": the first
    ''' piece is the decrypted msgid and the second is the body decrypted with ShKey. Only the first
    ''' two pieces are read, so a body containing a comma is cut. Lines with an empty first piece
    ''' are skipped. Any exception stops loading without a message.
    ''' </summary>
    Private Sub LoadVoucher()
        Try
            Dim vinBox As String = LocalFolder + "\" + txtUserID.Text + "VoucherInbox.txt"
            Dim slno As Integer
            slno = 0
            If System.IO.File.Exists(vinBox) Then
                Dim file As New System.IO.StreamReader(vinBox)

                Dim myString As String = ""
                Do While (file.Peek() <> -1)
                    slno = slno + 1
                    myString = file.ReadLine()
                    Dim arrstr() As String = myString.Split(",")
                    If arrstr(0).ToString() <> "" Then
                        arrstr(0) = DecryptWithKey(arrstr(0), ShKey)
                        Dim mJObject As JObject = JObject.Parse(DecryptWithKey(arrstr(1), ShKey))
                        Dim str1 As String = mJObject.SelectToken("vtype").ToString()
                        str1 = Replace(str1, """", "")
                        Dim VoucherNo As String = ""
                        VoucherNo = mJObject.SelectToken("msgid").ToString()
                        VoucherNo = Replace(Replace(VoucherNo, """", ""), ",", "$")
                        ' Only an exact, case-sensitive vtype of "odbc" reaches the list. The
                        ' "Payment Voucher" rename does not affect that test.
                        If str1 = "Payment Voucher" Then str1 = "Payment"
                        If str1 = "odbc" Then
                            If LvVoucherInbox.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                LvVoucherInbox.BeginInvoke(d, New Object() {VoucherNo, CType(mJObject.SelectToken("from"), String), CType(mJObject.SelectToken("subject"), String), CType(mJObject.SelectToken("query"), String)})
                            Else
                                ListViewVoucherInboxAddItem(VoucherNo, mJObject.SelectToken("from"), mJObject.SelectToken("subject"), mJObject.SelectToken("query"))
                            End If
                        End If
                    End If
                Loop
                file.Close()
            End If
        Catch ex As Exception
        End Try

    End Sub

#Region "Manage Message & Notification"
    ''' <summary>
    ''' A double-click on a notification whose fourth column reads "Add ElmeTro Partner Request"
    ''' shows the alert panel for the requester named in column two. If the roster already has that
    ''' ledger name for this company, a message follows and the list stays enabled. Otherwise the
    ''' list is disabled while the panel is open.
    ''' </summary>
    Private Sub LvNotification_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LvNotification.MouseDoubleClick
        If LvNotification.SelectedItems.Count > 0 Then
            If LvNotification.SelectedItems(0).SubItems(3).Text = "Add ElmeTro Partner Request" Then
                pnlAlert.Visible = True
                Dim arrLedger() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" + txtUserID.Text + "' and LedgerName='" + LvNotification.SelectedItems(0).SubItems(1).Text + "'")
                If arrLedger.Length > 0 Then
                    ' Column 2 of the roster row is the name shown to the user, as in populateLV.
                    MsgBox(arrLedger(0)(2).ToString + " is already added in your connection list. Please try another ElmeTro ID.")
                    arrLedger = Nothing
                    Exit Sub
                End If
                lblCompanyName.Text = LvNotification.SelectedItems(0).SubItems(1).Text
                LvNotification.Enabled = False

            End If
        End If

    End Sub

#End Region
#Region "xmpp Connection"

    ''' <summary>
    ''' Each partner's MesagageGrabber entry leads here. The result of ManageMessage is discarded.
    ''' </summary>
    Private Sub MessageCallBack(ByVal sender As Object, ByVal Msg As Message, ByVal data As Object)
        Call ManageMessage(sender, Msg)
    End Sub

    ''' <summary>
    ''' Sets the label to "Connected" for any presence it receives. The presence contents are
    ''' ignored.
    ''' </summary>
    Private Sub PresenceCallbackSelf(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        Label1.Text = "Connected"
    End Sub

#End Region

End Class
