' Handles the form's partner-connection and voucher-panel events. Adding a partner goes through
' VerifyPartner, which checks the local roster table and asks the web API for the partner's
' company name, and then through AddContact, which sends an XMPP subscribe presence or registers
' the friend through the API and hooks presence and message callbacks for that JID. The voucher,
' inbox and sales panels all work on the selected ListView rows, the shared xmpp connection and
' the form fields JidRecv and outMessage. Delete buttons remove the selected row and can record a
' "never" party status, and inbox rejections or holds notify the sender over XMPP. Many handlers
' wrap their work in Try blocks that drop exceptions, so a missing selection or a failed request
' simply ends the action.
Imports agsXMPP
Imports agsXMPP.Xml
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.disco
Imports agsXMPP.Xml.Dom
Imports agsXMPP.Collections
Imports agsXMPP.protocol.extensions.offline
Imports agsXMPP.protocol.iq.roster
Imports System.Security.Cryptography
Imports System.IO
Imports System.Threading.Thread
Imports System.Net.Mail
Imports Newtonsoft.Json.Linq
Imports System.Data.SQLite
Imports Newtonsoft.Json

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The kind of ID picks the path. A non-numeric ID gets an XMPP subscribe presence, sent only
    ''' when the connection is authenticated. A numeric ID, which VerifyPartner has already prefixed
    ''' with "+", is registered through the web API. Only the XMPP path sets the result to True. The
    ''' API path reports its outcome by message box and returns False, so the caller leaves txtAccID
    ''' as it was.
    ''' </summary>
    Function AddContact(ByVal accid As String, Optional ByVal CmpName As String = "") As Boolean
        Dim sts As Boolean = False
        Try
            If IsNumeric(accid) = False Then
                If xmpp.Authenticated = True Then
                    Dim pres As New Presence
                    pres.To = New Jid(accid + UseSrvr)
                    pres.Type = PresenceType.subscribe
                    xmpp.Send(pres)
                    ' Re-sending our own presence after the subscribe request lets the new contact
                    ' see our current status.
                    xmpp.SendMyPresence()
                    sts = True
                End If
            Else
                ' The request is hand-built JSON that carries the account email and password, the
                ' current user ID and the friend ID. It is encrypted before sending, and the reply
                ' is decrypted before parsing.
                Dim myjsn As String = "{""reqtype"":""addfriend"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & accid & """}"
                Dim encMyJson As String = EncryptWithKey(myjsn, "YOUR_ENCRYPTION_KEY")
                Dim reply As String = GetWebData(encMyJson, ApiUrl)
                Dim objCbReply As JObject = JObject.Parse(DecryptWithKey(reply, "YOUR_ENCRYPTION_KEY"))
                Dim replystatus As String = objCbReply.SelectToken("response").ToString

                ' SelectToken(...).ToString can keep the JSON quotes, so they are trimmed before
                ' the case-insensitive "OK" test.
                If replystatus.Trim(""""c).ToUpper = "OK" Then
                    AdRoasterTreeView(accid, CmpName, txtUserID.Text)
                    ' BareJidComparer matches on the bare JID, so presence and message callbacks
                    ' fire for any resource the new friend connects from.
                    xmpp.PresenceGrabber.Add(New Jid(accid + UseSrvr), New BareJidComparer(), AddressOf PresenceCallback, Nothing)
                    xmpp.MesagageGrabber.Add(New Jid(accid + UseSrvr), New BareJidComparer(), AddressOf MessageCallBack, Nothing)
                    MsgBox("Added Successfully.")
                Else
                    MsgBox("Add Failed.")
                End If
            End If
        Catch ex As Exception

        End Try
        Return sts
    End Function

    Private Sub btVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btVerify.Click
        ' An empty box, or one still showing its hint text, only returns focus to the field.
        If txtAccID.Text = "" Or txtAccID.Text = "ElmeTroID or MobileNo" Then
            txtAccID.Focus()
        Else

            VerifyPartner(txtAccID.Text.ToLower)


        End If
    End Sub

    Private Sub VerifyPartner(ByVal accid As String)
        Try
            If IsNumeric(accid) = True Then
                ' IsNumeric accepts a leading sign, so a plain number gets "+" added. For example,
                ' "919812345678" becomes "+919812345678". AddContact still sees it as numeric and
                ' takes the API path.
                If accid.StartsWith("+") = False Then
                    accid = "+" + accid
                End If
            End If

            ' The user cannot connect to their own ID.
            If accid.Trim = "" Or txtUserID.Text.Trim = accid.Trim Then Exit Sub

            ' Single quotes are doubled so that IDs containing apostrophes stay valid inside the
            ' DataTable.Select filter expression.
            Dim check() As DataRow = dtRoaster.Select("CompanyID='" + txtUserID.Text.Replace("'", "''") + "' and LedgerID='" + accid.Replace("'", "''") + "'")
            If check.Length > 0 Then
                ' Column index 2 of the matching roster row supplies the name shown in the
                ' message.
                MsgBox(check(0).Item(2).ToString + " is already connected in your connection list. Please try another ElmeTro ID.")
                Exit Sub
            End If

            ' The "companyname" request resolves the ID to a partner name. A reply other than OK
            ' means the ID is unknown.
            Dim myjsn As String = "{""reqtype"":""companyname"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""code"":""" & accid & """}"
            Dim encMyJson As String = EncryptWithKey(myjsn, "YOUR_ENCRYPTION_KEY")
            Dim reply As String = GetWebData(encMyJson, ApiUrl)
            Dim objCbReply As JObject = JObject.Parse(DecryptWithKey(reply, "YOUR_ENCRYPTION_KEY"))
            Dim replystatus As String = objCbReply.SelectToken("response").ToString
            Dim acctype As Integer = 0
            If replystatus.Trim(""""c).ToUpper = "OK" Then
                ' A second duplicate check by company name catches a partner that is already
                ' connected under a different ID.
                Dim chkCmp() As DataRow = dtRoaster.Select("CompanyID='" + txtUserID.Text.Replace("'", "''") + "' and LedgerName='" + Replace(objCbReply.SelectToken("compname").ToString.Replace("""", ""), "'", "''") + "'")
                If chkCmp.Length > 0 Then
                    MsgBox(chkCmp(0).Item(2).ToString + " is already connected in your connection list. Please try another ElmeTro ID.")
                    chkCmp = Nothing
                    Exit Sub
                End If

                If MsgBox("ElmeTro Partner Name : " + objCbReply.SelectToken("compname").ToString.Replace("""", "") + "." + vbCrLf + " Do you want to send connection request?", MsgBoxStyle.YesNo) = vbYes Then

                    Dim sts As Boolean
                    sts = AddContact(accid, objCbReply.SelectToken("compname").ToString.Replace("""", ""))
                    If sts = True Then
                        txtAccID.Text = ""
                    End If
                Else
                    MsgBox("Retry")

                End If
            Else
                ' For numeric input, a failed lookup usually means the country code was missing,
                ' so that case gets its own hint.
                If IsNumeric(accid) = True Then
                    MsgBox("Please enter mobile no with Country Code(eg. : +9198xxxxxxxxxx).")
                Else
                    MsgBox("Invalid ID. Please recheck ID and retry.")
                End If
                btVerify.Text = "Retry"
            End If


        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStatus.SelectedIndexChanged
        p.Status = cmbStatus.Text
    End Sub

    Private Sub txtPostLater_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPostLater.Click
        Me.pnlVoucher.Visible = False
    End Sub

    Private Sub BtPostVoucherInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtPostVoucherInbox.Click
        Try
            ' The panel's type label ("Receipt Voucher", "Payment Voucher", "Journal Voucher")
            ' names the posting.
            PostVoucher("Local", lblVoucherTypeInbox.Text.Replace(" Voucher", ""), 0)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.pnlVoucherInbox.Visible = False
    End Sub

    Private Sub BtPostVoucher_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtPostVoucher.Click
        PostVoucher("Remote", "", 0)
    End Sub

    Private Sub txtVDelete_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVDelete.Click
        Try
            If lblPostType.Text = "Remote" Then
                ' SelectedItems(0) throws when nothing is selected, and the Catch then ends the
                ' click without changes. Only "Remote" posts are deleted here.
                Dim ind As Integer = ListView2.SelectedItems(0).Index
                ListView2.Items.Remove(ListView2.Items.Item(ind))
                If chkAsk.Checked Then
                    ' When chkAsk is ticked, the party is marked "never". The numeric code 0 here,
                    ' 2 for the voucher inbox and 3 for sales outbox deletes tell
                    ' UpdatePartyStatus which list the mark comes from.
                    UpdatePartyStatus(CmbCompany.Text, lblPartyName.Text, "never", ipadd, 0, txtPort.Text)
                End If
                Me.pnlVoucher.Visible = False
            Else

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ListView2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView2.SelectedIndexChanged

    End Sub

    Private Sub ListView1_ColumnWidthChanging(sender As Object, e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles ListView1.ColumnWidthChanging
        Try
            ' A zero-width column is hidden. Cancelling the drag and restoring width 0 keeps the
            ' user from pulling it open. The same pattern repeats for each ListView below.
            If ListView1.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = ListView1.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ListView2_ColumnWidthChanging(sender As Object, e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles ListView2.ColumnWidthChanging
        Try
            If ListView2.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = ListView2.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvVoucherOutbox_ColumnWidthChanging(sender As Object, e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles LvVoucherOutbox.ColumnWidthChanging
        Try
            If LvVoucherOutbox.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = LvVoucherOutbox.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvVoucherInbox_ColumnWidthChanging(sender As Object, e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles LvVoucherInbox.ColumnWidthChanging
        Try
            If LvVoucherInbox.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = LvVoucherInbox.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvVoucherDetail_ColumnWidthChanging(sender As Object, e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles LvVoucherDetail.ColumnWidthChanging
        Try
            If LvVoucherDetail.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = LvVoucherDetail.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvVoucherDetailInbox_ColumnWidthChanging(sender As Object, e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles LvVoucherDetailInbox.ColumnWidthChanging
        Try
            If LvVoucherDetailInbox.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = LvVoucherDetailInbox.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtVDeleteInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVDeleteInbox.Click
        Try
            If lblPostTypeInbox.Text = "Local" Then
                ' A rejection notice may need to reach the sender, so deleting is refused while
                ' XMPP is not authenticated.
                If xmpp.Authenticated = False Then
                    MsgBox("Please Check Internet")
                    Exit Sub
                End If
                ' The index and voucher ID are read before anything is removed, because removing
                ' the row clears the selection they come from.
                Dim index As Integer = LvVoucherInbox.SelectedItems.Item(0).Index
                Dim vid As String = LvVoucherInbox.SelectedItems.Item(0).Text
                Dim i As String = ""
                RemoveFromVoucherInbox(txtUserID.Text, ShKey, vid)

                ' Sub-item 16 of the inbox row holds the sender's ID, with quotes stripped, and
                ' JidRecv is built from it.
                JidRecv = LvVoucherInbox.SelectedItems.Item(0).SubItems(16).Text.Replace("""", "") + "@" + Srvr
                ' The "Not Approved" status, along with the party balance and txtRejectReason, is
                ' sent back only when the sender ID is numeric.
                If IsNumeric(LvVoucherInbox.SelectedItems.Item(0).SubItems(16).Text.Replace("""", "")) Then
                    outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems.Item(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""Not Approved"",""balance"":""" & GetBalance(Me.lblPartyNameInbox.Text) & """,""fromuser"":""" & txtUserID.Text & """,""reason"":""" & txtRejectReason.Text & """}"
                    SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text + UseSrvr), New Jid(JidRecv), "Notification")
                End If

                LvVoucherInbox.Items.Remove(LvVoucherInbox.Items.Item(index))
                If chkAsk.Checked Then
                    UpdatePartyStatus(CmbCompany.Text, lblPartyNameInbox.Text, "never", ipadd, 2, txtPort.Text)
                End If
                ' The reject panel and its reason text are reset so that the next rejection starts
                ' empty.
                PnlRejectStatus.Visible = False
                txtRejectReason.Text = ""
                Me.pnlVoucherInbox.Visible = False
            Else

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ListView2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListView2.KeyPress
        Try
            ' Character 13 is the carriage return that the Enter key produces.
            If e.KeyChar = Convert.ToChar(13) Then
                ShowVoucher(ListView2, False)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ListView2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ListView2.KeyDown
        Try
            If e.KeyCode = 13 Then
                ShowVoucher(ListView2, False)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvVoucherInbox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles LvVoucherInbox.KeyPress


    End Sub

    Private Sub LvVoucherInbox_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles LvVoucherInbox.KeyDown
        Try
            If e.KeyCode = 13 Then
                ' Enter opens only the first selected voucher. F2 posts each selected voucher,
                ' passing its position in the selection.
                ShowVoucherInbox("", 0)
                Exit Sub
            End If
            If e.KeyCode = Keys.F2 Then
                For i As Integer = 0 To LvVoucherInbox.SelectedItems.Count - 1
                    ShowVoucherInbox("Post", i)
                Next
                Exit Sub
            End If
            ' Delete asks once for confirmation and then skips every selected voucher.
            If e.KeyCode = Keys.Delete Then    'for skip function
                If MsgBox("Are you sure want to delete?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    For i As Integer = 0 To LvVoucherInbox.SelectedItems.Count - 1
                        SkipVoucher(True, i)
                    Next

                End If
                Exit Sub
            End If
            ' The test needs exactly Ctrl, so Ctrl+Shift+E does not export.
            If e.KeyCode = Keys.E And e.Modifiers = Keys.Control Then
                ' The loop calls ExportToExcel again after each Retry and stops when the export
                ' succeeds or the user picks Cancel.
                Do While ExportToExcel(LvVoucherInbox, Label2) = False
                    If MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry Then
                    Else
                        Exit Do
                    End If
                Loop
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtPostLaterInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPostLaterInbox.Click
        Try
            JidRecv = LvVoucherInbox.SelectedItems.Item(0).SubItems(16).Text.Replace("""", "") + "@" + Srvr
            ' The "On Hold" status and the current party balance tell the sender the voucher is
            ' held, not rejected.
            outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems.Item(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""On Hold"",""balance"":""" & GetBalance(Me.lblPartyNameInbox.Text) & """,""fromuser"":""" & txtUserID.Text & """}"

            ' The message goes out only when XMPP is authenticated and IsInternetOn reports a
            ' connection. Otherwise the hold is not announced.
            If xmpp.Authenticated = True And IsInternetOn() = True Then
                xmpp.Send(New Message(New Jid(JidRecv), MessageType.chat, outMessage))
            End If
        Catch ex As Exception

        End Try
        ' This line sits outside the Try block, so the panel closes even when the selection or the
        ' send fails.
        Me.pnlVoucherInbox.Visible = False

    End Sub

    Private Sub LvSalesOutBox_DoubleClick(sender As Object, e As System.EventArgs) Handles LvSalesOutBox.DoubleClick
        ShowInvoice(LvSalesOutBox, False, False)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Me.pnlSales.Visible = False
    End Sub

    Private Sub txtPostLaterSales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPostLaterSales.Click
        Me.pnlSales.Visible = False
    End Sub

    Private Sub txtVDeleteSales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVDeleteSales.Click
        Try
            ' Only "Remote" sales are removed from the outbox. Code 3 marks the status update as
            ' coming from the sales list.
            If lblPostTypeSales.Text = "Remote" Then
                Dim ind As Integer = LvSalesOutBox.SelectedItems(0).Index
                LvSalesOutBox.Items.Remove(LvSalesOutBox.Items.Item(ind))
                If chkAskSales.Checked Then
                    UpdatePartyStatus(CmbCompany.Text, lblPartyNameSales.Text, "never", ipadd, 3, txtPort.Text)
                End If
                Me.pnlSales.Visible = False
            Else

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtPostVoucherSales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtPostVoucherSales.Click
        ' The button is disabled before PostSales runs, so a second click cannot post the same
        ' sale twice.
        BtPostVoucherSales.Enabled = False
        PostSales("Remote", False, 0)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Me.pnlSalesInbox.Visible = False
    End Sub

    Private Sub txtVDeleteSalesInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVDeleteSalesInbox.Click
        ' Skips the first selected sales inbox entry. This is the same skip that the Delete key
        ' applies to each selected voucher in the inbox.
        SkipVoucher(True, 0)
    End Sub


End Class
