Imports System.Data.SQLite
Imports System.IO
Imports System.Data.OleDb
Imports System.Web
Imports ElmeTro.ObjConMod
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.Xml.Dom
Imports agsXMPP.Collections
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Permissions
Imports Microsoft.VisualBasic.ApplicationServices
Imports RTSLink.Link

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles one incoming XMPP chat message. A bodyless "displayed" receipt is answered with a
    ''' success receipt. A message with a body first gets a displayed receipt and is checked by id
    ''' against a table named after the user; the sender must also appear in dtRoaster. Multipart
    ''' bodies are stored part by part in the SQLite Inbox table and rebuilt once all parts are
    ''' there. A body starting with "***" is plain JSON for an expense voucher; any other body is
    ''' decrypted with ShKey and dispatched on its vtype, updating list views, tree nodes, per-user
    ''' text files and the shared JidRecv/outMessage fields, and replying to the sender. Any
    ''' exception ends up as one line in the user's errorlog.txt.
    ''' </summary>
    Private Function ManageMessage(ByRef Sender As Object, ByRef Msg As Message) As Boolean

        ' The outer Try catches every failure in the routine, including missing JSON keys and
        ' short strings, so no exception reaches the caller.
        Try
            ' In VB, comparing a String to Nothing with = is also true for an empty string, so
            ' empty bodies take this branch too. A bodyless message that is not a displayed
            ' receipt falls through to the roster lookup and then stops, because inMessage is
            ' Nothing.
            If Msg.Body = Nothing Then
                ' Receipts are found by text search on the serialized stanza, so the attribute
                ' order and quoting must match this literal exactly.
                If Msg.ToString.Contains("<received xmlns=""urn:xmpp:receipts"" type=""displayed""") Then
                    Try
                        ' The MSXML DOM is loaded synchronously (async False), so the element
                        ' query right after loadXML sees the parsed document.
                        Dim xDom As New MSXML2.DOMDocument30Class()
                        xDom.async = False
                        xDom.loadXML(Msg.ToString())
                        ' The reply goes from this user's own JID (user ID plus UseSrvr) to the
                        ' sender. It echoes the text of the third attribute (index 2) of the first
                        ' message/received element, so the attribute order in the incoming XML
                        ' decides which value is sent back.
                        Dim sndrcpt As String = ChatSuccessReceiptXml(txtUserID.Text & UseSrvr, Msg.From.ToString, xDom.getElementsByTagName("message/received").item(0).attributes.item(2).text)
                        ' The empty Catch below swallows a parse or send failure. The receipt is
                        ' then dropped without a log entry.
                        xmpp.Send(sndrcpt)
                    Catch ex As Exception

                    End Try
                    ' A receipt stanza carries no voucher data, so handling stops here whether or
                    ' not the reply was sent.
                    Exit Function
                End If
            Else
                ' Failures in the receipt or the dedup query are swallowed here, and processing
                ' goes on as if the message were new.
                Try
                    ' The displayed receipt is sent before the duplicate check, so a repeated
                    ' message is still acknowledged.
                    xmpp.Send(DisplayedReceiptXml(txtUserID.Text & UseSrvr, Msg.From.ToString, Msg.Id))
                    ' A message without an id skips dedup entirely and is processed every time it
                    ' arrives.
                    If Not Msg.Id Is Nothing Then
                        ' The table is named after the user ID and is bracketed for SQL. Single
                        ' quotes in the id are doubled so it stays inside the literal. A lookup
                        ' that compares equal to False marks the id as new.
                        If ObjConMod.ExecuteScalar("Select msgid from [" & txtUserID.Text & "] where msgid='" & Msg.Id.Replace("'", "''") & "'") = False Then
                            ' The new id is written into both the msgid and transid columns, so a
                            ' later copy with the same id exits at the Else.
                            objConMod.ExecuteNonQuery("Insert into [" & txtUserID.Text & "](msgid,transid) values('" & Msg.Id.Replace("'", "''") & "','" & Msg.Id.Replace("'", "''") & "')")
                        Else
                            ' A known id means this message was handled before, so nothing else
                            ' runs.
                            Exit Function
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            Dim XmppUser As String = lblCmpName.Text
            ' Rows match when CompanyID is the recipient's user part and LedgerID is the sender's
            ' user part. Senders missing from the roster are never processed.
            Dim drNm() As DataRow = objConMod.dtRoaster.Select("CompanyID='" & Msg.To.User & "' and LedgerID='" & Msg.From.User & "'")
            Dim sndrNm As String = ""
            sndrNm = Replace(sndrNm, """", "")
            ' With no roster row the message is dropped without a reply or a log entry.
            If drNm.Length = 0 Then
                Exit Function
            Else
                ' Only the first matching row is used. Its LedgerName is the display name in list
                ' rows, alerts, stored messages and the balance lookup.
                sndrNm = drNm(0).Item("LedgerName")
            End If

            Dim MsgFrom As String = Msg.From.User
            Dim VoucherCount As Integer = 0
            Dim SplitPrtMsg() As String = Nothing
            ' MsgType and MsgId are filled from the JSON below. MsgId is echoed back in the status
            ' and DELVACK replies.
            Dim MsgType As String = ""
            Dim MsgId As String = ""
            ' inMessage starts as the raw body and is replaced by the rebuilt text when the body
            ' is one part of a multipart message.
            Dim inMessage As String = Msg.Body
            If Not inMessage Is Nothing Then

                ' A part has the form chunk + "MultipartMsg=" + partNo/totalParts/msgId. For
                ' example, "abcMultipartMsg=2/3/X1" is chunk "abc", part 2 of 3 of message X1.
                If inMessage.Contains("MultipartMsg=") = True Then
                    ' The marker becomes one þ character so the body can be split on a single
                    ' char. The chunk text must not contain þ itself, or the header would no
                    ' longer be element 1.
                    inMessage = inMessage.Replace("MultipartMsg=", "þ")
                    Dim MultipartSplt() As String = inMessage.Split("þ")
                    ' HeadderStr(0) is the part number, (1) the total part count and (2) the
                    ' multipart message id. A header with fewer than three fields throws below and
                    ' is logged.
                    Dim HeadderStr() As String = MultipartSplt(1).Split("/")
                    Dim IntsertInbox As Integer = 0
                    Dim BoolInbox As Boolean = False
                    ' CheckData returns a count through its last ByRef argument. Zero together
                    ' with a True result is read as "this exact part is not stored yet", so a
                    ' resent part is not inserted twice.
                    BoolInbox = ObjConMod.CheckData(txtAccID.Text, "Inbox", " FromAccID='" & Msg.From.User.Replace("'", "''") & "' and ToAccID='" & txtAccID.Text & "' and Msg='" & MultipartSplt(0).Replace("'", "''") & "' and TotalPart='" & HeadderStr(1).Replace("'", "''") & "' and PartNo='" & HeadderStr(0).Replace("'", "''") & "'", IntsertInbox)
                    If IntsertInbox = 0 And BoolInbox = True Then
                        ' Each part is stored with the sender, the recipient account, its chunk
                        ' and its header fields, so parts can arrive in any order.
                        ObjConMod.ExecuteNonQuery("Insert Into Inbox(FromAccID,ToAccID,Msg,TotalPart,PartNo,MsgID) Values('" & Msg.From.User.Replace("'", "''") & "','" & txtAccID.Text & "','" & MultipartSplt(0).Replace("'", "''") & "','" & HeadderStr(1).Replace("'", "''") & "','" & HeadderStr(0).Replace("'", "''") & "','" & HeadderStr(2).Replace("'", "''") & "')")
                    End If

                    ' The second check counts only by the multipart id, and that count is then
                    ' compared with the declared total.
                    BoolInbox = ObjConMod.CheckData(txtAccID.Text, "Inbox", " MsgID='" & HeadderStr(2).Replace("'", "''") & "'", IntsertInbox)
                    ' The total is compared as text converted to a number. With total "3" and
                    ' three stored rows the message is rebuilt; with two rows the routine waits
                    ' for more parts.
                    If IntsertInbox = HeadderStr(1) Then
                        ' A parameterized query reads the chunks ordered by PartNo, so the text is
                        ' joined in part order, not arrival order.
                        Dim Mysqlcmd As New SQLiteCommand("SELECT Msg FROM Inbox where MsgID=@MsgID order by PartNo", ObjConMod.SqlConn)
                        Mysqlcmd.Parameters.AddWithValue("@MsgID", HeadderStr(2))
                        Dim MysqlDR As SQLiteDataReader
                        MysqlDR = Mysqlcmd.ExecuteReader
                        inMessage = ""
                        Do While MysqlDR.Read
                            ' The chunks are joined with no separator, so the sender's split
                            ' points must not drop or add characters.
                            inMessage = inMessage & MysqlDR("Msg")
                        Loop
                        MysqlDR.Close()
                        ' Msg.Body is overwritten so every check below, including the "***" test
                        ' and decryption, works on the full message.
                        Msg.Body = inMessage

                        ' The stored parts are deleted once joined, so a later message that reuses
                        ' the id starts counting from zero.
                        ObjConMod.ExecuteNonQuery("Delete from Inbox where MsgID='" & HeadderStr(2).Replace("'", "''") & "'")
                    Else
                        ' Incomplete message: the part is kept in Inbox, and the arrival that
                        ' completes the set does the rebuild.
                        Exit Function
                    End If
                End If
                ' A "***" prefix marks a plain-text JSON expense voucher; anything else is treated
                ' as encrypted. A body shorter than three characters throws here and goes to the
                ' error log.
                If Msg.Body.Substring(0, 3) = "***" Then

                    ' Only "***{" is stripped, so the JSON must start right after the three stars.
                    Dim jResult As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(Msg.Body.Replace("***{", "{"))
                    MsgType = jResult.SelectToken("vtype").ToString()
                    MsgType = Replace(MsgType, """", "")

                    ' The image URL is optional. SelectToken returns Nothing for a missing key, so
                    ' ToString throws and the code falls back.
                    Dim imgUrl As String = ""

                    Try
                        ' "imgurlnew" is preferred, then "imgurl", then an empty string.
                        ' Backslashes are removed from whichever one is found.
                        imgUrl = jResult.SelectToken("imgurlnew").ToString.Replace("\", "")
                    Catch ex As Exception
                        Try
                            imgUrl = jResult.SelectToken("imgurl").ToString.Replace("\", "")
                        Catch ex2 As Exception
                            imgUrl = ""
                        End Try
                    End Try

                    ' Kept with quote characters removed, for the expstatus reply built further
                    ' down.
                    MsgId = jResult.SelectToken("msgid").ToString()
                    MsgId = Replace(MsgId, """", "")
                    Dim amount As Double = 0.0
                    ' Amount may be a comma-separated list that is summed with Val, which yields 0
                    ' for text that is not a number. For example, "100, 25.5" gives 125.5, shown
                    ' as "125.50".
                    Dim StrArr() As String = jResult.SelectToken("amount").ToString.Replace("""", "").Split(",")
                    For i As Integer = 0 To StrArr.Length - 1
                        amount = amount + Val(StrArr(i).Trim)
                    Next
                    Dim vouchernumber As String = ""
                    Try
                        ' The voucher number is optional: a missing key leaves it empty. Doubled
                        ' backslashes are collapsed to one.
                        vouchernumber = jResult.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                    Catch ex As Exception

                    End Try

                    Dim vdate As String = jResult.SelectToken("vdate").ToString.Replace("""", "")
                    ' vdate must be yyyyMMdd: characters 6-7 are the day, 4-5 the month number
                    ' passed to MonthName, 0-3 the year. Month "03" becomes March, giving
                    ' day-March-year. Shorter values throw.
                    vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                    ' When called off the UI thread, the add is queued with BeginInvoke and runs
                    ' later. Otherwise it runs inline. Both paths pass the same 22 values in the
                    ' same order.
                    If LvVoucherDetail.InvokeRequired Then
                        Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                        ' The list gets the raw vdate and the formatted vdate as separate values,
                        ' and the summed amount in the fifth slot with the raw amount string in
                        ' the fourteenth. The image URL and voucher number come last.
                        LvVoucherDetailSales.BeginInvoke(d, New Object() {jResult.SelectToken("msgid").ToString(), sndrNm, "Exp", jResult.SelectToken("vdate").ToString(), Format(amount, "0.00"), jResult.SelectToken("currency").ToString(), jResult.SelectToken("eledger").ToString(), jResult.SelectToken("narration").ToString(), jResult.SelectToken("parent").ToString(), jResult.SelectToken("transby").ToString(), jResult.SelectToken("chno").ToString(), jResult.SelectToken("chdate").ToString(), vdate, jResult.SelectToken("amount").ToString(), "", "", Msg.From.User, "", "", "", imgUrl, vouchernumber})
                    Else
                        ListViewVoucherInboxAddItem(jResult.SelectToken("msgid").ToString(), sndrNm, "Exp", jResult.SelectToken("vdate").ToString(), Format(amount, "0.00"), jResult.SelectToken("currency").ToString(), jResult.SelectToken("eledger").ToString(), jResult.SelectToken("narration").ToString(), jResult.SelectToken("parent").ToString(), jResult.SelectToken("transby").ToString(), jResult.SelectToken("chno").ToString(), jResult.SelectToken("chdate").ToString(), vdate, jResult.SelectToken("amount").ToString(), "", "", Msg.From.User, "", "", "", imgUrl, vouchernumber)
                    End If

                    Dim ComK As String = txtUserID.Text
                    ' The "recipient#sender" node and the recipient's own node are both set blue
                    ' and bold to flag a new voucher.
                    ObjConMod.UpdateTreeViewDetail(Msg.To.User & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                    ObjConMod.UpdateTreeViewDetail(Msg.To.User, Color.Blue, FontStyle.Bold)
                    ' JidRecv is form state shared with other code. It holds the bare sender JID,
                    ' without a resource, so the reply reaches the account rather than one
                    ' session.
                    JidRecv = Msg.From.Bare
                    ' The expstatus reply reports Delivered and the sender ledger's balance from
                    ' GetBalance. It is sent as plain JSON, unlike the encrypted DELVACK replies
                    ' of the other voucher types.
                    outMessage = "{""msgid"":""" & MsgId & """,""vtype"":""expstatus"",""vstatus"":""Delivered"",""balance"":""" & GetBalance(sndrNm) & """,""fromuser"":""" & Msg.To.User & """}"
                    ' Without an authenticated connection no status is sent, and nothing here
                    ' retries it.
                    If xmpp.Authenticated Then
                        xmpp.Send(New Message(New agsXMPP.Jid(JidRecv), MessageType.chat, outMessage))
                    End If

                    ' VoucherInbox.txt lives in LocalFolder and is prefixed with the encoded user
                    ' ID, so each user keeps a separate file.
                    Dim VoucherInboxPath As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "VoucherInbox.txt"
                    ' A record is the encrypted msgid, a comma, then the encrypted JSON with the
                    ' "***" prefix removed.
                    Dim strVoucherInput As String = ObjConMod.EncryptWithKey(jResult.SelectToken("msgid").ToString(), ShKey) & "," & ObjConMod.EncryptWithKey(Msg.Body.Replace("***{", "{"), ShKey)
                    ' The duplicate check compares whole lines, so it matches only when the newly
                    ' built record text equals a stored line exactly.
                    If File.Exists(VoucherInboxPath) Then
                        Dim srMsg1 As New System.IO.StreamReader(VoucherInboxPath)
                        Dim blnRecordFound As Boolean = False
                        Dim strInboxMsg As String = ""
                        Dim strMsgString As String
                        Do While srMsg1.Peek() <> -1
                            strMsgString = srMsg1.ReadLine()

                            ' Reading stops at the first exact match, and the record is then not
                            ' written again.
                            If strMsgString = strVoucherInput Then
                                blnRecordFound = True
                                Exit Do
                            End If
                            strInboxMsg = strInboxMsg & vbCrLf & strMsgString
                        Loop
                        srMsg1.Close()
                        If blnRecordFound = False Then
                            Dim rwMsg As New System.IO.StreamWriter(VoucherInboxPath, True)
                            ' Appended records start with CRLF so each lands on its own line after
                            ' the previous one.
                            rwMsg.Write(vbCrLf & strVoucherInput)
                            rwMsg.Close()
                        End If
                    Else
                        Dim rwMsg As New System.IO.StreamWriter(VoucherInboxPath)
                        ' A new file gets the first record with no leading line break.
                        rwMsg.Write(strVoucherInput)
                        rwMsg.Close()
                    End If



                    ' The plain-text expense path ends here; the vtype dispatch below only handles
                    ' encrypted bodies.
                    Exit Function
                Else

                    ' A body that fails to decrypt with ShKey, or that is not JSON after
                    ' decrypting, throws and is logged.
                    Dim jResult As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(Msg.Body, ShKey))
                    MsgType = jResult.SelectToken("vtype").ToString()
                    MsgType = Replace(MsgType, """", "")
                    MsgId = jResult.SelectToken("msgid").ToString()
                    MsgId = Replace(MsgId, """", "")
                    ' DELVACK looks up the voucher in the outbox list, where the sent vouchers are
                    ' listed.
                    Dim lstBox As ListView = LvVoucherOutbox

                    ' DELVACK is matched without regard to case; the other vtypes below must match
                    ' exactly.
                    If MsgType.ToUpper = "DELVACK" Then

                        If lstBox.Items.Count > 0 Then
                            ' Only the item text in the first column is searched, from index 0,
                            ' without prefix matching, so the msgid must be that text.
                            Dim Item As ListViewItem = lstBox.FindItemWithText(MsgId, False, 0, False)
                            If Not Item Is Nothing Then
                                ' A green row marks the sent voucher as delivered.
                                lstBox.Items(Item.Index).BackColor = Color.LightGreen
                                Exit Function
                            Else
                                Item = Nothing
                            End If
                        End If
                        ' A DELVACK for an id that is not listed is ignored.
                        Exit Function
                    ElseIf MsgType = "statementreq" Then
                        Dim FromCmpLdgNm As String = sndrNm
                        ' The alert is raised before the duplicate check, so a repeated request
                        ' still alerts the user.
                        Thread_Process_Alert("New Statement request received from Company " & sndrNm & vbCrLf & "Kindly check notification.")
                        Dim sdate As String = Format(Date.Now, "yyyyMMdd")
                        ' Today's date is built as yyyyMMdd and passed through the same slicing as
                        ' vdate, which gives the same display format.
                        sdate = sdate.Substring(6, 2) & "-" & MonthName(Val(sdate.Substring(4, 2))) & "-" & sdate.Substring(0, 4)
                        Dim FromDate As String = jResult.SelectToken("fromdate").ToString.Replace("""", "")
                        ' fromdate and todate use the yyyyMMdd slicing as well, and are shown as
                        ' "Period:from->to".
                        FromDate = FromDate.Substring(6, 2) & "-" & MonthName(Val(FromDate.Substring(4, 2))) & "-" & FromDate.Substring(0, 4)
                        Dim ToDate As String = jResult.SelectToken("todate").ToString.Replace("""", "")
                        ToDate = ToDate.Substring(6, 2) & "-" & MonthName(Val(ToDate.Substring(4, 2))) & "-" & ToDate.Substring(0, 4)
                        If LvNotification.InvokeRequired Then
                            Dim d As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                            ' For a request, the sixth value is the sender's user part, so a reply
                            ' can later be addressed to it.
                            LvNotification.BeginInvoke(d, New Object() {MsgId, "Statement Request", "Period:" & FromDate & "->" & ToDate, sdate, sndrNm, Msg.From.User})
                        Else
                            ListViewNotification(MsgId, "Statement Request", "Period:" & FromDate & "->" & ToDate, sdate, sndrNm, Msg.From.User)
                        End If

                        ' Notifications go to a per-user notification.txt with one encrypted
                        ' record per line.
                        Dim notificationPath As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "notification.txt"
                        ' Fields are joined with ø: msgid, kind, sender user, title, the raw
                        ' fromdate and todate, and the sender name. Values must not contain ø, or
                        ' the field positions would shift.
                        Dim nstring As String = MsgId & "ø" & "statementreqø" & Msg.From.User & "øStatement Requestø" & jResult.SelectToken("fromdate").ToString & "ø" & jResult.SelectToken("todate").ToString & "ø" & sndrNm & vbCrLf
                        Dim nstring1 As String = MsgId & "ø" & "statementreqø" & Msg.From.User & "øStatement Requestø" & jResult.SelectToken("fromdate").ToString & "ø" & jResult.SelectToken("todate").ToString & "ø" & sndrNm
                        If File.Exists(notificationPath) Then
                            Dim sr As New StreamReader(notificationPath)
                            Dim IsFound As Boolean = False
                            Dim tstr As String = ""
                            Do While sr.Peek <> -1
                                Dim str As String = sr.ReadLine
                                ' Blank lines are skipped. This matters because the file starts
                                ' with a line break, as the writes below show.
                                If Not str.Trim = "" Then
                                    Dim arrNotification() As String = DecryptWithKey(str, ShKey).Split("ø")
                                    If arrNotification.Length > 1 Then
                                        ' Duplicates are matched on kind and sender only, so a
                                        ' sender can have just one pending statement request on
                                        ' file, whatever its msgid.
                                        If arrNotification(1) = "statementreq" And arrNotification(2) = Msg.From.User Then
                                            IsFound = True
                                            Exit Do
                                        Else
                                            IsFound = False
                                        End If
                                    End If
                                End If
                            Loop
                            sr.Close()
                            If IsFound = False Then
                                Dim sw As New StreamWriter(notificationPath, True)
                                ' The new record is encrypted as one line. The tree node turns
                                ' green only when something was actually stored.
                                sw.Write(vbCrLf & EncryptWithKey(nstring, ShKey))
                                sw.Close()
                                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                                Exit Function
                            End If
                        Else
                            ' A missing file is created in append mode, and the leading CRLF
                            ' leaves its first line blank.
                            Dim sw As New StreamWriter(notificationPath, True)
                            sw.Write(vbCrLf & EncryptWithKey(nstring, ShKey))
                            sw.Close()
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                        End If
                        Exit Function

                    ElseIf MsgType = "statement" Then
                        Dim CmpLdgNm As String = sndrNm
                        Thread_Process_Alert("Statement request received from Company " & sndrNm & vbCrLf & "Kindly check notification.")
                        Dim sdate As String = Format(Date.Now, "yyyyMMdd")
                        sdate = sdate.Substring(6, 2) & "-" & MonthName(Val(sdate.Substring(4, 2))) & "-" & sdate.Substring(0, 4)
                        ' The detail is URL-decoded for display only; the file keeps the raw
                        ' token, which is decoded again when needed.
                        Dim Sthtml As String = HttpUtility.UrlDecode(jResult.SelectToken("detail").ToString.Replace("""", ""))
                        Dim period As String = jResult.SelectToken("period").ToString.Replace("""", "")
                        If LvNotification.InvokeRequired Then
                            Dim d As New ListViewNotification_Delegate(AddressOf ListViewNotification)

                            ' For statements, the sixth value is the decoded detail instead of the
                            ' sender's user part.
                            LvNotification.BeginInvoke(d, New Object() {MsgId, "Account Statement", period, sdate, sndrNm, Sthtml})
                        Else
                            ListViewNotification(MsgId, "Account Statement", period, sdate, sndrNm, Sthtml)
                        End If
                        Dim notificationPath As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "notification.txt"
                        ' The record layout matches the request record, with the period and raw
                        ' detail in place of the two dates.
                        Dim nstring As String = MsgId & "ø" & "statementø" & Msg.From.User & "øAccount Statementø" & period & "ø" & jResult.SelectToken("detail").ToString & "ø" & sndrNm & vbCrLf
                        Dim nstring1 As String = MsgId & "ø" & "statementø" & Msg.From.User & "øAccount Statementø" & period & "ø" & jResult.SelectToken("detail").ToString & "ø" & sndrNm
                        If File.Exists(notificationPath) Then
                            Dim sr As New StreamReader(notificationPath)
                            Dim IsFound As Boolean = False
                            Dim tstr As String = ""
                            Do While sr.Peek <> -1
                                Dim str As String = sr.ReadLine
                                If Not str.Trim = "" Then
                                    Dim arrNotification() As String = DecryptWithKey(str, ShKey).Split("ø")
                                    If arrNotification.Length > 1 Then
                                        ' Unlike requests, statements are matched on msgid as
                                        ' well, so several statements from one sender can be
                                        ' stored.
                                        If arrNotification(0) = MsgId And arrNotification(1) = "statement" And arrNotification(2) = Msg.From.User Then
                                            IsFound = True
                                            Exit Do
                                        Else
                                            IsFound = False
                                        End If
                                    End If
                                End If
                            Loop
                            sr.Close()
                            If IsFound = False Then
                                Dim sw As New StreamWriter(notificationPath, True)
                                sw.Write(vbCrLf & EncryptWithKey(nstring, ShKey))
                                sw.Close()
                                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                                Exit Function
                            End If
                        Else
                            Dim sw As New StreamWriter(notificationPath, True)
                            sw.Write(vbCrLf & EncryptWithKey(nstring, ShKey))
                            sw.Close()
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                        End If
                        Exit Function
                    End If
                    lstBox = Nothing


                    ' Every remaining type requires the JSON fromuser to equal the sender's user
                    ' part, ignoring case. A mismatch is dropped without a reply.
                    If Not jResult.SelectToken("fromuser").ToString.ToLower.Replace("""", "") = Msg.From.User.ToLower Then
                        Exit Function
                    End If

                    ' Chat text is matched without regard to case and is stored per sender pair,
                    ' not in the voucher inbox.
                    If MsgType.ToUpper() = "MESSAGE" Then

                        ' Magenta marks unread chat on both the pair node and the user's own node.
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.DarkMagenta, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.DarkMagenta, FontStyle.Bold)
                        ' The file name encodes the user ID joined directly to the sender's user
                        ' part.
                        Dim fpath As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text & Msg.From.User) & "Message.txt"
                        ' Each record starts with two line breaks, then msgid ø "name ->  text".
                        ' Literal "\n" sequences in the text become real line breaks.
                        Dim outmsg As String = vbCrLf & vbCrLf & jResult.SelectToken("msgid").ToString.Replace("""", "") & "ø" & sndrNm & " ->  " & Replace(jResult.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf)
                        Dim comparestr As String = vbCrLf & vbCrLf & jResult.SelectToken("msgid").ToString.Replace("""", "") & "ø" & sndrNm & " ->  " & Replace(jResult.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf)
                        If File.Exists(fpath) Then
                            Dim SrMessage As New System.IO.StreamReader(fpath)

                            Dim blnRecordFound As Boolean = False
                            Dim originalMsg As String = ""
                            Do While SrMessage.Peek() <> -1
                                ' Only lines that contain ø are checked, and the first field must
                                ' equal the msgid. Continuation lines of a message have no ø and
                                ' are passed over.
                                Dim splitRecord() As String = SrMessage.ReadLine.Split("ø")
                                If splitRecord.Length > 1 Then
                                    If splitRecord(0) = jResult.SelectToken("msgid").ToString.Replace("""", "") Then
                                        blnRecordFound = True
                                        Exit Do
                                    Else
                                        blnRecordFound = False
                                    End If
                                End If
                            Loop
                            SrMessage.Close()
                            If blnRecordFound = False Then
                                Dim w As New System.IO.StreamWriter(fpath, True)
                                w.Write(outmsg)
                                w.Close()

                                ' The on-screen inbox text grows only for messages not already on
                                ' file, in the same "name ->  text" form.
                                txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & sndrNm & " ->  " & jResult.SelectToken("message").ToString.Replace("""", "").Replace("\n", vbCrLf)
                                Exit Function
                            End If
                            ' A chat message already on file ends the call with nothing shown.
                            Exit Function
                        Else

                            Dim w As New System.IO.StreamWriter(fpath, True)
                            w.Write(outmsg)
                            w.Close()

                            txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & sndrNm & " ->  " & jResult.SelectToken("message").ToString.Replace("""", "").Replace("\n", vbCrLf)
                            Exit Function
                        End If
                    End If

                    ' Vouchers are checked against the inbox list so a resent voucher is not
                    ' listed twice.
                    lstBox = LvVoucherInbox
                    Dim vApiKey() As String
                    Dim vhdValid As Boolean
                    ' apikey is read as #-separated fields; a missing key makes ToString throw and
                    ' sets vhdValid False.
                    Try
                        vApiKey = CType(jResult, Newtonsoft.Json.Linq.JObject).SelectToken("apikey").ToString.Replace("""", "").Split("#")
                        If txtUserID.Text <> Msg.From.User And vApiKey.Length <= 3 Then
                            Dim drLdg() As DataRow = objConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                            If Not drLdg.Length = 0 Then
                            End If
                        End If
                        vhdValid = True
                    Catch ex As Exception
                        vhdValid = False
                    End Try

                    If lstBox.Items.Count > 0 Then
                        MsgId = jResult.SelectToken("msgid").ToString()
                        MsgId = Replace(MsgId, """", "")
                        ' If a row with this msgid is already listed, the routine exits before
                        ' writing the file or sending DELVACK.
                        Dim Item As ListViewItem = lstBox.FindItemWithText(MsgId, False, 0, False)
                        If Not Item Is Nothing Then
                            Exit Function
                        Else
                            Item = Nothing
                        End If
                    End If
                    Dim VoucherInboxPath As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "VoucherInbox.txt"
                    ' Unlike the "***" path, the body is stored exactly as received, still
                    ' encrypted, after the encrypted msgid.
                    Dim strVoucherInput As String = ObjConMod.EncryptWithKey(jResult.SelectToken("msgid").ToString(), ShKey) & "," & Msg.Body
                    If File.Exists(VoucherInboxPath) Then
                        Dim srMsg1 As New System.IO.StreamReader(VoucherInboxPath)
                        Dim blnRecordFound As Boolean = False
                        Dim strInboxMsg As String = ""
                        Dim strMsgString As String
                        Do While srMsg1.Peek() <> -1
                            strMsgString = srMsg1.ReadLine()

                            If strMsgString = strVoucherInput Then
                                blnRecordFound = True
                                Exit Do
                            End If
                            strInboxMsg = strInboxMsg & vbCrLf & strMsgString
                        Loop
                        srMsg1.Close()
                        If blnRecordFound = False Then
                            Dim rwMsg As New System.IO.StreamWriter(VoucherInboxPath, True)
                            rwMsg.Write(vbCrLf & strVoucherInput)
                            rwMsg.Close()
                        End If
                    Else
                        Dim rwMsg As New System.IO.StreamWriter(VoucherInboxPath)
                        rwMsg.Write(strVoucherInput)
                        rwMsg.Close()
                    End If
                    Dim batchName As String = ""
                    Dim godownname As String = ""
                    Dim itemdesc As String = ""
                    ' The three inventory fields share one Try. If batchname is missing,
                    ' godownname and itemdesc also stay empty, even when present.
                    Try
                        batchName = jResult.SelectToken("batchname").ToString
                        godownname = jResult.SelectToken("godownname").ToString
                        itemdesc = jResult.SelectToken("itemdesc").ToString


                    Catch ex As Exception
                    End Try
                    ' A vtype other than the five handled below is stored in VoucherInbox.txt but
                    ' gets no list row and no DELVACK.
                    If MsgType = "Payment" Then
                        Dim vhdValid1 As Boolean
                        Dim vApiKey2() As String
                        Try
                            ' If the sender has no apikey, vhdValid1 is False and the device check
                            ' below is skipped.
                            vApiKey2 = CType(jResult, Newtonsoft.Json.Linq.JObject).SelectToken("apikey").ToString.Replace("""", "").Split("#")
                            If txtUserID.Text <> Msg.From.User And vApiKey2.Length <= 3 Then
                                Dim drLdg() As DataRow = objConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")

                                If Not drLdg.Length = 0 Then
                                End If
                            End If
                            vhdValid1 = True
                        Catch ex As Exception
                            vhdValid1 = False
                        End Try

                        Dim vouchernumber As String = ""
                        Try
                            vouchernumber = jResult.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        If vhdValid1 Then
                            ' With an apikey, its third field must equal GetHDSno(), or the
                            ' voucher is dropped with no reply. A key with fewer than three fields
                            ' throws and is logged.
                            If Not ObjConMod.GetHDSno() = vApiKey2(2) Then
                                Exit Function
                            End If
                        End If

                        Dim vdate As String = jResult.SelectToken("vdate").ToString.Replace("""", "")
                        ' Same yyyyMMdd slicing as elsewhere; a malformed vdate is logged and no
                        ' row or DELVACK follows.
                        vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                        If LvVoucherDetail.InvokeRequired Then
                            Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                            ' The voucher is shown from the receiver's side. Type Payment becomes
                            ' Receipt. In the narration, "Payment" is replaced before uppercasing
                            ' and "PAID" after. For example, "Payment paid for rent" becomes
                            ' "RECEIPT RECEIVED FOR RENT".
                            LvVoucherDetailSales.BeginInvoke(d, New Object() {jResult.SelectToken("msgid").ToString(), sndrNm, Replace(jResult.SelectToken("vtype").ToString(), "Payment", "Receipt"), jResult.SelectToken("vdate").ToString(), jResult.SelectToken("amount").ToString(), jResult.SelectToken("currency").ToString(), jResult.SelectToken("eledger").ToString(), Replace(Replace(jResult.SelectToken("narration").ToString(), "Payment", "Receipt").ToUpper, "PAID", "RECEIVED"), jResult.SelectToken("parent").ToString(), jResult.SelectToken("transby").ToString(), jResult.SelectToken("chno").ToString(), jResult.SelectToken("chdate").ToString(), vdate, "", "", "", Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber})
                        Else
                            ListViewVoucherInboxAddItem(jResult.SelectToken("msgid").ToString(), sndrNm, Replace(jResult.SelectToken("vtype").ToString(), "Payment", "Receipt"), jResult.SelectToken("vdate").ToString(), jResult.SelectToken("amount").ToString(), jResult.SelectToken("currency").ToString(), jResult.SelectToken("eledger").ToString(), Replace(Replace(jResult.SelectToken("narration").ToString(), "Payment", "Receipt").ToUpper, "PAID", "RECEIVED"), jResult.SelectToken("parent").ToString(), jResult.SelectToken("transby").ToString(), jResult.SelectToken("chno").ToString(), jResult.SelectToken("chdate").ToString(), vdate, "", "", "", Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber)
                        End If

                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                        JidRecv = Msg.From.Bare
                        ' DELVACK carries the msgid read from the JSON. It is encrypted with ShKey
                        ' so the sender's handler above can decrypt it and colour its outbox row.
                        outMessage = "{""msgid"":""" & MsgId & """,""vtype"":""DELVACK""}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        ' The acknowledgement goes from this user's JID to the bare sender JID,
                        ' through SendXmppMessage with the "Notification" label.
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")

                    ElseIf MsgType.ToUpper = "EXP" Then
                        Dim vhdValid2 As Boolean
                        Dim vApiKey3() As String
                        Try
                            vApiKey3 = CType(jResult, Newtonsoft.Json.Linq.JObject).SelectToken("apikey").ToString.Replace("""", "").Split("#")
                            If txtUserID.Text <> Msg.From.User And vApiKey3.Length <= 3 Then
                                Dim drLdg() As DataRow = objConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                                If Not drLdg.Length = 0 Then
                                End If
                            End If
                            vhdValid2 = True
                        Catch ex As Exception
                            vhdValid2 = False
                        End Try
                        If vhdValid2 Then
                            If Not ObjConMod.GetHDSno() = vApiKey3(2) Then
                                Exit Function
                            End If
                        End If
                        Dim vouchernumber As String = ""
                        Try
                            vouchernumber = jResult.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        Dim vdate As String = jResult.SelectToken("vdate").ToString.Replace("""", "")
                        vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                        If LvVoucherDetail.InvokeRequired Then
                            Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                            ' The amount is passed as the raw JSON text, not summed and formatted
                            ' as in the "***" expense path.
                            LvVoucherDetailSales.BeginInvoke(d, New Object() {jResult.SelectToken("msgid").ToString(), sndrNm, "Exp", jResult.SelectToken("vdate").ToString(), jResult.SelectToken("amount").ToString(), jResult.SelectToken("currency").ToString(), jResult.SelectToken("eledger").ToString(), jResult.SelectToken("narration").ToString(), jResult.SelectToken("parent").ToString(), jResult.SelectToken("transby").ToString(), jResult.SelectToken("chno").ToString(), jResult.SelectToken("chdate").ToString(), vdate, "", "", "", Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber})
                        Else
                            ListViewVoucherInboxAddItem(jResult.SelectToken("msgid").ToString(), sndrNm, "Exp", jResult.SelectToken("vdate").ToString(), jResult.SelectToken("amount").ToString(), jResult.SelectToken("currency").ToString(), jResult.SelectToken("eledger").ToString(), jResult.SelectToken("narration").ToString(), jResult.SelectToken("parent").ToString(), jResult.SelectToken("transby").ToString(), jResult.SelectToken("chno").ToString(), jResult.SelectToken("chdate").ToString(), vdate, "", "", "", Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber)
                        End If
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                        JidRecv = Msg.From.Bare
                        outMessage = "{""msgid"":""" & MsgId & """,""vtype"":""DELVACK""}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                    ElseIf MsgType = "Receipt" Then
                        Dim vhdValid3 As Boolean
                        Dim vApiKey4() As String
                        Dim vouchernumber As String = ""
                        Try
                            ' The voucher number is read before the apikey check here, but both
                            ' are optional in the same way as for Payment.
                            vouchernumber = jResult.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        Try
                            vApiKey4 = CType(jResult, Newtonsoft.Json.Linq.JObject).SelectToken("apikey").ToString.Replace("""", "").Split("#")
                            If txtUserID.Text <> Msg.From.User And vApiKey4.Length <= 3 Then
                                Dim drLdg() As DataRow = objConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")

                                If Not drLdg.Length = 0 Then
                                End If
                            End If
                            vhdValid3 = True
                        Catch ex As Exception
                            vhdValid3 = False
                        End Try
                        If vhdValid3 Then
                            If Not ObjConMod.GetHDSno() = vApiKey4(2) Then
                                Exit Function
                            End If
                        End If
                        Dim vdate As String = jResult.SelectToken("vdate").ToString.Replace("""", "")
                        vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                        If LvVoucherDetail.InvokeRequired Then
                            Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                            ' Receipt becomes Payment. "Receipt" is replaced before uppercasing
                            ' and "RECEIVED" after, so "Receipt received" ends as "PAYMENT PAID".
                            LvVoucherDetailSales.BeginInvoke(d, New Object() {jResult.SelectToken("msgid").ToString(), sndrNm, Replace(jResult.SelectToken("vtype").ToString(), "Receipt", "Payment"), jResult.SelectToken("vdate").ToString(), jResult.SelectToken("amount").ToString(), jResult.SelectToken("currency").ToString(), jResult.SelectToken("eledger").ToString(), Replace(Replace(jResult.SelectToken("narration").ToString(), "Receipt", "Payment").ToUpper, "RECEIVED", "PAID"), jResult.SelectToken("parent").ToString(), jResult.SelectToken("transby").ToString(), jResult.SelectToken("chno").ToString(), jResult.SelectToken("chdate").ToString(), vdate, "", "", "", Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber})
                        Else
                            ListViewVoucherInboxAddItem(jResult.SelectToken("msgid").ToString(), sndrNm, Replace(jResult.SelectToken("vtype").ToString(), "Receipt", "Payment"), jResult.SelectToken("vdate").ToString(), jResult.SelectToken("amount").ToString(), jResult.SelectToken("currency").ToString(), jResult.SelectToken("eledger").ToString(), Replace(Replace(jResult.SelectToken("narration").ToString(), "Receipt", "Payment").ToUpper, "RECEIVED", "PAID"), jResult.SelectToken("parent").ToString(), jResult.SelectToken("transby").ToString(), jResult.SelectToken("chno").ToString(), jResult.SelectToken("chdate").ToString(), vdate, "", "", "", Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber)
                        End If
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                        JidRecv = Msg.From.Bare
                        outMessage = "{""msgid"":""" & MsgId & """,""vtype"":""DELVACK""}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)

                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")

                    ElseIf MsgType = "Sales" Then

                        ' The party name defaults to the sender's roster ledger name.
                        Dim partyNm As String = sndrNm
                        Dim vhdValid4 As Boolean
                        Dim vApiKey6() As String

                        Try
                            vApiKey6 = CType(jResult, Newtonsoft.Json.Linq.JObject).SelectToken("apikey").ToString.Replace("""", "").Split("#")
                            If txtUserID.Text <> Msg.From.User And vApiKey6.Length <= 3 Then
                                Dim drLdg() As DataRow = objConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")

                                If Not drLdg.Length = 0 Then
                                End If
                            End If
                            vhdValid4 = True
                        Catch ex As Exception
                            vhdValid4 = False

                        End Try
                        ' An apikey with at most three fields gets the device check. A longer one
                        ' skips the check and takes the party name from the JSON. For example,
                        ' "a#b#c" is checked against c, while "a#b#c#d" uses partyname.
                        If vhdValid4 Then
                            If vApiKey6.Length <= 3 Then
                                If Not ObjConMod.GetHDSno() = vApiKey6(2) Then
                                    Exit Function
                                End If
                            Else
                                partyNm = jResult.SelectToken("partyname").ToString
                            End If
                        End If
                        Dim vouchernumber As String = ""
                        Try
                            vouchernumber = jResult.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        Dim vdate As String = jResult.SelectToken("vdate").ToString.Replace("""", "")
                        vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                        If LvVoucherInbox.InvokeRequired Then
                            Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                            ' Sales are shown as Purchase with a different column layout: net
                            ' amount, item, quantity, unit, rate and tax fields fill the slots
                            ' that Payment uses for currency and ledgers. In the narration, "SOLD"
                            ' becomes "PURCHASED".
                            LvVoucherInbox.BeginInvoke(d, New Object() {jResult.SelectToken("msgid").ToString(), partyNm, Replace(jResult.SelectToken("vtype").ToString(), "Sales", "Purchase"), jResult.SelectToken("vdate").ToString(), jResult.SelectToken("netamount").ToString(), jResult.SelectToken("item").ToString(), jResult.SelectToken("qty").ToString(), Replace(Replace(jResult.SelectToken("narration").ToString(), "Sales", "Purchase").ToUpper, "SOLD", "PURCHASED"), jResult.SelectToken("unit").ToString(), jResult.SelectToken("rate").ToString(), jResult.SelectToken("taxname").ToString(), jResult.SelectToken("taxamount").ToString(), vdate, jResult.SelectToken("taxrate").ToString(), jResult.SelectToken("taxparent").ToString(), jResult.SelectToken("itemamount").ToString(), Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber})
                        Else
                            ListViewVoucherInboxAddItem(jResult.SelectToken("msgid").ToString(), partyNm, Replace(jResult.SelectToken("vtype").ToString(), "Sales", "Purchase"), jResult.SelectToken("vdate").ToString(), jResult.SelectToken("netamount").ToString(), jResult.SelectToken("item").ToString(), jResult.SelectToken("qty").ToString(), Replace(Replace(jResult.SelectToken("narration").ToString(), "Sales", "Purchase").ToUpper, "SOLD", "PURCHASED"), jResult.SelectToken("unit").ToString(), jResult.SelectToken("rate").ToString(), jResult.SelectToken("taxname").ToString(), jResult.SelectToken("taxamount").ToString(), vdate, jResult.SelectToken("taxrate").ToString(), jResult.SelectToken("taxparent").ToString(), jResult.SelectToken("itemamount").ToString(), Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber)
                        End If
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                        JidRecv = Msg.From.Bare
                        outMessage = "{""msgid"":""" & MsgId & """,""vtype"":""DELVACK""}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")

                    ElseIf MsgType = "Purchase" Then
                        Dim vouchernumber As String = ""
                        Try
                            vouchernumber = jResult.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        Dim partyNm As String = sndrNm
                        Dim vApiKey5() As String
                        Dim vhdValid5 As Boolean
                        ' Purchase reads the apikey without the roster lookup but applies the same
                        ' rule about field count.
                        Try
                            vApiKey5 = CType(jResult, Newtonsoft.Json.Linq.JObject).SelectToken("apikey").ToString.Replace("""", "").Split("#")
                            vhdValid5 = True
                        Catch ex As Exception
                            vhdValid5 = False
                        End Try
                        If vhdValid5 Then
                            If vApiKey5.Length <= 3 Then
                                If Not ObjConMod.GetHDSno() = vApiKey5(2) Then
                                    Exit Function
                                End If
                            Else
                                partyNm = jResult.SelectToken("partyname").ToString
                            End If
                        End If

                        Dim vdate As String = jResult.SelectToken("vdate").ToString.Replace("""", "")
                        vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                        If LvVoucherInbox.InvokeRequired Then
                            Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                            ' Purchase becomes Sales. "Purchase" is replaced before uppercasing
                            ' and "PURCHASED" after, so the narration ends with "SOLD".
                            LvVoucherInbox.BeginInvoke(d, New Object() {jResult.SelectToken("msgid").ToString(), partyNm, Replace(jResult.SelectToken("vtype").ToString(), "Purchase", "Sales"), jResult.SelectToken("vdate").ToString(), jResult.SelectToken("netamount").ToString(), jResult.SelectToken("item").ToString(), jResult.SelectToken("qty").ToString(), Replace(Replace(jResult.SelectToken("narration").ToString, "Purchase", "Sales").ToUpper, "PURCHASED", "SOLD"), jResult.SelectToken("unit").ToString(), jResult.SelectToken("rate").ToString(), jResult.SelectToken("taxname").ToString(), jResult.SelectToken("taxamount").ToString(), vdate, jResult.SelectToken("taxrate").ToString(), jResult.SelectToken("taxparent").ToString(), jResult.SelectToken("itemamount").ToString(), Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber})
                        Else
                            ListViewVoucherInboxAddItem(jResult.SelectToken("msgid").ToString(), partyNm, Replace(jResult.SelectToken("vtype").ToString(), "Purchase", "Sales"), jResult.SelectToken("vdate").ToString(), jResult.SelectToken("netamount").ToString(), jResult.SelectToken("item").ToString(), jResult.SelectToken("qty").ToString(), Replace(Replace(jResult.SelectToken("narration").ToString, "Purchase", "Sales").ToUpper, "PURCHASED", "SOLD"), jResult.SelectToken("unit").ToString(), jResult.SelectToken("rate").ToString(), jResult.SelectToken("taxname").ToString(), jResult.SelectToken("taxamount").ToString(), vdate, jResult.SelectToken("taxrate").ToString(), jResult.SelectToken("taxparent").ToString(), jResult.SelectToken("itemamount").ToString(), Msg.From.User, batchName, godownname, itemdesc, "", vouchernumber)
                        End If
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                        JidRecv = Msg.From.Bare
                        outMessage = "{""msgid"":""" & MsgId & """,""vtype"":""DELVACK""}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                    End If
                    ' Only a handled voucher type reaches a DELVACK above; any other type falls
                    ' through here with no reply.
                    lstBox = Nothing

                End If
            End If
        Catch ex As Exception
            ' Each failure appends one line to the per-user errorlog.txt. The line is
            ' "IncomingMsg", the exception text with no separator, then a yyyyMMddHHmmssfff
            ' timestamp.
            Dim wa As New StreamWriter(LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
            wa.Write("IncomingMsg" & ex.Message & " at " & Format(Date.Now, "yyyyMMddHHmmssfff") & vbCrLf)
            wa.Close()
        End Try
    End Function

End Class
