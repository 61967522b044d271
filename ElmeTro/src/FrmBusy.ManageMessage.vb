Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data
Imports agsXMPP
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop
Imports System.Drawing.Graphics
Imports Newtonsoft
Imports System.Web
Imports System.Data.SQLite
Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles one incoming XMPP message for this form. It answers delivery and display receipts,
    ''' drops repeated stanza ids and unknown senders, and joins multipart bodies. It then chooses
    ''' between two paths: a plaintext "***" JSON expense voucher, or an encrypted JSON payload
    ''' whose vtype selects acknowledgement, statement, chat-message or voucher handling. Any
    ''' exception outside the inner Try blocks is written to the user's errorlog file. Jumps to
    ''' Finished skip that log.
    ''' </summary>
    Private Function ManageMessage(ByRef Sender As Object, ByRef Msg As agsXMPP.protocol.client.Message) As Boolean
        Try
            ' In VB a String compared with Nothing is also True for "", so both missing and empty
            ' bodies take this receipt-only branch.
            If Msg.Body = Nothing Then
                ' Only a stanza carrying a "displayed" receipt element is answered. Other
                ' body-less stanzas fall through to the roster lookup below. Because mesg is then
                ' Nothing, they do nothing further.
                If Msg.ToString.Contains("<received xmlns=""urn:xmpp:receipts"" type=""displayed""") Then
                    Try
                        ' With async set to False, loadXML finishes parsing before
                        ' getElementsByTagName runs on the document.
                        Dim doc As New MSXML2.DOMDocument30Class
                        doc.async = False
                        doc.loadXML(Msg.ToString)
                        ' The third attribute of the first message/received element, by position,
                        ' is passed as the id for ChatSuccessReceiptXml. The sender is addressed
                        ' as txtUserID.Text & UseSrvr. If the element or attribute is absent, the
                        ' exception is swallowed and no reply is sent.
                        Dim strOutMsg As String = ChatSuccessReceiptXml(txtUserID.Text & UseSrvr, Msg.From.ToString, doc.getElementsByTagName("message/received").item(0).attributes.item(2).text)
                        xmpp.Send(strOutMsg)
                    Catch ex As Exception

                    End Try
                    ' Leaves in every case once a displayed receipt was seen, whether or not the
                    ' reply could be built.
                    Exit Function
                End If
            Else

                ' For any message with a body, a displayed receipt for Msg.Id goes back to the
                ' sender first. The stanza id is then recorded in a table named after
                ' txtUserID.Text. Because the receipt is sent before the duplicate check, a
                ' repeated stanza is still acknowledged.
                Try
                    Dim strOutMsg As String = DisplayedReceiptXml(txtUserID.Text & UseSrvr, Msg.From.ToString, Msg.Id)
                    xmpp.Send(strOutMsg)
                    ' With no stanza id there is nothing to de-duplicate on, so the message always
                    ' goes on to be processed.
                    If Msg.Id Is Nothing = False Then
                        ' When the scalar lookup for this id compares equal to False, the id is
                        ' stored in both msgid and transid. Otherwise the same id was seen before,
                        ' and handling stops at the Exit below.
                        If ObjConMod.ExecuteScalar("Select msgid from [" & txtUserID.Text & "] where msgid='" & Replace(Msg.Id, "'", "''") & "'") = False Then
                            ObjConMod.ExecuteNonQuery("Insert into [" & txtUserID.Text & "](msgid,transid) values('" & Replace(Msg.Id, "'", "''") & "','" & Replace(Msg.Id, "'", "''") & "')")
                        Else
                            ' A repeated stanza id ends processing here. Errors in this block are
                            ' swallowed, so a database failure lets the message continue instead
                            ' of stopping it.
                            Exit Function
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            Dim SelfCompanyName As String = lblCmpName.Text
            ' The sender must be a roster entry whose CompanyID is the recipient's user part and
            ' whose LedgerID is the sender's user part. Messages from anyone else are dropped
            ' before their body is looked at.
            Dim fndr() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & Msg.To.User & "' and LedgerID='" & Msg.From.User & "'")
            Dim cmpname As String = ""
            cmpname = Replace(cmpname, Chr(34), "")
            If fndr.Length = 0 Then
                Exit Function
            Else
                ' The ledger name of the first matching roster row becomes the display name used
                ' in list rows, alerts, status replies and stored lines.
                cmpname = fndr(0).Item("LedgerName")
            End If
            Dim frmaccid As String = Msg.From.User
            Dim CmpID As Integer = 0
            Dim _A As String() = Nothing
            Dim vtype As String = ""
            Dim msgid As String = ""
            ' mesg is a working copy; Msg.Body itself is only replaced once every part of a
            ' multipart message has arrived.
            Dim mesg As String = Msg.Body
            If mesg Is Nothing = False Then
                ' A part body looks like "<chunk>MultipartMsg=<partNo>/<total>/<msgid>". For
                ' example, "abcMultipartMsg=2/3/m9" gives tkns = {"abc", "2/3/m9"} and Partshead =
                ' {"2", "3", "m9"}.
                If mesg.Contains("MultipartMsg=") Then
                    ' The marker is swapped for a single separator character so that one Split
                    ' call can cut chunk from header.
                    mesg = mesg.Replace("MultipartMsg=", "þ")
                    Dim tkns() As String = mesg.Split("þ")
                    Dim Partshead() As String = tkns(1).Split("/")
                    Dim vcntr As Integer = 0
                    Dim res As Boolean = False
                    ' The Inbox table is searched for a row with the same sender, recipient, chunk
                    ' text, total and part number. vcntr is read after the call as the match
                    ' count.
                    res = ObjConMod.CheckData(txtAccID.Text, "Inbox", " FromAccID='" & Replace(Msg.From.User, "'", "''") & "' and ToAccID='" & txtAccID.Text & "' and Msg='" & Replace(tkns(0), "'", "''") & "' and TotalPart='" & Replace(Partshead(1), "'", "''") & "' and PartNo='" & Replace(Partshead(0), "'", "''") & "'", vcntr)
                    ' A part is inserted only when no identical row exists and the check
                    ' succeeded, so a re-sent part is stored once.
                    If vcntr = 0 And res = True Then
                        ObjConMod.ExecuteNonQuery("Insert Into Inbox(FromAccID,ToAccID,Msg,TotalPart,PartNo,MsgID) Values('" & Replace(Msg.From.User, "'", "''") & "','" & txtAccID.Text & "','" & Replace(tkns(0), "'", "''") & "','" & Replace(Partshead(1), "'", "''") & "','" & Replace(Partshead(0), "'", "''") & "','" & Replace(Partshead(2), "'", "''") & "')")
                    End If

                    ' This second check counts every stored row for the multipart id, whichever
                    ' part they are.
                    res = ObjConMod.CheckData(txtAccID.Text, "Inbox", " MsgID='" & Replace(Partshead(2), "'", "''") & "'", vcntr)
                    ' The count is compared with the total from the header, which VB converts from
                    ' text. In the example above, the body is assembled when the third row for
                    ' "m9" is present.
                    If vcntr = Partshead(1) Then
                        ' Parts are joined in PartNo order using a parameterised query on the
                        ' shared SQLite connection.
                        Dim mcmd As SQLiteCommand = New SQLiteCommand("SELECT Msg FROM Inbox where MsgID=@MsgID order by PartNo", ObjConMod.SqlConn)
                        mcmd.Parameters.AddWithValue("@MsgID", Partshead(2))
                        Dim mrder As SQLiteDataReader = mcmd.ExecuteReader()
                        mesg = ""
                        While (mrder.Read())
                            mesg = mesg & (mrder("Msg"))
                        End While
                        mrder.Close()
                        ' Replacing Msg.Body means every step below, including the "***" test and
                        ' decryption, works on the joined text.
                        Msg.Body = mesg
                        ' The stored parts are removed once joined, so a later message that reuses
                        ' the same multipart id starts from zero.
                        ObjConMod.ExecuteNonQuery("Delete from Inbox where MsgID='" & Replace(Partshead(2), "'", "''") & "'")
                    End If
                End If

                ' A leading "***" marks a plaintext JSON expense voucher; any other body is
                ' treated as encrypted JSON. A body shorter than three characters makes Substring
                ' throw, and that goes to the error log.
                If Msg.Body.Substring(0, 3) = "***" Then
                    Dim Att_imgurl As String = ""
                    ' Only the "***" in front of the opening brace is removed before the JSON is
                    ' parsed.
                    Dim jItem As Json.Linq.JObject = Json.Linq.JObject.Parse(Msg.Body.Replace("***{", "{"))

                    vtype = jItem.SelectToken("vtype").ToString()
                    vtype = Replace(vtype, Chr(34), "")
                    Try
                        ' imgurl is optional. When it is missing, SelectToken returns Nothing,
                        ' ToString throws, and Att_imgurl stays "". Backslashes are removed from a
                        ' present value.
                        Att_imgurl = jItem.SelectToken("imgurl").ToString().Replace("\", "")
                    Catch ex As Exception

                    End Try
                    ' Any double quotes are stripped from msgid below before it goes into the
                    ' status reply.
                    msgid = jItem.SelectToken("msgid").ToString()

                    msgid = Replace(msgid, Chr(34), "")
                    Dim amount As Double = 0
                    ' amount may hold several comma-separated figures, and they are summed with
                    ' Val. For example, "100, 25.5" gives 125.5, shown as "125.50". A non-numeric
                    ' piece adds 0.
                    Dim tot() As String = jItem.SelectToken("amount").ToString().Replace(Chr(34), "").Split(",")
                    For cnt = 0 To tot.Length - 1
                        amount = amount + Val(tot(cnt).Trim)
                    Next
                    Dim Voucherno As String = ""
                    Try
                        ' The voucher number is optional and stays "" when missing. Doubled
                        ' backslashes are collapsed to one.
                        Voucherno = jItem.SelectToken("vouchernumber").ToString().Replace(Chr(34), "").Replace("\\", "\")
                    Catch ex As Exception

                    End Try
                    Dim VDATE As String = jItem.SelectToken("vdate").ToString.Replace(Chr(34), "")
                    ' vdate is expected as yyyyMMdd and becomes day-MonthName-year. For example,
                    ' characters 5-6 of "03" give "March", because MonthName with False returns
                    ' the full name. A value shorter than 8 characters throws, and that goes to
                    ' the error log.
                    VDATE = VDATE.Substring(6, 2) & "-" & MonthName(Val(VDATE.Substring(4, 2)), 0) & "-" & VDATE.Substring(0, 4)
                    ' BeginInvoke only queues the add on the UI thread and returns. The row may
                    ' therefore appear after the reply and file write below have already run.
                    If Me.LvVoucherDetail.InvokeRequired = True Then
                        ' The type column is fixed to "Exp". The summed, formatted amount and the
                        ' raw amount list are both passed, along with the sender's user part and
                        ' the image URL.
                        Me.LvVoucherDetailSales.BeginInvoke(New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem), jItem.SelectToken("msgid").ToString(), cmpname, "Exp", jItem.SelectToken("vdate").ToString(), Format(amount, "0.00"), jItem.SelectToken("currency").ToString(), jItem.SelectToken("eledger").ToString(), jItem.SelectToken("narration").ToString(), jItem.SelectToken("parent").ToString(), jItem.SelectToken("transby").ToString(), jItem.SelectToken("chno").ToString(), jItem.SelectToken("chdate").ToString(), VDATE, jItem.SelectToken("amount").ToString(), "", "", Msg.From.User, "", "", "", Att_imgurl, Voucherno)
                    Else
                        ListViewVoucherInboxAddItem(jItem.SelectToken("msgid").ToString(), cmpname, "Exp", jItem.SelectToken("vdate").ToString(), Format(amount, "0.00"), jItem.SelectToken("currency").ToString(), jItem.SelectToken("eledger").ToString(), jItem.SelectToken("narration").ToString(), jItem.SelectToken("parent").ToString(), jItem.SelectToken("transby").ToString(), jItem.SelectToken("chno").ToString(), jItem.SelectToken("chdate").ToString(), VDATE, jItem.SelectToken("amount").ToString(), "", "", Msg.From.User, "", "", "", Att_imgurl, Voucherno)
                    End If

                    Dim selfid As String = txtUserID.Text
                    ' Both the company#ledger node and the company node are set blue and bold to
                    ' flag the new voucher in the tree.
                    Dim nodeId As String = Msg.To.User & "#" & Msg.From.User
                    ObjConMod.UpdateTreeViewDetail(nodeId, Color.Blue, FontStyle.Bold)
                    ObjConMod.UpdateTreeViewDetail(Msg.To.User, Color.Blue, FontStyle.Bold)

                    ' JidRecv and outMessage are form-level fields shared with other senders on
                    ' this form, so they hold the values from the latest message handled.
                    JidRecv = Msg.From.Bare
                    ' The "Delivered" expense status goes back as plain JSON, unlike the encrypted
                    ' DELVACK replies of the other voucher types. It carries the balance
                    ' GetBalance returns for the sender's ledger name.
                    outMessage = "{""msgid"":""" & msgid & """,""vtype"":""expstatus"",""vstatus"":""Delivered"",""balance"":""" & GetBalance(cmpname) & """,""fromuser"":""" & Msg.To.User & """}"
                    If xmpp.Authenticated Then
                        xmpp.Send(New agsXMPP.protocol.client.Message(New Jid(JidRecv), agsXMPP.protocol.client.MessageType.chat, outMessage))
                    End If

                    ' VoucherInbox.txt is kept per user in the local folder. Each line holds the
                    ' encrypted msgid and the encrypted JSON body, joined by a comma.
                    Dim lVoucherInboxFileName As String = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "VoucherInbox.txt"
                    ' The exact-line comparison below only detects a repeat if EncryptWithKey
                    ' returns the same text each time for the same input.
                    Dim mVoucherInbox As String = ObjConMod.EncryptWithKey(jItem.SelectToken("msgid").ToString(), ShKey) + "," + ObjConMod.EncryptWithKey(Msg.Body.Replace("***{", "{"), ShKey)

                    ' The file is scanned until an identical line is found. The text gathered in s
                    ' is not used afterwards.
                    If File.Exists(lVoucherInboxFileName) = True Then
                        Dim sr As StreamReader = New StreamReader(lVoucherInboxFileName)
                        Dim blnMsg As Boolean = False
                        Dim sLine As String = ""
                        Dim s As String = ""
                        Do While sr.Peek() <> -1
                            sLine = sr.ReadLine()
                            If sLine = mVoucherInbox Then
                                blnMsg = True
                                Exit Do
                            Else
                                s = s & vbNewLine & sLine
                            End If
                        Loop
                        sr.Close()
                        If blnMsg = False Then
                            ' New lines are appended with a leading newline, so the file never
                            ' ends with an empty line.
                            Dim objW As StreamWriter = New StreamWriter(lVoucherInboxFileName, True)
                            objW.Write(vbNewLine & mVoucherInbox)
                            objW.Close()
                        End If
                    Else
                        ' A new file starts without a leading newline, which keeps its first line
                        ' comparable.
                        Dim objW As StreamWriter = New StreamWriter(lVoucherInboxFileName)
                        objW.Write(mVoucherInbox)
                        objW.Close()
                    End If
                    ' The "***" path ends here, so expense vouchers of this form never reach the
                    ' vtype handling below.
                    Exit Function
                Else
                    ' The body is decrypted with ShKey and then parsed. A wrong key or malformed
                    ' JSON throws and is logged by the outer Catch.
                    Dim jItem As Json.Linq.JObject = Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(Msg.Body, ShKey))
                    vtype = jItem.SelectToken("vtype").ToString()
                    vtype = Replace(vtype, Chr(34), "")
                    msgid = jItem.SelectToken("msgid").ToString()
                    msgid = Replace(msgid, Chr(34), "")
                    ' The outbox list is only consulted by the DELVACK branch.
                    Dim lv As ListView = Me.LvVoucherOutbox

                    ' A DELVACK reply acknowledges a voucher sent from here. It is matched
                    ' case-insensitively and handled before the fromuser check below, so it needs
                    ' no fromuser field.
                    If vtype.ToUpper = "DELVACK" Then
                        If lv.Items.Count > 0 Then
                            ' With isPrefixSearch False, FindItemWithText matches whole item text
                            ' starting at index 0, not subitems. The outbox row whose first column
                            ' equals msgid is coloured light green.
                            Dim lvi As ListViewItem = lv.FindItemWithText(msgid, False, 0, False)
                            If Not lvi Is Nothing Then
                                lv.Items(lvi.Index).BackColor = Color.LightGreen
                                Exit Function
                            Else
                                lvi = Nothing
                            End If
                        End If
                        ' An acknowledgement for an unknown or empty outbox jumps past the error
                        ' log and ends handling.
                        GoTo Finished
                    ElseIf vtype = "statementreq" Then
                        Dim frmLedger As String = cmpname
                        Thread_Process_Alert("New Statement request received from Company " & cmpname & vbNewLine & "Kindly check notification.")
                        ' Today's date is built as yyyyMMdd and then reshaped the same way as
                        ' vdate, so list dates share one format.
                        Dim [cDate] As String = Format(Date.Now, "yyyyMMdd")
                        [cDate] = [cDate].Substring(6, 2) & "-" & MonthName(Val([cDate].Substring(4, 2)), 0) & "-" & [cDate].Substring(0, 4)
                        ' fromdate and todate use the same yyyyMMdd layout and are shown as
                        ' "Period:from->to" in the notification list.
                        Dim fdatestr As String = jItem.SelectToken("fromdate").ToString.Replace(Chr(34), "")
                        fdatestr = fdatestr.Substring(6, 2) & "-" & MonthName(Val(fdatestr.Substring(4, 2)), 0) & "-" & fdatestr.Substring(0, 4)
                        Dim tdatestr As String = jItem.SelectToken("todate").ToString.Replace(Chr(34), "")
                        tdatestr = tdatestr.Substring(6, 2) & "-" & MonthName(Val(tdatestr.Substring(4, 2)), 0) & "-" & tdatestr.Substring(0, 4)
                        ' The notification row is added before the file is checked, so a repeated
                        ' request still appears in the list.
                        If Me.LvNotification.InvokeRequired = True Then
                            Me.LvNotification.BeginInvoke(New ListViewNotification_Delegate(AddressOf ListViewNotification), msgid, "Statement Request", "Period:" & fdatestr & "->" & tdatestr, [cDate], cmpname, Msg.From.User)
                        Else
                            ListViewNotification(msgid, "Statement Request", "Period:" & fdatestr & "->" & tdatestr, [cDate], cmpname, Msg.From.User)
                        End If
                        ' notification.txt is per user, and each non-blank line is separately
                        ' encrypted with ShKey.
                        Dim sfnname = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "notification.txt"
                        ' Fields are joined with "ø" in this order: msgid, kind, sender, label,
                        ' from, to and company name. The reader below depends on kind being at
                        ' index 1 and sender at index 2. The trailing newline is encrypted inside
                        ' the line.
                        Dim mAlert As String = msgid & "østatementreqø" & Msg.From.User & "øStatement Requestø" & jItem.SelectToken("fromdate").ToString() & "ø" & jItem.SelectToken("todate").ToString() & "ø" & cmpname & vbNewLine
                        Dim mAlert2 As String = msgid & "østatementreqø" & Msg.From.User & "øStatement Requestø" & jItem.SelectToken("fromdate").ToString() & "ø" & jItem.SelectToken("todate").ToString() & "ø" & cmpname
                        ' Lines that decrypt to a single field are skipped by the Length check.
                        If File.Exists(sfnname) = True Then
                            Dim sr As StreamReader = New StreamReader(sfnname)
                            Dim blnMsg As Boolean = False
                            Dim sLine As String = ""
                            Dim s As String = ""
                            Do While sr.Peek() <> -1
                                sLine = sr.ReadLine()
                                If sLine.Trim <> "" Then
                                    Dim tkns As String() = ObjConMod.DecryptWithKey(sLine, ShKey).Split("ø")
                                    If tkns.Length > 1 Then
                                        ' Any earlier statement request from the same sender
                                        ' counts as a duplicate, whatever its msgid, so only one
                                        ' request per sender is kept in the file.
                                        If tkns(1) = "statementreq" And tkns(2) = Msg.From.User Then
                                            blnMsg = True
                                            Exit Do
                                        Else
                                            blnMsg = False
                                        End If
                                    End If
                                End If
                            Loop
                            sr.Close()
                            ' Only a newly written request exits here. A duplicate, or the first
                            ' write to a new file below, has no Exit and carries on to the
                            ' fromuser check and voucher-inbox steps.
                            If blnMsg = False Then
                                Dim objW As StreamWriter = New StreamWriter(sfnname, True)
                                objW.Write(vbNewLine & ObjConMod.EncryptWithKey(mAlert, ShKey))
                                objW.Close()
                                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                                Exit Function
                            End If
                        Else
                            ' Creating the file in append mode still writes a leading newline, so
                            ' its first line is blank and is skipped by the Trim check when read.
                            Dim objW As StreamWriter = New StreamWriter(sfnname, True)
                            objW.Write(vbNewLine & ObjConMod.EncryptWithKey(mAlert, ShKey))
                            objW.Close()
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                        End If

                    ElseIf vtype = "statement" Then
                        Dim frmLedger As String = cmpname
                        ' A received account statement follows the same alert, notification row
                        ' and file pattern as a statement request.
                        Thread_Process_Alert("Statement request received from Company " & cmpname & vbNewLine & "Kindly check notification.")
                        Dim [cDate] As String = Format(Date.Now, "yyyyMMdd")
                        [cDate] = [cDate].Substring(6, 2) & "-" & MonthName(Val([cDate].Substring(4, 2)), 0) & "-" & [cDate].Substring(0, 4)
                        ' detail is URL-decoded for the list row, but the file line stores the raw
                        ' detail token.
                        Dim mdetail As String = HttpUtility.UrlDecode(jItem.SelectToken("detail").ToString().Replace(Chr(34), ""))
                        Dim mPeriod As String = jItem.SelectToken("period").ToString.Replace(Chr(34), "")
                        If Me.LvNotification.InvokeRequired = True Then
                            Me.LvNotification.BeginInvoke(New ListViewNotification_Delegate(AddressOf ListViewNotification), msgid, "Account Statement", mPeriod, [cDate], cmpname, mdetail)
                        Else
                            ListViewNotification(msgid, "Account Statement", mPeriod, [cDate], cmpname, mdetail)
                        End If
                        Dim sfnname = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "notification.txt"
                        ' The field order matches the request line, with period and detail taking
                        ' the place of from and to.
                        Dim mAlert As String = msgid & "østatementø" & Msg.From.User & "øAccount Statementø" & mPeriod & "ø" & jItem.SelectToken("detail").ToString() & "ø" & cmpname & vbNewLine
                        Dim mAlert2 As String = msgid & "østatementø" & Msg.From.User & "øAccount Statementø" & mPeriod & "ø" & jItem.SelectToken("detail").ToString() & "ø" & cmpname
                        If File.Exists(sfnname) = True Then
                            Dim sr As StreamReader = New StreamReader(sfnname)
                            Dim blnMsg As Boolean = False
                            Dim sLine As String = ""
                            Dim s As String = ""
                            Do While sr.Peek() <> -1
                                sLine = sr.ReadLine()
                                If sLine.Trim <> "" Then
                                    Dim tkns As String() = ObjConMod.DecryptWithKey(sLine, ShKey).Split("ø")
                                    If tkns.Length > 1 Then
                                        ' A duplicate here needs the same msgid, kind and sender,
                                        ' so each new statement from a sender is stored.
                                        If tkns(0) = msgid And tkns(1) = "statement" And tkns(2) = Msg.From.User Then
                                            blnMsg = True
                                            Exit Do
                                        Else
                                            blnMsg = False
                                        End If
                                    End If
                                End If
                            Loop
                            sr.Close()
                            ' As with requests, only a fresh write exits. Otherwise control
                            ' continues to the checks below.
                            If blnMsg = False Then
                                Dim objW As StreamWriter = New StreamWriter(sfnname, True)
                                objW.Write(vbNewLine & ObjConMod.EncryptWithKey(mAlert, ShKey))
                                objW.Close()
                                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                                Exit Function
                            End If
                        Else
                            Dim objW As StreamWriter = New StreamWriter(sfnname, True)
                            objW.Write(vbNewLine & ObjConMod.EncryptWithKey(mAlert, ShKey))
                            objW.Close()
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Green, FontStyle.Bold)
                        End If

                    End If

                    lv = Nothing

                    ' Every payload that reaches this point must name the actual sender in
                    ' fromuser, compared case-insensitively; any mismatch ends handling. This
                    ' applies to chat messages and vouchers as well as any statement that fell
                    ' through.
                    If jItem.SelectToken("fromuser").ToString.ToLower.Replace(Chr(34), "") <> Msg.From.User.ToLower Then
                        Exit Function
                    End If

                    ' A MESSAGE payload is matched case-insensitively and is stored as plain text
                    ' in a per-conversation file, not encrypted. The tree nodes are marked dark
                    ' magenta.
                    If vtype.ToUpper = "MESSAGE" Then
                        Dim nodeId As String = txtUserID.Text & "#" & Msg.From.User
                        ObjConMod.UpdateTreeViewDetail(nodeId, Color.DarkMagenta, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.DarkMagenta, FontStyle.Bold)

                        ' The file name is encoded from the user id and the sender together,
                        ' giving one file for each pair.
                        Dim fname As String = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text & Msg.From.User) & "Message.txt"
                        ' An entry is two newlines, then msgid, "ø", the company name, " ->  " and
                        ' the text. A literal "\n" in the text becomes a real newline.
                        Dim mtext As String = vbNewLine & vbNewLine & jItem.SelectToken("msgid").ToString().Replace(Chr(34), "") & "ø" & cmpname & " ->  " & Replace(jItem.SelectToken("message").ToString().Replace(Chr(34), ""), "\n", vbNewLine)
                        Dim mtext2 As String = vbNewLine & vbNewLine & jItem.SelectToken("msgid").ToString().Replace(Chr(34), "") & "ø" & cmpname & " ->  " & Replace(jItem.SelectToken("message").ToString().Replace(Chr(34), ""), "\n", vbNewLine)
                        If File.Exists(fname) = True Then
                            Dim sr As StreamReader = New StreamReader(fname)
                            Dim blnMsg As Boolean = False
                            Dim sLine As String = ""
                            ' Text lines without "ø" are continuation lines of earlier messages,
                            ' so only header lines are compared by msgid.
                            Do While sr.Peek() <> -1
                                sLine = sr.ReadLine()
                                Dim _t As String() = sLine.Split("ø")
                                If _t.Length > 1 Then
                                    If _t(0) = jItem.SelectToken("msgid").ToString().Replace(Chr(34), "") Then
                                        blnMsg = True
                                        Exit Do
                                    Else
                                        blnMsg = False
                                    End If
                                End If
                            Loop
                            sr.Close()
                            ' A repeated msgid writes nothing and has no Exit. It therefore goes
                            ' on to the voucher-inbox steps below.
                            If blnMsg = False Then
                                Dim objW As StreamWriter = New StreamWriter(fname, True)
                                objW.Write(mtext)
                                objW.Close()
                                ' The inbox text box gets the same line without the msgid prefix,
                                ' appended to what it already shows.
                                Me.txtInboxMessage.Text = txtInboxMessage.Text & vbNewLine + vbNewLine & cmpname & " ->  " & jItem.SelectToken("message").ToString().Replace(Chr(34), "").Replace("\n", vbNewLine)
                                Exit Function
                            End If
                        Else
                            Dim objW As StreamWriter = New StreamWriter(fname, True)
                            objW.Write(mtext)
                            objW.Close()
                            Me.txtInboxMessage.Text = txtInboxMessage.Text & vbNewLine + vbNewLine & cmpname & " ->  " & jItem.SelectToken("message").ToString().Replace(Chr(34), "").Replace("\n", vbNewLine)
                            Exit Function
                        End If
                    End If

                    ' From here on the payload is handled as a voucher, checked against the inbox
                    ' list and file.
                    lv = Me.LvVoucherInbox
                    Dim tkn() As String
                    Dim chkres As Boolean
                    Try

                        ' apikey is split on "#". chkres is True only when the field exists,
                        ' because a missing token throws and sets it False. The branches below
                        ' recompute it.
                        tkn = jItem.SelectToken("apikey").ToString().Replace(Chr(34), "").Split("#")
                        If txtUserID.Text <> Msg.From.User And tkn.Length <= 3 Then
                            Dim fndrs() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                        End If
                        chkres = True
                    Catch ex As Exception
                        chkres = False
                    End Try

                    ' If the inbox list already shows a row for this msgid, the voucher was
                    ' handled before. Handling stops without storing it again or acknowledging it.
                    If lv.Items.Count > 0 Then
                        msgid = jItem.SelectToken("msgid").ToString()
                        msgid = Replace(msgid, Chr(34), "")
                        Dim lvi As ListViewItem = lv.FindItemWithText(msgid, False, 0, False)
                        If Not lvi Is Nothing Then
                            Exit Function
                        Else
                            lvi = Nothing
                        End If
                    End If

                    Dim lVoucherInboxFileName As String = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "VoucherInbox.txt"
                    ' This line keeps Msg.Body exactly as received, still encrypted, unlike the
                    ' "***" path, which encrypts the plaintext body.
                    Dim mVoucherInbox As String = ObjConMod.EncryptWithKey(jItem.SelectToken("msgid").ToString(), ShKey) + "," + Msg.Body
                    ' Storage follows the same scan-then-append rule as the "***" path above.
                    If File.Exists(lVoucherInboxFileName) = True Then
                        Dim sr As StreamReader = New StreamReader(lVoucherInboxFileName)
                        Dim blnMsg As Boolean = False
                        Dim sLine As String = ""
                        Dim s As String = ""
                        Do While sr.Peek() <> -1
                            sLine = sr.ReadLine()
                            If sLine = mVoucherInbox Then
                                blnMsg = True
                                Exit Do
                            Else
                                s = s & vbNewLine & sLine
                            End If
                        Loop
                        sr.Close()
                        If blnMsg = False Then
                            Dim objW As StreamWriter = New StreamWriter(lVoucherInboxFileName, True)
                            objW.Write(vbNewLine & mVoucherInbox)
                            objW.Close()
                        End If
                    Else
                        Dim objW As StreamWriter = New StreamWriter(lVoucherInboxFileName)
                        objW.Write(mVoucherInbox)
                        objW.Close()
                    End If


                    ' These three optional fields are read in order inside one Try. If batchname
                    ' is missing, the two after it stay "" even when present.
                    Dim bhid As String = ""
                    Dim Voucherno As String = ""
                    Dim vouchernes As String = ""
                    Try
                        bhid = jItem.SelectToken("batchname").ToString()
                        ' Voucherno here holds the godownname token and is passed on in that
                        ' position.
                        Voucherno = jItem.SelectToken("godownname").ToString()
                        vouchernes = jItem.SelectToken("itemdesc").ToString()

                    Catch ex As Exception

                    End Try

                    ' From here the vtype test is case-sensitive for Payment, Receipt, Sales and
                    ' Purchase. Any other vtype only gets the file storage above.
                    If vtype = "Payment" Then
                        Try
                            tkn = jItem.SelectToken("apikey").ToString().Replace(Chr(34), "").Split("#")
                            If txtUserID.Text <> Msg.From.User And tkn.Length <= 3 Then
                                Dim fndrs() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                            End If
                            chkres = True
                        Catch ex As Exception
                            chkres = False
                        End Try
                        Dim U_vno As String = ""
                        Try
                            ' The voucher number is optional and has doubled backslashes
                            ' collapsed, as on the "***" path.
                            U_vno = jItem.SelectToken("vouchernumber").ToString().Replace(Chr(34), "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        If chkres = True Then
                            ' When apikey exists, its third "#" field must equal GetHDSno() or the
                            ' voucher is skipped without display or acknowledgement. For example,
                            ' with "a#b#c" it is "c" that is compared. With fewer than three
                            ' fields, tkn(2) throws and the error is logged.
                            If ObjConMod.GetHDSno() <> tkn(2) Then
                                GoTo Finished
                            End If
                        End If
                        Dim VDATE As String = jItem.SelectToken("vdate").ToString.Replace(Chr(34), "")
                        VDATE = VDATE.Substring(6, 2) & "-" & MonthName(Val(VDATE.Substring(4, 2)), 0) & "-" & VDATE.Substring(0, 4)
                        If Me.LvVoucherDetail.InvokeRequired = True Then
                            ' A sender's Payment is shown here as a Receipt. The narration first
                            ' has "Payment" replaced case-sensitively, then is uppercased, then
                            ' "PAID" is replaced. For example, "Payment paid" gives "RECEIPT
                            ' RECEIVED".
                            Me.LvVoucherDetailSales.BeginInvoke(New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem), jItem.SelectToken("msgid").ToString(), cmpname, Replace(jItem.SelectToken("vtype").ToString(), "Payment", "Receipt"), jItem.SelectToken("vdate").ToString(), jItem.SelectToken("amount").ToString(), jItem.SelectToken("currency").ToString(), jItem.SelectToken("eledger").ToString(), Replace(Replace(jItem.SelectToken("narration").ToString(), "Payment", "Receipt").ToUpper(), "PAID", "RECEIVED"), jItem.SelectToken("parent").ToString(), jItem.SelectToken("transby").ToString(), jItem.SelectToken("chno").ToString(), jItem.SelectToken("chdate").ToString(), VDATE, "", "", "", Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        Else
                            ListViewVoucherInboxAddItem(jItem.SelectToken("msgid").ToString(), cmpname, Replace(jItem.SelectToken("vtype").ToString(), "Payment", "Receipt"), jItem.SelectToken("vdate").ToString(), jItem.SelectToken("amount").ToString(), jItem.SelectToken("currency").ToString(), jItem.SelectToken("eledger").ToString(), Replace(Replace(jItem.SelectToken("narration").ToString(), "Payment", "Receipt").ToUpper(), "PAID", "RECEIVED"), jItem.SelectToken("parent").ToString(), jItem.SelectToken("transby").ToString(), jItem.SelectToken("chno").ToString(), jItem.SelectToken("chdate").ToString(), VDATE, "", "", "", Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        End If
                        ' As with expenses, the user#sender node and the user node are set blue
                        ' and bold.
                        Dim nodeId As String = txtUserID.Text & "#" & Msg.From.User
                        ObjConMod.UpdateTreeViewDetail(nodeId, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)

                        JidRecv = Msg.From.Bare
                        ' msgid here is the quote-stripped value read again at the inbox-list
                        ' check, so the acknowledgement names the same id that the sender's outbox
                        ' row shows.
                        outMessage = "{""msgid"":""" & msgid & """,""vtype"":""" & "DELVACK" & """}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        ' The DELVACK is encrypted with ShKey and sent from txtUserID.Text &
                        ' UseSrvr to the sender's bare JID. On the other side it reaches the
                        ' DELVACK branch above.
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                    ElseIf vtype.ToUpper = "EXP" Then
                        ' EXP is matched case-insensitively. It applies the same apikey serial
                        ' check as Payment, but here the check runs before the voucher number is
                        ' read.
                        Try
                            tkn = jItem.SelectToken("apikey").ToString().Replace(Chr(34), "").Split("#")
                            If txtUserID.Text <> Msg.From.User And tkn.Length <= 3 Then
                                Dim fndrs() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                            End If
                            chkres = True
                        Catch ex As Exception
                            chkres = False
                        End Try
                        If chkres = True Then
                            If ObjConMod.GetHDSno() <> tkn(2) Then
                                GoTo Finished
                            End If
                        End If
                        Dim U_vno As String = ""
                        Try
                            U_vno = jItem.SelectToken("vouchernumber").ToString().Replace(Chr(34), "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        Dim VDATE As String = jItem.SelectToken("vdate").ToString.Replace(Chr(34), "")
                        VDATE = VDATE.Substring(6, 2) & "-" & MonthName(Val(VDATE.Substring(4, 2)), 0) & "-" & VDATE.Substring(0, 4)
                        ' The type column is forced to "Exp", and vtype and narration are passed
                        ' through unchanged.
                        If Me.LvVoucherDetail.InvokeRequired = True Then
                            Me.LvVoucherDetailSales.BeginInvoke(New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem), jItem.SelectToken("msgid").ToString(), cmpname, "Exp", jItem.SelectToken("vdate").ToString(), jItem.SelectToken("amount").ToString(), jItem.SelectToken("currency").ToString(), jItem.SelectToken("eledger").ToString(), jItem.SelectToken("narration").ToString(), jItem.SelectToken("parent").ToString(), jItem.SelectToken("transby").ToString(), jItem.SelectToken("chno").ToString(), jItem.SelectToken("chdate").ToString(), VDATE, "", "", "", Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        Else
                            ListViewVoucherInboxAddItem(jItem.SelectToken("msgid").ToString(), cmpname, "Exp", jItem.SelectToken("vdate").ToString(), jItem.SelectToken("amount").ToString(), jItem.SelectToken("currency").ToString(), jItem.SelectToken("eledger").ToString(), jItem.SelectToken("narration").ToString(), jItem.SelectToken("parent").ToString(), jItem.SelectToken("transby").ToString(), jItem.SelectToken("chno").ToString(), jItem.SelectToken("chdate").ToString(), VDATE, "", "", "", Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        End If
                        Dim nodeId As String = txtUserID.Text & "#" & Msg.From.User
                        ObjConMod.UpdateTreeViewDetail(nodeId, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)

                        JidRecv = Msg.From.Bare
                        outMessage = "{""msgid"":""" & msgid & """,""vtype"":""" & "DELVACK" & """}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")

                    ElseIf vtype = "Receipt" Then
                        ' Receipt mirrors Payment, with the direction reversed when displayed.
                        Dim U_vno As String = ""
                        Try
                            U_vno = jItem.SelectToken("vouchernumber").ToString().Replace(Chr(34), "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        Try
                            tkn = jItem.SelectToken("apikey").ToString().Replace(Chr(34), "").Split("#")
                            If txtUserID.Text <> Msg.From.User And tkn.Length <= 3 Then
                                Dim fndrs() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                            End If
                            chkres = True
                        Catch ex As Exception
                            chkres = False
                        End Try
                        If chkres = True Then
                            If ObjConMod.GetHDSno() <> tkn(2) Then
                                GoTo Finished
                            End If
                        End If
                        Dim VDATE As String = jItem.SelectToken("vdate").ToString.Replace(Chr(34), "")
                        VDATE = VDATE.Substring(6, 2) & "-" & MonthName(Val(VDATE.Substring(4, 2)), 0) & "-" & VDATE.Substring(0, 4)
                        If Me.LvVoucherDetail.InvokeRequired = True Then
                            ' A sender's Receipt is shown as a Payment, with "Receipt" replaced in
                            ' the narration before uppercasing and "RECEIVED" replaced by "PAID".
                            Me.LvVoucherDetailSales.BeginInvoke(New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem), jItem.SelectToken("msgid").ToString(), cmpname, Replace(jItem.SelectToken("vtype").ToString(), "Receipt", "Payment"), jItem.SelectToken("vdate").ToString(), jItem.SelectToken("amount").ToString(), jItem.SelectToken("currency").ToString(), jItem.SelectToken("eledger").ToString(), Replace(Replace(jItem.SelectToken("narration").ToString(), "Receipt", "Payment").ToUpper(), "RECEIVED", "PAID"), jItem.SelectToken("parent").ToString(), jItem.SelectToken("transby").ToString(), jItem.SelectToken("chno").ToString(), jItem.SelectToken("chdate").ToString(), VDATE, "", "", "", Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        Else
                            ListViewVoucherInboxAddItem(jItem.SelectToken("msgid").ToString(), cmpname, Replace(jItem.SelectToken("vtype").ToString(), "Receipt", "Payment"), jItem.SelectToken("vdate").ToString(), jItem.SelectToken("amount").ToString(), jItem.SelectToken("currency").ToString(), jItem.SelectToken("eledger").ToString(), Replace(Replace(jItem.SelectToken("narration").ToString(), "Receipt", "Payment").ToUpper(), "RECEIVED", "PAID"), jItem.SelectToken("parent").ToString(), jItem.SelectToken("transby").ToString(), jItem.SelectToken("chno").ToString(), jItem.SelectToken("chdate").ToString(), VDATE, "", "", "", Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        End If
                        Dim nodeId As String = txtUserID.Text & "#" & Msg.From.User
                        ObjConMod.UpdateTreeViewDetail(nodeId, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)

                        JidRecv = Msg.From.Bare
                        outMessage = "{""msgid"":""" & msgid & """,""vtype"":""" & "DELVACK" & """}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                    ElseIf vtype = "Sales" Then
                        ' For Sales, the roster ledger name is the default counterparty. No
                        ' GetHDSno comparison is made in this branch.
                        Dim frmLedger As String = cmpname
                        Try
                            tkn = jItem.SelectToken("apikey").ToString().Replace(Chr(34), "").Split("#")
                            If txtUserID.Text <> Msg.From.User And tkn.Length <= 3 Then
                                Dim fndrs() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                            End If
                            chkres = True
                        Catch ex As Exception
                            chkres = False
                        End Try
                        ' An apikey with more than three "#" fields makes the payload's partyname
                        ' the counterparty shown. Three or fewer keep the roster name.
                        If chkres = True Then
                            If tkn.Length <= 3 Then
                            Else
                                frmLedger = jItem.SelectToken("partyname").ToString()
                            End If
                        End If
                        Dim U_vno As String = ""
                        Try
                            U_vno = jItem.SelectToken("vouchernumber").ToString().Replace(Chr(34), "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        Dim VDATE As String = jItem.SelectToken("vdate").ToString.Replace(Chr(34), "")
                        VDATE = VDATE.Substring(6, 2) & "-" & MonthName(Val(VDATE.Substring(4, 2)), 0) & "-" & VDATE.Substring(0, 4)
                        If LvVoucherInbox.InvokeRequired = True Then
                            ' A sender's Sales is shown as a Purchase, with "SOLD" replaced by
                            ' "PURCHASED" after uppercasing. The item, quantity, rate and tax
                            ' fields fill the columns that the money vouchers use for currency,
                            ' ledger and cheque data.
                            Me.LvVoucherInbox.BeginInvoke(New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem), jItem.SelectToken("msgid").ToString(), frmLedger, Replace(jItem.SelectToken("vtype").ToString(), "Sales", "Purchase"), jItem.SelectToken("vdate").ToString(), jItem.SelectToken("netamount").ToString(), jItem.SelectToken("item").ToString(), jItem.SelectToken("qty").ToString(), Replace(Replace(jItem.SelectToken("narration").ToString(), "Sales", "Purchase").ToUpper(), "SOLD", "PURCHASED"), jItem.SelectToken("unit").ToString(), jItem.SelectToken("rate").ToString(), jItem.SelectToken("taxname").ToString(), jItem.SelectToken("taxamount").ToString(), VDATE, jItem.SelectToken("taxrate").ToString(), jItem.SelectToken("taxparent").ToString(), jItem.SelectToken("itemamount").ToString(), Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        Else
                            ListViewVoucherInboxAddItem(jItem.SelectToken("msgid").ToString(), frmLedger, Replace(jItem.SelectToken("vtype").ToString(), "Sales", "Purchase"), jItem.SelectToken("vdate").ToString(), jItem.SelectToken("netamount").ToString(), jItem.SelectToken("item").ToString(), jItem.SelectToken("qty").ToString(), Replace(Replace(jItem.SelectToken("narration").ToString(), "Sales", "Purchase").ToUpper(), "SOLD", "PURCHASED"), jItem.SelectToken("unit").ToString(), jItem.SelectToken("rate").ToString(), jItem.SelectToken("taxname").ToString(), jItem.SelectToken("taxamount").ToString(), VDATE, jItem.SelectToken("taxrate").ToString(), jItem.SelectToken("taxparent").ToString(), jItem.SelectToken("itemamount").ToString(), Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        End If
                        Dim nodeId As String = txtUserID.Text & "#" & Msg.From.User
                        ObjConMod.UpdateTreeViewDetail(nodeId, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)

                        JidRecv = Msg.From.Bare
                        outMessage = "{""msgid"":""" & msgid & """,""vtype"":""" & "DELVACK" & """}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")


                    ElseIf vtype = "Purchase" Then
                        Dim U_vno As String = ""
                        Try
                            U_vno = jItem.SelectToken("vouchernumber").ToString().Replace(Chr(34), "").Replace("\\", "\")
                        Catch ex As Exception

                        End Try
                        Dim frmLedger As String = cmpname
                        ' Purchase reads apikey without the roster lookup, and a missing apikey
                        ' leaves chkres False so no check is made.
                        Try
                            tkn = jItem.SelectToken("apikey").ToString().Replace(Chr(34), "").Split("#")
                            chkres = True
                        Catch ex As Exception
                            chkres = False
                        End Try
                        ' With three or fewer apikey fields, the third must equal GetHDSno() or
                        ' handling ends. With more than three fields, for example "w#x#y#z", there
                        ' is no serial check and partyname is shown instead.
                        If chkres = True Then
                            If tkn.Length <= 3 Then
                                If ObjConMod.GetHDSno() <> tkn(2) Then
                                    GoTo Finished
                                End If
                            Else
                                frmLedger = jItem.SelectToken("partyname").ToString()
                            End If
                        End If

                        Dim VDATE As String = jItem.SelectToken("vdate").ToString.Replace(Chr(34), "")
                        VDATE = VDATE.Substring(6, 2) & "-" & MonthName(Val(VDATE.Substring(4, 2)), 0) & "-" & VDATE.Substring(0, 4)
                        If LvVoucherInbox.InvokeRequired = True Then
                            ' A sender's Purchase is shown as Sales, with "PURCHASED" replaced by
                            ' "SOLD" after uppercasing.
                            Me.LvVoucherInbox.BeginInvoke(New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem), jItem.SelectToken("msgid").ToString(), frmLedger, Replace(jItem.SelectToken("vtype").ToString(), "Purchase", "Sales"), jItem.SelectToken("vdate").ToString(), jItem.SelectToken("netamount").ToString(), jItem.SelectToken("item").ToString(), jItem.SelectToken("qty").ToString(), Replace(Replace(jItem.SelectToken("narration").ToString(), "Purchase", "Sales").ToUpper(), "PURCHASED", "SOLD"), jItem.SelectToken("unit").ToString(), jItem.SelectToken("rate").ToString(), jItem.SelectToken("taxname").ToString(), jItem.SelectToken("taxamount").ToString(), VDATE, jItem.SelectToken("taxrate").ToString(), jItem.SelectToken("taxparent").ToString(), jItem.SelectToken("itemamount").ToString(), Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        Else
                            ListViewVoucherInboxAddItem(jItem.SelectToken("msgid").ToString(), frmLedger, Replace(jItem.SelectToken("vtype").ToString(), "Purchase", "Sales"), jItem.SelectToken("vdate").ToString(), jItem.SelectToken("netamount").ToString(), jItem.SelectToken("item").ToString(), jItem.SelectToken("qty").ToString(), Replace(Replace(jItem.SelectToken("narration").ToString(), "Purchase", "Sales").ToUpper(), "PURCHASED", "SOLD"), jItem.SelectToken("unit").ToString(), jItem.SelectToken("rate").ToString(), jItem.SelectToken("taxname").ToString(), jItem.SelectToken("taxamount").ToString(), VDATE, jItem.SelectToken("taxrate").ToString(), jItem.SelectToken("taxparent").ToString(), jItem.SelectToken("itemamount").ToString(), Msg.From.User, bhid, Voucherno, vouchernes, "", U_vno)
                        End If
                        Dim nodeId As String = txtUserID.Text & "#" & Msg.From.User
                        ObjConMod.UpdateTreeViewDetail(nodeId, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)

                        JidRecv = Msg.From.Bare
                        outMessage = "{""msgid"":""" & msgid & """,""vtype"":""" & "DELVACK" & """}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                    End If

                    lv = Nothing


                End If
            End If
        Catch ex As Exception
            ' The error log is appended per user in the local folder. Errors from the inner Try
            ' blocks never reach it because they are swallowed there.
            Dim objW As StreamWriter = New StreamWriter(ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
            ' Each entry is the "IncomingMsg" prefix, the exception message and a
            ' yyyyMMddHHmmssfff timestamp, one per line.
            objW.Write("IncomingMsg" & ex.Message & " at " & Format(Date.Now, "yyyyMMddHHmmssfff") & vbNewLine)
            objW.Close()
        End Try
' Every GoTo Finished lands here, past the error log, so skipped vouchers and unmatched
' acknowledgements leave no trace.
Finished:
    End Function
End Class
