' Shows, posts or skips the voucher selected in the inbox list, loads the company and its bank
' ledgers from the accounting server, and adds trading partners as chat contacts. ShowVoucherInbox
' reads the chosen row's subitems by fixed column index and fills either the
' receipt/payment/journal panel or the sales/purchase panel. Depending on its Command argument, it
' then posts at once, skips, or opens the panel so a post button can act on what the panel holds.
' populateLV checks a partner ID against the roster table and the web API before AddContact sends
' either an XMPP subscribe or an encrypted addfriend request. LoadCompany binds both bank combo
' boxes to one dtBank table and shows the form once the company is found.
Imports System.IO
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports agsXMPP
Imports agsXMPP.protocol.client

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Row layout used below: Text is the GUID, subitem 1 is the party, 2 the type, 3 the date, 4
    ''' the amount, 7 the narration, 8 the ledger group, and 13 to 18 the journal amount and the
    ''' sales fields. Command "Post" posts straight away, "Del" skips, and any other value opens the
    ''' panel.
    ''' </summary>
    Private Sub ShowVoucherInbox(Optional ByVal Command As String = "")
        Try
            ' "Receipt" and "Payment" are matched case-sensitively, while the other three types
            ' are upper-cased first. A type matching none of them changes nothing. With no row
            ' selected, SelectedItems(0) throws and only the error log records it.
            If LvVoucherInbox.SelectedItems(0).SubItems(2).Text = "Receipt" Then
                BtPostVoucherInbox.Focus()
                lblPostTypeInbox.Text = "Local"
                ' The row text holds ampersands doubled, and they are collapsed to one before they
                ' are shown.
                lblPartyNameInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")
                GUIDInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeInbox.Text = "Receipt Voucher"
                lblVDateInbox.Text = "Date : "
                Dim vdt As String
                vdt = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                ' The stored date is eight characters: four for the year, two for the month, then
                ' two for the day. It is rebuilt as day, month name and year for CDate. A month
                ' outside 1 to 12 makes MonthName throw, which ends in the error log.
                txtVdateInbox.Text = CDate(vdt.Substring(6, 2).ToString() & MonthName(CInt(vdt.Substring(4, 2))) & vdt.Substring(0, 4))
                ' Off the UI thread, the detail row is queued with BeginInvoke and added later. On
                ' the UI thread, it is added directly before the narration is set.
                If LvVoucherDetail.InvokeRequired Then
                    Dim d As New ListViewPostItem_Delegate(AddressOf ListViewPostItem)
                    ' Val reads only the leading numeric part, and Math.Abs drops the sign. For
                    ' example, "-1500.50" becomes 1500.5, and text with no leading digits becomes
                    ' 0.
                    LvVoucherDetailInbox.BeginInvoke(d, New Object() {LvVoucherInbox.SelectedItems(0).SubItems(6).Text, Math.Abs(Val(LvVoucherInbox.SelectedItems(0).SubItems(4).Text)), LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text})
                Else
                    ListViewPostItem(LvVoucherInbox.SelectedItems(0).SubItems(6).Text, Math.Abs(Val(LvVoucherInbox.SelectedItems(0).SubItems(4).Text)), LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text)
                End If
                txtNarrationInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(7).Text
                ' The bank picker appears only when the ledger group is exactly "Bank Accounts".
                ' Otherwise it is hidden, so a choice left over from an earlier voucher is not
                ' shown.
                If LvVoucherInbox.SelectedItems(0).SubItems(8).Text = "Bank Accounts" Then
                    cmbBankInbox.Visible = True
                    lblBankInbox.Visible = True
                Else
                    cmbBankInbox.Visible = False
                    lblBankInbox.Visible = False
                End If
                ' The panel is filled before posting or skipping. This is because PostVoucher and
                ' SkipVoucher are called without the row's data and run after these fields are
                ' set.
                If Command = "Post" Then
                    PostVoucher("Local", "")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlVoucherInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(0).SubItems(2).Text = "Payment" Then
                ' Same steps as the receipt branch. The only differences are the title and the
                ' "Payment" name passed when posting.
                BtPostVoucherInbox.Focus()
                lblPostTypeInbox.Text = "Local"
                lblPartyNameInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")
                GUIDInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeInbox.Text = "Payment Voucher"
                lblVDateInbox.Text = "Date : "
                Dim vdt As String
                vdt = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                txtVdateInbox.Text = CDate(vdt.Substring(6, 2).ToString() & MonthName(CInt(vdt.Substring(4, 2))) & vdt.Substring(0, 4))
                If LvVoucherDetail.InvokeRequired Then
                    Dim d As New ListViewPostItem_Delegate(AddressOf ListViewPostItem)
                    LvVoucherDetailInbox.BeginInvoke(d, New Object() {LvVoucherInbox.SelectedItems(0).SubItems(6).Text, Math.Abs(Val(LvVoucherInbox.SelectedItems(0).SubItems(4).Text)), LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text})
                Else
                    ListViewPostItem(LvVoucherInbox.SelectedItems(0).SubItems(6).Text, Math.Abs(Val(LvVoucherInbox.SelectedItems(0).SubItems(4).Text)), LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text)
                End If
                txtNarrationInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(7).Text
                If LvVoucherInbox.SelectedItems(0).SubItems(8).Text = "Bank Accounts" Then
                    cmbBankInbox.Visible = True
                    lblBankInbox.Visible = True
                Else
                    cmbBankInbox.Visible = False
                    lblBankInbox.Visible = False
                End If
                If Command = "Post" Then
                    PostVoucher("Local", "Payment")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlVoucherInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(0).SubItems(2).Text.ToUpper = "EXP" Then
                BtPostVoucherInbox.Focus()
                lblPostTypeInbox.Text = "Local"
                ' Journal ("EXP") rows take the amount from column 13 as raw text. Neither Val nor
                ' Math.Abs is applied, so any sign is passed on unchanged.
                Dim amount As String = LvVoucherInbox.SelectedItems(0).SubItems(13).Text
                lblPartyNameInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")
                GUIDInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeInbox.Text = "Journal Voucher"
                lblVDateInbox.Text = "Date : "
                Dim vdt As String
                vdt = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                txtVdateInbox.Text = CDate(vdt.Substring(6, 2).ToString() & MonthName(CInt(vdt.Substring(4, 2))) & vdt.Substring(0, 4))
                If LvVoucherDetail.InvokeRequired Then
                    Dim d As New ListViewPostItem_Delegate(AddressOf ListViewPostItem)
                    LvVoucherDetailInbox.BeginInvoke(d, New Object() {LvVoucherInbox.SelectedItems(0).SubItems(6).Text, amount, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text})
                Else
                    ListViewPostItem(LvVoucherInbox.SelectedItems(0).SubItems(6).Text, amount, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text)
                End If
                txtNarrationInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(7).Text
                If LvVoucherInbox.SelectedItems(0).SubItems(8).Text = "Bank Accounts" Then
                    cmbBankInbox.Visible = True
                    lblBankInbox.Visible = True
                Else
                    cmbBankInbox.Visible = False
                    lblBankInbox.Visible = False
                End If
                If Command = "Post" Then
                    PostVoucher("Local", "Journal")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlVoucherInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(0).SubItems(2).Text.ToUpper = "PURCHASE" Then
                ' Sales and purchase rows use the separate sales panel with its own labels. Its
                ' tax parent, item amount, batch and godown come from columns 14, 15, 17 and 18.
                BtPostVoucherSalesInbox.Focus()
                lblPostTypeSalesInbox.Text = "Local"
                lblPartyNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")
                GUIDSalesInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeSalesInbox.Text = "Purchase Voucher"
                lblTaxParentInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(14).Text
                lblItemAmountSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(15).Text
                lblBatchNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(17).Text
                lblGodownNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(18).Text
                lblVDateSalesInbox.Text = "Date : "
                Dim vdt As String
                vdt = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                txtVDateSalesInbox.Text = CDate(vdt.Substring(6, 2).ToString() & MonthName(CInt(vdt.Substring(4, 2))) & vdt.Substring(0, 4))
                ' The detail adder receives the row fields in the order 5, 6, 8, 9, 10, 13, 11,
                ' plus the net-amount and item-amount labels themselves.
                If LvVoucherDetailSales.InvokeRequired Then
                    Dim d As New ListViewSalesDetailInboxAddItem_Delegate(AddressOf ListViewSalesDetailInboxAddItem)
                    LvVoucherDetailInbox.BeginInvoke(d, New Object() {LvVoucherInbox.SelectedItems(0).SubItems(5).Text, LvVoucherInbox.SelectedItems(0).SubItems(6).Text, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox})
                Else
                    ListViewSalesDetailInboxAddItem(LvVoucherInbox.SelectedItems(0).SubItems(5).Text, LvVoucherInbox.SelectedItems(0).SubItems(6).Text, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox)
                End If
                txtNarrationSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(7).Text
                ' As in the other branches, "Post" and "Del" act on the fields just filled, and
                ' any other command only opens the sales panel.
                If Command = "Post" Then
                    PostSales("Local")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlSalesInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(0).SubItems(2).Text.ToUpper = "SALES" Then
                ' Filled the same way as the purchase branch, apart from the title text and the
                ' posting call.
                BtPostVoucherSalesInbox.Focus()
                lblPostTypeSalesInbox.Text = "Local"
                lblPartyNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")
                GUIDSalesInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeSalesInbox.Text = "Sales Voucher"
                lblTaxParentInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(14).Text
                lblItemAmountSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(15).Text
                lblBatchNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(17).Text
                lblGodownNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(18).Text
                lblVDateSalesInbox.Text = "Date : "
                Dim vdt As String
                vdt = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                txtVDateSalesInbox.Text = CDate(vdt.Substring(6, 2).ToString() & MonthName(CInt(vdt.Substring(4, 2))) & vdt.Substring(0, 4))
                If LvVoucherDetailSales.InvokeRequired Then
                    Dim d As New ListViewSalesDetailInboxAddItem_Delegate(AddressOf ListViewSalesDetailInboxAddItem)
                    LvVoucherDetailInbox.BeginInvoke(d, New Object() {LvVoucherInbox.SelectedItems(0).SubItems(5).Text, LvVoucherInbox.SelectedItems(0).SubItems(6).Text, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox})
                Else
                    ListViewSalesDetailInboxAddItem(LvVoucherInbox.SelectedItems(0).SubItems(5).Text, LvVoucherInbox.SelectedItems(0).SubItems(6).Text, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox)
                End If
                txtNarrationSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(7).Text
                If Command = "Post" Then
                    PostPurchase("Local")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlSalesInbox.Visible = True
                End If
            End If
        Catch ex As Exception
            ' Each failure appends "VoucherInbox" and the exception message to a per-user log file
            ' in the local folder. The file name is the user ID followed by "errorlog.txt".
            Dim errfs As StreamWriter
            errfs = New StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            errfs.Write("VoucherInbox" & ex.Message & vbCrLf)
            errfs.Close()
        End Try

    End Sub

    ''' <summary>
    ''' A double-click passes an empty command, so the voucher is only opened in its panel.
    ''' </summary>
    Private Sub LvVoucherInbox_DoubleClick(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles LvVoucherInbox.DoubleClick
        ShowVoucherInbox("")
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Button5.Click
        LoadCompany()
    End Sub
    ''' <summary>
    ''' Loops until the named company is found, then binds both bank combos and shows the form.
    ''' There is no retry limit.
    ''' </summary>
    Private Function LoadCompany() As String
        Try
            ' ipadd is set once, before the retry label. Changing txtIpAdd during the loop has no
            ' effect.
            ipadd = txtIpAdd.Text
Start:
            Dim errstr As String = ""
            ' Or evaluates both operands, so the ledger pull runs even when the company pull
            ' fails. Both pulls write their error text into the same errstr. Bank ledgers are
            ' those whose Parent is 'Bank Accounts'.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Company", ipadd, "$Guid,$Name", "$Name=""" & ObjConMod.ConverToEncode(CmbCompany.Text) & """", dtCompany, errstr, "", "", CInt(txtPort.Text)) = False Or _
               ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, errstr, "", "", CInt(txtPort.Text)) = False Then
                Label2.Text = errstr & "! Retying.."
                ' The 60-second wait runs on the calling thread before retrying both pulls.
                Thread.Sleep(60000)
                GoTo Start
            End If


            ' A successful pull that finds no matching company waits 5 seconds and tries again,
            ' rather than reporting an error.
            If dtCompany.Rows.Count > 0 Then
                ' Both combos share the same dtBank table, so they list the same ledgers with the
                ' GUID as the value.
                cmbBank.DataSource = dtBank
                cmbBank.DisplayMember = "$Name"
                cmbBank.ValueMember = "$Guid"
                cmbBankInbox.DataSource = dtBank
                cmbBankInbox.DisplayMember = "$Name"
                cmbBankInbox.ValueMember = "$Guid"
                Me.Show()
            Else
                Thread.Sleep(5000)
                GoTo Start
            End If

        Catch ex As Exception
            Label2.Text = ex.Message
        End Try
        ' This always returns an empty string. A non-numeric port or any other exception ends the
        ' loop with its message in Label2, without showing the form.
        Return ""
    End Function

    ''' <summary>
    ''' A non-numeric ID is treated as a chat account and subscribed to directly. A numeric ID, such
    ''' as a plus-prefixed phone number from populateLV, goes through the web API's addfriend
    ''' request.
    ''' </summary>
    Public Function AddContact(accid As String, Optional CmpName As String = "") As Boolean
        Dim bsucc As Boolean = False
        Try
            If Not IsNumeric(accid) Then
                ' Without an authenticated XMPP session, nothing is sent and False is returned.
                If xmpp.Authenticated Then
                    Dim pres As New Presence()
                    ' The full JID is the account ID with UseSrvr appended.
                    pres.To = New Jid(accid + UseSrvr)
                    pres.Type = PresenceType.subscribe
                    xmpp.Send(pres)
                    xmpp.SendMyPresence()
                    bsucc = True
                End If
            Else
                ' The request carries the login e-mail and password, this company's ID as
                ' requestid, and the partner ID as friendid. It is encrypted before sending, and
                ' the reply is decrypted before parsing.
                Dim add_user_json As String = "{""reqtype"":""addfriend"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & accid & """}"
                Dim addres As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(add_user_json, "ENCRYPTION_KEY_PLACEHOLDER"), ObjConMod.ApiUrl)
                Dim addd_user_d As JObject = JObject.Parse(ObjConMod.DecryptWithKey(addres, "ENCRYPTION_KEY_PLACEHOLDER"))
                Dim addd_response As String = addd_user_d.SelectToken("response").ToString
                ' ToString on a string token returns it with its JSON quotes, hence the quoted
                ' "OK". ToUpper makes the match ignore case.
                If addd_response.ToUpper = """OK""" Then
                    ObjConMod.AdRoasterTreeView(accid, CmpName, txtUserID.Text)

                    ' BareJidComparer matches stanzas from any resource of the partner, so
                    ' presence and messages reach the callbacks whatever client they use.
                    xmpp.PresenceGrabber.Add(New Jid(accid + UseSrvr), New agsXMPP.Collections.BareJidComparer(), AddressOf PresenceCallback, Nothing)
                    xmpp.MesagageGrabber.Add(New Jid(accid + UseSrvr), New agsXMPP.Collections.BareJidComparer(), AddressOf MessageCallBack, Nothing)

                    MsgBox("Added Successfully.")
                Else
                    MsgBox("Add Failed.")
                End If

            End If

        Catch ex As Exception

        End Try
        ' bsucc becomes True only after the subscribe presence is sent. Any exception is swallowed
        ' and returns False.
        Return bsucc
    End Function

    Private Sub btVerify_Click(sender As Object, e As EventArgs) Handles btVerify.Click

        ' IDs are lower-cased before lookup, so roster comparisons see lower-case text.
        populateLV(txtAccID.Text.ToLower)
    End Sub

    Private Sub cmbStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStatus.SelectedIndexChanged
        ' The selected status text is assigned to p.Status as soon as the choice changes.
        p.Status = cmbStatus.Text
    End Sub

    Private Sub txtPostLater_Click(sender As Object, e As EventArgs) Handles txtPostLater.Click
        ' Hides the voucher panel without posting, so the voucher stays pending.
        pnlVoucher.Visible = False

    End Sub

    Private Sub BtPostVoucherInbox_Click(ByVal sender As System.Object, _
             ByVal e As System.EventArgs) Handles BtPostVoucherInbox.Click
        ' The panel title ("Receipt Voucher", "Payment Voucher", "Journal Voucher") names the
        ' posting.
        PostVoucher("Local", lblVoucherTypeInbox.Text.Replace(" Voucher", ""))
    End Sub

    Private Sub Button2_Click_1(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Button2.Click
        ' Closes the inbox voucher panel without posting or skipping.
        pnlVoucherInbox.Visible = False
    End Sub

    Private Sub BtPostVoucher_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtPostVoucher.Click
        ' Posts the voucher in the main panel as "Remote", with no type name.
        PostVoucher("Remote", "")
    End Sub

    ''' <summary>
    ''' Validates a partner ID locally and with the server. It asks the user to confirm, then calls
    ''' AddContact, reporting each outcome by message box.
    ''' </summary>
    Private Sub populateLV(accid As String)
        Try
            ' IsNumeric accepts a leading sign, so "12345" becomes "+12345", while "+12345" is
            ' left as it is.
            If IsNumeric(accid) Then
                If Not accid.StartsWith("+") Then
                    accid = "+" + accid
                End If
            End If

            ' An empty ID, or this company's own ID, ends the check silently.
            If accid.Trim = "" Or txtUserID.Text.Trim = accid.Trim Then
                Exit Sub
            End If
            Dim resRow As DataRow()
            ' Single quotes are doubled so names containing an apostrophe do not break the
            ' DataTable.Select filter.
            resRow = ObjConMod.dtRoaster.Select("CompanyID='" + txtUserID.Text.Replace("'", "''") + "' and LedgerID='" + accid.Replace("'", "''") + "'")
            If resRow.Length > 0 Then
                ' Column 2 of the roster row supplies the name shown in the message.
                MsgBox(resRow(0)(2).ToString + " is already added in your connection list. Please try another ElmeTro ID.")
                Exit Sub
            End If

            ' Asks the server for the company name registered under the ID. The reply is decrypted
            ' and parsed like the addfriend reply.
            Dim json_string As String = "{""reqtype"":""companyname"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""code"":""" & accid & """}"
            Dim response As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(json_string, "ENCRYPTION_KEY_PLACEHOLDER"), ObjConMod.ApiUrl)
            Dim post_user_d As JObject = JObject.Parse(ObjConMod.DecryptWithKey(response, "ENCRYPTION_KEY_PLACEHOLDER"))
            Dim post_response As String = post_user_d.SelectToken("response").ToString
            Dim j As Integer = 0
            Dim resrows As DataRow()
            If post_response.ToUpper = """OK""" Then
                ' A second duplicate check, this time by the returned company name with its JSON
                ' quotes stripped. It catches a partner already in the roster under a different
                ' ID.
                resrows = ObjConMod.dtRoaster.Select("CompanyID='" + txtUserID.Text.Replace("'", "''") + "' and LedgerName='" + Replace(post_user_d.SelectToken("compname").ToString.Replace("""", ""), "'", "''") + "'")
                If resrows.Length > 0 Then
                    MsgBox(resrows(0)(2).ToString + " is already added in your connection list. Please try another ElmeTro ID.")
                    resrows = Nothing
                    Exit Sub
                End If
                ' Nothing is sent unless the user confirms. Choosing No only shows "Retry".
                If MsgBox("ElmeTro Partner Name : " & post_user_d.SelectToken("compname").ToString.Replace("""", "") & "." & vbCrLf & " Do you want to send connection request?", vbYesNo) = MsgBoxResult.Yes Then
                    ' The ID box is cleared only when AddContact returns True.
                    If AddContact(accid, post_user_d.SelectToken("compname").ToString.Replace("""", "")) Then
                        txtAccID.Text = ""
                    End If

                Else
                    MsgBox("Retry")
                End If
            Else

                ' The hint depends on whether the ID looked numeric: numeric IDs are asked for
                ' with a country code.
                If IsNumeric(accid) Then
                    MsgBox("Please enter mobile no with Country Code(eg. : +9198xxxxxxxxxx).")
                Else
                    MsgBox("Invalid ID. Please recheck ID and retry.")
                End If

                ' After a rejected ID, the verify button's caption changes to "Retry". Nothing
                ' here sets it back.
                btVerify.Text = "Retry"
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
