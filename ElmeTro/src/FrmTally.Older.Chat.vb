' Event handlers for the chat and partner-notification part of the form: composing outgoing
' messages, accepting or rejecting partner requests, renaming a partner, changing the server
' address and port, saving two voucher flags, and opening the ledger period panel. Accepting,
' renaming and the server update each build a JSON body with JsonText, encrypt it, send it to
' ApiUrl through GetWebData, decrypt the reply, and go on only if its "response" token matches the
' expected OK text. Accept and reject both act on the first selected LvNotification item, reading
' SubItems(1) as the name and SubItems(5) as the partner ID. Both then rewrite the user's
' notification.txt. The accept path needs LvNotification_MouseDoubleClick to have run first,
' because that handler fills lblCompanyName, shows pnlAlert and locks the list so the selection
' cannot change.
#Region "Imports"
Imports System.IO

Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.Collections
Imports System.Web
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel
#End Region

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ctrl+B toggles the selection between Bold and Regular only, so a mixed selection
    ''' (SelectionFont is Nothing) becomes Bold. Tab moves focus to the send button without
    ''' inserting a tab, and Ctrl+Enter sends. Any other key shows "typing...", which KeyUp changes
    ''' back to "Online".
    ''' </summary>
    Private Sub txtOutboxMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyDown
        ' Bold Shortcut CTRL+B
        If e.KeyCode = Keys.B AndAlso e.Modifiers = Keys.Control Then
            ' The test is equality with Regular, so a selection that is Italic, or Bold plus
            ' Italic, is set to Regular instead of Bold.
            If txtOutboxMessage.SelectionFont Is Nothing OrElse txtOutboxMessage.SelectionFont.Style = FontStyle.Regular Then
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, FontStyle.Bold)
            Else
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, FontStyle.Regular)
            End If
        ElseIf e.KeyCode = Keys.Tab Then
            cmbStatus.Text = "Online"
            e.SuppressKeyPress = True
            btSendMessage.Focus()
        ElseIf e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.Control Then
            e.SuppressKeyPress = True
            Call SendMessage()
        Else
            cmbStatus.Text = "typing..."
        End If
        ' Runs on every KeyDown, before the pressed key changes the text, so the result reflects
        ' the text as it stood before this keystroke. Text made only of line breaks and spaces
        ' counts as empty and disables sending.
        If Len(Trim(Replace(Replace(txtOutboxMessage.Text, vbCrLf, ""), vbLf, ""))) = 0 Then btSendMessage.Enabled = False Else btSendMessage.Enabled = True
    End Sub

    ''' <summary>
    ''' Key release always follows KeyDown, so "typing..." stays visible only while a key is held
    ''' down.
    ''' </summary>
    Private Sub txtOutboxMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyUp
        p.Show = ShowType.chat
        cmbStatus.Text = "Online"
    End Sub

    Private Sub txtOutboxMessage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtOutboxMessage.MouseDown
    End Sub

    Private Sub txtOutboxMessage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOutboxMessage.TextChanged
    End Sub

    Private Sub FrmQuery_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
    End Sub

    ''' <summary>
    ''' Reads pnlInboxMessage's width before setting it to zero, so the friend list takes over the
    ''' space the message panels had.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        pnlFriendList.Width = pnlInboxMessage.Width
        pnlInboxMessage.Width = 0
        pnlSendMessage.Width = 0
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        Call OpenLedger(sender, e)
    End Sub

    ''' <summary>
    ''' Shows the period panel with both dates filled in. Any parse or substring error is swallowed,
    ''' which leaves the panel visible with whatever text the boxes already held.
    ''' </summary>
    Private Sub OpenLedger(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            pnlLedgerPeriod.Visible = True
            txtFrmLedgerDate.ValidatingType = GetType(System.DateTime)
            txtToLedgerDate.ValidatingType = GetType(System.DateTime)
            ' Both labels are expected to hold yyyyMMdd text. The posting date is used only when
            ' its numeric value equals the books-from value; otherwise the books-from text is
            ' used.
            Dim StrFromDate As String = IIf(Val(lblPostFromDate.Text) = Val(lblBooksFromDate.Text), lblPostFromDate.Text, lblBooksFromDate.Text)
            Dim StrToDate As String
            ' The end date is always March 31 of the year after the current calendar year, built
            ' as the year number followed by "0331".
            StrToDate = (CInt(Val(Format(Date.Now, "yyyy"))) + 1) & "0331"
            ' Turns yyyyMMdd into day, month name and year, such as "31March" followed by the
            ' year, a form CDate accepts. A value shorter than 8 characters makes Substring throw,
            ' and the Catch below absorbs it.
            Dim strDate As String = StrFromDate.Substring(6, 2).ToString & MonthName(CInt(StrFromDate.Substring(4, 2))) & StrFromDate.Substring(0, 4)
            Dim strToDates As String = StrToDate.Substring(6, 2).ToString & MonthName(CInt(StrToDate.Substring(4, 2))) & StrToDate.Substring(0, 4)
            txtFrmLedgerDate.Text = CDate(strDate)
            txtToLedgerDate.Text = CDate(strToDates)
            ' Selecting the whole from-date lets the user overwrite it by typing straight away.
            txtFrmLedgerDate.Focus()
            txtFrmLedgerDate.SelectionStart = 0
            txtFrmLedgerDate.SelectionLength = txtFrmLedgerDate.Text.Length
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each user and party pair has its own history file, named from LocalFolder, the user ID,
    ''' lblSendToParty.Tag and "Message.txt". Opening it with append False truncates it. Nothing
    ''' happens if the file does not exist.
    ''' </summary>
    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        If MsgBox("Arr you sure want to clear message history?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim messageFile As String = LocalFolder & "\" & txtUserID.Text & lblSendToParty.Tag & "Message.txt"
            Dim strFeed As String = ""
            If File.Exists(messageFile) Then
                Dim writer As New StreamWriter(messageFile, False)
                writer.Write(strFeed)
                writer.Close()
                txtInboxMessage.Text = ""
            End If
        End If
    End Sub

    Private Sub txtAccID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccID.Click
        ' LightGray is what marks placeholder text, so a real entry in black is never cleared
        ' here.
        If txtAccID.ForeColor = Color.LightGray Then
            txtAccID.Text = ""
            txtAccID.ForeColor = Color.Black
        End If
    End Sub

    Private Sub txtAccID_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccID.GotFocus
        If txtAccID.ForeColor = Color.LightGray Then
            txtAccID.Text = ""
            txtAccID.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Restores the placeholder and its gray colour when the box is left blank. The Click and
    ''' GotFocus handlers test that colour, not the text.
    ''' </summary>
    Private Sub txtAccID_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccID.LostFocus
        If txtAccID.Text.Trim = "" Then
            txtAccID.Text = "Enter ElmeTroID or MobileNo"
            txtAccID.ForeColor = Color.LightGray
        End If
    End Sub

    ''' <summary>
    ''' Only items whose SubItems(3) holds the partner-request text open the confirmation panel.
    ''' Disabling the list keeps the selection fixed for Button9 and Button10, and all three panel
    ''' buttons enable it again.
    ''' </summary>
    Private Sub LvNotification_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LvNotification.MouseDoubleClick
        If LvNotification.SelectedItems.Count > 0 Then
            If LvNotification.SelectedItems(0).SubItems(3).Text = "Add ElmeTro Partner Request" Then
                pnlAlert.Visible = True
                ' Single quotes in the name are doubled so the DataTable.Select filter stays
                ' valid. This check matches on LedgerName, while the accept handler later checks
                ' LedgerID.
                Dim DrSearch() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerName='" & LvNotification.SelectedItems(0).SubItems(1).Text.Replace("'", "''") & "'")
                If DrSearch.Length > 0 Then
                    MsgBox(DrSearch(0).Item(2).ToString() & " is already added in your connection list. Please try another ElmeTro ID.")
                    DrSearch = Nothing
                    Exit Sub
                End If
                lblCompanyName.Text = LvNotification.SelectedItems(0).SubItems(1).Text
                LvNotification.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes into SubItems(1) of the first selected item and throws if nothing is selected.
    ''' </summary>
    Private Sub NameChange(ByVal StrStatus As String)
        Application.DoEvents()
        LvNotification.SelectedItems(0).SubItems(1).Text = StrStatus
    End Sub

    Private Sub Button9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try

            ' In the direct path the rename happens at once, so the SubItems(1) reads below
            ' (roster row, tree entry, message) see the edited name.
            If LvNotification.InvokeRequired Then
                Dim d As New NameChange_Delegate(AddressOf NameChange)
                LvNotification.BeginInvoke(d, New Object() {lblCompanyName.Text})
            Else
                Call NameChange(lblCompanyName.Text)
            End If
            ' The partner ID is lower-cased here and in every later use, so roster rows and JIDs
            ' built from it compare consistently.
            jsonString = "{""reqtype"":""addfriend"",""userid"":" & JsonText(GlobleEMail) & ",""passwd"":" & JsonText(GloblePass) & ",""requestid"":" & JsonText(txtUserID.Text) & ",""friendid"":" & JsonText(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower) & ",""friendname"":" & JsonText(lblCompanyName.Text) & "}"
            Dim Tresponse As String = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)
            Dim root As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(Tresponse, "YOUR_ENCRYPTION_KEY"))
            Dim hResArr As String = root.SelectToken("response").ToString()
            ' `And` evaluates all three conditions, so IsInternetOn runs even when the reply is
            ' not OK. If any condition fails, nothing further happens and no message is shown,
            ' even though the server may already have recorded the friend.
            If hResArr.ToUpper = """OK""" And IsInternetOn() = True And xmpp.Authenticated = True Then

                ' Sends subscribed, which approves the partner's request, then subscribe, which
                ' asks for theirs, each followed by the user's own presence. The JID is the
                ' lower-cased ID with UseSrvr appended.
                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.subscribed
                xmpp.Send(p)
                xmpp.SendMyPresence()

                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.subscribe
                xmpp.Send(p)
                xmpp.SendMyPresence()

                ' Adds a roster row only when none exists for this LedgerID. Columns are set by
                ' index: 0 is the partner ID, 1 the user ID, 2 the lower-cased name and 3 empty.
                ' The tree entry receives the name in its original case.
                Dim DrSearch() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & "'")
                If DrSearch.Length = 0 Then
                    Dim DrCompany As DataRow
                    DrCompany = dtRoaster.NewRow
                    DrCompany.Item(0) = LvNotification.SelectedItems(0).SubItems(5).Text.ToLower
                    DrCompany.Item(1) = txtUserID.Text
                    DrCompany.Item(2) = LvNotification.SelectedItems(0).SubItems(1).Text.ToLower()
                    DrCompany.Item(3) = ""
                    dtRoaster.Rows.Add(DrCompany)
                    AdRoasterTreeView(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower, LvNotification.SelectedItems(0).SubItems(1).Text, txtUserID.Text)
                End If

                ' Matching by bare JID means presence and messages from any resource of this
                ' contact reach the callbacks.
                xmpp.PresenceGrabber.Add(New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr), New BareJidComparer(), AddressOf PresenceCallback, Nothing)
                xmpp.MesagageGrabber.Add(New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr), New BareJidComparer(), AddressOf MessageCallBack, Nothing)
                MsgBox("You have successfully added " & LvNotification.SelectedItems(0).SubItems(1).Text & " as your ElmeTro Partner.")

                ' Keeps each non-blank line whose decrypted first ø-separated field differs from
                ' the selected item's text, ignoring case and double quotes. Kept lines are
                ' written back still encrypted, each preceded by a line break, so the rewritten
                ' file starts with an empty line and blank lines are dropped.
                Dim fileReader As String = LocalFolder & "\" & txtUserID.Text & "" & "notification.txt"
                If File.Exists(fileReader) Then
                    Dim strReader As String = ""
                    Using objReader As New StreamReader(fileReader)
                    Dim sLine As String = ""
                    Do While objReader.Peek <> -1
                        sLine = objReader.ReadLine()
                        If sLine.Trim <> "" Then
                            Dim strInput() As String = DecryptWithKey(sLine, ShKey).Split("ø")
                            If strInput(0).ToString.ToLower.Replace("""", "") <> LvNotification.SelectedItems(0).Text.ToLower.Replace("""", "") Then strReader += vbCrLf & sLine
                        End If
                    Loop
                    End Using

                    Dim writer As New StreamWriter(fileReader)
                    writer.Write(strReader)
                    writer.Close()
                End If

                ' Removing the item, re-enabling the list and hiding the panel happen only on
                ' success; after a failure the list stays disabled until Button11 is used.
                LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            End If
        Catch ex As Exception
            ' Every failure ends here and shows only this label text: network, decryption, a
            ' missing "response" token, or no selected item.
            Label2.Text = "Please Check Internet."
        End Try

    End Sub

    ''' <summary>
    ''' Rejecting sends an unsubscribe presence only. It makes no web API call and leaves dtRoaster
    ''' unchanged, but it applies the same notification-file cleanup as accepting.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try

            If xmpp.Authenticated = True And IsInternetOn() = True Then
                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.unsubscribe
                xmpp.Send(p)
                xmpp.SendMyPresence()
                MsgBox("You have rejected request of " + LvNotification.SelectedItems(0).SubItems(1).Text + " to add as your ElmeTro Partner.")

                Dim fileReader As String = LocalFolder & "\" & txtUserID.Text & "" & "notification.txt"
                If File.Exists(fileReader) Then
                    Dim objReader As New StreamReader(fileReader)
                    Dim sLine As String = ""
                    Dim strReader As String = ""
                    Do While objReader.Peek <> -1
                        sLine = objReader.ReadLine()
                        If sLine.Trim <> "" Then
                            Dim strInput() As String = DecryptWithKey(sLine, ShKey).Split("ø")
                            If strInput(0).ToString.ToLower.Replace("""", "") <> LvNotification.SelectedItems(0).Text.ToLower.Replace("""", "") Then strReader += vbCrLf & sLine
                        End If
                    Loop
                    ' The reader must be closed before the StreamWriter below opens the same file
                    ' for overwrite.
                    objReader.Close()

                    Dim writer As New StreamWriter(fileReader)
                    writer.Write(strReader)
                    writer.Close()
                End If

                LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            Else
                MsgBox("Please check Internet.")
            End If
        Catch ex As Exception
            MsgBox("Sorry! Failed to reject request. Please try again.")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the panel and unlocks the list without changing the notification or its file.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button11.Click
        LvNotification.Enabled = True
        pnlAlert.Visible = False
    End Sub

    ''' <summary>
    ''' Works in two stages. The first click makes lblCompanyName editable and disables Button1. A
    ''' later click saves only while Button1 reads "Save", and on success it renames the partner on
    ''' the server, in the tree and in dtRoaster.
    ''' </summary>
    Private Sub btEditName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lblCompanyName.Enabled = False Then
            lblCompanyName.Enabled = True
            Button1.Enabled = False
        Else
            If Button1.Text = "Save" Then
                Dim strSFrndId As String = LvNotification.SelectedItems(0).SubItems(5).Text.ToLower

                jsonString = "{""reqtype"":""updatefriendname"",""userid"":" & JsonText(GlobleEMail) & ",""passwd"":" & JsonText(GloblePass) & ",""requestid"":" & JsonText(txtUserID.Text) & ",""friendid"":" & JsonText(strSFrndId) & ",""friendname"":" & JsonText(lblCompanyName.Text) & "}"
                Dim Tresponse As String = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)
                Dim root As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(Tresponse, "YOUR_ENCRYPTION_KEY"))
                Dim hResArr As String = root.SelectToken("response").ToString()
                If hResArr.ToUpper = """OK""" Then
                    ' Tree nodes are keyed as user ID, "#", partner ID, and Find searches every
                    ' level.
                    Dim tvNodeKey As String = txtUserID.Text & "#" & strSFrndId
                    Dim nodes() As TreeNode = MainMDIForm.TvCompany.Nodes.Find(tvNodeKey, True)
                    If nodes.Length > 0 Then
                        ' The path is rebuilt from root node 0 using the found node's parent
                        ' index, so the node must sit two levels below the first root.
                        MainMDIForm.TvCompany.Nodes(0).Nodes(nodes(0).Parent.Index).Nodes(nodes(0).Index).Text = lblCompanyName.Text
                    End If
                    Dim DrSearch() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & strSFrndId & "'")
                    If DrSearch.Length > 0 Then
                        dtRoaster.Rows(dtRoaster.Rows.IndexOf(DrSearch(0)))("LedgerName") = lblCompanyName.Text
                    End If
                    MsgBox("Updated Successfully")
                    Button1.Text = "Edit Name"
                    lblCompanyName.Enabled = False
                End If
            End If

        End If
    End Sub

    Private Sub TxtMobileNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMobileNo.KeyPress
        ' Backspace (8) and ASCII digits 48 to 57 pass through, and every other character is
        ' discarded.
        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            Else : e.Handled = False
            End If
        End If
    End Sub

    Private Sub Button14_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button14.Click
        ' The update button starts disabled and is enabled only by a successful Test in Button12.
        PnlUpdateServer.Visible = True
        btTallyServerUpdate.Enabled = False
        txtNewIp.Text = txtIpAdd.Text
        txtNewPort.Text = txtPort.Text
        Button12.Text = "Test"
    End Sub

    ''' <summary>
    ''' Tests the new address by fetching this company's record through PullData. "&amp;&amp;" is
    ''' turned back into "&amp;" because the label doubles ampersands for display. A non-numeric
    ''' port becomes 0 through Val.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button12.Click
        Dim dtCompany As New DataTable("dtCompany")
        Dim ErrMsg As String = ""
        If PullData("", "Company", txtNewIp.Text, "$Name,$CountryName,$StateName,$Address,$MobileNumbers,$PhoneNumbers,$Email,$BooksFrom", "$Name=""" & ConverToEncode(lblCmpName.Text.Replace("&&", "&")) & """", dtCompany, ErrMsg, "", "", CInt(Val(txtNewPort.Text))) = False Then
            MsgBox("Please check tally. Tally and Company should be open.")
            Button12.Text = "Retry"
            Exit Sub
        End If
        ' A reachable server that returns no matching company counts as failure too, so saving
        ' stays disabled.
        If dtCompany.Rows.Count = 0 Then
            MsgBox("Please check tally. Tally and Company should be open.")
            Button12.Text = "Retry"
            btTallyServerUpdate.Enabled = False
        Else
            btTallyServerUpdate.Enabled = True
            Button12.Text = "OK"
        End If
    End Sub

    Private Sub txtNewIp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewIp.KeyPress
        ' Any edit to the address makes an earlier successful test invalid.
        btTallyServerUpdate.Enabled = False
        Button12.Text = "Test"
    End Sub

    Private Sub txtNewPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewPort.KeyPress
        btTallyServerUpdate.Enabled = False
        Button12.Text = "Test"
    End Sub

    Private Sub Button13_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button13.Click
        PnlUpdateServer.Visible = False
    End Sub

    Private Sub Button15_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button15.Click
        PnlUpdateServer.Visible = False
    End Sub


    ''' <summary>
    ''' The port is sent as Format(Val(...), "0"): "8000abc" becomes 8000, and 9000.6 rounds to
    ''' "9001". The address is trimmed before sending.
    ''' </summary>
    Private Sub btTallyServerUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btTallyServerUpdate.Click
        Try
            jsonString = "{""reqtype"":""updateserverip"",""userid"":" & JsonText(GlobleEMail) & ",""passwd"":" & JsonText(GloblePass) & ",""requestid"":" & JsonText(txtUserID.Text) & ",""ipadd"":" & JsonText(Trim(txtNewIp.Text)) & ",""portno"":" & JsonText(Format(Val(txtNewPort.Text), "0")) & "}"
            Dim Tresponse As String = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)
            Dim root As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(Tresponse, "YOUR_ENCRYPTION_KEY"))
            Dim hResArr As String = root.SelectToken("response").ToString()
            If hResArr.ToUpper = """OK""" Then
                ' On OK, the user's DtOnlineCompany row and the displayed address and port are
                ' updated. If there is no such row, only the success message and panel close
                ' happen.
                Dim DrSearch() As DataRow = DtOnlineCompany.Select("UserID='" & txtUserID.Text & "'")
                If DrSearch.Length > 0 Then
                    DtOnlineCompany.Rows(DtOnlineCompany.Rows.IndexOf(DrSearch(0)))("IpAdd") = txtNewIp.Text
                    DtOnlineCompany.Rows(DtOnlineCompany.Rows.IndexOf(DrSearch(0)))("PortNo") = Format(Val(txtNewPort.Text), "0")
                    txtIpAdd.Text = txtNewIp.Text
                    txtPort.Text = txtNewPort.Text
                End If
                MsgBox("Updated Successfully.")
                PnlUpdateServer.Visible = False
            Else
                MsgBox("Sorry! Failed to update. Please check input or check internet.")
            End If
        Catch ex As Exception
            MsgBox("Sorry! Failed to update. Please check input or check internet.")
        End Try
    End Sub
    Private Sub ChkStopPaymentVoucher_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkStopPaymentVoucher.CheckedChanged
        ' OpenSubKey returns Nothing when _RegPath does not exist, and SetValue would then throw.
        ' The flag is stored as the string "True" or "False" under the user ID plus "fpv".
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        If ChkStopPaymentVoucher.Checked = True Then
            regKey.SetValue(txtUserID.Text & "fpv", "True")
        Else
            regKey.SetValue(txtUserID.Text & "fpv", "False")
        End If
        regKey.Close()
    End Sub

    Private Sub chkStopSalesVoucher_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStopSalesVoucher.CheckedChanged
        ' Same scheme as the payment flag, using the user ID plus "fsv".
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        If chkStopSalesVoucher.Checked = True Then
            regKey.SetValue(txtUserID.Text & "fsv", "True")
        Else
            regKey.SetValue(txtUserID.Text & "fsv", "False")
        End If
        regKey.Close()
    End Sub

    Private Sub LvSetting_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub

    Private Sub Button7_Click_2(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button7.Click
        Call PhraseBuilder_Thread_CheckLd()
    End Sub

    Private Sub ListView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListView1.KeyDown
        ' Ctrl+E repeats the export until ExportToExcel returns True or the user picks Cancel. The
        ' empty Retry branch simply loops again. Enter opens the ledger period panel.
        If e.KeyCode = Keys.E AndAlso e.Modifiers = Keys.Control Then
            Do Until ExportToExcel(ListView1, Label2) = True
                If MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry Then
                Else
                    Exit Do
                End If
            Loop
        ElseIf e.KeyCode = Keys.Enter Then
            Call OpenLedger(sender, e)
        End If
    End Sub

    Private Sub txtAccID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.TextChanged
    End Sub

    ''' <summary>
    ''' JsonConvert.ToString returns a quoted, escaped JSON string literal, so a value like a"b is
    ''' sent as "a\"b" and the request bodies built around it stay valid JSON.
    ''' </summary>
    Private Function JsonText(ByVal value As String) As String
        Return Newtonsoft.Json.JsonConvert.ToString(value)
    End Function
End Class
