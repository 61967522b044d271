Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.Xml.Dom
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SQLite
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles one incoming XMPP message and routes it by content. Body-less "displayed" receipts
    ''' are answered with a "chatsuccess" message. Every message with a body is receipted, checked
    ''' against a per-user SQLite table of seen ids, and matched to a dtRoaster row to get the
    ''' sender's ledger name. Bodies starting with "***" are plain JSON expense vouchers; all other
    ''' bodies are decrypted with ShKey and dispatched on vtype to acknowledgment, chat or voucher
    ''' handling. Vouchers are listed on the UI thread, logged to a text file and answered, and any
    ''' uncaught failure goes to a per-user error log.
    ''' </summary>
    Private Function ManageMessage(ByRef Sender As Object, ByRef Msg As Message) As Boolean
        Dim sothis As String
        Try
            ' A message with no body is a receipt or another control stanza. Only "displayed"
            ' receipts are answered; anything else falls through to the end without doing any
            ' work.
            If Msg.Body = Nothing Then

                ' The match is made on the serialized text, so the attribute order and the double
                ' quotes in the stanza must be exactly as written here for a receipt to be
                ' recognised.
                If Msg.ToString.Contains("<received xmlns=""urn:xmpp:receipts"" type=""displayed""") Then
                    Try
                        ' Turning off async makes loadXML parse synchronously, so the element
                        ' lookup below sees the finished document. Turning off resolveExternals
                        ' keeps the parse from fetching anything outside the stanza.
                        Dim xml As New MSXML2.DOMDocument30
                        xml.async = False
                        xml.resolveExternals = False
                        xml.loadXML(Msg.ToString)
                        ' The id is read as the third attribute of the received element. With the
                        ' layout matched above (xmlns, then type, then id), that is the receipt's
                        ' id, which is echoed back in a message of type "chatsuccess". A stanza
                        ' with fewer attributes makes item(2) fail, and the empty Catch swallows
                        ' the error.
                        Dim mSG2 As String = "<message from=""" & txtUserID.Text & UseSrvr & """ to=""" & Msg.From.ToString & """ type=""chatsuccess"" id=""" & xml.getElementsByTagName("message/received").item(0).attributes.item(2).text & """><received xmlns=""urn:xmpp:receipts""></received></message>"
                        xmpp.Send(mSG2)
                    Catch ex As Exception

                    End Try
                    ' Receipts never reach the roster lookup or the voucher handling below.
                    Exit Function
                End If
            Else
                Try

                    ' A "displayed" receipt goes back for each message with a body before the
                    ' duplicate check runs, so a repeated message is still receipted. The id is
                    ' XML-escaped because it comes from the sender.
                    Dim mSG2 As String = "<message from='" & txtUserID.Text & UseSrvr & "' to='" & Msg.From.ToString & "'><received xmlns='urn:xmpp:receipts' type='displayed' id='" & System.Security.SecurityElement.Escape(Msg.Id) & "'></received></message>"
                    xmpp.Send(mSG2)

                    ' Deduplication uses a table named after the user ID. A msgid already there
                    ' ends processing; otherwise the id is stored in both msgid and transid, so
                    ' the next copy is dropped. Single quotes are doubled to keep the id a valid
                    ' SQL literal. A message without an id skips this check, and a database error
                    ' is swallowed so processing continues.
                    If Msg.Id IsNot Nothing Then
                        If Not ObjConMod.ExecuteScalar("Select msgid from [" & txtUserID.Text & "] where msgid='" & Msg.Id.Replace("'", "''") & "'") Then
                            ObjConMod.ExecuteNonQuery("Insert into [" & txtUserID.Text & "](msgid,transid) values('" & Msg.Id.Replace("'", "''") & "','" & Msg.Id.Replace("'", "''") & "')")
                        Else
                            Exit Function
                        End If
                    End If

                Catch ex As Exception
                End Try
                sothis = lblCmpName.Text
                ' Only senders with a dtRoaster row for this recipient are handled (CompanyID is
                ' the recipient user, LedgerID is the sender user). The row's LedgerName becomes
                ' the display name used in every list entry and chat line below.
                Dim coll() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & Msg.To.User & "' and LedgerID='" & Msg.From.User & "'")
                Dim suny As String = ""
                suny = Replace(suny, """", "")
                If coll.Length = 0 Then Exit Function
                Dim suny1 As String
                suny1 = coll(0)("LedgerName")
                suny = Msg.From.User
                Dim sls As Integer = 0
                Dim aditems() As String
                Dim mvtype1 As String = ""
                Dim midd As String = ""
                If Msg.Body IsNot Nothing Then
                    ' A leading "***" marks an unencrypted JSON expense voucher. A body shorter
                    ' than three characters makes Substring throw, and the error ends up in the
                    ' error log at the end.
                    If Msg.Body.Substring(0, 3) = "***" Then
                        Dim solve As JObject = JObject.Parse(Msg.Body.Replace("***{", "{"))
                        mvtype1 = solve.SelectToken("vtype").ToString
                        mvtype1 = Replace(mvtype1, """", "")
                        midd = solve.SelectToken("msgid").ToString
                        midd = Replace(midd, """", "")

                        Dim vamount As Double = 0
                        ' The amount field may hold several comma-separated values, which are
                        ' summed with Val. For example, "100, 25.5" gives 125.5, shown as
                        ' "125.50". Any part that Val cannot read counts as 0.
                        Dim aa() As String = solve.SelectToken("amount").ToString.Replace("""", "").Split(",")
                        Dim vkk As Integer
                        For vkk = 0 To aa.Length - 1
                            vamount = vamount + (Val(aa(vkk).Trim))
                        Next

                        Dim vdate2 As String = solve.SelectToken("vdate").ToString.Replace("""", "")
                        ' vdate is read as four digits of year, two of month and two of day.
                        ' MonthName turns the month number into its name, giving
                        ' day-MonthName-year. A value shorter than eight characters makes
                        ' Substring throw.
                        vdate2 = vdate2.Substring(6, 2) & "-" & MonthName(Val(vdate2.Substring(4, 2))) & "-" & vdate2.Substring(0, 4)

                        ' Messages can arrive off the UI thread, so the list is filled through
                        ' BeginInvoke, which queues the call and returns without waiting. The 19
                        ' arguments must stay in the order ListViewVoucherInboxAddItem expects;
                        ' unused slots get empty strings.
                        If LvVoucherDetail.InvokeRequired Then
                            Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                            LvVoucherDetailSales.BeginInvoke(d, New Object() {solve.SelectToken("msgid").ToString, suny1, "Exp", solve.SelectToken("vdate").ToString, Format(vamount, "0.00"), solve.SelectToken("currency").ToString, solve.SelectToken("eledger").ToString, solve.SelectToken("narration").ToString, solve.SelectToken("parent").ToString, solve.SelectToken("transby").ToString, solve.SelectToken("chno").ToString, solve.SelectToken("chdate").ToString, vdate2, solve.SelectToken("amount").ToString, "", "", Msg.From.User, "", ""})
                        Else
                            ListViewVoucherInboxAddItem(solve.SelectToken("msgid").ToString, suny1, "Exp", solve.SelectToken("vdate").ToString, Format(vamount, "0.00"), solve.SelectToken("currency").ToString, solve.SelectToken("eledger").ToString, solve.SelectToken("narration").ToString, solve.SelectToken("parent").ToString, solve.SelectToken("transby").ToString, solve.SelectToken("chno").ToString, solve.SelectToken("chdate").ToString, vdate2, solve.SelectToken("amount").ToString, "", "", Msg.From.User, "", "")
                        End If
                        Dim mine As String = txtUserID.Text
                        ' Highlighting both the "recipient#sender" node and the recipient node
                        ' flags the conversation and its company as having new items. This path
                        ' takes the recipient from Msg.To.User, while the decrypted path uses
                        ' txtUserID.Text.
                        ObjConMod.UpdateTreeViewDetail(Msg.To.User & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                        ObjConMod.UpdateTreeViewDetail(Msg.To.User, Color.Blue, FontStyle.Bold)
                        ' JidRecv and outMessage are declared outside this method and are
                        ' overwritten by each voucher. This "expstatus" reply is plain JSON,
                        ' unlike the encrypted DELVACK used elsewhere. It carries the sender's
                        ' ledger balance from GetBalance and is sent only while the connection is
                        ' authenticated.
                        JidRecv = Msg.From.Bare
                        outMessage = "{""msgid"":""" & midd & """,""vtype"":""expstatus"",""vstatus"":""Delivered"",""balance"":""" & GetBalance(suny1) & """,""fromuser"":""" & Msg.To.User & """}"
                        If xmpp.Authenticated Then
                            xmpp.Send(New Message(New Jid(JidRecv), MessageType.chat, outMessage))
                        End If
                        Dim filepath1 As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                        ' Each inbox line is the encrypted msgid, a comma, then the body with its
                        ' "***" marker removed, encrypted with the same key. This way both paths
                        ' store ciphertext in the inbox file.
                        Dim outtocsv1 As String = ObjConMod.EncryptWithKey(solve.SelectToken("msgid").ToString, ShKey) & "," & ObjConMod.EncryptWithKey(Msg.Body.Replace("***{", "{"), ShKey)
                        ' The file is scanned for an identical line, and the entry is appended
                        ' only when none is found. The appended entry starts with a line break so
                        ' it sits on its own line. A new file is written without that break, so it
                        ' has no empty first line.
                        If File.Exists(filepath1) Then
                            Dim sr2 As StreamReader
                            Dim flg As Boolean
                            Dim msgr2 As String = ""
                            sr2 = New StreamReader(filepath1)
                            flg = False
                            While sr2.Peek() <> -1
                                Dim lnx As String = sr2.ReadLine()
                                If lnx = outtocsv1 Then
                                    flg = True
                                    Exit While
                                Else
                                    msgr2 += vbCrLf & lnx
                                End If
                            End While
                            sr2.Close()
                            If flg = False Then
                                Dim reader1 As New StreamWriter(filepath1, True)
                                reader1.Write(vbCrLf & outtocsv1)
                                reader1.Close()
                            End If
                        Else
                            Dim reader1 As New StreamWriter(filepath1)
                            reader1.Write(outtocsv1)
                            reader1.Close()
                        End If
                        ' Plain expense vouchers stop here and never reach the decrypted-path
                        ' handling.
                        Exit Function
                    Else
                        ' Other bodies are ciphertext under ShKey. A body that fails to decrypt or
                        ' to parse as JSON raises into the outer handler and is only logged.
                        Dim solve As JObject = JObject.Parse(ObjConMod.DecryptWithKey(Msg.Body, ShKey))
                        mvtype1 = solve.SelectToken("vtype").ToString
                        mvtype1 = Replace(mvtype1, """", "")
                        midd = solve.SelectToken("msgid").ToString
                        midd = Replace(midd, """", "")
                        Dim ListViewXx As ListView = LvVoucherOutbox
                        ' DELVACK is the peer's confirmation of a voucher sent from here. The
                        ' outbox item whose own text equals the msgid exactly (no subitems, no
                        ' prefix match) is coloured light green. Acknowledgments always end
                        ' processing, whether or not an item matched.
                        If mvtype1.ToUpper = "DELVACK" Then
                            If ListViewXx.Items.Count > 0 Then
                                Dim lstitem1 As ListViewItem = ListViewXx.FindItemWithText(midd, False, 0, False)
                                If Not lstitem1 Is Nothing Then
                                    ListViewXx.Items(lstitem1.Index).BackColor = Color.LightGreen
                                    Exit Function
                                Else
                                    lstitem1 = Nothing
                                End If
                            End If
                            Exit Function
                        Else
                            ListViewXx = Nothing
                        End If
                        ' The payload must name the same user that XMPP reports as the sender,
                        ' compared case-insensitively. A mismatch drops the message; a missing
                        ' fromuser throws and is logged.
                        If solve.SelectToken("fromuser").ToString.ToLower.Replace("""", "") <> Msg.From.User.ToLower Then Exit Function
                        If mvtype1.ToUpper = "MESSAGE" Then
                            ' Chat messages are coloured dark magenta in the tree, which sets them
                            ' apart from the blue used for vouchers.
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.DarkMagenta, FontStyle.Bold)
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.DarkMagenta, FontStyle.Bold)

                            ' Each sender has its own chat file. An entry is two line breaks, then
                            ' the msgid, the "ø" separator, the sender's name, an arrow and the
                            ' text, with literal "\n" sequences turned into real line breaks.
                            Dim chatFile As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & Msg.From.User & "Message.txt"
                            Dim readText As String = vbCrLf & vbCrLf & solve.SelectToken("msgid").ToString.Replace("""", "") & "ø" & suny1 & " ->  " & Replace(solve.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf)
                            Dim Chatwrite As String = vbCrLf & vbCrLf & solve.SelectToken("msgid").ToString.Replace("""", "") & "ø" & suny1 & " ->  " & Replace(solve.SelectToken("message").ToString.Replace("""", ""), "\n", vbCrLf)
                            If File.Exists(chatFile) Then
                                Dim sr As StreamReader
                                Dim flg As Boolean
                                Dim msgr As String = ""
                                sr = New StreamReader(chatFile)
                                flg = False
                                ' Duplicates are found by comparing the part before "ø" with the
                                ' msgid. Lines without the separator, such as continuation lines
                                ' of a multi-line message, are skipped.
                                While sr.Peek() <> -1
                                    Dim lnx As String = sr.ReadLine()
                                    Dim xx As String() = lnx.Split("ø")
                                    If xx.Length > 1 Then
                                        If xx(0) = solve.SelectToken("msgid").ToString.Replace("""", "") Then
                                            flg = True
                                            Exit While
                                        Else
                                            flg = False
                                        End If
                                    End If
                                End While
                                sr.Close()
                                ' A new message is appended to the file and shown in the inbox
                                ' text box without its msgid. A duplicate is neither written nor
                                ' shown, and either way processing ends.
                                If flg = False Then
                                    Dim reader As New StreamWriter(chatFile, True)
                                    reader.Write(Chatwrite)
                                    reader.Close()
                                    txtInboxMessage.Text = txtInboxMessage.Text + vbCrLf + vbCrLf + suny1 + " ->  " + solve.SelectToken("message").ToString.Replace("""", "").Replace("\n", vbCrLf)
                                    Exit Function
                                End If
                                Exit Function
                            Else
                                ' With append set, StreamWriter creates the missing file, so even
                                ' the first entry starts with two line breaks.
                                Dim reader As New StreamWriter(chatFile, True)
                                reader.Write(Chatwrite)
                                reader.Close()
                                txtInboxMessage.Text = txtInboxMessage.Text + vbCrLf + vbCrLf + suny1 + " ->  " + solve.SelectToken("message").ToString.Replace("""", "").Replace("\n", vbCrLf)
                                Exit Function
                            End If
                        End If
                        Dim ListViewX As ListView = LvVoucherInbox
                        Dim aditems_ As String()
                        Dim chk_Roaster As Boolean
                        Try
                            ' apikey is split on "#". When the message comes from another user and
                            ' the key has at most three parts, a roster row whose IsApi is "N"
                            ' blocks the message. chk_Roaster is True only if the whole check ran.
                            ' A missing apikey makes ToString throw and leaves it False, so the
                            ' later key-based checks are skipped.
                            aditems_ = solve.SelectToken("apikey").ToString.Replace("""", "").Split("#")
                            If txtUserID.Text <> Msg.From.User And aditems_.Length <= 3 Then
                                Dim coll1() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                                If coll1.Length > 0 Then
                                    If coll1(0)("IsApi") = "N" Then Exit Function
                                End If
                            End If
                            chk_Roaster = True
                        Catch ex As Exception
                            chk_Roaster = False
                        End Try
                        ' A msgid that is already in the inbox list is not processed again, so
                        ' re-sent vouchers are not listed twice.
                        If ListViewX.Items.Count > 0 Then
                            midd = solve.SelectToken("msgid").ToString
                            midd = Replace(midd, """", "")
                            Dim lstitem As ListViewItem = ListViewX.FindItemWithText(midd, False, 0, False)
                            If Not lstitem Is Nothing Then
                                Exit Function
                            Else
                                lstitem = Nothing
                            End If
                        End If
                        ' Decrypted vouchers share the same VoucherInbox.txt file and the same
                        ' exact-line duplicate check as plain expense vouchers.
                        Dim filepath As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                        ' Unlike the plain path, the body is stored exactly as it arrived, already
                        ' encrypted, after the encrypted msgid.
                        Dim outtocsv As String = ObjConMod.EncryptWithKey(solve.SelectToken("msgid").ToString, ShKey) & "," & Msg.Body
                        If File.Exists(filepath) Then
                            Dim sr2 As StreamReader
                            Dim flg As Boolean
                            Dim msgr2 As String = ""
                            sr2 = New StreamReader(filepath)
                            flg = False
                            While sr2.Peek() <> -1
                                Dim lnx As String = sr2.ReadLine()
                                If lnx = outtocsv Then
                                    flg = True
                                    Exit While
                                Else
                                    msgr2 += vbCrLf & lnx
                                End If
                            End While
                            sr2.Close()
                            If flg = False Then
                                Dim reader1 As New StreamWriter(filepath, True)
                                reader1.Write(vbCrLf & outtocsv)
                                reader1.Close()
                            End If
                        Else
                            Dim reader1 As New StreamWriter(filepath)
                            reader1.Write(outtocsv)
                            reader1.Close()
                        End If
                        ' batchname and godownname are optional. A missing token throws, and the
                        ' value stays empty. If only godownname is missing, batch keeps the value
                        ' already read.
                        Dim godown = ""
                        Dim batch = ""
                        Try
                            batch = solve.SelectToken("batchname").ToString
                            godown = solve.SelectToken("godownname").ToString
                        Catch ex As Exception

                        End Try
                        ' "Payment", "Receipt", "Sales" and "Purchase" are matched
                        ' case-sensitively, while EXP is compared upper-cased. Any other type is
                        ' stored in the file but never listed or acknowledged.
                        If mvtype1 = "Payment" Then
                            Dim aditems1 As String()
                            ' The apikey check is repeated for this branch. Exit Try on IsApi "N"
                            ' skips the assignment, leaving chk_Roaster at the value set by the
                            ' earlier check.
                            Try
                                aditems1 = solve.SelectToken("apikey").ToString.Replace("""", "").Split("#")
                                If txtUserID.Text <> Msg.From.User And aditems1.Length <= 3 Then
                                    Dim coll1() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                                    If coll1.Length > 0 Then
                                        If coll1(0)("IsApi") = "N" Then Exit Try
                                    End If
                                End If
                                chk_Roaster = True
                            Catch ex As Exception
                                chk_Roaster = False
                            End Try

                            If chk_Roaster Then
                                ' When the key was parsed, its third part must equal GetHDSno, or
                                ' the voucher is dropped after already being written to the inbox
                                ' file. A key with fewer than three parts makes aditems1(2) throw,
                                ' and the error is logged.
                                If ObjConMod.GetHDSno <> aditems1(2) Then Exit Function
                            End If
                            Dim mvdate1 As String = solve.SelectToken("vdate").ToString.Replace("""", "")
                            mvdate1 = mvdate1.Substring(6, 2) & "-" & MonthName(Val(mvdate1.Substring(4, 2))) & "-" & mvdate1.Substring(0, 4)
                            If LvVoucherDetail.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                ' The sender's Payment is listed here as a Receipt. The narration
                                ' is converted, upper-cased, then converted again. For example,
                                ' "Payment paid for rent" becomes "RECEIPT RECEIVED FOR RENT".
                                LvVoucherDetailSales.BeginInvoke(d, New Object() {solve.SelectToken("msgid").ToString, suny1, Replace(solve.SelectToken("vtype").ToString, "Payment", "Receipt"), solve.SelectToken("vdate").ToString, solve.SelectToken("amount").ToString, solve.SelectToken("currency").ToString, solve.SelectToken("eledger").ToString, Replace(Replace(solve.SelectToken("narration").ToString, "Payment", "Receipt").ToUpper, "PAID", "RECEIVED"), solve.SelectToken("parent").ToString, solve.SelectToken("transby").ToString, solve.SelectToken("chno").ToString, solve.SelectToken("chdate").ToString, mvdate1, "", "", "", Msg.From.User, batch, godown})
                            Else
                                ListViewVoucherInboxAddItem(solve.SelectToken("msgid").ToString, suny1, Replace(solve.SelectToken("vtype").ToString, "Payment", "Receipt"), solve.SelectToken("vdate").ToString, solve.SelectToken("amount").ToString, solve.SelectToken("currency").ToString, solve.SelectToken("eledger").ToString, Replace(Replace(solve.SelectToken("narration").ToString, "Payment", "Receipt").ToUpper, "PAID", "RECEIVED"), solve.SelectToken("parent").ToString, solve.SelectToken("transby").ToString, solve.SelectToken("chno").ToString, solve.SelectToken("chdate").ToString, mvdate1, "", "", "", Msg.From.User, batch, godown)

                            End If
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                            JidRecv = Msg.From.Bare
                            ' The acknowledgment carries midd, the msgid read from the payload, so
                            ' the sender can mark its outbox item. It is encrypted with ShKey and
                            ' sent from this user's JID to the sender's bare JID.
                            outMessage = "{""msgid"":""" & midd & """,""vtype"":""DELVACK""}"
                            outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                            ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                        ElseIf mvtype1.ToUpper = "EXP" Then
                            Dim aditems1 As String()
                            Try
                                aditems1 = solve.SelectToken("apikey").ToString.Replace("""", "").Split("#")
                                If txtUserID.Text <> Msg.From.User And aditems1.Length <= 3 Then
                                    Dim coll1() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                                    If coll1.Length > 0 Then
                                        If coll1(0)("IsApi") = "N" Then Exit Try
                                    End If
                                End If
                                chk_Roaster = True
                            Catch ex As Exception
                                chk_Roaster = False
                            End Try
                            If chk_Roaster Then
                                ' Same key rule as the Payment branch: the third key part must
                                ' match GetHDSno whenever the key could be read.
                                If ObjConMod.GetHDSno <> aditems1(2) Then Exit Function
                            End If
                            Dim mvdate1 As String = solve.SelectToken("vdate").ToString.Replace("""", "")
                            mvdate1 = mvdate1.Substring(6, 2) & "-" & MonthName(Val(mvdate1.Substring(4, 2))) & "-" & mvdate1.Substring(0, 4)
                            If LvVoucherDetail.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                LvVoucherDetailSales.BeginInvoke(d, New Object() {solve.SelectToken("msgid").ToString, suny1, "Exp", solve.SelectToken("vdate").ToString, solve.SelectToken("amount").ToString, solve.SelectToken("currency").ToString, solve.SelectToken("eledger").ToString, solve.SelectToken("narration").ToString, solve.SelectToken("parent").ToString, solve.SelectToken("transby").ToString, solve.SelectToken("chno").ToString, solve.SelectToken("chdate").ToString, mvdate1, "", "", "", Msg.From.User, batch, godown})
                            Else
                                ListViewVoucherInboxAddItem(solve.SelectToken("msgid").ToString, suny1, "Exp", solve.SelectToken("vdate").ToString, solve.SelectToken("amount").ToString, solve.SelectToken("currency").ToString, solve.SelectToken("eledger").ToString, solve.SelectToken("narration").ToString, solve.SelectToken("parent").ToString, solve.SelectToken("transby").ToString, solve.SelectToken("chno").ToString, solve.SelectToken("chdate").ToString, mvdate1, "", "", "", Msg.From.User, batch, godown)
                            End If
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                            JidRecv = Msg.From.Bare
                            outMessage = "{""msgid"":""" & midd & """,""vtype"":""DELVACK""}"
                            outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                            ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))

                        ElseIf mvtype1 = "Receipt" Then
                            Dim aditems1 As String()
                            Try
                                aditems1 = solve.SelectToken("apikey").ToString.Replace("""", "").Split("#")
                                If txtUserID.Text <> Msg.From.User And aditems1.Length <= 3 Then
                                    Dim coll1() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                                    If coll1.Length > 0 Then
                                        If coll1(0)("IsApi") = "N" Then Exit Try
                                    End If
                                End If
                                chk_Roaster = True
                            Catch ex As Exception
                                chk_Roaster = False
                            End Try

                            If chk_Roaster Then
                                If ObjConMod.GetHDSno <> aditems1(2) Then Exit Function
                            End If
                            Dim mvdate1 As String = solve.SelectToken("vdate").ToString.Replace("""", "")
                            mvdate1 = mvdate1.Substring(6, 2) & "-" & MonthName(Val(mvdate1.Substring(4, 2))) & "-" & mvdate1.Substring(0, 4)
                            If LvVoucherDetail.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                ' This mirrors the Payment branch in reverse: a Receipt is listed
                                ' as a Payment. For example, a narration starting "Receipt
                                ' received" becomes "PAYMENT PAID".
                                LvVoucherDetailSales.BeginInvoke(d, New Object() {solve.SelectToken("msgid").ToString, suny1, Replace(solve.SelectToken("vtype").ToString, "Receipt", "Payment"), solve.SelectToken("vdate").ToString, solve.SelectToken("amount").ToString, solve.SelectToken("currency").ToString, solve.SelectToken("eledger").ToString, Replace(Replace(solve.SelectToken("narration").ToString, "Receipt", "Payment").ToUpper, "RECEIVED", "PAID"), solve.SelectToken("parent").ToString, solve.SelectToken("transby").ToString, solve.SelectToken("chno").ToString, solve.SelectToken("chdate").ToString, mvdate1, "", "", "", Msg.From.User, batch, godown})
                            Else
                                ListViewVoucherInboxAddItem(solve.SelectToken("msgid").ToString, suny1, Replace(solve.SelectToken("vtype").ToString, "Receipt", "Payment"), solve.SelectToken("vdate").ToString, solve.SelectToken("amount").ToString, solve.SelectToken("currency").ToString, solve.SelectToken("eledger").ToString, Replace(Replace(solve.SelectToken("narration").ToString, "Receipt", "Payment").ToUpper, "RECEIVED", "PAID"), solve.SelectToken("parent").ToString, solve.SelectToken("transby").ToString, solve.SelectToken("chno").ToString, solve.SelectToken("chdate").ToString, mvdate1, "", "", "", Msg.From.User, batch, godown)
                            End If
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                            JidRecv = Msg.From.Bare
                            outMessage = "{""msgid"":""" & midd & """,""vtype"":""DELVACK""}"
                            outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                            ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))

                        ElseIf mvtype1 = "Sales" Then
                            ' By default, Sales vouchers show the roster ledger name.
                            Dim sls2 As String = suny1
                            Dim aditems1 As String()
                            Try
                                aditems1 = solve.SelectToken("apikey").ToString.Replace("""", "").Split("#")
                                If txtUserID.Text <> Msg.From.User And aditems1.Length <= 3 Then
                                    Dim coll1() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Msg.From.User & "'")
                                    If coll1.Length > 0 Then
                                        If coll1(0)("IsApi") = "N" Then Exit Try
                                    End If
                                End If
                                chk_Roaster = True
                            Catch ex As Exception
                                chk_Roaster = False
                            End Try
                            ' For keys with at most three parts, the GetHDSno comparison applies;
                            ' this is also the only case in which the IsApi lookup above runs.
                            ' Longer keys skip both checks, and the payload's partyname is shown
                            ' instead of the ledger name.
                            If chk_Roaster Then
                                If aditems1.Length <= 3 Then
                                    If ObjConMod.GetHDSno <> aditems1(2) Then Exit Function
                                Else
                                    sls2 = solve.SelectToken("partyname").ToString
                                End If
                            End If

                            Dim mvdate1 As String = solve.SelectToken("vdate").ToString.Replace("""", "")
                            mvdate1 = mvdate1.Substring(6, 2) & "-" & MonthName(Val(mvdate1.Substring(4, 2))) & "-" & mvdate1.Substring(0, 4)

                            ' This branch checks and invokes on LvVoucherInbox itself rather than
                            ' the detail lists used by the payment-style branches.
                            If LvVoucherInbox.InvokeRequired Then
                                Dim newd = New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                ' Item vouchers reuse the same 19 argument slots with different
                                ' meanings. netamount, item, qty, unit, rate and the tax fields
                                ' take the places that payment vouchers fill with amount,
                                ' currency, ledger, parent, cheque data and empty strings. A Sale
                                ' is listed as a Purchase, with SOLD turned into PURCHASED.
                                LvVoucherInbox.BeginInvoke(newd, New Object() {solve.SelectToken("msgid").ToString, sls2, Replace(solve.SelectToken("vtype").ToString, "Sales", "Purchase"), solve.SelectToken("vdate").ToString, solve.SelectToken("netamount").ToString, solve.SelectToken("item").ToString, solve.SelectToken("qty").ToString, Replace(Replace(solve.SelectToken("narration").ToString, "Sales", "Purchase").ToUpper, "SOLD", "PURCHASED"), solve.SelectToken("unit").ToString, solve.SelectToken("rate").ToString, solve.SelectToken("taxname").ToString, solve.SelectToken("taxamount").ToString, mvdate1, solve.SelectToken("taxrate").ToString, solve.SelectToken("taxparent").ToString, solve.SelectToken("itemamount").ToString, Msg.From.User, batch, godown})
                            Else
                                ListViewVoucherInboxAddItem(solve.SelectToken("msgid").ToString, sls2, Replace(solve.SelectToken("vtype").ToString, "Sales", "Purchase"), solve.SelectToken("vdate").ToString, solve.SelectToken("netamount").ToString, solve.SelectToken("item").ToString, solve.SelectToken("qty").ToString, Replace(Replace(solve.SelectToken("narration").ToString, "Sales", "Purchase").ToUpper, "SOLD", "PURCHASED"), solve.SelectToken("unit").ToString, solve.SelectToken("rate").ToString, solve.SelectToken("taxname").ToString, solve.SelectToken("taxamount").ToString, mvdate1, solve.SelectToken("taxrate").ToString, solve.SelectToken("taxparent").ToString, solve.SelectToken("itemamount").ToString, Msg.From.User, batch, godown)
                            End If
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                            JidRecv = Msg.From.Bare
                            outMessage = "{""msgid"":""" & midd & """,""vtype"":""DELVACK""}"
                            outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                            ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                        ElseIf mvtype1 = "Purchase" Then
                            Dim sls2 As String = suny1
                            Dim aditems1 As String()

                            ' Unlike Sales, Purchase skips the roster IsApi lookup entirely. Here
                            ' chk_Roaster only records whether apikey could be read and split.
                            Try
                                aditems1 = solve.SelectToken("apikey").ToString.Replace("""", "").Split("#")
                                chk_Roaster = True
                            Catch ex As Exception
                                chk_Roaster = False
                            End Try

                            If chk_Roaster Then
                                If aditems1.Length <= 3 Then
                                    If ObjConMod.GetHDSno <> aditems1(2) Then Exit Function
                                Else
                                    sls2 = solve.SelectToken("partyname").ToString
                                End If
                            End If

                            Dim mvdate1 As String = solve.SelectToken("vdate").ToString.Replace("""", "")
                            mvdate1 = mvdate1.Substring(6, 2) & "-" & MonthName(Val(mvdate1.Substring(4, 2))) & "-" & mvdate1.Substring(0, 4)

                            If LvVoucherInbox.InvokeRequired Then
                                Dim newd = New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                ' A Purchase is listed as a Sale, with PURCHASED in the
                                ' upper-cased narration turned into SOLD. The item-voucher slot
                                ' layout is the same as in the Sales branch.
                                LvVoucherInbox.BeginInvoke(newd, New Object() {solve.SelectToken("msgid").ToString, sls2, Replace(solve.SelectToken("vtype").ToString, "Purchase", "Sales"), solve.SelectToken("vdate").ToString, solve.SelectToken("netamount").ToString, solve.SelectToken("item").ToString, solve.SelectToken("qty").ToString, Replace(Replace(solve.SelectToken("narration").ToString, "Purchase", "Sales").ToUpper, "PURCHASED", "SOLD"), solve.SelectToken("unit").ToString, solve.SelectToken("rate").ToString, solve.SelectToken("taxname").ToString, solve.SelectToken("taxamount").ToString, mvdate1, solve.SelectToken("taxrate").ToString, solve.SelectToken("taxparent").ToString, solve.SelectToken("itemamount").ToString, Msg.From.User, batch, godown})
                            Else
                                ListViewVoucherInboxAddItem(solve.SelectToken("msgid").ToString, sls2, Replace(solve.SelectToken("vtype").ToString, "Purchase", "Sales"), solve.SelectToken("vdate").ToString, solve.SelectToken("netamount").ToString, solve.SelectToken("item").ToString, solve.SelectToken("qty").ToString, Replace(Replace(solve.SelectToken("narration").ToString, "Purchase", "Sales").ToUpper, "PURCHASED", "SOLD"), solve.SelectToken("unit").ToString, solve.SelectToken("rate").ToString, solve.SelectToken("taxname").ToString, solve.SelectToken("taxamount").ToString, mvdate1, solve.SelectToken("taxrate").ToString, solve.SelectToken("taxparent").ToString, solve.SelectToken("itemamount").ToString, Msg.From.User, batch, godown)
                            End If
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & Msg.From.User, Color.Blue, FontStyle.Bold)
                            ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Blue, FontStyle.Bold)
                            JidRecv = Msg.From.Bare
                            outMessage = "{""msgid"":""" & midd & """,""vtype"":""DELVACK""}"
                            outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                            ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                        End If
                        ListViewX = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are appended to a per-user log with the exception message and a timestamp
            ' down to milliseconds. The exception is not rethrown, so the message is simply
            ' abandoned at the failing step.
            Dim wrr As New StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            wrr.Write("IncomingMsg" & ex.Message & " at " & Format(Date.Now, "yyyyMMddHHmmssfff") & vbCrLf)
            wrr.Close()
        End Try
    End Function
End Class
