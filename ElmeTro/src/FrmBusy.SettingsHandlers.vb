' Event handlers for one form: accepting or rejecting partner requests, renaming a partner,
' changing the server address and mobile number, per-user voucher flags, ledger export and
' display, and item lookup in a sales grid. Each server change follows the same round trip: build
' a JSON request, encrypt it with ObjConMod.EncryptWithKey, send it to ObjConMod.ApiUrl through
' GetWebData, decrypt the reply and read its "response" token. Local state (dtRoaster,
' DtOnlineCompany, the company tree, the XMPP roster) changes only once that token reads OK. The
' form-level fields jsonString, p and xmpp are shared across handlers.
Imports agsXMPP.protocol.client
Imports agsXMPP.Collections
Imports agsXMPP
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports Microsoft.Win32
Imports FlexCell

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Accepts the partner request selected in LvNotification. Column 5 of the selected row holds
    ''' the partner id and column 1 the display name. Every step reads SelectedItems(0), so with
    ''' nothing selected the first such read throws and control drops to the Catch.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try
            If LvNotification.InvokeRequired Then
                Dim NameDelegate As New SetSelectedNotificationName_Delegate(AddressOf SetSelectedNotificationName)
                LvNotification.BeginInvoke(NameDelegate, lblCompanyName.Text)
            Else
                SetSelectedNotificationName(lblCompanyName.Text)
            End If
            ' Only friendname goes through JsonConvert.ToString, which adds its own surrounding
            ' quotes and escapes quotes and backslashes in the typed name. That is why no literal
            ' quotes are written around it here. The other values are inserted as they stand.
            jsonString = "{""reqtype"":""addfriend"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & """,""friendname"":" & Newtonsoft.Json.JsonConvert.ToString(lblCompanyName.Text) & "}"

            Dim reps As String
            Dim SendDtring As String
            SendDtring = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim jsonObject = JObject.Parse(ObjConMod.DecryptWithKey(SendDtring, "YOUR_ENCRYPTION_KEY"))
            ' The reply must decrypt to JSON with a "response" member. Otherwise Parse or the
            ' ToString on a missing token throws, and the Catch shows the internet message.
            reps = jsonObject.SelectToken("response").ToString

            ' Trim('"'c) removes any quotes around the token text, so "ok", "OK" and a quoted "OK"
            ' all pass. VB's And evaluates all three operands, so IsInternetOn and Authenticated
            ' are checked even when the reply is not OK.
            If reps.Trim(""""c).ToUpper = "OK" And ObjConMod.IsInternetOn() And xmpp.Authenticated = True Then
                ' The shared presence p is reused twice. First, subscribed grants the partner's
                ' request to see our presence. Then subscribe asks to see theirs, which makes the
                ' subscription two-way. Each send is followed by our current presence.
                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.subscribed
                xmpp.Send(p)
                xmpp.SendMyPresence()

                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.subscribe
                xmpp.Send(p)
                xmpp.SendMyPresence()

                Dim drRastor As DataRow
                ' Adds a roster row only when none exists for this CompanyID and LedgerID pair.
                ' Accepting the same partner twice therefore adds no duplicate row or tree node.
                Dim DrFilter() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & "'")
                If DrFilter.Length = 0 Then
                    drRastor = ObjConMod.dtRoaster.NewRow
                    drRastor.Item(0) = LvNotification.SelectedItems(0).SubItems(5).Text.ToLower
                    drRastor.Item(1) = txtUserID.Text
                    drRastor.Item(2) = LvNotification.SelectedItems(0).SubItems(1).Text.ToLower
                    drRastor.item(3) = ""
                    ObjConMod.dtRoaster.Rows.Add(drRastor)
                    ObjConMod.AdRoasterTreeView(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower, LvNotification.SelectedItems(0).SubItems(1).Text, txtUserID.Text)
                End If


                ' BareJidComparer matches on the bare JID, ignoring the resource. Presence and
                ' messages from any resource of the partner then reach PresenceCallback and
                ' MessageCallBack.
                xmpp.PresenceGrabber.Add(New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr), New BareJidComparer, New PresenceCB(AddressOf PresenceCallback), Nothing)
                xmpp.MesagageGrabber.Add(New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr), New BareJidComparer, New MessageCB(AddressOf MessageCallBack), Nothing)

                MsgBox("You have successfully connected " & LvNotification.SelectedItems(0).SubItems(1).Text & " as your ElmeTro Partner.")

                ' The list row is removed last because every earlier step, including this file
                ' cleanup, works on the still-selected item.
                RemoveSelectedNotificationFromFile()

                LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            End If
        Catch ex As Exception
            Label2.Text = "Please Check Internet."
        End Try

    End Sub

    ''' <summary>
    ''' Rejects the selected request by sending unsubscribed to the partner. Nothing is added to the
    ''' roster. The notification is removed from the file and the list exactly as on accept.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try


            If xmpp.Authenticated = True And ObjConMod.IsInternetOn() Then


                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.unsubscribed
                xmpp.Send(p)
                xmpp.SendMyPresence()
                MsgBox("You have rejected request of " & LvNotification.SelectedItems(0).SubItems(1).Text & " to add as your ElmeTro Partner.")

                RemoveSelectedNotificationFromFile()

                LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            Else
                MsgBox("Please check Internet.")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Dismisses the alert without answering, leaving the notification in the list.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        LvNotification.Enabled = True
        pnlAlert.Visible = False
    End Sub

    ''' <summary>
    ''' Two-stage rename. The first call unlocks lblCompanyName and disables Button1. A later call
    ''' saves only when Button1 reads "Save", and only an OK reply updates the tree, the roster
    ''' table and the button text.
    ''' </summary>
    Private Sub btEditName_Click(sender As Object, e As EventArgs)
        If lblCompanyName.Enabled = False Then
            lblCompanyName.Enabled = True
            Button1.Enabled = False
        Else
            If Button1.Text = "Save" Then
                Dim fndrName As String = LvNotification.SelectedItems(0).SubItems(5).Text.ToLower
                jsonString = "{""reqtype"":""updatefriendname"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & fndrName & """,""friendname"":" & Newtonsoft.Json.JsonConvert.ToString(lblCompanyName.Text) & "}"

                Dim reps As String
                Dim SendDtring As String
                SendDtring = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
                Dim jsonObject = JObject.Parse(ObjConMod.DecryptWithKey(SendDtring, "YOUR_ENCRYPTION_KEY"))
                reps = jsonObject.SelectToken("response").ToString
                If reps.Trim(""""c).ToUpper = "OK" Then
                    ' Tree nodes are keyed as userID#partnerId, and Find searches all levels.
                    Dim SrchNd As String = txtUserID.Text & "#" & fndrName
                    Dim FndrNde() = MainMDIForm.TvCompany.Nodes.Find(SrchNd, True)
                    If FndrNde.Length > 0 Then
                        ' The node is reached from the first root through its parent's index. This
                        ' expects the partner node to sit two levels below root 0.
                        MainMDIForm.TvCompany.Nodes.Item(0).Nodes.Item(FndrNde(0).Parent.Index).Nodes.Item(FndrNde(0).Index).Text = lblCompanyName.Text
                    End If
                    Dim DrFilter() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & fndrName & "'")
                    If DrFilter.Length > 0 Then
                        ObjConMod.dtRoaster.Rows(ObjConMod.dtRoaster.Rows.IndexOf(DrFilter(0)))("LedgerName") = lblCompanyName.Text
                    End If
                    MsgBox("Updated Successfully")
                    Button1.Text = "Edit Name"

                    lblCompanyName.Enabled = False
                End If
            End If
        End If

    End Sub

    Private Sub TxtMobileNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMobileNo.KeyPress
        ' Backspace (code 8) is always let through. Any other key is accepted only if it is an
        ' ASCII digit 0–9 (codes 48–57), so letters, spaces and '+' are swallowed.
        If Not Asc(e.KeyChar) = 8 Then
            ' Ensure that you input only numbers
            If Asc(e.KeyChar) >= 48 And Asc(e.KeyChar) <= 57 Then
                e.Handled = False
            Else
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the server panel prefilled with the current address, port and company. The button
    ''' label goes back to "Test", so a new connection test is needed.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        PnlUpdateServer.Visible = True
        txtNewIp.Text = txtIpAdd.Text
        txtNewPort.Text = txtPort.Text
        txtCompName.Text = CmbCompany.Text
        Button12.Text = "Test"
    End Sub

    ''' <summary>
    ''' Tests the new address and port by pulling the Company collection filtered on this company's
    ''' name. The test passes only if the call succeeds and returns at least one row, which then
    ''' enables the update button.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Dim DsObj As New DataTable("dtCompany")
        Dim MyError As String = ""

        ' Labels show "&&" as a single "&", so the text is unescaped before encoding. For example
        ' "A && B" on screen is stored as "A & B".
        Dim Result As Boolean = ObjConMod.PullData("", "Company", txtNewIp.Text, "$Name,$CountryName,$StateName,$Address,$MobileNumbers,$PhoneNumbers,$Email,$BooksFrom", "$Name=""" & ObjConMod.ConverToEncode(lblCmpName.Text.Replace("&&", "&")) & """", DsObj, MyError, "", "", txtNewPort.Text, "")

        If Result = False Then
            MsgBox("Please check Busy. Busy and Company should be open.")
            Button12.Text = "Retry"
        Else
            If DsObj.Rows.Count = 0 Then
                MsgBox("Please check Busy. Busy and Company should be open.")
                Button12.Text = "Retry"
            Else
                btTallyServerUpdate.Enabled = True
                Button12.Text = "OK"

            End If
        End If
    End Sub

    ''' <summary>
    ''' Any keystroke in the address or port boxes resets the button label to "Test".
    ''' </summary>
    Private Sub txtNewIp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewIp.KeyPress
        Button12.Text = "Test"
    End Sub
    Private Sub txtNewPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewPort.KeyPress
        Button12.Text = "Test"
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        PnlUpdateServer.Visible = False
    End Sub

    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        PnlUpdateServer.Visible = False
    End Sub

    Private Sub btTallyServerUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btTallyServerUpdate.Click
        Try
            Dim reps As String
            Dim SendDtring As String
            ' The request carries the new IP with portno left empty. The port typed by the user is
            ' stored only in the local table.
            jsonString = "{""reqtype"":""updateserverip"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""ipadd"":""" & Trim(txtNewIp.Text) & """,""portno"":""""}"
            SendDtring = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim jsonObject = JObject.Parse(ObjConMod.DecryptWithKey(SendDtring, "YOUR_ENCRYPTION_KEY"))
            reps = jsonObject.SelectToken("response").ToString
            If reps.Trim(""""c).ToUpper = "OK" Then
                ' The matching company row is updated locally only after the server replies OK.
                Dim drfindr = ObjConMod.DtOnlineCompany.Select("UserID='" & EscapeFilterValue(txtUserID.Text) & "'")
                If drfindr.Length > 0 Then
                    ObjConMod.DtOnlineCompany.Rows(ObjConMod.DtOnlineCompany.Rows.IndexOf(drfindr(0))).Item("IpAdd") = txtNewIp.Text

                    ' Val reads leading digits and Format(...,"0") writes a whole number. "9000"
                    ' stays "9000", "9000x" becomes "9000", and an empty box becomes "0".
                    ObjConMod.DtOnlineCompany.Rows(ObjConMod.DtOnlineCompany.Rows.IndexOf(drfindr(0))).Item("PortNo") = Format(Val(txtNewPort.Text), "0")
                    txtIpAdd.Text = txtNewIp.Text
                    txtPort.Text = txtNewPort.Text
                End If
                FIObj = Nothing

                ipadd = Trim(txtNewIp.Text)
                MsgBox("Updated Successfully.")
                PnlUpdateServer.Visible = False
            Else
                MsgBox("Sorry! Failed to update. Please check input or check internet.")
            End If
        Catch ex As Exception
            MsgBox("Sorry! Failed to update. Please check input or check internet.")
        End Try

    End Sub

    ''' <summary>
    ''' Stores the flag per user as the string "True" or "False" under the value name userID &amp;
    ''' "fpv". The key at _RegPath must already exist, because OpenSubKey opens keys but does not
    ''' create them.
    ''' </summary>
    Private Sub ChkStopPaymentVoucher_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkStopPaymentVoucher.CheckedChanged
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)

        If ChkStopPaymentVoucher.Checked Then
            regKey.SetValue(txtUserID.Text & "fpv", "True")
        Else
            regKey.SetValue(txtUserID.Text & "fpv", "False")
        End If

    End Sub

    ''' <summary>
    ''' Same scheme as the payment flag, using the value name userID &amp; "fsv".
    ''' </summary>
    Private Sub chkStopSalesVoucher_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStopSalesVoucher.CheckedChanged
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)

        If chkStopSalesVoucher.Checked Then
            regKey.SetValue(txtUserID.Text & "fsv", "True")
        Else
            regKey.SetValue(txtUserID.Text & "fsv", "False")
        End If

    End Sub

    Private Sub LvSetting_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub

    Private Sub Button7_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        StartPartyBalanceRefresh()
    End Sub

    Private Sub ListView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListView1.KeyDown
        ' Ctrl+E must be pressed with Control as the only modifier. Export repeats while the user
        ' picks Retry and stops on success or Cancel. Enter opens the ledger.
        If e.KeyCode = Keys.E And e.Modifiers = Keys.Control Then
            While (ObjConMod.ExportToExcel(ListView1, Label2) = False)
                If (MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry) Then
                    Continue While
                End If
                Exit While
            End While
        ElseIf e.KeyCode = Keys.Enter Then
            OpenLedger(sender, e)
        End If
    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        Try
            ' Val returns 0 for empty or non-numeric text, so such input is ignored silently. A
            ' number starting with "0" or a missing ISD code is refused the same way.
            If Val(TxtMobileNo.Text) = 0 Or cmbISDCode.Text = "" Or TxtMobileNo.Text.Trim.StartsWith("0") Then
                Exit Sub
            End If
            If MsgBox("Are you sure, you want to change Mobile No?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If
            ' The stored number is the ISD code text followed directly by the digits. For example,
            ' code "44" and number "7700" are sent as "447700".
            jsonString = "{""reqtype"":""updatemobileno"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requserid"":""" & txtUserID.Text & """,""mobileno"":""" & cmbISDCode.Text & TxtMobileNo.Text & """}"

            Dim reps As String
            Dim SendDtring As String
            SendDtring = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim jsonObject = JObject.Parse(ObjConMod.DecryptWithKey(SendDtring, "YOUR_ENCRYPTION_KEY"))
            reps = jsonObject.SelectToken("response").ToString
            If reps.Trim(""""c).ToUpper = "OK" Then
                MsgBox("Updated Successfully.")

            Else
                MsgBox("Sorry! Failed to update. Please check input or check internet.")
            End If
        Catch ex As Exception
            MsgBox("Sorry! Failed to update. Please check input or check internet.")
        End Try

    End Sub

    ''' <summary>
    ''' On a masked box, e.Cancel keeps focus in the control. An empty box is refused silently. A
    ''' value that fails the mask, or falls outside the accepted range, shows the message and
    ''' reselects the text.
    ''' </summary>
    Private Sub txtFrmLedgerDate_TypeValidationCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtFrmLedgerDate.TypeValidationCompleted
        Try
            If txtFrmLedgerDate.Text = "" Then
                e.Cancel = True
                Exit Sub
            End If
            If Not e.IsValidInput Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtFrmLedgerDate.Focus()
                txtFrmLedgerDate.SelectAll()
            Else
                Dim enteredDate As Date = CType(e.ReturnValue, Date) 'get entered date
                ' Accepted dates run from 1 Jan 2001 to 1 Jan 2099 inclusive. The button chosen
                ' is ignored.
                If enteredDate < CDate("01/01/2001") Or enteredDate > CDate("01/01/2099") Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtFrmLedgerDate.Focus()
                    txtFrmLedgerDate.SelectAll()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the same rules as the from-date box to the end of the ledger period.
    ''' </summary>
    Private Sub txtToLedgerDate_TypeValidationCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtToLedgerDate.TypeValidationCompleted
        Try
            If txtToLedgerDate.Text = "" Then
                e.Cancel = True
                Exit Sub
            End If
            If Not e.IsValidInput Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtToLedgerDate.Focus()
                txtToLedgerDate.SelectAll()
            Else
                Dim enteredDate As Date = CType(e.ReturnValue, Date) 'get entered date
                If enteredDate < CDate("01/01/2001") Or enteredDate > CDate("01/01/2099") Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtToLedgerDate.Focus()
                    txtToLedgerDate.SelectAll()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The company and ledger names are encoded, and both dates are re-formatted as yyyyMMdd, so a
    ''' dd/mm/yyyy entry becomes year, month and day digits with no separators. CDate parses the box
    ''' text using the current culture.
    ''' </summary>
    Private Sub BtLedgerDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtLedgerDisplay.Click
        Try
            Dim LedgerDetail As String
            Dim Lname As String = cmbLedgerName.Text.Trim
            LedgerDetail = ObjConMod.GetLedgerDetail(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(Lname), txtIpAdd.Text, txtPort.Text, Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd"), Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd"))
            ' An empty result shows nothing and leaves the period panel open. Otherwise the HTML
            ' is shown in a borderless report child that fills the MDI parent.
            If LedgerDetail <> "" Then

                Dim LedgerReport As New frmHTMLReport
                LedgerReport.MdiParent = Me.MdiParent
                LedgerReport.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                LedgerReport.Name = "wbMainHTML"
                LedgerReport.Dock = System.Windows.Forms.DockStyle.Fill
                LedgerReport.wbElmeTro.DocumentText = LedgerDetail
                LedgerReport.Show()
                pnlLedgerPeriod.Visible = False
            End If
        Catch ex As Exception
            MsgBox("Unable to show the ledger. Please check the dates or check internet.")
        End Try
    End Sub

    Private Sub Button18_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button18.Click
        pnlLedgerPeriod.Visible = False
    End Sub

    ''' <summary>
    ''' Runs when the active cell is in column 2, the item name. If column 3 of that row is empty,
    ''' the name is cleared and the cell locked. Otherwise the item is looked up in dtItems and its
    ''' third column is copied into column 4.
    ''' </summary>
    Private Sub LvVoucherDetailSalesInbox_CellChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.CellChangeEventArgs) Handles LvVoucherDetailSalesInbox.CellChange
        If LvVoucherDetailSalesInbox.ActiveCell.Col = 2 Then
            If LvVoucherDetailSalesInbox.Cell(e.Row, 3).Text = "" Then
                LvVoucherDetailSalesInbox.Cell(e.Row, 2).Text = ""
                LvVoucherDetailSalesInbox.Cell(e.Row, 2).Locked = True
            Else
                ' Single quotes are doubled for the Select filter, so an item named O'Neil matches
                ' as 'O''Neil'.
                Dim drItem() As DataRow = dtItems.Select("$Name='" & LvVoucherDetailSalesInbox.Cell(e.Row, 2).Text.Replace("'", "''") & "'")
                Try
                    ' With no matching item, drItem(0) throws and the exception is swallowed, so
                    ' column 4 keeps its previous text.
                    LvVoucherDetailSalesInbox.Cell(e.Row, 4).Text = drItem(0).Item(2).ToString
                Catch ex As Exception

                End Try

            End If

        End If
    End Sub

    ''' <summary>
    ''' Repeats the same rule when the user leaves the cell, covering edits made without a change
    ''' event. The check still uses ActiveCell.Col rather than the event's column.
    ''' </summary>
    Private Sub LvVoucherDetailSalesInbox_LeaveCell(ByVal Sender As Object, ByVal e As FlexCell.Grid.LeaveCellEventArgs) Handles LvVoucherDetailSalesInbox.LeaveCell
        If LvVoucherDetailSalesInbox.ActiveCell.Col = 2 Then
            If LvVoucherDetailSalesInbox.Cell(e.Row, 3).Text = "" Then
                LvVoucherDetailSalesInbox.Cell(e.Row, 2).Text = ""
                LvVoucherDetailSalesInbox.Cell(e.Row, 2).Locked = True
            Else
                Dim drItem() As DataRow = dtItems.Select("$Name='" & LvVoucherDetailSalesInbox.Cell(e.Row, 2).Text.Replace("'", "''") & "'")
                Try
                    LvVoucherDetailSalesInbox.Cell(e.Row, 4).Text = drItem(0).Item(2).ToString
                Catch ex As Exception

                End Try
            End If

        End If
    End Sub

End Class
