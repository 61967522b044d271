' Posts one voucher, either out to a remote party over XMPP or from the inbox into the local
' accounting company through ObjConMod, and updates the form's controls as it goes. VchType
' "Remote" selects the outgoing path. Otherwise TypeOfVoucher picks Receipt, Payment or Journal.
' Each path reads the voucher from the first row of its detail list view and from the selected
' outbox or inbox row, posts or sends it, then removes that row and hides the detail panel. Errors
' in the incoming branches are shown and rethrown to one outer handler that appends them to a
' per-user error log.
Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.DataTable
Imports System.Data.DataRow
Imports System.Data.SQLite
Imports System.Xml.XPath
Imports System.Threading
Imports Microsoft.Office.Interop
Imports System.ServiceProcess
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Web.HttpUtility
Imports Newtonsoft.Json
Imports System.Windows.Forms
Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form
#Region " XMPP Related Code "

    ''' <summary>
    ''' Company, party, date, bank and narration are all read from form controls rather than from
    ''' arguments. The detail and selected list rows must exist, or the indexing throws and the
    ''' outer catch only logs it.
    ''' </summary>
    Private Function PostVoucher(VchType As String, Optional TypeOfVoucher As String = "") As Boolean
        Try
            Dim tmpMsg As String = ""
            Dim BankMasterID As String = ""
            ' An empty type falls back to Receipt, so a non-Remote call with no type posts an
            ' incoming receipt.
            If TypeOfVoucher = "" Then
                TypeOfVoucher = "Receipt"
            End If
            If VchType = "Remote" Then 'Outgoing Voucher
                BtPostVoucher.Enabled = True
                ' The entered date is kept on the label as yyyyMMdd, and later steps read it back
                ' from there for the status update and the display date.
                lblVDate.Text = Format(CDate(txtVdate.Text.ToString), "yyyyMMdd")
                Dim Vdate As String = lblVDate.Text
                BankMasterID = cmbBank.Text
                ' Reloads Guid and Name of the company's ledgers under Bank Accounts into dtBank.
                ' The combo's text is saved before and restored after, keeping the user's bank
                ' choice across the refresh.
                ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, tmpMsg, "", "", CInt(txtPort.Text), "")
                cmbBank.Text = BankMasterID
                ' Only a Remote post type sends anything; otherwise this branch ends after the
                ' bank refresh.
                If lblPostType.Text = "Remote" Then
                    Dim VoucherGuid As String = GUID.Text
                    ' The party's roster user ID becomes the local part of the receiving JID.
                    Dim PersonAlias As String = ObjConMod.GetRoasterUserID(lblPartyName.Text.Replace("&&", "&"), txtUserID.Text, ObjConMod.dtRoaster)
                    JidRecv = PersonAlias & "@" & Srvr
                    ' A numeric alias gets a readable notice: HTML text, URL-encoded into the
                    ' JSON, plus the party's balance. Any other alias gets the full voucher as
                    ' JSON, encrypted with ShKey.
                    If IsNumeric(PersonAlias) Then
                        outMessage = "{""msgid"":""" & VoucherGuid & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & PersonAlias & """,""vtype"":""message"",""message"":""" & System.Web.HttpUtility.UrlEncode("Dear <B>" & lblPartyName.Text & "</b>, your account has been debited with <b><i>" & dtCurrency.Rows(0).Item(0).ToString & " " & LvVoucherDetail.Items(0).SubItems(1).Text.ToString & " </b></i> by <b>" & CmbCompany.Text & "</b> on " & Format(CDate(txtVdate.Text.ToString), "dd-MMM-yyyy") & ", Payment By : " & LvVoucherDetail.Items(0).Text.ToString & " Ref/Chq No. " & LvVoucherDetail.Items(0).SubItems(5).Text.ToString & "<br><br>Narration : " & IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text)) & """,""balance"":""" & GetBalance(lblPartyName.Text.Replace("&&", "&")) & """,""fromuser"":""" & txtUserID.Text & """}"
                        ' Names over 10 characters are cut to 10; shorter ones are sent whole.
                        ObjConMod.SendNotification(lblCmpName.Text.Substring(0, IIf(lblCmpName.Text.Length > 10, 10, lblCmpName.Text.Length)) & "... Posted " & lblVoucherType.Text & " Voucher.", txtUserID.Text, PersonAlias, txtPwd.Text)
                    Else
                        ' Each value passes through JsonText before it is quoted. The first detail
                        ' row gives the amount in column 1, the parent in 3, transfer-by in 4, the
                        ' cheque number in 5 and the cheque date in 6.
                        outMessage = "{""msgid"":""" & VoucherGuid & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & JsonText(ListView2.SelectedItems(0).SubItems(10).Text) & """,""vtype"":""" & JsonText(lblVoucherType.Text) & """,""vdate"":""" & JsonText(lblVDate.Text) & """,""eledger"":""" & JsonText(LvVoucherDetail.Items(0).Text.ToString) & """,""parent"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(3).Text.ToString) & """,""transby"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(4).Text.ToString) & """,""chdate"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(6).Text.ToString) & """,""chno"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(5).Text.ToString) & """,""amount"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(1).Text.ToString) & """,""currency"":""" & JsonText(dtCurrency.Rows(0).Item(0).ToString) & """,""narration"":""" & JsonText(CStr(IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text))) & """,""fromuser"":""" & JsonText(txtUserID.Text) & """}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                    End If
                    Button1.Enabled = False
                    ' i is the outcome handed to the outbox row. It stays 1 unless the voucher
                    ' status update succeeds, when it becomes 2.
                    Dim i As Integer = 1
                    ' Sending needs both an authenticated XMPP session and a live connection.
                    ' Without them the function exits before the outbox row is added.
                    If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New agsXMPP.Jid(txtUserID.Text & UseSrvr), New agsXMPP.Jid(JidRecv), "Notification")
                        If chkAsk.Checked = True Then
                            ObjConMod.UpdatePartyStatus(ObjConMod.ConverToEncode(CmbCompany.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(lblPartyName.Text.Replace("&&", "&")), "always", ipadd, 0, txtPort.Text)
                        End If
                        ' After sending, the voucher is marked with status 2 by its master ID.
                        ' tmpMsg receives any message, which is appended to the success text.
                        If ObjConMod.UpdateVchStatus(ObjConMod.ConverToEncode(CmbCompany.Text.Replace("&&", "&")), lblVDate.Text, lblmasterid.Text, 2, ipadd, tmpMsg, txtNarration.Text, GUID.Text, ObjConMod.ConverToEncode(lblPartyName.Text.Replace("&&", "&")), "MASTERID") = True Then
                            i = 2
                            Label2.Text = "Posted Successfully. "
                            Label2.Text = Label2.Text + tmpMsg

                            ' The outbox row must still be selected, since its index is read to
                            ' remove it.
                            ListView2.Items.Remove(ListView2.Items(ListView2.SelectedItems(0).Index))
                            pnlVoucher.Visible = False
                            ListView2.Focus()
                        Else
                            Label2.Text = "Kindly Check and Retry."
                            pnlVoucher.Visible = False
                        End If
                    Else
                        Label2.Text = "Please Check Internet. "
                        Label2.Text = Label2.Text + tmpMsg
                        pnlVoucher.Visible = False
                        Exit Function
                    End If
                    Dim Vdt As String = lblVDate.Text
                    ' Rebuilds the display date from the yyyyMMdd label. Characters 6–7 are the
                    ' day, 4–5 are the month number that MonthName turns into a name, and 0–3 are
                    ' the year, giving day-MonthName-year.
                    Vdt = Vdt.Substring(6, 2) & "-" & MonthName(CInt(Val(Vdt.Substring(4, 2)))) & "-" & Vdt.Substring(0, 4)
                    ' Off the UI thread the row is queued through BeginInvoke, which returns
                    ' without waiting; otherwise it is added directly. Both calls pass the same
                    ' fourteen values.
                    If LvVoucherDetail.InvokeRequired Then
                        Dim d As New ListViewVoucherOutboxAddItem_Delegate(AddressOf ListViewVoucherOutboxAddItem)
                        LvVoucherDetailInbox.BeginInvoke(d, New Object() {VoucherGuid, lblPartyName.Text, lblVoucherType.Text, lblVDate.Text, LvVoucherDetail.Items(0).SubItems(1).Text.ToString, dtCurrency.Rows(0).Item(0).ToString, LvVoucherDetail.Items(0).Text.ToString, IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text), LvVoucherDetail.Items(0).SubItems(3).Text.ToString, LvVoucherDetail.Items(0).SubItems(4).Text.ToString, LvVoucherDetail.Items(0).SubItems(5).Text.ToString, LvVoucherDetail.Items(0).SubItems(6).Text.ToString, Vdt, i})
                    Else
                        ListViewVoucherOutboxAddItem(VoucherGuid, lblPartyName.Text, lblVoucherType.Text, lblVDate.Text, LvVoucherDetail.Items(0).SubItems(1).Text.ToString, dtCurrency.Rows(0).Item(0).ToString, LvVoucherDetail.Items(0).Text.ToString, IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text), LvVoucherDetail.Items(0).SubItems(3).Text.ToString, LvVoucherDetail.Items(0).SubItems(4).Text.ToString, LvVoucherDetail.Items(0).SubItems(5).Text.ToString, LvVoucherDetail.Items(0).SubItems(6).Text.ToString, Vdt, i)
                    End If
                    BtPostVoucher.Enabled = True
                    'Remote
                End If
            ElseIf TypeOfVoucher = "Receipt" Then 'Incoming Voucher if Receipt
                ' The inbox Post button stays disabled while posting, and every exit below,
                ' including the catch, turns it back on.
                BtPostVoucherInbox.Enabled = False
                Try
                    lblVDateInbox.Text = Format(CDate(txtVdateInbox.Text.ToString), "yyyyMMdd")
                    BankMasterID = cmbBankInbox.Text
                    ' Unlike the outgoing path, a failed bank refresh stops the post here.
                    If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, tmpMsg, "", "", CInt(txtPort.Text), "") = False Then
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If
                    cmbBankInbox.Text = BankMasterID
                    Dim ln, pr, tt, cd, ledgername As String
                    ' From the first inbox detail row, pr is the parent group (column 3), and ln,
                    ' tt and cd are columns 4, 5 and 6. All four are passed unchanged to the
                    ' posting call.
                    pr = LvVoucherDetailInbox.Items(0).SubItems(3).Text
                    ln = LvVoucherDetailInbox.Items(0).SubItems(4).Text
                    tt = LvVoucherDetailInbox.Items(0).SubItems(5).Text
                    cd = LvVoucherDetailInbox.Items(0).SubItems(6).Text
                    ledgername = LvVoucherDetailInbox.Items(0).Text
                    ' When the counter ledger's parent is Bank Accounts, the bank chosen in the
                    ' combo replaces it. A blank result is refused before anything is posted.
                    If pr = "Bank Accounts" Then
                        ledgername = cmbBankInbox.Text
                    End If
                    If Trim(ledgername) = "" Then
                        MsgBox("Please select your bank or enter bank name to create new bank account.")
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If
                    'Post Vocuher
                    If ObjConMod.PostCashReceiptVch(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "Sundry Creditors", "Receipt", txtIpAdd.Text & ":" & txtPort.Text, LvVoucherDetailInbox.Items(0).SubItems(1).Text, ObjConMod.ConverToEncode(ledgername), ObjConMod.ConverToEncode(pr), tmpMsg, lblVDateInbox.Text, GUIDInbox.Text, ObjConMod.ConverToEncode(txtNarrationInbox.Text), ln, tt, cd, "", "", "", "", "", "New Ref", "", "N", "0", "") = False Then
                        Label2.Text = tmpMsg
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If
                    Label2.Text = "Posted Successfully."

                    ' The inbox file is rewritten without this voucher. A line without a comma
                    ' throws, and by then the voucher is already posted.
                    ObjConMod.RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems.Item(0).Text)

                    ' The list row is removed only after the file entry, so if that removal
                    ' throws, the row stays on screen although the voucher is posted.
                    LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(0).Index))
                    ' With the ask box ticked, the party's status is set to always, passing 1 here
                    ' where the outgoing path passes 0.
                    If chkAsk.Checked = True Then
                        ObjConMod.UpdatePartyStatus(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "always", ipadd, 1, txtPort.Text)
                    End If
                    pnlVoucherInbox.Visible = False
                    BtPostVoucherInbox.Enabled = True
                    LvVoucherInbox.Focus()
                Catch ex As Exception
                    ' The outer catch logs it.
                    BtPostVoucherInbox.Enabled = True
                    ' The message is shown here because the outer catch only writes the log.
                    Label2.Text = ex.Message
                    Throw
                End Try
            ElseIf TypeOfVoucher = "Payment" Then 'Incoming Voucher if Payment
                ' Same steps as the receipt branch, except the party goes under Sundry Debtors and
                ' PostCashPaymentVch posts a Payment.
                BtPostVoucherInbox.Enabled = False
                Try
                    lblVDateInbox.Text = Format(CDate(txtVdateInbox.Text.ToString), "yyyyMMdd")
                    BankMasterID = cmbBankInbox.Text
                    If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, tmpMsg, "", "", CInt(txtPort.Text), "") = False Then
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If
                    cmbBankInbox.Text = BankMasterID
                    Dim ln, pr, tt, cd, Ledgername As String
                    pr = LvVoucherDetailInbox.Items(0).SubItems(3).Text
                    ln = LvVoucherDetailInbox.Items(0).SubItems(4).Text
                    tt = LvVoucherDetailInbox.Items(0).SubItems(5).Text
                    cd = LvVoucherDetailInbox.Items(0).SubItems(6).Text
                    Ledgername = LvVoucherDetailInbox.Items(0).Text
                    If pr = "Bank Accounts" Then
                        Ledgername = cmbBankInbox.Text
                    End If
                    If Trim(Ledgername) = "" Then
                        MsgBox("Please select your bank or enter bank name to create new bank account.")
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If
                    'Post Vocuher
                    If ObjConMod.PostCashPaymentVch(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "Sundry Debtors", "Payment", txtIpAdd.Text & ":" & txtPort.Text, LvVoucherDetailInbox.Items(0).SubItems(1).Text, ObjConMod.ConverToEncode(Ledgername), ObjConMod.ConverToEncode(pr), tmpMsg, lblVDateInbox.Text, GUIDInbox.Text, ObjConMod.ConverToEncode(txtNarrationInbox.Text), ln, tt, cd, "", "", "", "", "", "New Ref", "", "N", "0", "") = False Then
                        Label2.Text = tmpMsg
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If
                    Label2.Text = "Posted Successfully."
                    ObjConMod.RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems.Item(0).Text)
                    LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(0).Index))
                    If chkAsk.Checked = True Then
                        ObjConMod.UpdatePartyStatus(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "always", ipadd, 1, txtPort.Text)
                    End If
                    pnlVoucherInbox.Visible = False
                    BtPostVoucherInbox.Enabled = True
                    LvVoucherInbox.Focus()
                Catch ex As Exception
                    ' The outer catch logs it.
                    BtPostVoucherInbox.Enabled = True
                    Label2.Text = ex.Message
                    Throw
                End Try
            ElseIf TypeOfVoucher = "Journal" Then 'Incoming Voucher if Journal
                BtPostVoucherInbox.Enabled = False
                Try
                    ' Journal entries skip the bank refresh.
                    lblVDateInbox.Text = Format(CDate(txtVdateInbox.Text.ToString), "yyyyMMdd")
                    Dim ln, pr, tt, cd, ledgername As String
                    pr = LvVoucherDetailInbox.Items(0).SubItems(3).Text
                    ln = LvVoucherDetailInbox.Items(0).SubItems(4).Text
                    tt = LvVoucherDetailInbox.Items(0).SubItems(5).Text
                    cd = LvVoucherDetailInbox.Items(0).SubItems(6).Text
                    ' The ledger comes from column 6 of the selected inbox row, not from the
                    ' detail row.
                    ledgername = LvVoucherInbox.SelectedItems(0).SubItems(6).Text
                    If pr = "Bank Accounts" Then
                        ledgername = cmbBankInbox.Text
                    End If
                    ' The parent is checked for Bank Accounts first and then overwritten. Whatever
                    ' the incoming parent was, the journal is posted against Indirect Expenses.
                    pr = "Indirect Expenses"

                    If Trim(ledgername) = "" Then
                        MsgBox("Please select your bank or enter bank name to create new bank account.")
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If
                    'Post Vocuher
                    If ObjConMod.PostJournalVchInBusy(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "Sundry Debtors", "Journal", ipadd, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, ObjConMod.ConverToEncode(ledgername), ObjConMod.ConverToEncode(pr), tmpMsg, lblVDateInbox.Text, GUIDInbox.Text, ObjConMod.ConverToEncode(txtNarrationInbox.Text), ln, tt, cd, FIObj) = False Then
                        Label2.Text = tmpMsg
                        BtPostVoucherInbox.Enabled = True
                        Exit Function
                    End If
                    Label2.Text = "Posted Successfully."
                    ObjConMod.RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems.Item(0).Text)

                    ' Blocks the current thread for two seconds before the approval reply is built
                    ' and sent.
                    System.Threading.Thread.Sleep(2000)
                    ' The reply goes to the sender in column 16, with double quotes stripped, on
                    ' the same server domain.
                    JidRecv = LvVoucherInbox.SelectedItems.Item(0).SubItems(16).Text.Replace("""", "") & "@" & Srvr
                    ' The reply reuses the original message ID from the row text and reports
                    ' status Approved with the party's current balance. Unlike the outgoing
                    ' voucher, it is sent unencrypted.
                    outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems.Item(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""Approved"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & """,""fromuser"":""" & txtUserID.Text & """}"

                    ' When offline the reply is skipped without notice, although the journal is
                    ' already posted and its inbox entry removed.
                    If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                        xmpp.Send(New agsXMPP.protocol.client.Message(New agsXMPP.Jid(JidRecv), agsXMPP.protocol.client.MessageType.chat, outMessage))
                    End If
                    LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(0).Index))
                    If chkAsk.Checked = True Then
                        ' This branch uses the Busy variant of the party status update and passes
                        ' FIObj along.
                        ObjConMod.UpdatePartyStatusBusy(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameInbox.Text), "always", ipadd, 1, txtPort.Text, FIObj)
                    End If
                    pnlVoucherInbox.Visible = False
                    BtPostVoucherInbox.Enabled = True
                    LvVoucherInbox.Focus()
                Catch ex As Exception
                    ' The outer catch logs it.
                    BtPostVoucherInbox.Enabled = True
                    Label2.Text = ex.Message
                    Throw
                End Try
            End If
        Catch ex As Exception
            ' Every rethrown inner error ends here. The button is re-enabled, and "PostVoucher"
            ' plus the message is appended to errorlog.txt in the local folder, prefixed with the
            ' encoded user ID. The function then returns its default of False.
            BtPostVoucherInbox.Enabled = True
            Dim objWriter As New System.IO.StreamWriter(ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
            objWriter.Write("PostVoucher" & ex.Message & vbCrLf)
            objWriter.Close()
        End Try
    End Function

#End Region

End Class
