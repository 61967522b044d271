' Posts a voucher in one of two directions: it sends a locally prepared voucher to a remote party
' over XMPP, or it posts a voucher received from a remote user into the local ledger. PostVoucher
' first branches on VchType. "Remote" selects the outbound path. Any other value hands the choice
' to TypeOfVoucher, which picks a Receipt, Payment or Journal inbox posting. The outbound path
' builds a JSON message, sends it, updates the voucher status and records an outbox entry. Each
' inbox path posts through ObjConMod, rewrites the per-user VoucherInbox.txt without the posted
' entry and removes the selected list row. All paths share form controls, ShKey, the xmpp session,
' ipadd, JidRecv and outMessage, and exceptions that escape the inner handlers are appended to a
' per-user errorlog.txt.
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports agsXMPP
Imports agsXMPP.Xml
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.protocol.iq.vcard
Imports agsXMPP.Collections
Imports System.Web
Imports Newtonsoft.Json
Imports Microsoft.Office.Interop
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when a post succeeds. Every other path leaves the implicit return value
    ''' False, including early Exit Function and caught exceptions.
    ''' </summary>
    Private Function PostVoucher(ByVal VchType As String, Optional ByVal TypeOfVoucher As String = "") As Boolean
        Try
            Dim msg As String = ""
            Dim Bank As String = ""
            Dim st As Integer
            Dim PartyguId As String
            Dim xmlvdate As String
            ' An empty TypeOfVoucher is treated as Receipt. This only matters when VchType is not
            ' "Remote", because the outbound branch ignores TypeOfVoucher.
            If TypeOfVoucher = "" Then TypeOfVoucher = "Receipt"
            If VchType = "Remote" Then
                BtPostVoucher.Enabled = True
                ' The voucher date is normalised to yyyyMMdd in lblVDate. CDate throws on
                ' unparseable text, and that exception reaches the outer Catch and is logged.
                lblVDate.Text = Format(CDate(txtVdate.Text.ToString), "yyyyMMdd")
                'voucher date
                xmlvdate = lblVDate.Text
                'voucher bank
                Bank = cmbBank.Text
                ' The bank ledger list (ledgers whose parent is Bank Accounts) is refreshed into
                ' dtBank, which can reset cmbBank. The bank text saved beforehand is restored on
                ' the next line.
                ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, msg, "", "", txtPort.Text)
                cmbBank.Text = Bank
                ' Nothing is sent unless the post type label reads "Remote". Otherwise this branch
                ' does no more and returns False.
                If lblPostType.Text = "Remote" Then
                    ' The voucher GUID serves as the message id, so replies can be matched to this
                    ' voucher.
                    PartyguId = GUID.Text
                    ' send xmpp message here
                    Dim RoasterUserID As String = ObjConMod.GetRoasterUserID(lblPartyName.Text.Replace("&&", "&"), txtUserID.Text, ObjConMod.dtRoaster)
                    ' The party name is looked up in the roster after turning the "&&" used to
                    ' show a literal ampersand in labels back into "&". The receiver JID is the
                    ' returned user id at the server domain Srvr.
                    JidRecv = RoasterUserID & "@" & Srvr

                    ' A numeric roster id receives a readable notice: a JSON envelope with vtype
                    ' "message" whose body is URL-encoded HTML built from the first detail row,
                    ' plus the party's current balance. This form is not encrypted.
                    If IsNumeric(RoasterUserID) = True Then
                        outMessage = "{""msgid"":""" & PartyguId & """,""from"":""" & CmbCompany.Text & """,""to"":""" & RoasterUserID & """,""vtype"":""message"",""message"":""" & HttpUtility.UrlEncode("Dear <B>" & lblPartyName.Text & "</b>, your account has been debited with <b><i>" & dtCurrency.Rows(0).Item(0).ToString & " " & LvVoucherDetail.Items(0).SubItems(1).Text.ToString & " </b></i> by <b>" & CmbCompany.Text & "</b> on " & Format(CDate(txtVdate.Text.ToString), "dd-MMM-yyyy") & ", Payment By : " & LvVoucherDetail.Items(0).Text.ToString & " Ref/Chq No. " & LvVoucherDetail.Items(0).SubItems(5).Text.ToString & "<br><br>Narration : " & IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text)) & """,""balance"":""" & GetBalance(lblPartyName.Text.Replace("&&", "&")) & """,""fromuser"":""" & txtUserID.Text & """}"
                    Else
                        ' Otherwise the structured voucher is sent. The recipient comes from
                        ' column 10 of the selected ListView2 row. From the first detail row it
                        ' takes the ledger (column 0), amount (1), parent (3), transfer mode (4),
                        ' cheque number (5) and cheque date (6), and free text passes through
                        ' JsonText before it is embedded.
                        outMessage = "{""msgid"":""" & PartyguId & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & ListView2.SelectedItems(0).SubItems(10).Text & """,""vtype"":""" & lblVoucherType.Text & """,""vdate"":""" & lblVDate.Text & """,""eledger"":""" & JsonText(LvVoucherDetail.Items(0).Text.ToString) & """,""parent"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(3).Text.ToString) & """,""transby"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(4).Text.ToString) & """,""chdate"":""" & LvVoucherDetail.Items(0).SubItems(6).Text.ToString & """,""chno"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(5).Text.ToString) & """,""amount"":""" & LvVoucherDetail.Items(0).SubItems(1).Text.ToString & """,""currency"":""" & dtCurrency.Rows(0).Item(0).ToString & """,""narration"":""" & JsonText(CStr(IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text))) & """,""fromuser"":""" & txtUserID.Text & """}"
                        ' Only the structured form is encrypted, using the shared key ShKey.
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                    End If
                    ' st is the status handed to the outbox list. It stays 1 if the message goes
                    ' out but the status update fails, and rises to 2 only when UpdateVchStatus
                    ' succeeds.
                    Button1.Enabled = False
                    st = 1
                    ' Sending needs an authenticated XMPP session and a positive connectivity
                    ' check. Because And is not short-circuiting, IsInternetOn runs even when the
                    ' session is not authenticated.
                    If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                        ' When the ask checkbox is ticked, the party is marked "always". This path
                        ' passes flag 0, while the inbox paths pass 1.
                        If chkAsk.Checked = True Then ObjConMod.UpdatePartyStatus(ObjConMod.ConverToEncode(CmbCompany.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(lblPartyName.Text.Replace("&&", "&")), "always", ipadd, 0, txtPort.Text)

                        ' The voucher with this master id is given status 2. Only on success is
                        ' the row removed from ListView2 and the detail panel hidden.
                        If ObjConMod.UpdateVchStatus(ObjConMod.ConverToEncode(CmbCompany.Text.Replace("&&", "&")), lblVDate.Text, lblmasterid.Text, 2, ipadd, msg, txtNarration.Text, GUID.Text, ObjConMod.ConverToEncode(lblPartyName.Text.Replace("&&", "&"))) = True Then
                            st = 2
                            PostVoucher = True
                            Label2.Text = "Posted Successfully. "
                            Label2.Text += msg
                            ' Removes the row that is currently selected, so a selection must
                            ' still exist at this point.
                            ListView2.Items.Remove(ListView2.Items(ListView2.SelectedItems(0).Index))
                            pnlVoucher.Visible = False
                            ListView2.Focus()
                        Else
                            Label2.Text = "Kindly Check and Retry."
                            pnlVoucher.Visible = False
                        End If
                    Else
                        ' When offline nothing was sent, so the function returns before any outbox
                        ' entry is recorded.
                        Label2.Text = "Please Check Internet. "
                        Label2.Text += msg
                        pnlVoucher.Visible = False
                        Exit Function
                    End If

                    Dim str As String
                    str = lblVDate.Text
                    ' Rearranges yyyyMMdd into day-MonthName-year for display. Characters 6–7 give
                    ' the day, 4–5 the month and 0–3 the year. For example, month digits "03"
                    ' become Val 3, which MonthName turns into "March".
                    str = str.Substring(6, 2) & "-" & MonthName(Val(str.Substring(4, 2))) & "-" & str.Substring(0, 4)

                    ' Off the UI thread, the outbox row is added asynchronously through
                    ' BeginInvoke with the same fourteen arguments as the direct call. Their order
                    ' must match LvVoucherOutbox_Delegate.
                    If LvVoucherDetail.InvokeRequired Then
                        Dim d As New LvVoucherOutbox_Delegate(AddressOf LvVoucherOutbox_Load)
                        LvVoucherDetailInbox.BeginInvoke(d, New Object() {PartyguId, lblPartyName.Text, lblVoucherType.Text, lblVDate.Text, LvVoucherDetail.Items(0).SubItems(1).Text.ToString, dtCurrency.Rows(0).Item(0).ToString, LvVoucherDetail.Items(0).Text.ToString, IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text), LvVoucherDetail.Items(0).SubItems(3).Text.ToString, LvVoucherDetail.Items(0).SubItems(4).Text.ToString, LvVoucherDetail.Items(0).SubItems(5).Text.ToString, LvVoucherDetail.Items(0).SubItems(6).Text.ToString, str, st})
                    Else
                        LvVoucherOutbox_Load(PartyguId, lblPartyName.Text, lblVoucherType.Text, lblVDate.Text, LvVoucherDetail.Items(0).SubItems(1).Text.ToString, dtCurrency.Rows(0).Item(0).ToString, LvVoucherDetail.Items(0).Text.ToString, IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text), LvVoucherDetail.Items(0).SubItems(3).Text.ToString, LvVoucherDetail.Items(0).SubItems(4).Text.ToString, LvVoucherDetail.Items(0).SubItems(5).Text.ToString, LvVoucherDetail.Items(0).SubItems(6).Text.ToString, str, st)
                    End If

                    BtPostVoucher.Enabled = True
                End If

            ElseIf TypeOfVoucher = "Receipt" Then ' posting inbound vch
                ' Inbox receipt path. The button stays disabled while posting, and every exit from
                ' this branch re-enables it, including the inner Catch, which swallows the
                ' exception without logging it.
                BtPostVoucherInbox.Enabled = False
                Try
                    ' Posting vouchers that were accepted from remote users into tally

                    lblVDateInbox.Text = Format(CDate(txtVdateInbox.Text.ToString), "yyyyMMdd")
                    Bank = cmbBankInbox.Text
                    Dim partyname, vouchertype, ledgername, fromUser, eledger As String
                    ' Unlike the outbound path, a failed bank ledger refresh stops the post here.
                    If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, msg, "", "", txtPort.Text) = False Then
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If
                    cmbBankInbox.Text = Bank
                    ' Inbox detail row columns: 3 is the ledger group, 4 the voucher type, 5 the
                    ' party name and 6 the sending user. Column 0 is the counter ledger.
                    ledgername = LvVoucherDetailInbox.Items(0).SubItems(3).Text
                    vouchertype = LvVoucherDetailInbox.Items(0).SubItems(4).Text
                    partyname = LvVoucherDetailInbox.Items(0).SubItems(5).Text
                    fromUser = LvVoucherDetailInbox.Items(0).SubItems(6).Text
                    eledger = LvVoucherDetailInbox.Items(0).Text

                    ' When the counter ledger is grouped under Bank Accounts, the local bank from
                    ' cmbBankInbox replaces the sender's ledger name. A blank result stops before
                    ' anything is posted.
                    If ledgername = "Bank Accounts" Then eledger = cmbBankInbox.Text
                    If Trim(eledger) = "" Then

                        MsgBox("Please select your bank or enter bank name to create new bank account.")
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If

                    ' A receipt posts the party under "Sundry Creditors", takes the amount from
                    ' column 1 of the detail row and encodes names with ConverToEncode. On
                    ' failure, msg carries the reason shown in Label2.
                    If ObjConMod.PostCashReceiptVch(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "Sundry Creditors", "Receipt", ipadd, LvVoucherDetailInbox.Items(0).SubItems(1).Text, ObjConMod.ConverToEncode(eledger), ObjConMod.ConverToEncode(ledgername), msg, lblVDateInbox.Text, GUIDInbox.Text, ObjConMod.ConverToEncode(txtNarrationInbox.Text), vouchertype, partyname, fromUser) = True Then
                        Label2.Text = "Posted Successfully."
                        PostVoucher = True
                        ' delete voucher from voucherinbox.txt
                        Dim fpath, buff, temp As String
                        ' The per-user inbox file holds one voucher per line: an encrypted voucher
                        ' id, a comma, then a second field. Only those two fields are written
                        ' back.
                        fpath = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                        If File.Exists(fpath) = True Then
                            Dim reader As System.IO.StreamReader
                            reader = New System.IO.StreamReader(fpath)
                            temp = ""
                            ' Rebuilds the file in memory, dropping lines whose id is blank and
                            ' the line whose decrypted id matches the selected inbox row, ignoring
                            ' quotes and case. Each kept id is re-encrypted with ShKey, and lines
                            ' are joined by vbNewLine with no trailing newline. For example, of
                            ' three lines where the middle one matches, the first and third
                            ' remain, separated by one newline.
                            While (reader.Peek() <> -1)
                                buff = reader.ReadLine
                                Dim parts() As String = buff.Split(","c)
                                If parts(0).ToString <> "" Then
                                    parts(0) = ObjConMod.DecryptWithKey(parts(0), ShKey)
                                    If Replace(parts(0).ToUpper, """", "").ToUpper <> LvVoucherInbox.SelectedItems(0).Text.Replace("""", "").ToUpper Then
                                        temp &= IIf(temp.ToString <> "", vbNewLine & ObjConMod.EncryptWithKey(parts(0), ShKey) & "," & parts(1), ObjConMod.EncryptWithKey(parts(0), ShKey) & "," & parts(1))
                                    End If
                                End If
                            End While
                            ' The reader must be closed before the writer reopens the same path.
                            ' StreamWriter(path) truncates the file and writes the rebuilt text.
                            reader.Close()
                            Dim writer As New System.IO.StreamWriter(fpath)
                            writer.Write(temp)
                            writer.Close()
                        End If
                        ' end delete voucher from voucherinbox.txt
                        LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(0).Index))
                        ' The ask flag 1 marks this update as coming from an inbox posting.
                        If chkAsk.Checked = True Then ObjConMod.UpdatePartyStatus(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "always", ipadd, 1, txtPort.Text)
                        pnlVoucherInbox.Visible = False
                        BtPostVoucherInbox.Enabled = True
                        LvVoucherInbox.Focus()


                    Else
                        Label2.Text = msg
                        BtPostVoucherInbox.Enabled = True
                    End If

                Catch ex As Exception
                    BtPostVoucherInbox.Enabled = True
                End Try

            ElseIf TypeOfVoucher = "Payment" Then ' posting inbound vch
                ' The payment path mirrors the receipt path, except that it posts through
                ' PostCashPaymentVch with the party under "Sundry Debtors".
                BtPostVoucherInbox.Enabled = False
                Try
                    ' Posting vouchers that were accepted from remote users into tally
                    lblVDateInbox.Text = Format(CDate(txtVdateInbox.Text.ToString), "yyyyMMdd")
                    Bank = cmbBankInbox.Text
                    Dim partyname, vouchertype, ledgername, fromUser, eledger As String
                    ' A failed bank ledger refresh aborts the payment before anything is posted.
                    If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, msg, "", "", txtPort.Text) = False Then
                        BtPostVoucherInbox.Enabled = True

                        Exit Function
                    End If
                    cmbBankInbox.Text = Bank
                    ledgername = LvVoucherDetailInbox.Items(0).SubItems(3).Text
                    vouchertype = LvVoucherDetailInbox.Items(0).SubItems(4).Text
                    partyname = LvVoucherDetailInbox.Items(0).SubItems(5).Text
                    fromUser = LvVoucherDetailInbox.Items(0).SubItems(6).Text
                    eledger = LvVoucherDetailInbox.Items(0).Text

                    ' The local bank replaces the sender's ledger only when the group is Bank
                    ' Accounts.
                    If ledgername = "Bank Accounts" Then eledger = cmbBankInbox.Text


                    If Trim(eledger) = "" Then

                        MsgBox("Please select your bank or enter bank name to create new bank account.")
                        BtPostVoucherInbox.Enabled = True

                        Exit Function
                    End If

                    ' The amount comes from column 1 of the detail row, and the encoded company,
                    ' party and ledger names go to the posting call.
                    If ObjConMod.PostCashPaymentVch(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "Sundry Debtors", "Payment", ipadd, LvVoucherDetailInbox.Items(0).SubItems(1).Text, ObjConMod.ConverToEncode(eledger), ObjConMod.ConverToEncode(ledgername), msg, lblVDateInbox.Text, GUIDInbox.Text, ObjConMod.ConverToEncode(txtNarrationInbox.Text), vouchertype, partyname, fromUser) = True Then
                        Label2.Text = "Posted Successfully."
                        PostVoucher = True
                        ' delete voucher from voucherinbox.txt
                        Dim fpath, buff, temp As String
                        ' The same inbox-file rewrite as for receipts, which removes the posted
                        ' voucher's line by matching its decrypted id.
                        fpath = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                        If File.Exists(fpath) = True Then
                            Dim reader As System.IO.StreamReader
                            reader = New System.IO.StreamReader(fpath)
                            temp = ""
                            While (reader.Peek() <> -1)
                                buff = reader.ReadLine
                                Dim parts() As String = buff.Split(","c)
                                If parts(0).ToString <> "" Then
                                    parts(0) = ObjConMod.DecryptWithKey(parts(0), ShKey)
                                    If Replace(parts(0).ToUpper, """", "").ToUpper <> LvVoucherInbox.SelectedItems(0).Text.Replace("""", "").ToUpper Then
                                        temp &= IIf(temp.ToString <> "", vbNewLine & ObjConMod.EncryptWithKey(parts(0), ShKey) & "," & parts(1), ObjConMod.EncryptWithKey(parts(0), ShKey) & "," & parts(1))
                                    End If
                                End If
                            End While
                            reader.Close()
                            Dim writer As New System.IO.StreamWriter(fpath)
                            writer.Write(temp)
                            writer.Close()
                        End If
                        ' end delete voucher from voucherinbox.txt
                        LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(0).Index))
                        ' After the row is removed, the party status update uses inbox flag 1.
                        If chkAsk.Checked = True Then ObjConMod.UpdatePartyStatus(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "always", ipadd, 1, txtPort.Text)
                        pnlVoucherInbox.Visible = False
                        BtPostVoucherInbox.Enabled = True
                        LvVoucherInbox.Focus()


                    Else
                        Label2.Text = msg
                        BtPostVoucherInbox.Enabled = True
                    End If

                Catch ex As Exception
                    BtPostVoucherInbox.Enabled = True
                End Try
            ElseIf TypeOfVoucher = "Journal" Then ' posting inbound vch
                ' The journal path does not refresh the bank ledger list, and it reads the counter
                ' ledger from column 6 of the selected inbox row rather than from the detail row.
                BtPostVoucherInbox.Enabled = False
                Try
                    ' Posting vouchers that were accepted from remote users into tally
                    lblVDateInbox.Text = Format(CDate(txtVdateInbox.Text.ToString), "yyyyMMdd")

                    Dim partyname, vouchertype, ledgername, fromUser, eledger As String
                    ledgername = LvVoucherDetailInbox.Items(0).SubItems(3).Text
                    vouchertype = LvVoucherDetailInbox.Items(0).SubItems(4).Text
                    partyname = LvVoucherDetailInbox.Items(0).SubItems(5).Text
                    fromUser = LvVoucherDetailInbox.Items(0).SubItems(6).Text
                    eledger = LvVoucherInbox.SelectedItems(0).SubItems(6).Text

                    ' The bank substitution is checked against the original group before that
                    ' group is replaced on the next step.
                    If ledgername = "Bank Accounts" Then eledger = cmbBankInbox.Text

                    ' The ledger group sent for a journal is set to "Indirect Expenses" in every
                    ' case, whatever the detail row held.
                    ledgername = "Indirect Expenses"


                    ' A blank counter ledger stops the post, even though the message speaks of a
                    ' bank.
                    If Trim(eledger) = "" Then

                        MsgBox("Please select your bank or enter bank name to create new bank account.")
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If


                    ' A journal posts to txtIpAdd:txtPort instead of ipadd, and its amount comes
                    ' from column 13 of the selected inbox row.
                    If ObjConMod.PostJournalVch(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "Sundry Debtors", "Journal", txtIpAdd.Text & ":" & txtPort.Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, ObjConMod.ConverToEncode(eledger), ObjConMod.ConverToEncode(ledgername), msg, lblVDateInbox.Text, GUIDInbox.Text, ObjConMod.ConverToEncode(txtNarrationInbox.Text), vouchertype, partyname, fromUser) = True Then
                        Label2.Text = "Posted Successfully."
                        PostVoucher = True
                        'delete voucher from voucherinbox.txt
                        Dim fpath, buff, temp As String
                        ' The same inbox-file rewrite, keyed on the selected row's id.
                        fpath = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                        If File.Exists(fpath) = True Then
                            Dim reader As System.IO.StreamReader
                            reader = New System.IO.StreamReader(fpath)
                            temp = ""
                            While (reader.Peek() <> -1)
                                buff = reader.ReadLine
                                Dim parts() As String = buff.Split(","c)
                                If parts(0).ToString <> "" Then
                                    parts(0) = ObjConMod.DecryptWithKey(parts(0), ShKey)
                                    If Replace(parts(0).ToUpper, """", "").ToUpper <> LvVoucherInbox.SelectedItems(0).Text.Replace("""", "").ToUpper Then
                                        temp &= IIf(temp.ToString <> "", vbNewLine & ObjConMod.EncryptWithKey(parts(0), ShKey) & "," & parts(1), ObjConMod.EncryptWithKey(parts(0), ShKey) & "," & parts(1))
                                    End If
                                End If
                            End While
                            reader.Close()
                            Dim writer As New System.IO.StreamWriter(fpath)
                            writer.Write(temp)
                            writer.Close()
                        End If
                        'end delete voucher from voucherinbox.txt
                        Threading.Thread.Sleep(2000)
                        ' The reply goes to the user in column 16 of the selected row with quotes
                        ' stripped. It is an unencrypted "expstatus" message marked Approved that
                        ' carries the party balance. When offline it is skipped silently, and the
                        ' post still counts as successful.
                        JidRecv = LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace("""", "") & "@" & Srvr
                        outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""Approved"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & """,""fromuser"":""" & txtUserID.Text & """}"
                        If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                            xmpp.Send(New agsXMPP.protocol.client.Message(New Jid(JidRecv), agsXMPP.protocol.client.MessageType.chat, outMessage))
                        End If

                        ' The row is removed only after the reply, because the JID and message id
                        ' were read from the selected row.
                        LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(0).Index))
                        If chkAsk.Checked = True Then ObjConMod.UpdatePartyStatus(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "always", ipadd, 1, txtPort.Text)
                        pnlVoucherInbox.Visible = False
                        BtPostVoucherInbox.Enabled = True
                        LvVoucherInbox.Focus()
                    Else
                        ' On a failed post, msg from PostJournalVch is shown and the inbox row is
                        ' kept.
                        Label2.Text = msg
                        BtPostVoucherInbox.Enabled = True
                    End If

                Catch ex As Exception
                    BtPostVoucherInbox.Enabled = True
                End Try
            End If

        Catch ex As Exception
            ' The outer handler appends the exception message, prefixed with "PostVoucher", to the
            ' per-user errorlog.txt and re-enables the inbox post button.
            BtPostVoucherInbox.Enabled = True
            Dim sw As New System.IO.StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            sw.Write("PostVoucher" & ex.Message & vbNewLine)
            sw.Close()
        End Try

    End Function

End Class
