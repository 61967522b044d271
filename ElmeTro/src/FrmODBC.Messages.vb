Imports System.Data.OleDb
Imports System.IO
Imports System.Security.Cryptography
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.disco
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.protocol.iq.vcard
Imports agsXMPP.protocol.extensions.offline
Imports agsXMPP.Factory
Imports agsXMPP.protocol.iq
Imports agsXMPP.Xml
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol.extensions.receipts
Imports MSXML2
Imports System.Runtime.Serialization.Formatters
Imports System.Data.SQLite

Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

    Private Sub ProcessAlert()
        Dim AlerFrm As New frmProcess
        AlerFrm.Tag = Threading.Thread.CurrentThread.Name
        With AlerFrm
            .DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - AlerFrm.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - AlerFrm.Height)
        End With
        ' ShowDialog blocks the calling thread until the user closes the alert. Any exception it
        ' raises is swallowed, so a failed alert never reaches the caller.
        Try
            AlerFrm.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every incoming XMPP message goes to ManageMessage. Its Boolean result is discarded here.
    ''' </summary>
    Private Sub xmpp_Message(sender As Object, msg As Message)
        ManageMessage(sender, msg)
    End Sub

    ''' <summary>
    ''' Builds a status text such as "Busy(Available)" from the presence status and type. A presence
    ''' from the account in txtUserID returns at once. A presence with no sender throws and is
    ''' ignored.
    ''' </summary>
    Private Sub PresenceCallback(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        Try
            Dim mem As String = pres.Status & "(" & IIf(pres.Type = PresenceType.available, "Available", "Unavailable") & ")"
            If pres.From.User = txtUserID.Text Then Exit Sub
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Turns a voucher JSON received over the socket into the counterpart's view and sends it
    ''' encrypted over XMPP to the ledger's JID. Bool reports whether the message was handed to
    ''' xmpp.Send. Every early exit and every exception leaves it False. The "to" and "id" tokens of
    ''' the caller's JObject are changed in place.
    ''' </summary>
    Public Sub PostVoucherFromSocket(ByRef json As Newtonsoft.Json.Linq.JObject, ByRef Bool As Boolean)
        Bool = False
        Try
            ' JidRecv is a form-level field. ManageMessage also overwrites it before replying, so
            ' each sender sets it just before using it.
            JidRecv = json.SelectToken("to").ToString.Replace("""", "") & "@" & Srvr
            ' The apikey is decrypted, and the plain text is split on "#". The number of parts
            ' decides where the party name comes from.
            Dim str As String = ObjConMod.DecryptWithKey(json.SelectToken("apikey").ToString.Replace("""", ""), "YOUR_ENCRYPTION_KEY")
            Dim Strs As String() = str.Split("#")
            Dim drConn As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & json.SelectToken("to").ToString.Replace("""", "") & "'")
            Dim partyname As String = ""
            ' With three or fewer parts, the party name must come from the roster row for this
            ' company and ledger. No row means nothing is sent. With more parts, the JSON's own
            ' "partyname" value is used.
            If Strs.Length <= 3 Then
                If drConn.Length = 0 Then
                    Bool = False
                    Exit Sub
                End If
                partyname = drConn(0)("LedgerName")
            Else
                partyname = json.SelectToken("partyname").ToString.Replace("""", "")
            End If
            ' The new message ID joins the user ID, recipient ledger and incoming ID. For example,
            ' "C1" & "L7" & "42" gives "C1L742", which the receiver later uses as its msgid.
            Dim MsgID As String = txtUserID.Text & json.SelectToken("to").ToString.Replace("""", "") & json.SelectToken("id").ToString.Replace("""", "")
            json.SelectToken("to").Replace(partyname)
            json.SelectToken("id").Replace(MsgID)
            Dim outMessage As String = json.ToString()
            ' The key is renamed by plain text replacement of the quoted word "id". ManageMessage
            ' on the receiving side reads "msgid", not "id".
            outMessage = outMessage.Replace("""id""", """msgid""")
            ' The voucher type is flipped to the other party's view: Sales↔Purchase and
            ' Payment↔Receipt. The replacement runs over the whole serialized text, so every
            ' occurrence of the original value is swapped. For example, vtype "Sales" turns every
            ' "Sales" in the text into "Purchase". Other types pass unchanged.
            If json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "SALES" Then
                outMessage = outMessage.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Purchase")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "PURCHASE" Then
                outMessage = outMessage.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Sales")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "PAYMENT" Then
                outMessage = outMessage.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Receipt")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "RECEIPT" Then
                outMessage = outMessage.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Payment")
            End If
            ' The encrypted apikey in the text is replaced by its decrypted form before the whole
            ' message is encrypted with ShKey.
            outMessage = outMessage.Replace(json.SelectToken("apikey").ToString.Replace("""", ""), str)
            Me.outMessage = outMessage
            Me.outMessage = ObjConMod.EncryptWithKey(Me.outMessage, ShKey)
            Dim I As Integer = 1
            ' VB's And evaluates both sides, so the internet check runs even when not
            ' authenticated. Sending needs both to be true.
            If xmpp.Authenticated And
                    ObjConMod.IsInternetOn Then
                xmpp.Send(New Message(New Jid(JidRecv), MessageType.chat, Me.outMessage))
                Label2.Text = "Posted Successfully."
                Bool = True
            Else
                Bool = False
                Exit Sub
            End If
        Catch ex As Exception
            ' A missing token, a failed decryption or a send error all end here with Bool False.
            Bool = False
        End Try
    End Sub

    ''' <summary>
    ''' Handles each incoming message. A bodyless "displayed" receipt gets a success receipt back. A
    ''' message with a body is acknowledged, checked against already-seen IDs, reassembled if
    ''' multipart, and parsed as JSON. It is then dispatched on vtype: MESSAGE goes to the chat
    ''' file, DELVACK marks the outbox, and other types go to the voucher inbox and ODBC execution,
    ''' followed by a DELVACK reply.
    ''' </summary>
    Private Function ManageMessage(ByRef Sender As Object, ByRef Msg As Message) As Boolean
        Try
            ' In VB an empty string compares equal to Nothing, so an empty body also takes this
            ' branch.
            If Msg.Body = Nothing Then
                ' The check is a literal substring match on the serialized XML, so the attribute
                ' order and quoting must match exactly.
                If Msg.ToString.Contains("<received xmlns=""urn:xmpp:receipts"" type=""displayed""") Then
                    Try
                        Dim oDomDoc As MSXML2.DOMDocument30
                        oDomDoc = New MSXML2.DOMDocument30Class
                        ' With async off, loadXML finishes before getElementsByTagName runs, and
                        ' external references are not resolved.
                        oDomDoc.async = False
                        oDomDoc.resolveExternals = False
                        oDomDoc.loadXML(Msg.ToString)
                        ' The third attribute (index 2) of the first received element is passed on
                        ' as the receipt ID. This depends on the attribute order in the incoming
                        ' XML.
                        Dim strreceipt As String = ChatSuccessReceiptXml(txtUserID.Text & UseSrvr, Msg.From.ToString(), CType(oDomDoc.getElementsByTagName("message/received").item(0), IXMLDOMElement).attributes.item(2).text)
                        xmpp.Send(strreceipt)
                    Catch ex As Exception

                    End Try
                    Exit Function
                End If
            Else
                ' The displayed receipt goes out before the duplicate check, so a repeated message
                ' is acknowledged again before it is dropped.
                Dim strreceipt As String = DisplayedReceiptXml(txtUserID.Text & UseSrvr, Msg.From.ToString(), Msg.Id)
                xmpp.Send(strreceipt)
                ' Seen IDs live in a table named after txtUserID, with the ID stored in both
                ' columns. An ID already present ends processing. Single quotes are doubled for
                ' the SQL literal.
                If Msg.Id Is Nothing Then ' an acknowledgement carries no Id: no repeat check
                ElseIf Not ObjConMod.ExecuteScalar("Select msgid from [" & txtUserID.Text & "] where msgid='" & Replace(Msg.Id, "'", "''") & "'") Then
                    ObjConMod.ExecuteNonQuery("Insert into [" & txtUserID.Text & "](msgid,transid) values('" & Replace(Msg.Id, "'", "''") & "','" & Replace(Msg.Id, "'", "''") & "')")
                Else
                    Exit Function
                End If
            End If
            If Not Msg.Body Is Nothing Then
                Dim Comp As String = Msg.From.User
                Dim vcount As Integer = 0
                Dim mpart As String() = Nothing

                Dim msgBody As String = ""
                msgBody = Msg.Body
                ' A part body has the form "<chunk>MultipartMsg=<part>/<total>/<msgid>". The
                ' marker becomes "þ" so one Split gives res(0) as the chunk and res(1) as, for
                ' example, "2/3/abc". Splitting that on "/" gives the part 2, the total 3 and the
                ' message ID "abc".
                If msgBody.Contains("MultipartMsg=") Then
                    msgBody = msgBody.Replace("MultipartMsg=", "þ")
                    Dim res = msgBody.Split("þ")
                    Dim partno = res(1).Split("/")
                    Dim incount = 0
                    Dim chkstatus As Boolean = False
                    ' CheckData reports the count of matching Inbox rows in incount. The part is
                    ' inserted only when no identical row exists, so a resent part is stored once.
                    chkstatus = ObjConMod.CheckData(txtAccID.Text, "Inbox", " FromAccID='" & Msg.From.User & "' and ToAccID='" & txtAccID.Text & "' and Msg='" & Replace(res(0), "'", "''") & "' and TotalPart='" & Replace(partno(1), "'", "''") & "' and PartNo='" & Replace(partno(0), "'", "''") & "'", incount)
                    If (incount = 0 And chkstatus) Then
                        ObjConMod.ExecuteNonQuery("Insert Into Inbox(FromAccID,ToAccID,Msg,TotalPart,PartNo,MsgID) Values('" & Msg.From.User & "','" & txtAccID.Text & "','" & Replace(res(0), "'", "''") & "','" & Replace(partno(1), "'", "''") & "','" & Replace(partno(0), "'", "''") & "','" & Replace(partno(2), "'", "''") & "')")
                    End If
                    ' The rows stored for this message ID are recounted. When the count equals the
                    ' total, the chunks are joined in PartNo order, Msg.Body is replaced with the
                    ' whole text and the rows are deleted. Until then, Msg.Body keeps the raw part
                    ' text.
                    chkstatus = ObjConMod.CheckData(txtAccID.Text, "Inbox", " MsgID='" & Replace(partno(2), "'", "''") & "'", incount)
                    If incount = CInt(partno(1)) Then
                        Dim sqlcon As SQLiteConnection = New SQLiteConnection(MainModule.dbConnection)
                        sqlcon.Open()
                        Dim sqlcom As SQLiteCommand = New SQLiteCommand("SELECT Msg FROM Inbox where MsgID='" & Replace(partno(2), "'", "''") & "' order by PartNo", sqlcon)
                        Dim sqlread As SQLiteDataReader = sqlcom.ExecuteReader
                        msgBody = ""
                        While sqlread.Read
                            msgBody = msgBody & sqlread.Item("Msg")
                        End While
                        sqlread.Close()
                        sqlcon.Close()
                        Msg.Body = msgBody
                        ObjConMod.ExecuteNonQuery("Delete from Inbox where MsgID='" & Replace(partno(2), "'", "''") & "'")
                    End If
                End If
                Dim json As Newtonsoft.Json.Linq.JObject
                ' A body starting with "***" carries plain JSON after that prefix. Any other body
                ' is decrypted with ShKey first. A body shorter than three characters throws here
                ' and is logged.
                If Msg.Body.Substring(0, 3) = "***" Then
                    json = Newtonsoft.Json.Linq.JObject.Parse(Msg.Body.Replace("***{", "{"))
                Else
                    json = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(Msg.Body, ShKey))
                End If
                Dim VType As String = json.SelectToken("vtype").ToString
                ' The sender must have a roster row under the recipient company. Without one, the
                ' message is dropped silently.
                Dim drConn As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & Msg.To.User & "' and LedgerID='" & Msg.From.User & "'")
                Dim partyname As String = ""
                partyname = Replace(partyname, """", "", 1, -1, CompareMethod.Binary)
                If drConn.Length = 0 Then Exit Function
                partyname = drConn(0)("LedgerName")
                ' JToken.ToString keeps the JSON quotes around strings, so they are stripped. For
                ' example, "\"Sales\"" becomes Sales.
                VType = Replace(VType, """", "", 1, -1, CompareMethod.Binary)
                Dim MsgID As String = ""
                MsgID = json.SelectToken("msgid").ToString
                MsgID = Replace(MsgID, """", "", 1, -1, CompareMethod.Binary)
                ' A chat message highlights both the pair node ("to#from") and the company node in
                ' dark magenta. It then appends a line "msgid ø party -> text" to a per-pair file.
                If VType.ToUpper = "MESSAGE" Then
                    ObjConMod.UpdateTreeViewDetail(Msg.To.User & "#" & Msg.From.User, Color.DarkMagenta, FontStyle.Bold)
                    ObjConMod.UpdateTreeViewDetail(Msg.To.User, Color.DarkMagenta, FontStyle.Bold)
                    Dim filepath As String = ObjConMod.LocalFolder & "\" & Msg.To.User & Msg.From.User & "Message.txt"
                    ' ToString leaves a newline escaped as the two characters backslash and n.
                    ' Replacing them with CRLF restores the line breaks in the file.
                    Dim filestr As String = vbCrLf & vbCrLf & json.SelectToken("msgid").ToString.Replace("""", "") & "ø" & partyname & " ->  " & Replace(json.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf, 1, -1, CompareMethod.Binary)
                    Dim fileContent = vbCrLf & vbCrLf & json.SelectToken("msgid").ToString.Replace("""", "") & "ø" & partyname & " ->  " & Replace(json.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf, 1, -1, CompareMethod.Binary)
                    If File.Exists(filepath) Then
                        Dim reader As StreamReader = New StreamReader(filepath)
                        Dim Chkstatus As Boolean = False
                        Dim ReadLine As String = ""
                        Dim dupspt() As String
                        ' The two leading CRLFs put each stored message ID at the start of a line.
                        ' The text before the first "ø" is compared with the incoming msgid, and a
                        ' match means the message is not written again.
                        While reader.Peek <> -1
                            dupspt = reader.ReadLine.Split("ø")
                            If dupspt.Length > 1 Then
                                If dupspt(0) = json.SelectToken("msgid").ToString.Replace("""", "") Then
                                    Chkstatus = True
                                    Exit While
                                Else
                                    Chkstatus = False
                                End If
                            End If
                        End While
                        reader.Close()
                        If Not Chkstatus Then
                            Dim stfilter As StreamWriter = New StreamWriter(filepath, True)
                            stfilter.Write(fileContent)
                            stfilter.Close()
                            ' The on-screen inbox gets the message text without the newline
                            ' conversion applied to the file.
                            txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & partyname & " ->  " & json.SelectToken("message").ToString.Replace("""", "")
                            Exit Function
                        End If
                    Else
                        File.AppendAllText(filepath, fileContent)
                        txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & partyname & " ->  " & json.SelectToken("message").ToString.Replace("""", "")
                    End If
                    Exit Function
                End If
                With LvVoucherOutbox
                    ' FindItemWithText with prefix search off needs an exact match of the item
                    ' text. A matching outbox row turns green. Every DELVACK ends here, matched or
                    ' not.
                    If VType.ToUpper = "DELVACK" Then
                        If .Items.Count > 0 Then
                            Dim itemDelV As ListViewItem = .FindItemWithText(MsgID, False, 0, False)
                            If itemDelV IsNot Nothing Then
                                .Items(itemDelV.Index).BackColor = Color.LightGreen
                                Exit Function
                            Else
                                itemDelV = Nothing
                            End If
                        End If
                        Exit Function
                    End If
                End With
                With LvVoucherInbox
                    ' A voucher already listed in the inbox ends processing without sending
                    ' another DELVACK.
                    If .Items.Count > 0 Then
                        MsgID = json.SelectToken("msgid").ToString
                        MsgID = Replace(MsgID, """", "", 1, -1, CompareMethod.Binary)
                        Dim itemV As ListViewItem = .FindItemWithText(MsgID, False, 0, False)
                        If itemV IsNot Nothing Then
                            Exit Function
                        Else
                            itemV = Nothing
                        End If
                    End If
                    Dim filepath As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                    ' Each stored line holds the encrypted msgid (JSON quotes included) and the
                    ' raw body, separated by a comma. An exact whole-line match means the voucher
                    ' was seen before.
                    Dim filestr As String = ObjConMod.EncryptWithKey(json.SelectToken("msgid").ToString, ShKey) & "," & Msg.Body
                    If File.Exists(filepath) Then
                        Dim reader As StreamReader = New StreamReader(filepath)
                        Dim Chkstatus As Boolean = False
                        Dim ReadLine As String = ""
                        Dim ssr As String = ""
                        While reader.Peek <> -1
                            ssr = reader.ReadLine
                            If ssr = filestr Then
                                Chkstatus = True
                                Exit While
                            Else
                                ReadLine = ReadLine & vbCrLf & ssr
                            End If
                        End While
                        reader.Close()
                        If Not Chkstatus Then
                            ' Only ODBC vouchers are executed, through FireQuery with the DSN and
                            ' login shown on the form. On success, the inbox row is added, via
                            ' BeginInvoke when called off the UI thread. On failure, the line is
                            ' appended to the file. Other types store nothing but are still
                            ' acknowledged below.
                            If VType.ToUpper = "ODBC" Then
                                If FireQuery(json.SelectToken("message").ToString, Me.lblDsnName.Text, Me.lblUid.Text, Me.lblPwd.Text) Then
                                    If LvVoucherInbox.InvokeRequired Then
                                        Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                        LvVoucherInbox.BeginInvoke(d, New Object() {MsgID, partyname, "Fired Success : " & json.SelectToken("subject").ToString.Replace("""", ""), json.SelectToken("message").ToString})
                                    Else
                                        ListViewVoucherInboxAddItem(MsgID, partyname, "Fired Success : " & json.SelectToken("subject").ToString.Replace("""", ""), json.SelectToken("message").ToString)
                                    End If
                                Else
                                    Dim stfilter As StreamWriter = New StreamWriter(filepath, True)
                                    stfilter.Write(vbCrLf & filestr)
                                    stfilter.Close()
                                End If
                            End If
                        End If
                    Else
                        ' With no inbox file yet, a failed query creates the file with this single
                        ' line.
                        If VType.ToUpper = "ODBC" Then
                            Dim Chk4 As Boolean = False
                            Try
                                Dim strKeys As String = json.SelectToken("apikey").ToString.Replace("""", "")
                                Chk4 = True
                            Catch ex As Exception
                                Chk4 = False
                            End Try
                            If FireQuery(json.SelectToken("message").ToString, Me.lblDsnName.Text, Me.lblUid.Text, Me.lblPwd.Text) Then
                                If LvVoucherInbox.InvokeRequired Then
                                    Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                    LvVoucherInbox.BeginInvoke(d, New Object() {MsgID, partyname, "Fired Success : " & json.SelectToken("subject").ToString.Replace("""", ""), json.SelectToken("message").ToString})
                                Else
                                    ' This direct call labels the row "ODBC Success", while the
                                    ' BeginInvoke path above labels it "Fired Success".
                                    ListViewVoucherInboxAddItem(MsgID, partyname, "ODBC Success : " & json.SelectToken("subject").ToString.Replace("""", ""), json.SelectToken("message").ToString)
                                End If
                            Else
                                Dim stfilter As StreamWriter = New StreamWriter(filepath)
                                stfilter.Write(filestr)
                                stfilter.Close()
                            End If
                        End If
                    End If
                    ' The delivery acknowledgement goes back to the sender even when FireQuery
                    ' failed. It carries the unquoted MsgID and is encrypted with ShKey, and it
                    ' reaches the sender's DELVACK branch.
                    ObjConMod.UpdateTreeViewDetail(Msg.To.User & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                    ObjConMod.UpdateTreeViewDetail(Msg.To.User, Color.Blue, FontStyle.Bold)
                    JidRecv = Msg.From.Bare
                    outMessage = "{""msgid"":""" & MsgID & """,""vtype"":""DELVACK""}"
                    outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                    If xmpp.Authenticated Then
                        xmpp.Send(New Message(New Jid(JidRecv), MessageType.chat, outMessage))
                    End If
                End With
            End If
        Catch ex As Exception
            ' Any exception is appended to a per-user error log after the "IncomingMsg" prefix,
            ' with no separator between the prefix and the message.
            Dim stfilter As StreamWriter = New StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            stfilter.Write("IncomingMsg" & ex.Message & vbCrLf)
            stfilter.Close()
        End Try
    End Function

    ''' <summary>
    ''' On first use, four columns are created from 90% of ListViewWidth: the ID and query columns
    ''' get width 0, the name 40% and the subject 60%. For example, a width of 1000 gives w = 900,
    ''' so the name column is 360 and the subject column 540.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal SUBJECT As String, ByVal QUERY As String)
        With LvVoucherInbox
            If LvVoucherInbox.Columns.Count = 0 Then
                Dim w As Integer = ((ListViewWidth * 90) / 100)
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", CInt((((w * 0) / 100))), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(((w * 40) / 100)), HorizontalAlignment.Left)
                .Columns.Add("SUBJECT", CInt(((w * 60) / 100)), HorizontalAlignment.Left)
                .Columns.Add("QUERY", CInt(((w * 0) / 100)), HorizontalAlignment.Left)
            End If
            Dim stritem As String = ""
            ' An ID already in the list, compared exactly after stripping quotes, is not added
            ' again.
            If .Items.Count > 0 Then
                stritem = TransactionID
                stritem = Replace(stritem, """", "")
                Dim itemV As ListViewItem = LvVoucherInbox.FindItemWithText(stritem, False, 0, False)
                If itemV IsNot Nothing Then
                    Exit Sub
                Else
                    itemV = Nothing
                End If
            End If
            Dim LvItems(1) As ListViewItem
            LvItems(0) = .Items.Add(TransactionID.Replace("""", ""))
            LvItems(0).SubItems.Add(NAMEOFACCOUNT.Replace("""", ""))
            LvItems(0).SubItems.Add(SUBJECT.Replace("""", ""))
            ' Substring drops the first and last characters, which are the JSON quotes kept by
            ' ToString. The query must therefore be at least two characters long.
            LvItems(0).SubItems.Add(QUERY.Substring(1, QUERY.Length - 2))
            ' Invalidating the row's bounds and calling Update repaint the new row at once. The
            ' view is set to Details on each call.
            LvItems(0).ListView.Invalidate(LvItems(0).Bounds)
            LvItems(0).ListView.Update()
            .View = View.Details
        End With
    End Sub

End Class
