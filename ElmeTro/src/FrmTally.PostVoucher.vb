' Posts one voucher from the form's panels, and VchType and TypeOfVoucher choose the path. When
' VchType is "Remote", the voucher in the outbound panel is sent to a party over XMPP, marked as
' posted on the accounting server through UpdateVchStatus, and recorded in the outbox list.
' Otherwise the voucher selected in the inbox is booked on the server as a receipt, payment or
' journal, then removed from the remote inbox and from the list. Each path first refreshes dtBank
' with the server's bank ledgers through PullData. All input and output goes through the form's
' controls, so the panel fields and list selections must be filled before the call.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports System.Data.SQLite
Imports System.Web

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' TypeOfVoucher matters only when VchType is not "Remote". ItemNo is an index into the inbox
    ''' list's SelectedItems and picks the row removed after booking, so it must be below the
    ''' selection count. lastID is passed to the server calls and shown in Label2 as status text.
    ''' upsync records how far a remote post got and is stored with the outbox entry.
    ''' </summary>
    Private Function PostVoucher(ByVal VchType As String, Optional ByVal TypeOfVoucher As String = "", Optional ByVal ItemNo As Integer = 0) As Boolean

        Dim lastID As String = ""
        Dim upsync As Integer

        Try

            ' An empty type falls back to Receipt, so a call with no type books the inbox voucher
            ' as a receipt.
            If TypeOfVoucher = "" Then
                TypeOfVoucher = "Receipt"
            End If

            ' Any other VchType selects an inbox branch by TypeOfVoucher. An unmatched
            ' TypeOfVoucher skips every branch, and the method does nothing.
            If VchType = "Remote" Then
                BtPostVoucher.Enabled = True
                ' CDate throws on date text it cannot parse, and the outer catch logs that
                ' exception. The yyyyMMdd form stored in lblVDate is what UpdateVchStatus and the
                ' outbox entry receive, and the dDate split below depends on it.
                lblVDate.Text = Format(CDate(txtVdate.Text.ToString), "yyyyMMdd")
                Dim setdate As String = lblVDate.Text


                Dim bank As String = cmbBank.Text

                ' The bank text is saved before PullData refreshes dtBank with the Guid and Name
                ' of each ledger whose parent is Bank Accounts, and put back afterwards. On this
                ' path the result of PullData is not checked, unlike the inbox paths.
                PullData(ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, lastID, "", "", CInt(txtPort.Text), "")
                cmbBank.Text = bank
                ' When lblPostType is not "Remote", this path does nothing beyond the date format
                ' and the bank refresh.
                If lblPostType.Text = "Remote" Then
                    Dim GUIDSent As String = GUID.Text
                    ' Label text holds ampersands doubled, which is how WinForms labels show a
                    ' single one, so && is turned back into & before lookups and server calls.
                    Dim tousr As String = GetRoasterUserID(lblPartyName.Text.Replace("&&", "&"), txtUserID.Text, dtRoaster)

                    JidRecv = tousr & "@" & Srvr

                    ' A numeric roster ID gets a readable notice: an HTML sentence, URL-encoded
                    ' into the message field, plus the party's balance and a push notification
                    ' through SendNotification. Any other ID gets the full voucher as JSON fields,
                    ' encrypted with ShKey before sending.
                    If IsNumeric(tousr) Then

                        outMessage = "{""msgid"":""" & GUIDSent & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & tousr & """,""vtype"":""message"",""message"":""" & HttpUtility.UrlEncode("Dear <B>" & lblPartyName.Text & "</b>, your account has been debited with <b><i>" & dtCurrency.Rows(0)(0).ToString & " " & LvVoucherDetail.Items(0).SubItems(1).Text.ToString & " </b></i> by <b>" & CmbCompany.Text & "</b> on " & Format(CDate(txtVdate.Text.ToString), "dd-MMM-yyyy") & ", Payment By : " & LvVoucherDetail.Items(0).Text.ToString & " Ref/Chq No. " & LvVoucherDetail.Items(0).SubItems(5).Text.ToString & "<br><br>Narration : " & IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text)) & """,""balance"":""" & GetBalance(lblPartyName.Text.Replace("&&", "&")) & """,""fromuser"":""" & txtUserID.Text & """}"

                        ' The notification title uses at most the first ten characters of the
                        ' company label. For example, a 14-character name is cut to 10 characters
                        ' and followed by "...".
                        SendNotification(lblCmpName.Text.Substring(0, IIf(lblCmpName.Text.Length > 10, 10, lblCmpName.Text.Length)) & "... Posted " & lblVoucherType.Text & " Voucher.", txtUserID.Text, tousr, txtPwd.Text)

                    Else

                        ' Fields come from the first detail row only: Text is the ledger, SubItem
                        ' 1 the amount, 3 the parent group, 4 transby, 5 the cheque number and 6
                        ' the cheque date. The recipient comes from SubItem 10 of the selected row
                        ' in ListView2.
                        outMessage = "{""msgid"":""" & GUIDSent & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & JsonText(ListView2.SelectedItems(0).SubItems.Item(10).Text) & """,""vtype"":""" & JsonText(lblVoucherType.Text) & """,""vdate"":""" & JsonText(lblVDate.Text) & """,""eledger"":""" & JsonText(LvVoucherDetail.Items(0).Text.ToString) & """,""parent"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(3).Text.ToString) & """,""transby"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(4).Text.ToString) & """,""chdate"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(6).Text.ToString) & """,""chno"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(5).Text.ToString) & """,""amount"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(1).Text.ToString) & """,""currency"":""" & JsonText(dtCurrency.Rows(0)(0).ToString) & """,""narration"":""" & JsonText(CStr(IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text))) & """,""fromuser"":""" & JsonText(txtUserID.Text) & """}"
                        outMessage = EncryptWithKey(outMessage, ShKey)

                    End If
                    Button1.Enabled = False
                    ' upsync starts at 1 once the message is ready to send and becomes 2 only
                    ' after UpdateVchStatus also succeeds.
                    upsync = 1

                    ' When the client is offline or not authenticated, nothing is sent and the
                    ' function returns before the outbox entry is added, so the voucher stays in
                    ' ListView2 for another try.
                    If xmpp.Authenticated And ObjConMod.IsInternetOn() Then

                        ObjConMod.SendXmppMessage(outMessage, xmpp, New agsXMPP.Jid(txtUserID.Text & UseSrvr), New agsXMPP.Jid(JidRecv), "Notification")

                        If chkAsk.Checked = True Then

                            UpdatePartyStatus(ConverToEncode(CmbCompany.Text.Replace("&&", "&")), ConverToEncode(lblPartyName.Text.Replace("&&", "&")), "always", ipadd, 0, txtPort.Text)
                        End If
                        ' Status 2 is written against the voucher's master ID. If this call fails,
                        ' the message has already gone out, the voucher stays in ListView2, and
                        ' the outbox entry below is still added with upsync 1.
                        If UpdateVchStatus(ConverToEncode(CmbCompany.Text.Replace("&&", "&")), lblVDate.Text, lblmasterid.Text, 2, ipadd, lastID, txtNarration.Text, GUID.Text, ConverToEncode(lblPartyName.Text.Replace("&&", "&")), "MASTERID") = True Then
                            upsync = 2
                            Label2.Text = "Posted Successfully. "
                            Label2.Text = Label2.Text & lastID
                            ' The selected row's own index is looked up so that exactly that row
                            ' is removed from ListView2.
                            ListView2.Items.Remove(ListView2.Items(ListView2.SelectedItems(0).Index))

                            pnlVoucher.Visible = False
                            ListView2.Focus()

                        Else
                            Label2.Text = "Kindly Check and Retry."
                            pnlVoucher.Visible = False
                        End If

                    Else

                        Label2.Text = "Please Check Internet. "
                        Label2.Text = Label2.Text & lastID
                        pnlVoucher.Visible = False
                        Exit Function
                    End If

                    Dim dDate As String
                    dDate = lblVDate.Text

                    ' Rebuilds the yyyyMMdd text as day-month-year, with the full month name from
                    ' MonthName. For example, a month part of 03 gives March, placed between the
                    ' day and the four-digit year.
                    dDate = dDate.Substring(6, 2) & "-" & MonthName(Val(dDate.Substring(4, 2))) & "-" & dDate.Substring(0, 4)

                    ' Off the UI thread, the outbox row is added through BeginInvoke, which queues
                    ' the call and returns without waiting; otherwise it is added directly. Both
                    ' calls pass the same fourteen values in the same order.
                    If LvVoucherDetail.InvokeRequired Then
                        Dim d As New ListViewVoucherOutboxAddItem_Delegate(AddressOf ListViewVoucherOutboxAddItem)
                        LvVoucherDetailInbox.BeginInvoke(d, New Object() {GUIDSent, lblPartyName.Text, lblVoucherType.Text, lblVDate.Text, LvVoucherDetail.Items(0).SubItems(1).Text.ToString, dtCurrency.Rows(0)(0).ToString, LvVoucherDetail.Items(0).Text.ToString, IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text), LvVoucherDetail.Items(0).SubItems(3).Text.ToString, LvVoucherDetail.Items(0).SubItems(4).Text.ToString, LvVoucherDetail.Items(0).SubItems(5).Text.ToString, LvVoucherDetail.Items(0).SubItems(6).Text.ToString, dDate, upsync})
                    Else
                        ListViewVoucherOutboxAddItem(GUIDSent, lblPartyName.Text, lblVoucherType.Text, lblVDate.Text, LvVoucherDetail.Items(0).SubItems(1).Text.ToString, dtCurrency.Rows(0)(0).ToString, LvVoucherDetail.Items(0).Text.ToString, IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text), LvVoucherDetail.Items(0).SubItems(3).Text.ToString, LvVoucherDetail.Items(0).SubItems(4).Text.ToString, LvVoucherDetail.Items(0).SubItems(5).Text.ToString, LvVoucherDetail.Items(0).SubItems(6).Text.ToString, dDate, upsync)
                    End If
                    BtPostVoucher.Enabled = True
                End If

            ElseIf TypeOfVoucher = "Receipt" Then
                ' The button stays disabled while the voucher is booked. Every exit from this
                ' branch enables it again, including the exit through the outer catch.
                BtPostVoucherInbox.Enabled = False
                Try
                    lblVDateInbox.Text = Format(CDate(txtVdateInbox.Text.ToString), "yyyyMMdd")
                    Dim bank As String = cmbBankInbox.Text

                    ' Unlike the remote path, a failed bank refresh stops the post here.
                    If Not PullData(ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, lastID, "", "", CInt(txtPort.Text), "") Then
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    Else
                        cmbBankInbox.Text = bank
                    End If

                    ' Only the first detail row is read: SubItem 3 is the ledger group, 4 is
                    ' passed as pBalAmt, 5 and 6 are the cheque date and number, and Text is the
                    ' bank ledger.
                    Dim pLedJournal As String = LvVoucherDetailInbox.Items(0).SubItems(3).Text
                    Dim pBalAmt As String = LvVoucherDetailInbox.Items(0).SubItems(4).Text
                    Dim pChkDt As String = LvVoucherDetailInbox.Items(0).SubItems(5).Text
                    Dim pChq As String = LvVoucherDetailInbox.Items(0).SubItems(6).Text
                    Dim pbank As String = LvVoucherDetailInbox.Items(0).Text

                    ' For a Bank Accounts entry, the bank comes from the combo instead of the row.
                    ' If the result is blank, the user is prompted and the post stops.
                    If pLedJournal = "Bank Accounts" Then
                        pbank = cmbBankInbox.Text
                    End If
                    If Trim(pbank) = "" Then
                        MsgBox("Please select your bank or enter bank name to create new bank account.")
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If

                    ' Here the party is posted under Sundry Creditors with the Receipt type, and
                    ' the server address is joined as ip:port. On failure, Label2 shows lastID and
                    ' the inbox row stays in place.
                    If Not PostCashReceiptVch(ConverToEncode(CmbCompany.Text), ConverToEncode(lblPartyNameInbox.Text), "Sundry Creditors", "Receipt", txtIpAdd.Text & ":" & txtPort.Text, LvVoucherDetailInbox.Items(0).SubItems(1).Text, ConverToEncode(pbank), ConverToEncode(pLedJournal), lastID, lblVDateInbox.Text, GUIDInbox.Text, ConverToEncode(txtNarrationInbox.Text), pBalAmt, pChkDt, pChq, "", "", "", "", "", "New Ref", "", "N", "0", "") Then
                        Label2.Text = lastID
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    Else

                        Label2.Text = "Posted Successfully."

                        ' The voucher is already booked at this point, so an exception during
                        ' cleanup leaves it booked but still listed. Such an exception is shown in
                        ' Label2 and passed on to the outer catch, which logs it.
                        RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems(ItemNo).Text)

                        ' The remote inbox removal comes first because both steps read the same
                        ' selected item, and once the row is removed, SelectedItems no longer
                        ' holds it.
                        LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(ItemNo).Index))


                        If chkAsk.Checked = True Then

                            ' The last argument is 1 on the inbox paths and 0 on the remote path.
                            UpdatePartyStatus(ConverToEncode(CmbCompany.Text), ConverToEncode(lblPartyNameInbox.Text), "always", ipadd, 1, txtPort.Text)

                        End If

                        pnlVoucherInbox.Visible = False
                        BtPostVoucherInbox.Enabled = True
                        LvVoucherInbox.Focus()
                    End If
                Catch ex As Exception
                    ' The outer catch enables BtPostVoucherInbox again.
                    Label2.Text = ex.Message
                    Throw
                End Try

            ElseIf TypeOfVoucher = "Payment" Then
                ' Follows the receipt branch step by step. Only the posting call, the Sundry
                ' Debtors group and the Payment type differ.
                BtPostVoucherInbox.Enabled = False
                Try
                    lblVDateInbox.Text = Format(CDate(txtVdateInbox.Text.ToString), "yyyyMMdd")
                    Dim bank As String = cmbBankInbox.Text

                    If Not PullData(ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, lastID, "", "", CInt(txtPort.Text), "") Then
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    Else
                        cmbBankInbox.Text = bank
                    End If

                    Dim pLedJournal As String = LvVoucherDetailInbox.Items(0).SubItems(3).Text
                    Dim pBalAmt As String = LvVoucherDetailInbox.Items(0).SubItems(4).Text
                    Dim pChkDt As String = LvVoucherDetailInbox.Items(0).SubItems(5).Text
                    Dim pChq As String = LvVoucherDetailInbox.Items(0).SubItems(6).Text
                    Dim pbank As String = LvVoucherDetailInbox.Items(0).Text

                    If pLedJournal = "Bank Accounts" Then
                        pbank = cmbBankInbox.Text
                    End If
                    If Trim(pbank) = "" Then
                        MsgBox("Please select your bank or enter bank name to create new bank account.")
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If

                    If Not PostCashPaymentVch(ConverToEncode(CmbCompany.Text), ConverToEncode(lblPartyNameInbox.Text), "Sundry Debtors", "Payment", txtIpAdd.Text & ":" & txtPort.Text, LvVoucherDetailInbox.Items(0).SubItems(1).Text, ConverToEncode(pbank), ConverToEncode(pLedJournal), lastID, lblVDateInbox.Text, GUIDInbox.Text, ConverToEncode(txtNarrationInbox.Text), pBalAmt, pChkDt, pChq, "", "", "", "", "", "New Ref", "", "N", "0", "") Then
                        Label2.Text = lastID
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    Else

                        Label2.Text = "Posted Successfully."

                        RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems(ItemNo).Text)

                        LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(ItemNo).Index))


                        If chkAsk.Checked = True Then

                            UpdatePartyStatus(ConverToEncode(CmbCompany.Text), ConverToEncode(lblPartyNameInbox.Text), "always", ipadd, 1, txtPort.Text)

                        End If

                        pnlVoucherInbox.Visible = False
                        BtPostVoucherInbox.Enabled = True
                        LvVoucherInbox.Focus()
                    End If
                Catch ex As Exception
                    ' The outer catch enables BtPostVoucherInbox again.
                    Label2.Text = ex.Message
                    Throw
                End Try

            ElseIf TypeOfVoucher = "Journal" Then
                BtPostVoucherInbox.Enabled = False

                Try
                    lblVDateInbox.Text = Format(CDate(txtVdateInbox.Text.ToString), "yyyyMMdd")
                    Dim bank As String = ""
                    Dim alId As String = ""
                    Dim pType As String = LvVoucherDetailInbox.Items(0).SubItems(3).Text
                    pType = ""
                    ' Builds comma-terminated lists over all detail rows: ledger names from Text,
                    ' amounts from SubItem 1 and groups from SubItem 3. For two rows with amounts
                    ' 500 and 250, the amount list is "500,250,", trailing comma included.
                    For j As Integer = 0 To LvVoucherDetailInbox.Items.Count - 1
                        bank = bank & LvVoucherDetailInbox.Items(j).Text & ","
                        alId = alId & LvVoucherDetailInbox.Items(j).SubItems(1).Text & ","
                        pType = pType & LvVoucherDetailInbox.Items(j).SubItems(3).Text & ","
                    Next
                    ' The amount list is stored in SubItem 13 of the first selected inbox row and
                    ' read back from there as the amount argument of PostJournalVch.
                    LvVoucherInbox.SelectedItems(0).SubItems(13).Text = alId

                    Dim pBalAmt As String = LvVoucherDetailInbox.Items(0).SubItems(4).Text
                    Dim pChkDt As String = LvVoucherDetailInbox.Items(0).SubItems(5).Text
                    Dim pChq As String = LvVoucherDetailInbox.Items(0).SubItems(6).Text

                    ' Every row carries the same group, so the first entry decides.
                    If pType.Split(","c)(0) = "Bank Accounts" Then
                        ' For a bank group, the whole ledger list is replaced by the single bank
                        ' name from the combo, which has no trailing comma.
                        bank = cmbBankInbox.Text
                    End If
                    If Trim(bank) = "" Then
                        MsgBox("Please select your bank or enter bank name to create new bank account.")
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If

                    ' The comma lists go to the server as single encoded strings, and "Journal"
                    ' takes the place where the cash vouchers pass "New Ref".
                    If Not PostJournalVch(ConverToEncode(CmbCompany.Text), ConverToEncode(lblPartyNameInbox.Text), "Sundry Debtors", "Journal", txtIpAdd.Text & ":" & txtPort.Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, ConverToEncode(bank), ConverToEncode(pType), lastID, lblVDateInbox.Text, GUIDInbox.Text, ConverToEncode(txtNarrationInbox.Text), pBalAmt, pChkDt, pChq, "", "", "", "", "", "Journal", "0", "N", "0", "", "", "", "Regular", "INDIA") Then
                        Label2.Text = lastID
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    Else

                        Label2.Text = "Posted Successfully."
                        RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems(ItemNo).Text)
                        ' Waits two seconds after the remote inbox removal before the approval
                        ' notice is built, and the thread running this method is blocked during
                        ' that time.
                        System.Threading.Thread.Sleep(2000)

                        ' Double quotes are stripped from the sender ID in SubItem 16 and from the
                        ' message ID in the row text, so neither can break the JID or the JSON
                        ' string.
                        JidRecv = LvVoucherInbox.SelectedItems(ItemNo).SubItems(16).Text.Replace("""", "") & "@" & Srvr
                        outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems(ItemNo).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""Approved"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & """,""fromuser"":""" & txtUserID.Text & """}"
                        ' The approval notice is sent unencrypted as a chat message and only when
                        ' online. When offline, the journal stays booked and no notice is sent.
                        If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                            xmpp.Send(New Message(New agsXMPP.Jid(JidRecv), MessageType.chat, outMessage))
                        End If

                        ' The row has already been read above for the JID and message ID, so it
                        ' can now be removed.
                        LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(ItemNo).Index))

                        If chkAsk.Checked = True Then

                            UpdatePartyStatus(ConverToEncode(CmbCompany.Text), ConverToEncode(lblPartyNameInbox.Text), "always", ipadd, 1, txtPort.Text)

                        End If

                        pnlVoucherInbox.Visible = False
                        BtPostVoucherInbox.Enabled = True
                        LvVoucherInbox.Focus()
                    End If
                Catch ex As Exception
                    ' The outer catch enables BtPostVoucherInbox again.
                    Label2.Text = ex.Message
                    Throw
                End Try
            End If

        Catch ex As Exception
            ' Only exceptions reaching this outer catch are logged, by appending to the per-user
            ' errorlog file. The inner catches pass their exceptions on to it.
            BtPostVoucherInbox.Enabled = True
            ' The log file is LocalFolder followed by the encoded user ID and errorlog.txt. Each
            ' message is appended directly after the word PostVoucher, with no separator.
            Dim sw As New System.IO.StreamWriter(LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
            sw.Write("PostVoucher" & ex.Message & vbNewLine)
            sw.Close()
        End Try
        Exit Function
    End Function

End Class
