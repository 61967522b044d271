Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.roster
Imports System
Imports agsXMPP
Imports ElmeTro.ObjConMod
Imports System.IO
Imports System.Net.Mail

Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

#Region "Presence And Status"
    ''' <summary>
    ''' Registered per partner bare JID through the PresenceGrabber in xmpp_Onpresence, so it
    ''' receives presences from any resource of an accepted partner. The status text joins the
    ''' status and an availability word, so a status of Busy with type available gives
    ''' "Busy(Available)".
    ''' </summary>
    Private Sub PresenceCallback(ByVal sender As Object, ByVal pres As agsXMPP.protocol.client.Presence, ByVal data As Object)
        Try
            Dim StatusMessage As String = pres.Status + "(" & IIf(pres.Type = agsXMPP.protocol.client.PresenceType.available = True, "Available", "Unavailable") & ")"
            If pres.From.User = txtUserID.Text Then
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Post"

    ''' <summary>
    ''' Rewrites an outgoing voucher JSON into the partner's view, encrypts it with ShKey and sends
    ''' it over XMPP. Bool reports the result. It is set False first, so every early exit and every
    ''' exception leaves it False.
    ''' </summary>
    Public Sub PostVoucherFromSocket(ByRef json As Newtonsoft.Json.Linq.JObject, ByRef Bool As Boolean)
        Bool = False
        Try
            JidRecv = json.SelectToken("to").ToString.Replace("""", "") & "@" & Srvr
            Dim strarray() As String
            ' The apikey field arrives encrypted. Its decrypted form is split on "#", and the
            ' number of parts decides where the account name comes from.
            Dim apiKey As String = DecryptWithKey(json.SelectToken("apikey").ToString.Replace("""", ""), "YOUR_API_KEY_PASSPHRASE")
            strarray = apiKey.Split("#")

            Dim LedgerRows() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & Me.txtUserID.Text & "' and LedgerID='" & json.SelectToken("to").ToString.Replace("""", "") & "'")

            Dim NAMEOFACCOUNT As String = ""
            ' With three or fewer parts, for example "a#b#c", the name is the partner's
            ' LedgerName, so the partner must be recorded for this company or nothing is sent.
            ' With more parts, the message's own partyname is used.
            If strarray.Length <= 3 Then
                If LedgerRows.Length = 0 Then
                    Bool = False
                    Exit Sub
                End If
                NAMEOFACCOUNT = LedgerRows(0).Item("LedgerName")
            Else
                NAMEOFACCOUNT = json.SelectToken("partyname").ToString.Replace("""", "")
            End If


            ' The new ID joins this user's ID, the receiver and the original id, so user A1
            ' sending id 7 to B2 gives "A1B27".
            Dim NEWMESSAGEID As String = Me.txtUserID.Text & json.SelectToken("to").ToString.Replace("""", "") & json.SelectToken("id").ToString.Replace("""", "")

            ' The JObject itself is modified, so the caller's object also ends up with the new
            ' from, to and id values.
            json.SelectToken("from").Replace(Me.CmbCompany.Text)

            json.SelectToken("to").Replace(NAMEOFACCOUNT)
            json.SelectToken("id").Replace(NEWMESSAGEID)

            Dim NEWMESSAGE As String = json.ToString()
            ' The key is renamed by text replacement on the serialized JSON, so the receiver finds
            ' the ID under msgid, which is where ManageMessage reads it.
            NEWMESSAGE = NEWMESSAGE.Replace("""id""", """msgid""")

            ' The voucher type is mirrored for the receiver: a sale for the sender is a purchase
            ' for the partner, and a payment is a receipt. Both pairs map both ways. The mirrored
            ' type is written by text replacement of the original vtype value.
            If json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "SALES" Then
                NEWMESSAGE = NEWMESSAGE.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Purchase")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "PURCHASE" Then
                NEWMESSAGE = NEWMESSAGE.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Sales")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "PAYMENT" Then
                NEWMESSAGE = NEWMESSAGE.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Receipt")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "RECEIPT" Then
                NEWMESSAGE = NEWMESSAGE.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Payment")
            End If

            ' The encrypted apikey text in the outgoing message is replaced by its decrypted form
            ' before the whole message is encrypted again.
            NEWMESSAGE = NEWMESSAGE.Replace(json.SelectToken("apikey").ToString.Replace("""", ""), apiKey)

            outMessage = NEWMESSAGE
            ' ManageMessage on the receiving side decrypts bodies with ShKey unless they start
            ' with "***", so this key must match on both ends.
            outMessage = EncryptWithKey(outMessage, ShKey)
            Dim intNoofVoucher As Integer = 1


            ' Bool becomes True only when the message was actually handed to the XMPP connection.
            If xmpp.Authenticated = True And ObjConMod.IsInternetOn() = True Then
                xmpp.Send(New Message(New Jid(JidRecv), MessageType.chat, outMessage))
                Label2.Text = "Posted Successfully."
                Bool = True
            Else
                Bool = False
            End If
        Catch ex As Exception
            Bool = False
        End Try
    End Sub

#End Region

#Region "Recv"

    ''' <summary>
    ''' Handles every incoming message. Body-less receipts get a reply. Messages with a body are
    ''' acknowledged, deduplicated by ID, parsed and then routed by vtype. No path assigns a return
    ''' value, so callers always get False.
    ''' </summary>
    Private Function ManageMessage(ByRef Sender As Object, ByRef Msg As Message) As Boolean
        Try
            If Msg.Body = Nothing Then
                ' An incoming "displayed" receipt is answered with a "chatsuccess" message. The ID
                ' is taken as the third attribute (index 2) of the first matching element, so it
                ' depends on attribute order in the incoming XML.
                If Msg.ToString.Contains("<received xmlns=""urn:xmpp:receipts"" type=""displayed""") Then
                    Try
                        Dim xmlLib As New MSXML2.DOMDocument30Class
                        xmlLib.async = False
                        xmlLib.loadXML(Msg.ToString)
                        Dim sendString As String = "<message from=""" & Me.txtUserID.Text & Me.UseSrvr & """ to=""" & Msg.From.ToString & """ type=""chatsuccess"" id=""" & xmlLib.getElementsByTagName("message/received").item(0).attributes.item(2).text & """><received xmlns=""urn:xmpp:receipts""></received></message>"
                        xmpp.Send(sendString)
                    Catch ex1 As Exception
                    End Try
                    ' Body-less messages that are not displayed receipts reach the body check
                    ' below, which skips them.
                    Exit Function
                End If
            Else
                ' Each message with a body is acknowledged with a displayed receipt before the
                ' duplicate check, so a repeated message is acknowledged again. Both attribute
                ' values are XML-escaped.
                Dim sendString As String = "<message from='" & Me.txtUserID.Text & Me.UseSrvr & "' to='" & System.Security.SecurityElement.Escape(Msg.From.ToString) & "'><received xmlns='urn:xmpp:receipts' type='displayed' id='" & System.Security.SecurityElement.Escape(Msg.Id) & "'></received></message>"
                xmpp.Send(sendString)

                ' Message IDs are kept in a table named after this user's ID. When ExecuteScalar
                ' reports False, the ID is new and is stored in both msgid and transid. Otherwise
                ' the message was handled before and is dropped.
                If ObjConMod.ExecuteScalar("Select msgid from [" & Me.txtUserID.Text & "] where msgid='" & Replace(Msg.Id, "'", "''") & "'") = False Then
                    ObjConMod.ExecuteNonQuery("Insert into [" & Me.txtUserID.Text & "](msgid,transid) values('" & Replace(Msg.Id, "'", "''") & "','" & Replace(Msg.Id, "'", "''") & "')")
                Else
                    Exit Function
                End If
            End If
            If Not Msg.Body Is Nothing Then
                Dim NEWMESSAGEID As String
                Dim NAMEOFACCOUNT As String = Msg.From.User
                Dim strarray() As String
                Dim jMessage As Newtonsoft.Json.Linq.JObject
                ' A body starting with "***" carries plain JSON after the marker, so "***{...}"
                ' becomes "{...}". Any other body is treated as encrypted under ShKey. A body
                ' shorter than three characters throws and ends up in the error log.
                If Msg.Body.Substring(0, 3) = "***" Then
                    jMessage = Newtonsoft.Json.Linq.JObject.Parse(Msg.Body.Replace("***{", "{"))
                Else
                    jMessage = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(Msg.Body, ShKey))
                End If
                Dim vtype As String = jMessage.SelectToken("vtype").ToString
                ' The sender must be a recorded partner of the receiving company. Otherwise the
                ' message is ignored, and when it is found, its LedgerName becomes the shown
                ' account name.
                Dim LedgerRows() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & Msg.To.User & "' and LedgerID='" & Msg.From.User & "'")

                Dim apiKey As String = ""


                NAMEOFACCOUNT = Replace(NAMEOFACCOUNT, """", "")
                If LedgerRows.Length = 0 Then
                    Exit Function
                Else
                    NAMEOFACCOUNT = LedgerRows(0).Item("LedgerName")
                End If
                vtype = Replace(vtype, """", "")
                NEWMESSAGEID = ""
                NEWMESSAGEID = jMessage.SelectToken("msgid").ToString
                NEWMESSAGEID = Replace(NEWMESSAGEID, """", "")
                ' Chat text highlights both tree entries in dark magenta. It is appended to the
                ' per-pair Message.txt as "msgid ø name -> text", with literal "\n" turned into
                ' line breaks, for example "socket7A1øB2 ->  hi". LoadMessage later shows the part
                ' after "ø".
                If vtype.ToUpper = "MESSAGE" Then
                    ObjConMod.UpdateTreeViewDetail(Me.txtUserID.Text & "#" & Msg.From.User, System.Drawing.Color.DarkMagenta, FontStyle.Bold)
                    ObjConMod.UpdateTreeViewDetail(Me.txtUserID.Text, System.Drawing.Color.DarkMagenta, FontStyle.Bold)
                    Dim sFolderOutbox As String = ObjConMod.LocalFolder & "\" & Me.txtUserID.Text & Msg.From.User & "Message.txt"
                    Dim newerr As String = vbCrLf & vbCrLf & jMessage.SelectToken("msgid").ToString.Replace("""", "") & "ø" & NAMEOFACCOUNT & " ->  " & Replace(jMessage.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf)
                    Dim newGrid As String = vbCrLf & vbCrLf & jMessage.SelectToken("msgid").ToString.Replace("""", "") & "ø" & NAMEOFACCOUNT & " ->  " & Replace(jMessage.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf)

                    ' A message is written and shown only if no stored line already has the same
                    ' msgid as its first field.
                    If File.Exists(sFolderOutbox) Then
                        Dim objReader As New StreamReader(sFolderOutbox)
                        Dim exists As Boolean = False
                        Dim Readline As String = ""
                        Do While objReader.Peek() <> -1
                            Dim newReadLine As String = objReader.ReadLine()
                            strarray = newReadLine.Split("ø")
                            If strarray.Length > 1 Then
                                If strarray(0) = jMessage.SelectToken("msgid").ToString.Replace("""", "") Then
                                    exists = True
                                    Exit Do
                                Else
                                    exists = False
                                End If
                            End If
                        Loop
                        objReader.Close()

                        If exists = False Then
                            Dim objWriter As New StreamWriter(sFolderOutbox, True)
                            objWriter.Write(newerr)
                            objWriter.Close()
                            Me.txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & NAMEOFACCOUNT & " ->  " & jMessage.SelectToken("message").ToString.Replace("""", "")
                            Exit Function
                        End If
                    Else
                        Dim objWriter As New StreamWriter(sFolderOutbox, True)
                        objWriter.Write(newerr)
                        objWriter.Close()
                        Me.txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & NAMEOFACCOUNT & " ->  " & jMessage.SelectToken("message").ToString.Replace("""", "")
                        Exit Function
                    End If
                End If

                Dim LvOutbox As ListView

                ' DELVACK is the partner's delivery acknowledgement: the outbox item with that
                ' msgid turns light green. This branch always exits, so an acknowledgement is
                ' never acknowledged back.
                If vtype.ToUpper = "DELVACK" Then
                    LvOutbox = LvVoucherOutbox

                    If LvOutbox.Items.Count > 0 Then
                        Dim objitem As ListViewItem = LvOutbox.FindItemWithText(NEWMESSAGEID, False, 0, False)

                        If Not objitem Is Nothing Then
                            LvOutbox.Items(objitem.Index).BackColor = Color.LightGreen
                            Exit Function
                        Else
                            objitem = Nothing
                        End If
                    End If
                    Exit Function
                Else
                    LvOutbox = Nothing
                    ' Any other type is skipped when the inbox list view already shows its msgid.
                    Dim LvInbox As ListView = LvVoucherInbox
                    If LvInbox.Items.Count > 0 Then
                        NEWMESSAGEID = jMessage.SelectToken("msgid").ToString
                        NEWMESSAGEID = Replace(NEWMESSAGEID, """", "")
                        Dim objitem As ListViewItem = LvInbox.FindItemWithText(NEWMESSAGEID, False, 0, False)

                        If Not objitem Is Nothing Then
                            Exit Function
                        Else
                            objitem = Nothing
                        End If
                    End If
                End If

                ' Each VoucherInbox.txt line is the encrypted msgid, a comma, then the raw body.
                ' LoadVoucher reads the file in this layout.
                Dim filePath As String = ObjConMod.LocalFolder & "\" & Me.txtUserID.Text & "VoucherInbox.txt"
                Dim newerr1 As String = EncryptWithKey(jMessage.SelectToken("msgid").ToString, ShKey) & "," & Msg.Body

                If File.Exists(filePath) Then
                    Dim objReader As New StreamReader(filePath)
                    Dim exists As Boolean = False
                    Dim Readline As String = ""
                    Do While objReader.Peek() <> -1
                        Dim newReadLine As String = objReader.ReadLine
                        If newReadLine = newerr1 Then
                            exists = True
                            Exit Do
                        Else
                            Readline = Readline & vbCrLf & newReadLine
                        End If
                    Loop
                    objReader.Close()

                    If exists = False Then
                        ' Only ODBC messages run. FireQuery executes the message text against the
                        ' DSN and credentials shown on the form. A successful query goes only to
                        ' the inbox list, and only a failed one is appended to the file.
                        If vtype.ToUpper = "ODBC" Then

                            If FireQuery(jMessage.SelectToken("message").ToString, Me.lblDsnName.Text, Me.lblUid.Text, Me.lblPwd.Text) = True Then
                                If Me.LvVoucherInbox.InvokeRequired = True Then
                                    Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                    Me.LvVoucherInbox.BeginInvoke(d, New Object() {NEWMESSAGEID, NAMEOFACCOUNT, "Fired Success : " & jMessage.SelectToken("subject").ToString.Replace("""", ""), jMessage.SelectToken("message").ToString})
                                Else
                                    ListViewVoucherInboxAddItem(NEWMESSAGEID, NAMEOFACCOUNT, "Fired Success : " & jMessage.SelectToken("subject").ToString.Replace("""", ""), jMessage.SelectToken("message").ToString)
                                End If
                            Else
                                Dim objWriter As New StreamWriter(filePath, True)
                                objWriter.Write(vbCrLf & newerr1)
                                objWriter.Close()
                            End If

                        End If
                    End If
                Else
                    ' With no file yet, the same ODBC handling applies. A failed query creates the
                    ' file without a leading line break.
                    If vtype.ToUpper = "ODBC" Then
                        Dim isKey As Boolean = False
                        Try
                            apiKey = jMessage.SelectToken("apikey").ToString.Replace("""", "")
                            isKey = True
                        Catch ex As Exception
                            isKey = False
                        End Try
                        If FireQuery(jMessage.SelectToken("message").ToString, Me.lblDsnName.Text, Me.lblUid.Text, Me.lblPwd.Text) = True Then
                            If Me.LvVoucherInbox.InvokeRequired = True Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                Me.LvVoucherInbox.BeginInvoke(d, New Object() {NEWMESSAGEID, NAMEOFACCOUNT, "Fired Success : " & jMessage.SelectToken("subject").ToString.Replace("""", ""), jMessage.SelectToken("message").ToString})
                            Else
                                ListViewVoucherInboxAddItem(NEWMESSAGEID, NAMEOFACCOUNT, "ODBC Success : " & jMessage.SelectToken("subject").ToString.Replace("""", ""), jMessage.SelectToken("message").ToString)
                            End If
                        Else
                            Dim objWriter As New StreamWriter(filePath)
                            objWriter.Write(newerr1)
                            objWriter.Close()
                        End If
                    End If
                End If
                ' Voucher traffic highlights the partner's and this user's tree entries in blue.
                ObjConMod.UpdateTreeViewDetail(Me.txtUserID.Text & "#" & Msg.From.User, System.Drawing.Color.Blue, FontStyle.Bold)
                ObjConMod.UpdateTreeViewDetail(Me.txtUserID.Text, System.Drawing.Color.Blue, FontStyle.Bold)

                ' The reply goes to the sender's bare JID with vtype DELVACK and the same msgid,
                ' encrypted with ShKey, and the sender's ManageMessage colors its outbox item
                ' green. Nothing is sent or retried while unauthenticated.
                JidRecv = Msg.From.Bare
                outMessage = "{""msgid"":""" & NEWMESSAGEID & """,""vtype"":""DELVACK""}"
                outMessage = EncryptWithKey(outMessage, ShKey)
                If xmpp.Authenticated = True Then
                    xmpp.Send(New Message(New Jid(JidRecv), MessageType.chat, outMessage))
                End If

            End If
        Catch ex As Exception
            ' Any failure while handling a message is appended to this user's errorlog.txt with an
            ' "IncomingMsg" prefix.
            Dim objWriter As New StreamWriter(ObjConMod.LocalFolder & "\" & Me.txtUserID.Text & "errorlog.txt", True)
            objWriter.Write("IncomingMsg" + ex.Message + vbCrLf)
            objWriter.Close()
        End Try
    End Function

#End Region

#Region "ListView Update"


    ''' <summary>
    ''' Adds one inbox row unless the ID is already listed. Columns are created on the first call
    ''' from ListViewWidth (set to 800 on load) at 90 percent. That gives 720, split into hidden,
    ''' 288, 432 and hidden columns.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal SUBJECT As String, ByVal QUERY As String)
        Dim objListViewItem(1) As ListViewItem
        With Me.LvVoucherInbox
            If LvVoucherInbox.Columns.Count = 0 Then
                Dim ListViewPercentage As Integer = ListViewWidth * 90 / 100
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", ListViewPercentage * 0 / 100, HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", ListViewPercentage * 40 / 100, HorizontalAlignment.Left)
                .Columns.Add("SUBJECT", ListViewPercentage * 60 / 100, HorizontalAlignment.Left)
                .Columns.Add("QUERY", ListViewPercentage * 0 / 100, HorizontalAlignment.Left)
            End If

            Dim NEWTRANSACTIONID As String = ""

            If .Items.Count > 0 Then
                NEWTRANSACTIONID = TransactionID
                ' The lookup key has quotes removed and commas turned into "$", the same form
                ' LoadVoucher produces for its IDs.
                NEWTRANSACTIONID = Replace(Replace(NEWTRANSACTIONID, """", ""), ",", "$")
                Dim objitem As ListViewItem = Me.LvVoucherInbox.FindItemWithText(NEWTRANSACTIONID, False, 0, False)

                If Not objitem Is Nothing Then
                    Exit Sub
                Else
                    objitem = Nothing
                End If
            End If

            objListViewItem(0) = (.Items.Add((TransactionID.Replace("""", "")))) 'FIRST COLUMN
            objListViewItem(0).SubItems.Add(NAMEOFACCOUNT.Replace("""", "")) 'SECOND COLUMN
            objListViewItem(0).SubItems.Add(SUBJECT.Replace("""", "")) 'THIRD COLUMN
            ' The first and last characters are dropped, so a quoted "abc" becomes abc. A query
            ' shorter than two characters throws.
            objListViewItem(0).SubItems.Add(QUERY.Substring(1, QUERY.Length - 2)) 'FOURTH COLUMN

            objListViewItem(0).ListView.Invalidate(objListViewItem(0).Bounds)
            objListViewItem(0).ListView.Update()
            .View = View.Details
        End With
    End Sub

#End Region

#Region "Load Voucher"

    ''' <summary>
    ''' Called on form load to rebuild the inbox list from VoucherInbox.txt. Each line is split on
    ''' the comma. The first field is the encrypted ID, and the second is the body, decrypted with
    ''' ShKey and parsed as JSON. Only ODBC entries are listed.
    ''' </summary>
    Private Sub LoadVoucher()
        Try
            Dim FolderPath As String = ObjConMod.LocalFolder & "\" & Me.txtUserID.Text & "VoucherInbox.txt"

            Dim Count As Integer = 0
            Dim strarray() As String
            If File.Exists(FolderPath) Then

                Using objReader As New StreamReader(FolderPath)
                Do While objReader.Peek() <> -1
                    Count = Count + 1
                    Dim Readline As String = objReader.ReadLine
                    ' Errors are caught per line, so a corrupt line is logged to errorlog.txt and
                    ' the remaining lines still load.
                    Try
                    strarray = Readline.Split(",")
                    ' Lines with an empty first field are skipped, including the blank line that
                    ' is left because writes start with a line break.
                    If strarray(0).ToString <> "" Then
                        strarray(0) = ObjConMod.DecryptWithKey(strarray(0), ShKey)
                        Dim jMessage As Newtonsoft.Json.Linq.JObject
                        jMessage = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(strarray(1), ShKey))

                        Dim vtype As String = jMessage.SelectToken("vtype").ToString
                        vtype = Replace(vtype, """", "")
                        Dim NEWMESSAGEID As String = ""
                        NEWMESSAGEID = jMessage.SelectToken("msgid").ToString
                        NEWMESSAGEID = Replace(Replace(NEWMESSAGEID, """", ""), ",", "$")

                        If vtype = "Payment Voucher" Then
                            vtype = "Payment"
                        End If
                        If vtype.ToUpper = "ODBC" Then
                            If Me.LvVoucherInbox.InvokeRequired = True Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                Me.LvVoucherInbox.BeginInvoke(d, New Object() {NEWMESSAGEID, jMessage.SelectToken("from"), jMessage.SelectToken("subject"), jMessage.SelectToken("message")})
                            Else
                                ListViewVoucherInboxAddItem(NEWMESSAGEID, jMessage.SelectToken("from"), jMessage.SelectToken("subject"), jMessage.SelectToken("message"))
                            End If
                        End If
                    End If
                    Catch exLine As Exception
                        Dim objLineWriter As New StreamWriter(ObjConMod.LocalFolder & "\" & Me.txtUserID.Text & "errorlog.txt", True)
                        objLineWriter.Write("LoadVoucher" + exLine.Message + vbCrLf)
                        objLineWriter.Close()
                    End Try
                Loop
                objReader.Close()
                End Using
            End If
        Catch ex As Exception
            Dim objWriter As New StreamWriter(ObjConMod.LocalFolder & "\" & Me.txtUserID.Text & "errorlog.txt", True)
            objWriter.Write("LoadVoucher" + ex.Message + vbCrLf)
            objWriter.Close()
        End Try
    End Sub

#End Region

#Region "MsgCallback"

    ''' <summary>
    ''' Registered per partner bare JID through the MesagageGrabber, so partner messages reach the
    ''' same ManageMessage as the OnMessage handler. If one message arrives through both paths, the
    ''' msgid check in ManageMessage drops the repeat.
    ''' </summary>
    Private Sub MessageCallBack(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.client.Message, ByVal data As Object)
        Me.ManageMessage(sender, Msg)
    End Sub

#End Region

    ''' <summary>
    ''' Subitem 3 is the Type column, which holds the subject, and subitem 1 is From, the company
    ''' name. pnlAlert is made visible before the duplicate check, so it stays visible when that
    ''' check exits early.
    ''' </summary>
    Private Sub LvNotification_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LvNotification.MouseDoubleClick

        If Me.LvNotification.SelectedItems.Count > 0 Then
            If Me.LvNotification.SelectedItems.Item(0).SubItems(3).Text = "Add ElmeTro Partner Request" Then
                Me.pnlAlert.Visible = True
                ' A company already in the partner table under that name is refused. Item(2) is
                ' the company-name column filled in xmpp_Onpresence.
                Dim dr() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & Me.txtUserID.Text & "' and LedgerName='" & Replace(Me.LvNotification.SelectedItems.Item(0).SubItems(1).Text, "'", "''") & "'")
                If dr.Length > 0 Then
                    MsgBox(dr(0).Item(2).ToString & " is already added in your connection list. Please try another ElmeTro ID.")
                    dr = Nothing
                    Exit Sub
                End If
                Me.lblCompanyName.Text = Me.LvNotification.SelectedItems.Item(0).SubItems(1).Text
                ' The notification list stays disabled while this request is being handled.
                Me.LvNotification.Enabled = False
            End If
        End If
    End Sub

#Region "Manual Events"

    ''' <summary>
    ''' Has the PresenceCB signature, so it can be registered with a PresenceGrabber like
    ''' PresenceCallback. It only sets Label1.
    ''' </summary>
    Private Sub PresenceCallbackSelf(ByVal sender As Object, ByVal pres As agsXMPP.protocol.client.Presence, ByVal data As Object)
        Label1.Text = "Connected"
    End Sub
#End Region

End Class
