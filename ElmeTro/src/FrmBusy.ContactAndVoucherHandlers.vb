' Event handlers of the busy form for adding trading partners and for acting on vouchers and
' invoices shown in its outbox and inbox lists. A partner ID typed by the user goes through
' VerifyPartner. It normalises the ID, checks it against dtRoaster for duplicates, asks the web
' API for the company name and then hands the ID to AddContact, which sends either an XMPP
' subscribe or an encrypted addfriend request. Voucher and sales panels are opened from the list
' views and closed, posted, deferred or deleted by their buttons. Rejecting or deferring an inbox
' voucher also sends a JSON status message back to the sender over XMPP, built in the shared
' outMessage and JidRecv fields. Many handlers wrap their work in a Try with an empty Catch, so a
' missing selection or a failed send ends the handler without notice.
Imports Newtonsoft.Json.Linq
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports System.IO

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only from the XMPP branch, after the subscribe presence is sent. The numeric
    ''' branch reports success or failure by message box and leaves the result False, so the caller
    ''' clears txtAccID only for non-numeric IDs. Any exception, including a failed web call or an
    ''' unparsable reply, is swallowed and yields False.
    ''' </summary>
    Function AddContact(accid As String, Optional CmpName As String = "") As Boolean
        Dim AddCon As Boolean = False
        Try
            ' VerifyPartner turns numeric IDs into +-prefixed numbers, and IsNumeric still accepts
            ' a leading sign. Those IDs therefore go to the web API branch, while IDs containing
            ' letters go to XMPP.
            If Not IsNumeric(accid) Then
                ' When the client is not authenticated, nothing is sent and False is returned with
                ' no message.
                If xmpp.Authenticated = True Then
                    Dim pres As Presence = New Presence
                    pres.To = New Jid(accid & UseSrvr)
                    ' A subscribe presence asks the partner to accept. Sending our own presence
                    ' right after lets the partner see this user's current status.
                    pres.Type = agsXMPP.protocol.client.PresenceType.subscribe
                    xmpp.Send(pres)
                    xmpp.SendMyPresence()
                    AddCon = True
                End If
            Else
                ' The request JSON is built by string concatenation, so the credentials and IDs
                ' are inserted as they are. The requester is the company in txtUserID and the
                ' friend is the numeric ID.
                Dim obj As String = "{""reqtype"":""addfriend"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """" & ",""requestid"":""" & txtUserID.Text & """,""friendid"":""" & _
                               accid & """}"
                ' The request is encrypted before it is posted to ApiUrl, and the reply is
                ' decrypted before parsing. A reply that is not valid JSON throws, and the Catch
                ' swallows it.
                Dim response As String = GetWebData(EncryptWithKey(obj, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                Dim jResults As JObject = JObject.Parse(DecryptWithKey(response, "YOUR_ENCRYPTION_KEY"))
                Dim result As String = jResults.SelectToken("response").ToString
                ' ToString on a JSON string token keeps its quotes, so OK arrives wrapped in quote
                ' marks. Trimming the quote character and upper-casing lets ok, OK and a quoted
                ' "OK" all match.
                If result.Trim(""""c).ToUpper = "OK" Then
                    ' On success the partner is shown in the roster tree, and presence and message
                    ' callbacks are registered for its JID. The bare-JID comparer makes them fire
                    ' for stanzas from any resource of that JID.
                    AdRoasterTreeView(accid, CmpName, txtUserID.Text)
                    xmpp.PresenceGrabber.Add(New Jid(accid & UseSrvr), New agsXMPP.Collections.BareJidComparer, AddressOf PresenceCallback, Nothing)
                    xmpp.MesagageGrabber.Add(New Jid(accid & UseSrvr), New agsXMPP.Collections.BareJidComparer, AddressOf MessageCallBack, Nothing)
                    MsgBox("Added Successfully.", MsgBoxStyle.OkOnly)
                Else
                    MsgBox("Add Failed.", MsgBoxStyle.OkOnly)
                End If
            End If
        Catch ex As Exception

        End Try
        Return AddCon
    End Function

    Private Sub btVerify_Click(sender As Object, e As EventArgs) Handles btVerify.Click
        ' The second text is the box's prompt text, so an untouched box counts as empty and just
        ' regains focus.
        If txtAccID.Text = "" Or txtAccID.Text = "ElmeTroID or MobileNo" Then
            txtAccID.Focus()
            Return
        Else
            ' IDs are lower-cased before verification; mobile numbers are unaffected by this.
            VerifyPartner(txtAccID.Text.ToLower)
        End If
    End Sub

    Private Sub VerifyPartner(accid As String)
        Dim CompCount As Integer = 0
        Try
            ' A numeric entry becomes an international number; for example, 919812345678 becomes
            ' +919812345678. The duplicate check and the API lookup both receive this + form.
            If IsNumeric(accid) Then
                If Not accid.StartsWith("+") Then
                    accid = "+" & accid
                End If
            End If
            ' Blank input or the user's own ID ends the check silently, so a company cannot add
            ' itself.
            If accid.Trim = "" Or txtUserID.Text.Trim = accid.Trim Then
                Return
            End If
            ' First duplicate check: a roster row for this company whose LedgerID equals the typed
            ' ID. Values are escaped so that a quote in the input cannot break the Select filter,
            ' and column 2 of the matching row supplies the name shown.
            Dim drR() As DataRow = dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerID='" & EscapeFilterValue(accid) & "'")
            If drR.Length > 0 Then
                MsgBox(drR(0)(2).ToString & " is already connected in your connection list. Please try another ElmeTro ID.")
                Return
            End If


            Dim obj As String = "{""reqtype"":""companyname"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """" & ",""code"":""" & _
                                       accid & """}"
            Dim response As String = GetWebData(EncryptWithKey(obj, "YOUR_ENCRYPTION_KEY"), ApiUrl)
            Dim jResults As JObject = JObject.Parse(DecryptWithKey(response, "YOUR_ENCRYPTION_KEY"))
            Dim result As String = jResults.SelectToken("response").ToString
            CompCount = 0
            If result.Trim(""""c).ToUpper = "OK" Then
                ' Second duplicate check, made after the lookup and done by company name, because
                ' the same partner can already be in the roster under a different ID. The name
                ' token loses its JSON quotes before the comparison.
                Dim drR1() As DataRow = dtRoaster.Select("CompanyID='" & EscapeFilterValue(txtUserID.Text) & "' and LedgerName='" & EscapeFilterValue(jResults.SelectToken("compname").ToString.Replace("""", "")) & "'")
                If drR1.Length > 0 Then
                    MsgBox(drR1(0)(2).ToString & " is already connected in your connection list. Please try another ElmeTro ID.")
                    drR1 = Nothing
                    Return
                End If
                Dim AddCon As Boolean
                ' The user must confirm the looked-up partner name before any request is sent;
                ' answering No only shows a retry hint.
                If MsgBox("ElmeTro Partner Name : " & jResults.SelectToken("compname").ToString.Replace("""", "") & "." & vbCrLf & " Do you want to send connection request?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    AddCon = AddContact(accid, jResults.SelectToken("compname").ToString.Replace("""", ""))
                    ' Only a True result clears the entry box; AddContact decides when that
                    ' happens.
                    If AddCon = True Then txtAccID.Text = ""
                Else
                    MsgBox("Retry")
                End If
            Else
                ' Numeric entries get a country-code hint and other IDs an invalid-ID message. In
                ' both cases the button caption becomes Retry.
                If IsNumeric(accid) Then
                    MsgBox("Please enter mobile no with Country Code(eg. : +9198xxxxxxxxxx).")
                Else
                    MsgBox("Invalid ID. Please recheck ID and retry.")
                End If
                btVerify.Text = "Retry"
            End If

        Catch ex As Exception
            ' Network, decryption and parse failures all land here and are reported as a
            ' connection problem.
            MsgBox("Unable to verify ID. Please check your connection and retry.")
            btVerify.Text = "Retry"

        End Try
    End Sub

    Private Sub cmbStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStatus.SelectedIndexChanged
        p.Status = cmbStatus.Text
    End Sub

    Private Sub txtPostLater_Click(sender As Object, e As EventArgs) Handles txtPostLater.Click
        pnlVoucher.Visible = False
    End Sub

    Private Sub BtPostVoucherInbox_Click(sender As Object, e As EventArgs) Handles BtPostVoucherInbox.Click
        ' The panel's type label ("Receipt Voucher", "Payment Voucher", "Journal Voucher")
        ' names the posting.
        PostVoucher("Local", lblVoucherTypeInbox.Text.Replace(" Voucher", ""))
    End Sub

    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles Button2.Click
        pnlVoucherInbox.Visible = False
    End Sub

    Private Sub BtPostVoucher_Click(sender As Object, e As EventArgs) Handles BtPostVoucher.Click
        ' Outbox vouchers are posted as Remote with no type, whereas the inbox button passes Local
        ' and the type taken from its label.
        PostVoucher("Remote", "")
    End Sub

    Private Sub txtVDelete_Click_1(sender As Object, e As EventArgs) Handles txtVDelete.Click
        Try
            ' Delete acts only when the panel was opened for a Remote voucher. It removes the item
            ' from ListView2 only, and no message is sent.
            If lblPostType.Text = "Remote" Then
                Dim SNo As Integer = ListView2.SelectedItems(0).Index
                ListView2.Items.Remove(ListView2.Items(SNo))
                ' With chkAsk ticked, the party is marked never to be asked again; the numeric
                ' argument is passed on to UpdatePartyStatus as it is.
                If chkAsk.Checked = True Then UpdatePartyStatus(CmbCompany.Text, lblPartyName.Text, "never", ipadd, 0, txtPort.Text)
                pnlVoucher.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ListView2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView2.SelectedIndexChanged
    End Sub

    Private Sub ListView1_ColumnWidthChanging(sender As Object, e As ColumnWidthChangingEventArgs) Handles ListView1.ColumnWidthChanging
        Try
            ' Columns kept at width zero stay hidden. Cancelling the resize and pinning NewWidth
            ' to the current 0 stops a user from dragging such a column open, while visible
            ' columns resize normally.
            If (ListView1.Columns(e.ColumnIndex).Width = 0) Then
                e.Cancel = True
                e.NewWidth = ListView1.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ListView2_ColumnWidthChanging(sender As Object, e As ColumnWidthChangingEventArgs) Handles ListView2.ColumnWidthChanging
        Try
            If (ListView2.Columns(e.ColumnIndex).Width = 0) Then
                e.Cancel = True
                e.NewWidth = ListView2.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvVoucherOutbox_ColumnWidthChanging(sender As Object, e As ColumnWidthChangingEventArgs) Handles LvVoucherOutbox.ColumnWidthChanging
        Try
            If (LvVoucherOutbox.Columns(e.ColumnIndex).Width = 0) Then
                e.Cancel = True
                e.NewWidth = LvVoucherOutbox.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvVoucherInbox_ColumnWidthChanging(sender As Object, e As ColumnWidthChangingEventArgs) Handles LvVoucherInbox.ColumnWidthChanging
        Try
            If (LvVoucherInbox.Columns(e.ColumnIndex).Width = 0) Then
                e.Cancel = True
                e.NewWidth = LvVoucherInbox.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub LvVoucherDetail_ColumnWidthChanging(sender As Object, e As ColumnWidthChangingEventArgs) Handles LvVoucherDetail.ColumnWidthChanging
        Try
            If (LvVoucherDetail.Columns(e.ColumnIndex).Width = 0) Then
                e.Cancel = True
                e.NewWidth = LvVoucherDetail.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub LvVoucherDetailInbox_ColumnWidthChanging(sender As Object, e As ColumnWidthChangingEventArgs) Handles LvVoucherDetailInbox.ColumnWidthChanging
        Try
            If (LvVoucherDetailInbox.Columns(e.ColumnIndex).Width = 0) Then
                e.Cancel = True
                e.NewWidth = LvVoucherDetailInbox.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub txtVDeleteInbox_Click(sender As Object, e As EventArgs) Handles txtVDeleteInbox.Click
        Try

            ' Only a voucher opened from the inbox, marked Local, can be rejected here.
            If lblPostTypeInbox.Text = "Local" Then
                Dim SNo As Integer
                Dim SelectedItemText As String
                ' The index and text are captured first. The item is removed from the list only at
                ' the end, after its sender column has been read.
                SNo = LvVoucherInbox.SelectedItems(0).Index
                SelectedItemText = LvVoucherInbox.SelectedItems(0).Text
                Dim UpdatedItems As String = ""
                ' Every line for this voucher id is removed, not just the first one.
                RemoveFromVoucherInbox(txtUserID.Text, ShKey, SelectedItemText)
                ' Sub-item 16 holds the sender ID. With its quotes stripped and the server
                ' appended, it becomes the JID that receives the status.
                JidRecv = LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace("""", "") & "@" & Srvr
                ' Only senders with numeric IDs are told of the rejection. The message carries the
                ' voucher id, the status Not Approved, the party's current balance and this user's
                ' ID.
                If IsNumeric(LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace("""", "")) Then
                    Me.outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""Not Approved"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & _
                    """,""fromuser"":""" & txtUserID.Text & """}"
                    SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                End If
                LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(SNo))
                If chkAsk.Checked = True Then UpdatePartyStatus(CmbCompany.Text, lblPartyName.Text, "never", ipadd, 2, txtPort.Text)
                pnlVoucherInbox.Visible = False
            End If
        Catch ex As Exception


        End Try
    End Sub

    Private Sub ListView2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ListView2.KeyPress
        Try
            ' Enter reaches both this handler and ListView2_KeyDown, so ShowVoucher is called from
            ' each of them.
            If e.KeyChar = Convert.ToChar(Keys.Return) Then
                ShowVoucher(ListView2, False)
            End If
        Catch ex As Exception


        End Try
    End Sub

    Private Sub ListView2_KeyDown(sender As Object, e As KeyEventArgs) Handles ListView2.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                ShowVoucher(ListView2, False)
            End If
        Catch ex As Exception


        End Try
    End Sub

    Private Sub LvVoucherInbox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles LvVoucherInbox.KeyPress
    End Sub
    Private Sub LvVoucherInbox_KeyDown(sender As Object, e As KeyEventArgs) Handles LvVoucherInbox.KeyDown
        Try
            ' Enter shows the voucher and F2 shows it with Post. Delete removes the selection
            ' after confirmation, and Ctrl+E exports the list.
            If e.KeyCode = Keys.Enter Then
                ShowVoucherInbox("")
            ElseIf e.KeyCode = Keys.F2 Then
                ShowVoucherInbox("Post")
            ElseIf e.KeyCode = Keys.Delete Then
                If MsgBox("Are you sure want to delete?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    ' The count is read once. Each SkipVoucher call works on the first selected
                    ' item and removes it, so the selection shrinks and the next pass meets the
                    ' next item.
                    For i As Integer = 0 To LvVoucherInbox.SelectedItems.Count - 1
                        SkipVoucher(True, i)
                    Next
                End If
            ElseIf e.KeyCode = Keys.E AndAlso e.Modifiers = Keys.Control Then
                ' The export repeats until ExportToExcel returns True or the user picks Cancel;
                ' choosing Retry simply loops back.
                While ExportToExcel(LvVoucherInbox, Label2) = False
                    If MsgBox("Unable to export. Try again", vbRetryCancel, _Company) = vbRetry Then

                    Else
                        Exit While
                    End If
                End While


            End If
        Catch ex As Exception


        End Try
    End Sub

    Private Sub txtPostLaterInbox_Click(sender As Object, e As EventArgs) Handles txtPostLaterInbox.Click
        Try
            ' Deferring sends an On Hold status to the sender. Unlike a rejection, it goes to any
            ' sender ID, numeric or not, but only when XMPP is authenticated and the internet
            ' check passes.
            JidRecv = LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace("""", "") & "@" & Srvr
            Me.outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""On Hold"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & _
            """,""fromuser"":""" & txtUserID.Text & """}"
            If xmpp.Authenticated And IsInternetOn() Then
                xmpp.Send(New agsXMPP.protocol.client.Message(New Jid(JidRecv), agsXMPP.protocol.client.MessageType.chat, outMessage))
            End If
        Catch ex As Exception

        End Try
        ' This sits outside the Try, so the panel closes even when the send fails or no item is
        ' selected.
        pnlVoucherInbox.Visible = False
    End Sub

    Private Sub LvSalesOutBox_DoubleClick(sender As Object, e As EventArgs) Handles LvSalesOutBox.DoubleClick
        ShowInvoice(LvSalesOutBox, False, False)
    End Sub
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        pnlSales.Visible = False
    End Sub

    Private Sub txtPostLaterSales_Click(sender As Object, e As EventArgs) Handles txtPostLaterSales.Click
        pnlSales.Visible = False
    End Sub

    Private Sub txtVDeleteSales_Click(sender As Object, e As EventArgs) Handles txtVDeleteSales.Click
        Try
            If lblPostTypeSales.Text = "Remote" Then
                Dim SNo As Integer = LvSalesOutBox.SelectedItems(0).Index
                LvSalesOutBox.Items.Remove(LvSalesOutBox.Items(SNo))
                If chkAskSales.Checked = True Then UpdatePartyStatusBusy(CmbCompany.Text, lblPartyNameSales.Text, "never", ipadd, 3, txtPort.Text, FIObj)
                pnlSales.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtPostVoucherSales_Click(sender As Object, e As EventArgs) Handles BtPostVoucherSales.Click
        ' The button is disabled before posting so that a second click cannot start another post
        ' of the same invoice.
        BtPostVoucherSales.Enabled = False
        PostSales("Remote", False)
    End Sub


    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        pnlSalesInbox.Visible = False
    End Sub

    Private Sub txtVDeleteSalesInbox_Click(sender As Object, e As EventArgs) Handles txtVDeleteSalesInbox.Click
        ' Runs the shared inbox rejection with KeyEvent True; with KeyEvent False, SkipVoucher
        ' does nothing.
        SkipVoucher(True)
    End Sub

    ''' <summary>
    ''' Rejects the first selected item of LvVoucherInbox. It removes the item from the stored
    ''' inbox, tells a numeric sender it is Not Approved and, if chkAskSalesInbox is ticked, marks
    ''' the party never to be asked. It then drops the item from the list and closes the sales inbox
    ''' panel.
    ''' </summary>
    Private Sub SkipVoucher(Optional ByVal KeyEvent As Boolean = False, Optional ByVal ItemID As Integer = 0)
        Try
            If KeyEvent Then
                Dim SNo As Integer
                Dim SelectedItemText As String
                SNo = LvVoucherInbox.SelectedItems(0).Index
                SelectedItemText = LvVoucherInbox.SelectedItems(0).Text
                Dim UpdatedItems As String = ""
                RemoveFromVoucherInbox(txtUserID.Text, ShKey, SelectedItemText)
                JidRecv = LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace("""", "") & "@" & Srvr
                If IsNumeric(LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace("""", "")) Then
                    Me.outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""Not Approved"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & _
                    """,""fromuser"":""" & txtUserID.Text & """}"
                    SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                End If
                If chkAskSalesInbox.Checked = True Then UpdatePartyStatusBusy(CmbCompany.Text, lblPartyNameSalesInbox.Text, "never", ipadd, 3, txtPort.Text, FIObj)
                LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(SNo))
                pnlSalesInbox.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtPostLaterSalesInbox_Click(sender As Object, e As EventArgs) Handles txtPostLaterSalesInbox.Click
        pnlSalesInbox.Visible = False
    End Sub

    Private Sub BtPostVoucherSalesInbox_Click(sender As Object, e As EventArgs) Handles BtPostVoucherSalesInbox.Click
        ' An incoming sales voucher is posted through PostPurchase; any other type on this panel
        ' goes through PostSales as a Local post.
        If lblVoucherTypeSalesInbox.Text = "Sales Voucher" Then
            PostPurchase("Local")
        Else
            PostSales("Local", False)
        End If
    End Sub
    ''' <summary>
    ''' Single and double click both open the chat for the selected partner.
    ''' </summary>
    Private Sub LvFriendListMessage_Click(sender As Object, e As EventArgs) Handles LvFriendListMessage.Click
        OpenSelectedPartnerChat()
    End Sub

    Private Sub LvFriendListMessage_DoubleClick(sender As Object, e As EventArgs) Handles LvFriendListMessage.DoubleClick
        OpenSelectedPartnerChat()
    End Sub

End Class
