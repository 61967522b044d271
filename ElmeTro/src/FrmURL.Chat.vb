' Implements the chat side of the partner form: it looks up a partner ID with the web API before
' sending a connection request, opens a partner's conversation, sends messages over XMPP, and
' accepts, rejects or dismisses partner requests from the notification list. Each API request is
' JSON built with JsonConvert.ToString, encrypted and posted through GetWebData; the reply is
' decrypted and parsed as a JObject whose response token must read OK. The partner list and the
' chat panels share the screen width: opening a chat collapses pnlFriendList to zero, and
' LinkLabel1 restores it. lblSendToParty.Tag carries the open partner's ID, which is used for
' sending and for naming the per-partner history file under LocalFolder. dtRoaster holds the saved
' connections that the duplicate checks search.
Imports System.IO
Imports System.Web
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports agsXMPP
Imports agsXMPP.XmppClientConnection
Imports agsXMPP.protocol.iq.roster
Imports ElmeTro.MainModule
Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Delegate signatures for moving list and label updates onto the UI thread with Invoke or
    ''' BeginInvoke; in this file only SetSelectedNotificationName_Delegate is built, in
    ''' Button9_Click.
    ''' </summary>
    Private Delegate Sub ListViewAddItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewAddPaymentItem_Delegate(ByRef LvOutbox As System.Windows.Forms.ListView, ByRef dt1 As System.Data.DataTable, ByRef dtBank As System.Data.DataTable, ByRef dtPayLedger As System.Data.DataTable)
    Private Delegate Sub ListViewAddSalesItem_Delegate(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String)
    Private Delegate Sub ListViewNotification_Delegate(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String)
    Private Delegate Sub ListViewPostItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewSalesDetailAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As System.Windows.Forms.Label)
    Private Delegate Sub ListViewSalesDetailInboxAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As System.Windows.Forms.Label)
    Private Delegate Sub ListViewVoucherInboxAddItem_Delegate(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal SUBJECT As String, ByVal QUERY As String)
    Private Delegate Sub LvFriendListLoad_Delegate(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String)
    Private Delegate Sub ListViewVoucherOutboxAddItem_Delegate(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
    Private Delegate Sub SetSelectedNotificationName_Delegate(ByVal StrStatus As String)
    Private Delegate Sub del()

    ''' <summary>
    ''' Fetch Company name from server
    ''' </summary>
    ''' <param name="accid"></param>
    ''' <remarks></remarks>
    Private Sub VerifyPartner(ByVal accid As String)
        Dim myRows As DataRow()
        Dim i As Integer
        Try
            Dim compName As String
            ' A purely numeric ID is taken as a mobile number and given a leading plus, so 12345
            ' becomes +12345; an ID that already starts with the plus is left as it is.
            If IsNumeric(accid) Then
                If accid.StartsWith("+") = False Then
                    accid = "+" & accid
                End If
            End If

            ' Blank input or the user's own ID ends the lookup silently, without calling the
            ' server.
            If accid.Trim = "" Or txtUserID.Text.Trim = accid.Trim Then
                Exit Sub
            End If

            ' First duplicate check, by ID among this company's rows in dtRoaster; quotes in the
            ' ID are doubled so the DataTable filter expression stays valid, and column 2 of the
            ' matched row supplies the name in the message.
            myRows = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & accid.Replace("'", "''") & "'")
            If myRows.Length > 0 Then
                MsgBox(myRows(0).Item(2).ToString & " is already added in your connection list. Please try another ElmeTro ID.")
                Exit Sub
            End If

            ' JsonConvert.ToString quotes and escapes each value, so IDs or passwords containing
            ' quotes or backslashes still give valid JSON.
            Dim jsonStringFull As String = "{""reqtype"":""companyname"",""userid"":" & JsonConvert.ToString(GlobleEMail) & ",""passwd"":" & JsonConvert.ToString(GloblePass) & ",""code"":" & JsonConvert.ToString(accid) & "}"
            Dim WebData As String = GetWebData(EncryptWithKey(jsonStringFull, "YOUR_ENCRYPTION_KEY"), ApiUrl)
            Dim responseJSON As JObject = JObject.Parse(DecryptWithKey(WebData, "YOUR_ENCRYPTION_KEY"))
            Dim strResponce As String = responseJSON.SelectToken("response").ToString

            i = 0

            ' Quote characters are trimmed and the text is upper-cased before comparing, so ok and
            ' "OK" both count as success.
            If strResponce.Trim(""""c).ToUpper = "OK" Then
                ' Second duplicate check, by the company name the server returned, catches a
                ' partner already saved under a different form of its ID.
                myRows = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerName='" & Replace(responseJSON.SelectToken("compname").ToString.Replace("""", ""), "'", "''") & "'")
                If myRows.Length > 0 Then
                    MsgBox(myRows(0).Item(2).ToString & " is already added in your connection list. Please try another ElmeTro ID.")
                    myRows = Nothing
                    Exit Sub
                End If

                ' The contact is added only after the user confirms the returned name; txtAccID is
                ' cleared only when AddContact reports True, so a failed add leaves the ID in
                ' place for another try.
                If MsgBox("ElmeTro Partner Name : " & responseJSON.SelectToken("compname").ToString.Replace("""", "") & "." & vbCrLf & " Do you want to send connection request?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    If AddContact(accid, responseJSON.SelectToken("compname").ToString.Replace("""", "")) = True Then
                        txtAccID.Text = ""
                    End If
                Else
                    MsgBox("Retry")
                    Exit Sub
                End If
            Else
                ' Any reply other than OK lands here; numeric IDs get the country-code hint
                ' because they were treated as mobile numbers above, and btVerify is relabelled
                ' Retry.
                If IsNumeric(accid) Then
                    MsgBox("Please enter mobile no with Country Code(eg. : +9198xxxxxxxxxx).")
                Else
                    MsgBox("Invalid ID. Please recheck ID and retry.")
                End If
                btVerify.Text = "Retry"
            End If

        Catch ex As Exception
            ' Network, decryption and parse failures all surface as a message box with the
            ' exception text.
            MsgBox(ex.Message)

        End Try
    End Sub

    Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStatus.SelectedIndexChanged
        'Check Status Change And Create Present of My Jid 
        p.Status = cmbStatus.Text
    End Sub

    Private Sub txtVDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Click, double-click, item-selection and index changes all route to OpenSelectedPartnerChat;
    ''' only the first call of a burst does any work, because it collapses pnlFriendList to zero
    ''' width and the guard there then rejects the rest.
    ''' </summary>
    Private Sub LvFriendListMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.Click
        OpenSelectedPartnerChat()
    End Sub

    Private Sub LvFriendListMessage_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.DoubleClick
        OpenSelectedPartnerChat()
    End Sub

    Private Sub LvFriendListMessage_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles LvFriendListMessage.ItemSelectionChanged
        OpenSelectedPartnerChat()
    End Sub

    Private Sub LvFriendListMessage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.SelectedIndexChanged
        OpenSelectedPartnerChat()
    End Sub

    ''' <summary>
    ''' List Bind Message 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OpenSelectedPartnerChat()
        Try
            ' Acts only when a partner is selected and the friend list is showing; once the first
            ' call sets pnlFriendList.Width to 0, the other handlers firing for the same click
            ' return here without reloading.
            If LvFriendListMessage.SelectedItems.Count > 0 AndAlso pnlFriendList.Width > 0 Then
                txtInboxMessage.Text = ""

                ' Column 0 of the friend list holds the partner ID and SubItems(1) the display
                ' name; the ID kept in the Tag is what SendMessage and the clear-history link use
                ' to address the partner and to name the history file.
                lblSendToParty.Text = LvFriendListMessage.SelectedItems(0).SubItems(1).Text
                lblSendToParty.Tag = LvFriendListMessage.SelectedItems(0).Text

                LoadMessage(LvFriendListMessage.SelectedItems(0).Text)
                ' Resets both the pair node, keyed user#partner, and the user's own node to black
                ' regular text once the conversation is opened.
                UpdateTreeViewDetail(txtUserID.Text & "#" & LvFriendListMessage.SelectedItems(0).Text, Color.Black, FontStyle.Regular)
                UpdateTreeViewDetail(txtUserID.Text, Color.Black, FontStyle.Regular)

                txtOutboxMessage.Enabled = True
                ' The chat panels take the friend list's width less pnlfriendListWidth, so with a
                ' list 900 wide and a value of 200 both panels become 700; the list is then hidden
                ' at zero width, which LinkLabel1 reverses.
                pnlInboxMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                pnlSendMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                pnlFriendList.Width = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Send Message To Perty
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btSendMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSendMessage.Click
        SendMessage()
    End Sub

    Private Sub SendMessage()
        Try
            ' The button is disabled for the whole send; clearing txtOutboxMessage on success
            ' fires TextChanged, whose UpdateSendButton keeps it disabled until new text is typed,
            ' and only the Catch re-enables it directly.
            btSendMessage.Enabled = False
            Dim blfor As Boolean
            ' The message ID is the local time down to the millisecond as 17 digits, followed by
            ' the user ID; at 14:05:09.042 the stamp ends in 140509042 before the ID.
            Dim strRefId As String = DateTime.Now.ToString("yyyyMMddHHmmssfff") & txtUserID.Text
            JidRecv = lblSendToParty.Tag & "@" & Srvr


            ' The payload is JSON with vtype message: from carries the selected company name,
            ' fromuser carries the user ID, and to repeats the partner ID from the Tag.
            outMessage = "{""msgid"":" & JsonConvert.ToString(strRefId) & ",""from"":" & JsonConvert.ToString(CmbCompany.Text) & ",""to"":" & JsonConvert.ToString(CStr(lblSendToParty.Tag)) & ",""vtype"":""message"",""message"":" & JsonConvert.ToString(txtOutboxMessage.Text) & ",""fromuser"":" & JsonConvert.ToString(txtUserID.Text) & "}"

            ' Encryption with ShKey applies only when the partner ID is non-numeric; partners
            ' addressed by mobile number get the plain JSON.
            If IsNumeric(lblSendToParty.Tag) = False Then

                outMessage = EncryptWithKey(outMessage, ShKey)

            End If

            ' Nothing is sent, shown or saved unless the XMPP session is authenticated, and in
            ' that case the outbox text is kept.
            If xmpp.Authenticated = True Then
                SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                txtInboxMessage.Text = txtInboxMessage.Text + vbNewLine + vbNewLine + "You ->  " + txtOutboxMessage.Text

                ' History goes to LocalFolder\<userID><partnerID>Message.txt, opened in append
                ' mode; LinkLabel2 builds the same name to clear it.
                Dim filename As String = LocalFolder & "\" & txtUserID.Text & lblSendToParty.Tag & "Message.txt"

                Dim str As String = "You ->  " + txtOutboxMessage.Text + vbNewLine + vbNewLine
                Dim sw As New StreamWriter(filename, True)
                sw.Write(str)
                sw.Close()
                ' Moving the caret to the end and scrolling keeps the newest line in view.
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()
                txtOutboxMessage.Text = ""
                txtOutboxMessage.Focus()
            End If

        Catch ex As Exception
            btSendMessage.Enabled = True
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Toggle bold on Ctrl+B and update the typing status
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtOutboxMessage_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyDown
        ' Ctrl+B toggles bold on the current selection; SelectionFont is Nothing when the
        ' selection mixes fonts, and that case, like Regular, turns bold, while any other style,
        ' italic included, goes back to Regular.
        If e.KeyCode = Keys.B AndAlso e.Modifiers = Keys.Control Then
            If txtOutboxMessage.SelectionFont Is Nothing OrElse txtOutboxMessage.SelectionFont.Style = FontStyle.Regular Then
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, FontStyle.Bold)
            Else
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, FontStyle.Regular)
            End If
        Else
            ' Tab is swallowed so no tab character enters the message, and focus moves to the send
            ' button.
            If e.KeyCode = Keys.Tab Then
                cmbStatus.Text = "Online"
                e.SuppressKeyPress = True
                btSendMessage.Focus()
            Else
                ' Every other key shows typing...; the KeyUp handler sets Online again on release,
                ' so the status reads typing only while a key is held down.
                cmbStatus.Text = "typing..."
            End If
        End If

        ' This runs on KeyDown, so it sees the text before the current key takes effect.
        UpdateSendButton()
    End Sub

    Private Sub txtOutboxMessage_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyUp
        p.Show = agsXMPP.protocol.client.ShowType.chat
        cmbStatus.Text = "Online"
    End Sub

    Private Sub txtOutboxMessage_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtOutboxMessage.MouseDown

    End Sub

    Private Sub txtOutboxMessage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOutboxMessage.TextChanged
        UpdateSendButton()
    End Sub

    ''' <summary>Enables the send button unless the text is empty or only spaces once CR-LF pairs are removed.</summary>
    Private Sub UpdateSendButton()
        ' For example, two spaces followed by CR-LF becomes two spaces, trims to empty and
        ' disables the button, while "hi" has length 2 and enables it.
        If Len(Trim(Replace(txtOutboxMessage.Text, vbNewLine, ""))) = 0 Then
            btSendMessage.Enabled = False
        Else
            btSendMessage.Enabled = True
        End If
    End Sub

    Private Sub FrmURL_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Shows the friend list again by giving it the inbox panel's width and collapsing both
        ' chat panels, which also lets the width guard in OpenSelectedPartnerChat pass on the next
        ' selection.
        pnlFriendList.Width = pnlInboxMessage.Width
        pnlInboxMessage.Width = 0
        pnlSendMessage.Width = 0
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ' Clearing needs OK; cancelling leaves both the file and the transcript untouched.
        If MsgBox("Arr you sure want to clear message history?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim filename As String = LocalFolder & "\" & txtUserID.Text & lblSendToParty.Tag & "Message.txt"
            Dim str As String = ""
            ' The file is truncated to empty rather than deleted, and the on-screen transcript is
            ' cleared only when the file exists.
            If File.Exists(filename) Then
                Dim sw As New StreamWriter(filename, False)
                sw.Write(str)
                sw.Close()
                txtInboxMessage.Text = ""
            End If
        Else
            Exit Sub
        End If

    End Sub

    Private Sub txtAccID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccID.Click
        ' LightGray marks the placeholder set by the LostFocus handler, so click or focus wipes
        ' only the placeholder and never typed input.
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

    Private Sub txtAccID_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccID.LostFocus
        ' A blank field gets the placeholder text back in LightGray; the Click and GotFocus
        ' handlers test the colour, not the text.
        If txtAccID.Text.Trim = "" Then
            txtAccID.Text = "Enter ElmeTroID or MobileNo"
            txtAccID.ForeColor = Color.LightGray
        End If
    End Sub
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try
            ' Writes lblCompanyName into the selected notification's name column, through
            ' BeginInvoke when called off the UI thread; BeginInvoke queues the call without
            ' waiting for it.
            If LvNotification.InvokeRequired Then
                Dim d As New SetSelectedNotificationName_Delegate(AddressOf SetSelectedNotificationName)
                LvNotification.BeginInvoke(d, New Object() {lblCompanyName.Text})
            Else
                SetSelectedNotificationName(lblCompanyName.Text)
            End If

            ' The requester's ID comes from column 5 of the notification, lower-cased, and the
            ' friend name from lblCompanyName; the same lower-cased column 5 value is used for
            ' every JID and roster row below.
            Dim jsonString As String = "{""reqtype"":""addfriend"",""userid"":" & JsonConvert.ToString(GlobleEMail) & ",""passwd"":" & JsonConvert.ToString(GloblePass) & ",""requestid"":" & JsonConvert.ToString(txtUserID.Text) & ",""friendid"":" & JsonConvert.ToString(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower) & ",""friendname"":" & JsonConvert.ToString(lblCompanyName.Text) & "}"
            Dim WebData As String = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)
            Dim responseJSON As JObject = JObject.Parse(DecryptWithKey(WebData, "YOUR_ENCRYPTION_KEY"))
            Dim strResponce As String = responseJSON.SelectToken("response").ToString

            ' The contact is completed only when the server answers OK and both the internet check
            ' and the XMPP session pass; otherwise the notification stays and no message is shown.
            If strResponce.Trim(""""c).ToUpper = "OK" And IsInternetOn() = True And xmpp.Authenticated = True Then
                ' "subscribed" approves the requester's subscription and "subscribe" asks for
                ' theirs, so presence flows both ways, on a Presence of its own (not the status loop's).
                Dim p As New agsXMPP.protocol.client.Presence
                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = agsXMPP.protocol.client.PresenceType.subscribed
                xmpp.Send(p)
                xmpp.SendMyPresence()

                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = agsXMPP.protocol.client.PresenceType.subscribe
                xmpp.Send(p)
                xmpp.SendMyPresence()

                ' A roster row is added only if this company has none for the ID, so accepting
                ' twice does not duplicate it; its columns are the ID, the user ID, the
                ' lower-cased partner name and an empty fourth value, while the tree view gets the
                ' name in its original case.
                Dim myRows As DataRow() = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & "'")
                If myRows.Length = 0 Then
                    Dim newRow As DataRow
                    newRow = dtRoaster.NewRow()
                    newRow.Item(0) = LvNotification.SelectedItems(0).SubItems(5).Text.ToLower
                    newRow.Item(1) = txtUserID.Text
                    newRow.Item(2) = LvNotification.SelectedItems(0).SubItems(1).Text.ToLower
                    newRow.Item(3) = ""
                    dtRoaster.Rows.Add(newRow)
                    AdRoasterTreeView(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower, LvNotification.SelectedItems(0).SubItems(1).Text, txtUserID.Text)
                End If

                ' Registers presence and message callbacks keyed on the partner's bare JID, so
                ' updates from any of its resources reach PresenceCallback and MessageCallBack.
                xmpp.PresenceGrabber.Add(New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr), New agsXMPP.Collections.BareJidComparer(), New PresenceCB(AddressOf PresenceCallback), Nothing)
                xmpp.MesagageGrabber.Add(New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr), New agsXMPP.Collections.BareJidComparer(), New MessageCB(AddressOf MessageCallBack), Nothing)
                MsgBox("You have successfully added " & LvNotification.SelectedItems(0).SubItems(1).Text & " as your ElmeTro Partner.")
                Dim strdSaveFilePath As String = LocalFolder & "\" & txtUserID.Text & "notification.txt"

                ' Rewrites the notification file without this request: each line is decrypted with
                ' ShKey and split on ø, lines whose first field matches the selected item's text
                ' (ignoring case and quotes) are dropped, and the rest are kept still encrypted.
                If File.Exists(strdSaveFilePath) Then
                    Dim objReader As New StreamReader(strdSaveFilePath)
                    Dim StrMesg As String = ""
                    Do While objReader.Peek() <> -1
                        Dim sLine As String = objReader.ReadLine()
                        If sLine.Trim = "" Then
                            Continue Do
                        End If
                        Dim allmassage As String() = DecryptWithKey(sLine, ShKey).Split("ø"c)
                        If Not allmassage(0).ToString.ToLower.Replace("""", "") = LvNotification.SelectedItems(0).Text.ToLower.Replace("""", "") Then
                            ' Each kept line is prefixed with CR-LF, so the rewritten file begins
                            ' with a blank line, which the blank-line skip above ignores on the
                            ' next pass.
                            StrMesg = StrMesg & vbCrLf & sLine
                        End If
                    Loop
                    objReader.Close()
                    ' The reader is closed first so the file is free, and a StreamWriter with no
                    ' append flag then overwrites it.
                    Dim file1 As New System.IO.StreamWriter(strdSaveFilePath)
                    file1.Write(StrMesg)
                    file1.Close()
                End If
                ' Removes the handled request from the list, re-enables the notification list and
                ' hides the alert panel.
                LvNotification.Items.Remove(LvNotification.Items.Item(LvNotification.SelectedItems(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            End If

        Catch ex As Exception
            ' Any failure, including no selected notification or a bad server reply, is reported
            ' as an internet problem.
            Label2.Text = "Please Check Internet."
        End Try
    End Sub

    ''' <summary>
    ''' Rejecting only sends unsubscribed, with no server call, and then drops the notification the
    ''' same way as accepting.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try
            ' Rejecting needs both an authenticated session and a working connection; otherwise
            ' only a message is shown and the request stays listed.
            If xmpp.Authenticated = True And IsInternetOn() = True Then
                Dim p As New agsXMPP.protocol.client.Presence
                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                ' unsubscribed refuses the requester's subscription, and no roster row or
                ' callbacks are added.
                p.Type = agsXMPP.protocol.client.PresenceType.unsubscribed
                xmpp.Send(p)
                xmpp.SendMyPresence()
                MsgBox("You have rejected request of " & LvNotification.SelectedItems(0).SubItems(1).Text & " to add as your ElmeTro Partner.")

                Dim strdSaveFilePath As String = LocalFolder & "\" & txtUserID.Text & "notification.txt"

                ' Same filtering as in Button9_Click: lines for this request's item text are
                ' dropped and the rest are rewritten, each behind a CR-LF.
                If File.Exists(strdSaveFilePath) Then
                    Dim objReader As New StreamReader(strdSaveFilePath)
                    Dim StrMesg As String = ""
                    Do While objReader.Peek() <> -1
                        Dim sLine As String = objReader.ReadLine()
                        If sLine.Trim = "" Then
                            Continue Do
                        End If
                        Dim allmassage As String() = DecryptWithKey(sLine, ShKey).Split("ø"c)
                        If Not allmassage(0).ToString.ToLower.Replace("""", "") = LvNotification.SelectedItems(0).Text.ToLower.Replace("""", "") Then
                            StrMesg = StrMesg & vbCrLf & sLine
                        End If
                    Loop
                    objReader.Close()
                    Dim file1 As New System.IO.StreamWriter(strdSaveFilePath)
                    file1.Write(StrMesg)
                    file1.Close()
                End If

                LvNotification.Items.Remove(LvNotification.Items.Item(LvNotification.SelectedItems(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            Else
                MsgBox("Please check Internet.")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        ' Closes the alert without answering the request, so the notification stays in the list
        ' and in the file.
        LvNotification.Enabled = True
        pnlAlert.Visible = False
    End Sub

    Private Sub SetSelectedNotificationName(ByVal StrStatus As String)
        ' DoEvents processes pending window messages before the write, and the write needs a
        ' selected notification item, failing when there is none.
        Application.DoEvents()
        LvNotification.SelectedItems(0).SubItems(1).Text = StrStatus
    End Sub

End Class
