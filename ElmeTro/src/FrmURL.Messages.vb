' Handles chat and voucher traffic over XMPP for the form, in both directions. Incoming stanzas go
' from xmpp_Message to ManageMessage. It acknowledges them, drops repeats through a per-user
' SQLite table and rebuilds multipart bodies from the Inbox table. It then decrypts the JSON and
' files chat text, marks delivered outbox vouchers, or posts URL vouchers with PostWebData and
' lists them. PostVoucherFromSocket goes the other way: it rewrites a voucher for the receiving
' company, swaps its type to the counterpart, encrypts it with ShKey and sends it. Both paths
' share the xmpp client, dtRoaster, ShKey, JidRecv, outMessage and txtUserID.
Imports System.Threading
Imports System.IO
Imports System.Data.SQLite
Imports Newtonsoft.Json.Linq
Imports agsXMPP
Imports agsXMPP.protocol.client

Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows frmProcess as a modal dialog docked to the bottom-right corner of the working area.
    ''' ShowDialog blocks the calling thread until the form closes.
    ''' </summary>
    Private Sub ProcessAlert()
        Dim frmProcessAlert As New frmProcess
        frmProcessAlert.Tag = Thread.CurrentThread.Name
        With frmProcessAlert
            ' X is screen width minus form width. Y subtracts the taskbar band (screen height
            ' minus working-area height) and the form height. With a 1080 screen, a 1040 working
            ' area and a 200 form, Y = 1080 - 40 - 200 = 840.
            .DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - frmProcessAlert.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - frmProcessAlert.Height)
        End With
        Try
            ' Any exception from showing the dialog is swallowed, so the caller sees no failure.
            frmProcessAlert.ShowDialog()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The Boolean result of ManageMessage is discarded; all its effects are sends, database rows,
    ''' files and UI updates.
    ''' </summary>
    Private Sub xmpp_Message(ByVal Sender As Object, ByVal msg As Message)
        ManageMessage(Sender, msg)
    End Sub

    Private Sub PresenceCallback(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        Try
            ' Builds text such as "Busy(Available)" from the presence. A presence with no sender
            ' throws, and the Catch below absorbs it.
            Dim PresenceInfo As String = pres.Status & "(" & IIf(pres.Type = PresenceType.available, "Available", "Unavailable") & ")"
            If pres.From.User = txtUserID.Text Then
                Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a '...' SQL literal, e.g. it's becomes
    ''' it''s. All string-built queries in this file wrap user-supplied parts with it.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Bool is the caller's result flag: it becomes True only after the message is handed to
    ''' xmpp.Send. Every early exit and any exception leave it False.
    ''' </summary>
    Public Sub PostVoucherFromSocket(ByRef json As JObject, ByRef Bool As Boolean)
        Bool = False
        Try
            ' JToken.ToString keeps JSON quotes, hence the repeated Replace of quote characters.
            ' The receiver's JID is the bare "to" value plus "@" and Srvr.
            JidRecv = json.SelectToken("to").ToString.Replace("""", "") & "@" & Srvr
            Dim strdecrypted As String = DecryptWithKey(json.SelectToken("apikey").ToString.Replace("""", ""), "YOUR_ENCRYPTION_KEY")
            ' The decrypted apikey is split on "#". With more than three fields (at least three
            ' '#'), the party name comes from the JSON itself; otherwise it comes from dtRoaster.
            Dim strStrings() As String = strdecrypted.Split("#")

            Dim DrowP() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & json.SelectToken("to").ToString.Replace("""", "") & "'")
            Dim JsonLedgerName As String

            JsonLedgerName = ""
            If strStrings.Length > 3 Then
                JsonLedgerName = json.SelectToken("partyname").ToString.Replace("""", "")
            Else
                ' With no roster row for this company and the target ledger, nothing is sent and
                ' Bool stays False.
                If DrowP.Length = 0 Then
                    Bool = False
                    Exit Sub
                Else
                    JsonLedgerName = DrowP(0)("LedgerName")
                End If
            End If

            ' The new message id joins the company id, the target and the old id. For example,
            ' "C1" & "L7" & "15" gives "C1L715".
            Dim temp As String = txtUserID.Text & json.SelectToken("to").ToString.Replace("""", "") & json.SelectToken("id").ToString.Replace("""", "")

            ' Only the "to" and "id" fields take the ledger name and the new id.
            json.SelectToken("to").Replace(JsonLedgerName)
            json.SelectToken("id").Replace(temp)
            Dim loa As String = json.ToString()
            ' Renames the key by plain text replacement on the serialized JSON. This yields the
            ' "msgid" field that ManageMessage reads on the receiving side.
            loa = loa.Replace("""id""", """msgid""")
            ' A sale for the sender is a purchase for the receiver, so Sales and Purchase swap,
            ' and so do Payment and Receipt. The test ignores case, but Replace runs over the
            ' whole JSON text with the original spelling. Other voucher types pass unchanged.
            If json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "SALES" Then
                loa = loa.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Purchase")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "PURCHASE" Then
                loa = loa.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Sales")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "PAYMENT" Then
                loa = loa.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Receipt")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "RECEIPT" Then
                loa = loa.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Payment")
            End If
            ' The encrypted apikey text in the payload is replaced by its decrypted form before
            ' the whole payload is encrypted again.
            loa = loa.Replace(json.SelectToken("apikey").ToString.Replace("""", ""), strdecrypted)
            outMessage = loa
            ' The body is encrypted with ShKey and carries no "***" prefix, so the receiver's
            ' ManageMessage takes the DecryptWithKey branch.
            outMessage = EncryptWithKey(outMessage, ShKey)
            Dim TryPost As Integer = 1
            ' Sends only when the session is authenticated and IsInternetOn reports a connection.
            ' Otherwise the voucher is dropped here with Bool False.
            If xmpp.Authenticated And IsInternetOn() Then
                xmpp.Send(New Message(New agsXMPP.Jid(JidRecv), MessageType.chat, outMessage))
                Label2.Text = "Posted Successfully."
                Bool = True
            Else
                Bool = False
                Exit Sub
            End If
        Catch ex As Exception
            Bool = False
        End Try
    End Sub


    Private Function ManageMessage(ByRef Sender As Object, ByRef Msg As agsXMPP.protocol.client.Message) As Boolean
        ' Nothing converts to False for a Boolean, and no other line assigns the result, so every
        ' path returns False.
        ManageMessage = Nothing
        Try

            ' VB's = treats an empty string like Nothing, so empty bodies also come here. Only
            ' "displayed" receipts are answered. Other body-less stanzas fall through and do
            ' nothing below, because that work needs a body.
            If Msg.Body = Nothing Then
                If Msg.ToString.Contains("<received xmlns=""urn:xmpp:receipts"" type=""displayed""") Then
                    Try
                        Dim xmlDom As New MSXML2.DOMDocument30
                        ' Loading is synchronous and external resources are not resolved, so the
                        ' DOM is ready for the next lines.
                        xmlDom.async = False
                        xmlDom.resolveExternals = False
                        xmlDom.loadXML(Msg.ToString)
                        ' The third attribute of the received element is taken as the acknowledged
                        ' id, so this depends on the attribute order in the incoming XML.
                        Dim outMessage As String = ChatSuccessReceiptXml(txtUserID.Text & [UseSrvr], Msg.From.ToString, xmlDom.getElementsByTagName("message/received").item(0).attributes.item(2).text)
                        xmpp.Send(outMessage)
                    Catch ex As Exception
                    End Try
                    Exit Function
                End If
            Else
                ' The displayed receipt is sent before the duplicate check, so repeated messages
                ' are acknowledged again even though processing stops.
                Dim outMessage As String = DisplayedReceiptXml(txtUserID.Text & [UseSrvr], Msg.From.ToString, Msg.Id)
                xmpp.Send(outMessage)
                ' The per-user table records each message Id once; a second arrival with the same
                ' Id stops here. A message without an Id (an acknowledgement) is not checked.
                If Msg.Id Is Nothing Then
                ElseIf Not ExecuteScalar("Select msgid from [" & txtUserID.Text & "] where msgid='" & SqlText(Msg.Id) & "'") Then
                    ExecuteNonQuery("Insert into [" & txtUserID.Text & "](msgid,transid) values('" & SqlText(Msg.Id) & "','" & SqlText(Msg.Id) & "')")
                Else
                    Exit Function
                End If
            End If

            If Not Msg.Body Is Nothing Then

                Dim FromAccID As String = Msg.From.User
                Dim MsgPartNo As Integer = 0
                Dim arrayMultipart As String() = Nothing
                Dim StrMsg As String = ""

                StrMsg = Msg.Body

                ' A part looks like "textMultipartMsg=part/total/msgid". The marker becomes "þ" so
                ' that Split can use a single character. For "abcMultipartMsg=2/3/X9", arr(0) is
                ' "abc" and arr1 is {"2","3","X9"}.
                If StrMsg.Contains("MultipartMsg=") Then
                    StrMsg = StrMsg.Replace("MultipartMsg=", "þ")
                    Dim arr As String() = StrMsg.Split("þ")
                    Dim arr1 As String() = arr(1).Split("/")
                    Dim MsgCount As Integer = 0
                    Dim IsExisting As Boolean = False
                    ' The part is stored only when CheckData gives a zero count and returns True,
                    ' so the same part arriving twice is not stored twice.
                    IsExisting = CheckData(Me.txtAccID.Text, "Inbox", " FromAccID='" & SqlText(Msg.From.User) & "' and ToAccID='" & SqlText(txtAccID.Text) & "' and Msg='" & SqlText(arr(0)) & "' and TotalPart='" & SqlText(arr1(1)) & "' and PartNo='" & SqlText(arr1(0)) & "'", MsgCount)
                    If MsgCount = 0 And IsExisting Then
                        ExecuteNonQuery("Insert Into Inbox(FromAccID,ToAccID,Msg,TotalPart,PartNo,MsgID) Values('" & SqlText(Msg.From.User) & "','" & SqlText(txtAccID.Text) & "','" & SqlText(arr(0)) & "','" & SqlText(arr1(1)) & "','" & SqlText(arr1(0)) & "','" & SqlText(arr1(2)) & "')")
                    End If

                    ' This recounts all stored parts of the message id. CDbl throws on a
                    ' non-numeric total, and the error log catches it.
                    IsExisting = CheckData(Me.txtAccID.Text, "Inbox", " MsgID='" & SqlText(arr1(2)) & "'", MsgCount)
                    ' When every part is present, the chunks are read back ordered by PartNo and
                    ' joined into one body. The rows are then deleted, so the Inbox table holds
                    ' only incomplete messages.
                    If MsgCount = CDbl(arr1(1)) Then

                        Dim dbConn As New SQLiteConnection(dbConnection)
                        dbConn.Open()
                        Dim cmdOrder As New SQLiteCommand("SELECT Msg FROM Inbox where MsgID=@MsgID order by PartNo", dbConn)
                        cmdOrder.Parameters.AddWithValue("@MsgID", arr1(2))
                        Dim results As SQLiteDataReader = cmdOrder.ExecuteReader()

                        StrMsg = ""
                        While results.Read
                            StrMsg += results("Msg")
                        End While
                        results.Close()
                        dbConn.Close()

                        ' The rebuilt text replaces Msg.Body, so the code below treats it as a
                        ' single message. An incomplete part reaches that code with its raw
                        ' fragment as the body.
                        Msg.Body = StrMsg
                        ExecuteNonQuery("Delete from Inbox where MsgID='" & SqlText(arr1(2)) & "'")

                    End If
                End If


                Dim json As JObject

                ' Bodies starting with "***" are plain JSON after it; all others are decrypted with ShKey
                ' first. A body shorter than three characters throws and ends in the error log.
                If Msg.Body.Substring(0, 3) = "***" Then
                    ' "***{" is cut to "{", leaving the plain JSON for parsing.
                    json = JObject.Parse(Msg.Body.Replace("***{", "{"))
                Else
                    json = JObject.Parse(DecryptWithKey(Msg.Body, ShKey))
                End If

                Dim vtype As String = json.SelectToken("vtype").ToString

                ' The sender must be in dtRoaster as a ledger of the receiving company. Unknown
                ' senders are dropped after the acknowledgement and dedupe steps above.
                Dim DrowP() As DataRow = dtRoaster.Select("CompanyID='" & Msg.To.User & "' and LedgerID='" & Msg.From.User & "'")
                Dim JsonLedgerName As String

                JsonLedgerName = ""
                JsonLedgerName = Replace(JsonLedgerName, """", "")
                If DrowP.Length = 0 Then
                    Exit Function
                Else
                    JsonLedgerName = DrowP(0)("LedgerName")
                End If
                vtype = Replace(vtype, """", "")
                Dim msgid As String = ""
                msgid = json.SelectToken("msgid").ToString
                msgid = Replace(msgid, """", "")

                ' Chat text is appended to a per-partner file as "msgid ø name -> text" lines. The
                ' part before ø is used to detect a repeat. A missing file is made by the first line.
                If vtype.ToUpper = "MESSAGE" Then
                    ' Chat traffic marks both the partner node and the company node in dark
                    ' magenta; voucher traffic below uses blue.
                    Call UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.DarkMagenta, FontStyle.Bold)
                    Call UpdateTreeViewDetail(txtUserID.Text, Color.DarkMagenta, FontStyle.Bold)
                    Dim strFilePath As String = LocalFolder & "\" & txtUserID.Text & Msg.From.User & "Message.txt"
                    ' Literal "\n" sequences in the message become CRLF line breaks in the file.
                    ' The msgid and ø prefix give each entry a line the repeat check can split.
                    Dim strMessage As String = vbCrLf & vbCrLf & json.SelectToken("msgid").ToString.Replace("""", "") & "ø" & JsonLedgerName & " ->  " & Replace(json.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf)
                    Dim strMessageBox As String = vbCrLf & vbCrLf & json.SelectToken("msgid").ToString.Replace("""", "") & "ø" & JsonLedgerName & " ->  " & Replace(json.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf)

                    Dim strOutMessLine As String = ""
                    ' If the msgid is already in the file, nothing is written. Control then falls
                    ' through to the voucher code below, which sends a DELVACK and marks the tree
                    ' blue.
                    If File.Exists(strFilePath) Then
                        Dim fileReader As New StreamReader(strFilePath)
                        Dim MdFileMatch As Boolean = False
                        Dim strFileMdLine As String() = Nothing
                        Dim linesaver As String = ""
                        While fileReader.Peek() <> -1
                            linesaver = fileReader.ReadLine
                            strFileMdLine = linesaver.Split("ø")
                            If strFileMdLine.Length > 1 Then
                                If strFileMdLine(0) = json.SelectToken("msgid").ToString.Replace("""", "") Then
                                    MdFileMatch = True
                                    Exit While
                                Else
                                    MdFileMatch = False
                                End If
                            End If
                        End While
                        fileReader.Close()
                        If MdFileMatch = False Then
                            Dim sw As New System.IO.StreamWriter(strFilePath, True)
                            sw.Write(strMessage)
                            sw.Close()
                            ' The on-screen inbox gets the message without the msgid prefix and
                            ' without the "\n" conversion used for the file.
                            txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & JsonLedgerName & " ->  " & json.SelectToken("message").ToString.Replace("""", "")
                            Exit Function
                        End If
                    Else
                        File.AppendAllText(strFilePath, strMessage)
                        txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & JsonLedgerName & " ->  " & json.SelectToken("message").ToString.Replace("""", "")
                        Exit Function
                    End If
                End If

                Dim lsv As ListView = LvVoucherOutbox
                ' A DELVACK is the partner's delivery acknowledgement. It turns the matching
                ' outbox row light green by msgid and always ends processing here.
                If vtype.ToUpper() = "DELVACK" Then
                    If lsv.Items.Count > 0 Then
                        Dim FoundItem As ListViewItem = lsv.FindItemWithText(msgid, False, 0, False)
                        If Not FoundItem Is Nothing Then
                            lsv.Items(FoundItem.Index).BackColor = Color.LightGreen
                            Exit Function
                        Else
                            FoundItem = Nothing
                        End If
                    End If
                    Exit Function
                Else
                    lsv = Nothing
                End If

                Dim lsvIm = LvVoucherInbox
                ' A voucher already listed in the inbox by msgid is ignored without sending
                ' another acknowledgement.
                If lsvIm.Items.Count > 0 Then
                    msgid = json.SelectToken("msgid").ToString
                    msgid = Replace(msgid, """", "")
                    Dim FoundItem As ListViewItem = lsvIm.FindItemWithText(msgid, False, 0, False)
                    If Not FoundItem Is Nothing Then
                        Exit Function
                    Else
                        FoundItem = Nothing
                    End If
                End If


                JidRecv = Msg.From.Bare
                ' Replies with an encrypted DELVACK carrying the msgid. The sender's ManageMessage
                ' then colours its outbox row green at the DELVACK branch.
                outMessage = "{""msgid"":""" & msgid & """,""vtype"":""DELVACK""}"
                outMessage = EncryptWithKey(outMessage, ShKey)

                If xmpp.Authenticated Then
                    SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                End If

                Dim autoFilePath As String = LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                ' Each line of VoucherInbox.txt holds the encrypted msgid token (quotes included),
                ' a comma and the raw body. Vouchers whose web post failed are kept here.
                Dim strAutoMessage As String = EncryptWithKey(json.SelectToken("msgid").ToString, ShKey) & "," & Msg.Body
                If File.Exists(autoFilePath) Then
                    Dim fileReader As New StreamReader(autoFilePath)
                    Dim MdFileMatch As Boolean = False
                    Dim linesaver As String = ""
                    Dim strOutMessLine As String = ""
                    While fileReader.Peek() <> -1
                        linesaver = fileReader.ReadLine
                        ' Lines are compared whole, so a voucher already saved after a failed post
                        ' is neither posted nor saved again.
                        If linesaver = strAutoMessage Then
                            MdFileMatch = True
                            Exit While
                        Else
                            strOutMessLine = strOutMessLine & vbCrLf & linesaver
                        End If
                    End While
                    fileReader.Close()
                    If MdFileMatch = False Then
                        ' Only URL vouchers are posted. A "FAILED" reply saves the voucher line;
                        ' any other reply is listed along with the subject. BeginInvoke moves the
                        ' list update to the UI thread when this runs on another thread.
                        If vtype.ToUpper = "URL" Then
                            Dim strWebMessage As String = PostWebData(json.SelectToken("message").ToString, lblDsnName.Text, lblUid.Text)
                            If strWebMessage <> "FAILED" Then
                                If LvVoucherInbox.InvokeRequired Then
                                    Dim MyAdd As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                    LvVoucherInbox.BeginInvoke(MyAdd, New Object() {msgid, JsonLedgerName, strWebMessage & " --> " & json.SelectToken("subject").ToString.Replace("""", ""), json.SelectToken("message").ToString})
                                Else
                                    ListViewVoucherInboxAddItem(msgid, JsonLedgerName, strWebMessage & " --> " & json.SelectToken("subject").ToString.Replace("""", ""), json.SelectToken("message").ToString)
                                End If
                            Else
                                Dim sw As New System.IO.StreamWriter(autoFilePath, True)
                                ' The leading CRLF starts the appended entry on its own line.
                                sw.Write(vbCrLf & strAutoMessage)
                                sw.Close()
                            End If
                        End If
                    End If
                Else
                    If vtype.ToUpper = "URL" Then
                        Dim apikeyCheck As Boolean = False
                        Dim apikey As String
                        Try
                            apikey = json.SelectToken("apikey").ToString.Replace("""", "")
                            apikeyCheck = True
                        Catch ex As Exception
                            apikeyCheck = False
                        End Try

                        ' The file does not exist yet, so this is the first voucher to be posted
                        ' or saved under this user.
                        Dim strWebMessage As String = PostWebData(json.SelectToken("message").ToString, lblDsnName.Text, lblUid.Text)

                        Dim sw As System.IO.StreamWriter
                        If strWebMessage <> "FAILED" Then
                            If LvVoucherInbox.InvokeRequired Then
                                Dim MyAdd As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                LvVoucherInbox.BeginInvoke(MyAdd, New Object() {msgid, JsonLedgerName, strWebMessage & " --> " & json.SelectToken("subject").ToString.Replace("""", ""), json.SelectToken("message").ToString})
                            Else
                                ListViewVoucherInboxAddItem(msgid, JsonLedgerName, strWebMessage & " --> " & json.SelectToken("subject").ToString.Replace("""", ""), json.SelectToken("message").ToString)
                            End If
                        Else
                            ' Without the append flag the StreamWriter creates the file. The first
                            ' entry is written without a leading newline, so later appends line
                            ' up.
                            sw = New System.IO.StreamWriter(autoFilePath)
                            sw.Write(strAutoMessage)
                            sw.Close()
                        End If
                    End If
                End If
                ' Reached by every voucher that is not a chat, DELVACK or repeat, including
                ' non-URL types that are neither posted nor saved.
                Call UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                Call UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)

                lsvIm = Nothing
            End If

        Catch ex As Exception
            ' Any exception ends processing and is appended to the user's error log, prefixed with
            ' "IncomingMsg".
            Dim sw As New System.IO.StreamWriter(LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            sw.Write("IncomingMsg" & ex.Message & vbCrLf)
            sw.Close()
        End Try

    End Function

    ''' <summary>
    ''' Adds one voucher row to the inbox list, creating the columns on first use and skipping a
    ''' TransactionID that is already listed.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(TransactionID As String, NAMEOFACCOUNT As String, SUBJECT As String, QUERY As String)
        Dim lsv As ListView = LvVoucherInbox

        If lsv.Columns.Count = 0 Then
            ' Columns share 90% of ListViewWidth in 0/40/60/0 proportions, so TransactionID and
            ' QUERY are hidden but still hold data. With a width of 500, the total is 450, giving
            ' widths 0, 180, 270 and 0.
            Dim totalWidth As Integer = (ListViewWidth) * 90 / 100
            lsv.Columns.Clear()
            lsv.Items.Clear()
            lsv.Columns.Add("TransactionID", totalWidth * 0 \ 100, HorizontalAlignment.Left)
            lsv.Columns.Add("NAME OF ACCOUNT", totalWidth * 40 \ 100, HorizontalAlignment.Left)
            lsv.Columns.Add("SUBJECT", totalWidth * 60 \ 100, HorizontalAlignment.Left)
            lsv.Columns.Add("QUERY", totalWidth * 0 \ 100, HorizontalAlignment.Left)
        End If
        Dim TranID As String = ""
        If lsv.Items.Count > 0 Then
            TranID = TransactionID
            TranID = Replace(TranID, """", "")
            ' The duplicate check matches the visible row text against the TransactionID with
            ' quotes removed.
            Dim FoundItem As ListViewItem = LvVoucherInbox.FindItemWithText(TranID, False, 0, False)
            If Not FoundItem Is Nothing Then
                Exit Sub
            Else
                FoundItem = Nothing
            End If
        End If

        Dim item(1) As ListViewItem

        item(0) = lsv.Items.Add(TransactionID.Replace("""", ""))
        item(0).SubItems.Add(NAMEOFACCOUNT.Replace("""", ""))
        item(0).SubItems.Add(SUBJECT.Replace("""", ""))
        ' QUERY is expected to be a JSON string token with its surrounding quotes, so the first
        ' and last characters are dropped. A value shorter than two characters throws.
        item(0).SubItems.Add(QUERY.Substring(1, QUERY.Length - 2))
        ' Invalidate and Update redraw the new row at once instead of waiting for the next paint.
        item(0).ListView.Invalidate(item(0).Bounds)
        item(0).ListView.Update()
        lsv.View = View.Details
        lsv = Nothing


    End Sub

End Class
