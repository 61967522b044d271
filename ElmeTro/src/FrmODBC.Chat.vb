' Implements the chat and partner-request side of the main form. A typed partner ID is checked
' against the local roster table and a web lookup, which returns a name to confirm before a
' connection request goes out. Accepting or rejecting a pending notification sends XMPP
' subscription presence, may add a roster row and callbacks, and rewrites the per-user
' notification file. Picking a partner in the friend list loads its history and swaps panel widths
' so the chat panels replace the list. SendMessage builds a JSON payload, sends it over XMPP and
' appends it to a history file named from LocalFolder, txtUserID and the partner ID, which is the
' same file the clear-history link truncates.
Imports agsXMPP

Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.Xml.Dom
Imports agsXMPP.Xml
Imports System.Data.OleDb

Imports agsXMPP.protocol
Imports agsXMPP.protocol.Base
Imports agsXMPP.Collections
Imports System.Data.SQLite
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Security.Cryptography
Imports System.Web
Imports System.Xml.Serialization
Imports Newtonsoft.Json.Linq
Imports System.Drawing


Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form


#Region "whatsapp style msg box"



    Private Sub btVerify_Click(sender As System.Object, e As EventArgs) Handles btVerify.Click
        ' The ID is lowercased before the lookups, matching the lowercase IDs that Button9 writes
        ' into the roster table.
        Call VerifyPartner(txtAccID.Text.ToLower)
    End Sub

    Private Sub VerifyPartner(ByVal accid As String)


        Try
            ' A purely numeric ID is taken as a mobile number and given a leading "+", so
            ' "919812345678" becomes "+919812345678". An ID that already starts with "+" is left
            ' unchanged.
            If (IsNumeric(accid)) Then
                If Not accid.StartsWith("+") Then
                    accid = "+" + accid
                End If
            End If


            ' An empty ID, or the user's own ID, ends the check without any message.
            If accid.Trim = "" Or txtUserID.Text.Trim = accid.Trim Then
                Exit Sub
            End If

            ' Single quotes are doubled so an ID such as o'neil stays a valid DataTable.Select
            ' filter (o''neil).
            Dim rows As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Replace(accid, "'", "''") & "'")

            If rows.Length > 0 Then
                ' Column 2 of the roster table holds the partner name, as Button9 fills it.
                MsgBox(rows(0)(2).ToString + " is already added in your connection list. Please try another ElmeTro ID.")
                Exit Sub
            End If

            ' JsonText quotes and escapes each value, so the body stays valid JSON whatever
            ' characters the ID or password hold.
            Dim jsongrp As String = "{""reqtype"":""companyname"",""userid"":" & JsonText(GlobleEMail) & ",""passwd"":" & JsonText(GloblePass) & ",""code"":" & JsonText(accid) & "}"

            ' The request is passed through EncryptWithKey, posted to ApiUrl, and the reply goes
            ' through DecryptWithKey before parsing. A reply that fails to parse throws into the
            ' empty Catch, so the user sees nothing.
            Dim mreply As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsongrp, "YOUR_ENCRYPTION_KEY"), ApiUrl)

            Dim joResponsegrp As JObject = JObject.Parse(ObjConMod.DecryptWithKey(mreply, "YOUR_ENCRYPTION_KEY"))

            Dim strStatusgrp As String = joResponsegrp.SelectToken("response").ToString


            Dim rid = 0


            ' Trimming double quotes before the case-insensitive compare makes both "OK" and OK
            ' count as success.
            If strStatusgrp.Trim(""""c).ToUpper = "OK" Then
                ' This second check uses the partner name returned by the server. It catches a
                ' partner already added under another ID, such as a mobile number instead of an
                ' ElmeTro ID.
                Dim rows2 As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerName='" & Replace(joResponsegrp.SelectToken("compname").ToString().Replace("""", ""), "'", "''") & "'")
                If rows2.Length > 0 Then
                    MsgBox(rows2(0)(2).ToString + " is already added in your connection list. Please try another ElmeTro ID.")
                    rows2 = Nothing
                    Exit Sub
                End If

                ' Quotes are stripped from compname before it is shown, and the same cleaned name
                ' is passed to AddContact.
                If MsgBox("ElmeTro Partner Name : " & joResponsegrp.SelectToken("compname").ToString().Replace("""", "") & "." & vbCrLf & " Do you want to send connection request?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    If AddContact(accid, joResponsegrp.SelectToken("compname").ToString().Replace("""", "")) = True Then
                        ' The ID box is cleared only when AddContact returns True, so a failed add
                        ' leaves the ID in place for another try.
                        txtAccID.Text = ""
                    End If

                Else
                    MsgBox("Retry", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                Exit Sub
            Else
                ' For a lookup that fails, the message depends on the ID's form. A numeric ID gets
                ' the country-code hint, and any other ID gets the invalid-ID message.
                If IsNumeric(accid) Then
                    MsgBox("Please enter mobile no with Country Code(eg. : +9198xxxxxxxxxx).")
                Else
                    MsgBox("Invalid ID. Please recheck ID and retry.")
                End If
                btVerify.Text = "Retry"
            End If



        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmbStatus_SelectedIndexChanged(sender As System.Object, e As EventArgs) Handles cmbStatus.SelectedIndexChanged
        p.Status = cmbStatus.Text
    End Sub


    Private Sub txtVDelete_Click(sender As System.Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Click, double-click, selection-change and index-change all run OpenSelectedPartnerChat, so
    ''' one click can open the same chat several times in a row.
    ''' </summary>
    Private Sub LvFriendListMessage_Click(sender As System.Object, e As EventArgs) Handles LvFriendListMessage.Click
        OpenSelectedPartnerChat()
    End Sub

    Private Sub LvFriendListMessage_DoubleClick(sender As System.Object, e As EventArgs) Handles LvFriendListMessage.DoubleClick
        OpenSelectedPartnerChat()
    End Sub

    Private Sub LvFriendListMessage_ItemSelectionChanged(sender As System.Object, e As ListViewItemSelectionChangedEventArgs) Handles LvFriendListMessage.ItemSelectionChanged
        OpenSelectedPartnerChat()
    End Sub

    Private Sub LvFriendListMessage_SelectedIndexChanged(sender As System.Object, e As EventArgs) Handles LvFriendListMessage.SelectedIndexChanged
        OpenSelectedPartnerChat()
    End Sub
    Private Sub OpenSelectedPartnerChat()
        Try
            If LvFriendListMessage.SelectedItems.Count > 0 Then
                txtInboxMessage.Text = ""
                ' SubItems(1) is the partner's display name. The item Text is the partner ID, kept
                ' in the label's Tag, which SendMessage and the history link read.
                lblSendToParty.Text = LvFriendListMessage.SelectedItems(0).SubItems(1).Text
                lblSendToParty.Tag = LvFriendListMessage.SelectedItems(0).Text
                LoadMessage(LvFriendListMessage.SelectedItems(0).Text)
                ' Both the partner node (userid#partnerid) and the user's own node are set back to
                ' black, regular text.
                UpdateTreeViewDetail(txtUserID.Text + "#" + LvFriendListMessage.SelectedItems(0).Text, Color.Black, FontStyle.Regular)
                UpdateTreeViewDetail(txtUserID.Text, Color.Black, FontStyle.Regular)

                ' The outbox is enabled only after a partner has been chosen, since sending reads
                ' the recipient from lblSendToParty.Tag.
                txtOutboxMessage.Enabled = True
                ' Both widths are taken from the friend list before it collapses to 0, and only
                ' while it is open, so a repeat run for the same click does not base them on 0.
                If pnlFriendList.Width > 0 Then
                    pnlInboxMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlSendMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlFriendList.Width = 0
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub


    Private Sub btSendMessage_Click(sender As System.Object, e As EventArgs) Handles btSendMessage.Click
        SendMessage()
    End Sub

    Private Sub SendMessage()
        Try


            ' The button stays disabled after a successful send, because clearing the outbox
            ' triggers TextChanged on empty text. If the client is not authenticated, it stays
            ' disabled with the text kept until the next keystroke re-runs UpdateSendButton.
            btSendMessage.Enabled = False


            ' The ID is 17 digits of local time down to the millisecond, followed by the sender's
            ' user ID.
            Dim msgId As String = DateTime.Now.ToString("yyyyMMddHHmmssfff") & txtUserID.Text

            ' The receiver JID is built as partnerID@Srvr. The sender JID below appends UseSrvr
            ' directly to the user ID instead.
            JidRecv = lblSendToParty.Tag & "@" & Srvr


            outMessage = "{""msgid"":" & JsonText(msgId) & ",""from"":" & JsonText(CmbCompany.Text) & ",""to"":" & JsonText(CStr(lblSendToParty.Tag)) & ",""vtype"":""message"",""message"":" & JsonText(txtOutboxMessage.Text) & ",""fromuser"":" & JsonText(txtUserID.Text) & "}"


            ' Only a non-numeric recipient gets the payload encrypted with ShKey. A mobile-number
            ' tag such as +9198... passes IsNumeric, so its JSON goes out as plain text.
            If (IsNumeric(lblSendToParty.Tag) = False) Then
                outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
            End If
            If xmpp.Authenticated Then
                SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                ' The message is echoed into the inbox only after SendXmppMessage returns, so a
                ' throwing send leaves the inbox unchanged.
                txtInboxMessage.Text = txtInboxMessage.Text + vbCrLf + vbCrLf + "You ->  " + txtOutboxMessage.Text

                Dim fname As String
                ' The history file name is LocalFolder\ followed by the user ID, the partner ID
                ' and Message.txt. It is opened in append mode, which creates the file on the
                ' first message.
                fname = ObjConMod.LocalFolder + "\" & txtUserID.Text & lblSendToParty.Tag & "Message.txt"
                Dim strToSave As String
                strToSave = "You ->  " & txtOutboxMessage.Text & vbCrLf & vbCrLf
                Dim writer2 As StreamWriter = New StreamWriter(fname, True)
                writer2.Write(strToSave)
                writer2.Close()

                ' The caret moves to the end before ScrollToCaret, so the newest line is in view.
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()

                txtOutboxMessage.Text = ""
                txtOutboxMessage.Focus()
            End If

        Catch ex As Exception
            btSendMessage.Enabled = True
            MsgBox("Message could not be sent: " & ex.Message)
        End Try


    End Sub


    Private Shared Function JsonText(ByVal value As String) As String
        ' JsonConvert.ToString returns a quoted, escaped JSON string literal, so a"b becomes
        ' "a\"b". Nothing is turned into "" instead of null.
        Return Newtonsoft.Json.JsonConvert.ToString(If(value, ""))
    End Function

    Private Sub txtOutboxMessage_KeyDown(sender As System.Object, e As KeyEventArgs) Handles txtOutboxMessage.KeyDown


        ' Ctrl+B toggles bold on the selection only when Control is the sole modifier. A mixed
        ' selection (SelectionFont is Nothing) or a regular one becomes bold, and any other style
        ' becomes regular.
        If e.KeyCode = Keys.B AndAlso e.Modifiers = Keys.Control Then
            If txtOutboxMessage.SelectionFont Is Nothing OrElse txtOutboxMessage.SelectionFont.Style = FontStyle.Regular Then
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily,
                                                                  txtOutboxMessage.Font.Size,
                                                                  FontStyle.Bold)
            Else
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily,
                                                                  txtOutboxMessage.Font.Size,
                                                                  FontStyle.Regular)
            End If
        Else

            ' Tab moves focus to the send button, and SuppressKeyPress keeps a tab character out
            ' of the text.
            If e.KeyCode = Keys.Tab Then
                cmbStatus.Text = "Online"
                e.SuppressKeyPress = True
                btSendMessage.Focus()

            Else
                ' Any other key shows "typing..." while the key is held. KeyUp sets the status
                ' back to Online.
                cmbStatus.Text = "typing..."
            End If
        End If

        ' At KeyDown the key has not yet changed the text, so this reflects the previous text
        ' until TextChanged runs.
        UpdateSendButton()

    End Sub

    Private Sub txtOutboxMessage_KeyUp(sender As Object, e As KeyEventArgs) Handles txtOutboxMessage.KeyUp
        p.Show = ShowType.chat
        cmbStatus.Text = "Online"
    End Sub

    Private Sub txtOutboxMessage_MouseDown(sender As Object, e As MouseEventArgs) Handles txtOutboxMessage.MouseDown
    End Sub

    Private Sub txtOutboxMessage_TextChanged(sender As Object, e As EventArgs) Handles txtOutboxMessage.TextChanged
        ' Runs after the text has changed, so the button follows the current text.
        UpdateSendButton()
    End Sub

    ''' <summary>Enables the send button unless the text is empty or only spaces once CR-LF pairs are removed.</summary>
    Private Sub UpdateSendButton()
        ' For "hi" followed by Enter, the CR-LF is removed and the length is 2, so the button is
        ' enabled. For Enter presses and spaces alone, the length is 0 and it is disabled.
        If Len(Trim(Replace(txtOutboxMessage.Text, vbCrLf, ""))) = 0 Then
            btSendMessage.Enabled = False
        Else
            btSendMessage.Enabled = True
        End If
    End Sub

    Private Sub FrmODBC_ResizeEnd(sender As System.Object, e As EventArgs) Handles Me.ResizeEnd
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' This reverses the width swap in OpenSelectedPartnerChat and shows the friend list
        ' again.
        pnlFriendList.Width = pnlInboxMessage.Width
        ' With both chat panels at 0, the next partner pick sees a non-zero list width and swaps
        ' the widths again.
        pnlInboxMessage.Width = 0
        pnlSendMessage.Width = 0
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As System.Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        'Delete Chat history message
        If MsgBox("Arr you sure want to clear message history?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim fname As String
            ' This is the same file name SendMessage appends to, so the pair's history is the file
            ' that is emptied.
            fname = ObjConMod.LocalFolder + "\" & txtUserID.Text & lblSendToParty.Tag & "Message.txt"
            Dim strToSave As String
            strToSave = ""
            ' A missing file leaves the inbox text as it is. An existing file is overwritten
            ' (append False) with an empty string.
            If File.Exists(fname) Then
                Dim writer2 As StreamWriter = New StreamWriter(fname, False)
                writer2.Write(strToSave)
                writer2.Close()
                txtInboxMessage.Text = ""
            Else

            End If


        Else


        End If
    End Sub

    Private Delegate Sub SetSelectedNotificationName_Delegate(ByVal StrStatus As String)
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Try
            ' Off the UI thread, BeginInvoke queues the rename without waiting. The friendname
            ' sent below is read from lblCompanyName directly, so it does not depend on when the
            ' rename runs.
            If LvNotification.InvokeRequired Then
                Dim d As New SetSelectedNotificationName_Delegate(AddressOf SetSelectedNotificationName)
                LvNotification.BeginInvoke(d, New Object() {lblCompanyName.Text})
            Else
                SetSelectedNotificationName(lblCompanyName.Text)
            End If

            ' SubItems(5) of the selected notification holds the requester's ID, which is
            ' lowercased here and everywhere below.
            Dim jsonString As String = "{""reqtype"":""addfriend"",""userid"":" & JsonText(GlobleEMail) & ",""passwd"":" & JsonText(GloblePass) & ",""requestid"":" & JsonText(txtUserID.Text) & ",""friendid"":" & JsonText(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower) & ",""friendname"":" & JsonText(lblCompanyName.Text) & "}"

            Dim reply As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)

            Dim joResponse As JObject = JObject.Parse(ObjConMod.DecryptWithKey(reply, "YOUR_ENCRYPTION_KEY"))

            Dim strStatus As String = joResponse.SelectToken("response").ToString

            ' The partner is added only if all three checks hold. With And rather than AndAlso,
            ' IsInternetOn runs even when the status is not OK, and a failed check simply does
            ' nothing.
            If strStatus.Trim(""""c).ToUpper = "OK" And ObjConMod.IsInternetOn() And xmpp.Authenticated = True Then
                ' This approves the partner's request (subscribed), then asks for theirs
                ' (subscribe), so presence flows both ways. A Presence of its own has To and Type
                ' overwritten before each send; the shared one of the status loop stays untouched.
                Dim p As New Presence
                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.subscribed
                xmpp.Send(p)
                ' SendMyPresence follows each subscription packet, so the partner also receives
                ' the user's current presence.
                xmpp.SendMyPresence()

                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.subscribe
                xmpp.Send(p)
                xmpp.SendMyPresence()
                ' A roster row is added only when this company has no row for the partner ID yet,
                ' so accepting twice does not duplicate it.
                Dim rows As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & Replace(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower, "'", "''") & "'")

                If rows.Length = 0 Then
                    ' The columns are filled as partner ID, own user ID, lowercased partner name,
                    ' then an empty fourth value.
                    Dim row2 As DataRow = ObjConMod.dtRoaster.NewRow
                    row2(0) = LvNotification.SelectedItems(0).SubItems(5).Text.ToLower
                    row2(1) = txtUserID.Text
                    row2(2) = LvNotification.SelectedItems(0).SubItems(1).Text.ToLower
                    row2(3) = ""
                    ObjConMod.dtRoaster.Rows.Add(row2)


                    ' The tree view gets the name in its original case, while the table holds it
                    ' lowercased.
                    ObjConMod.AdRoasterTreeView(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower, LvNotification.SelectedItems(0).SubItems(1).Text, txtUserID.Text)

                End If


                ' BareJidComparer matches on the bare JID regardless of resource, so presence and
                ' messages from any of the partner's resources reach PresenceCallback and
                ' MessageCallBack.
                xmpp.PresenceGrabber.Add(New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr), New BareJidComparer(), New PresenceCB(AddressOf PresenceCallback), Nothing)
                xmpp.MesagageGrabber.Add(New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr), New BareJidComparer(), New MessageCB(AddressOf MessageCallBack), Nothing)
                MsgBox("You have successfully added " & LvNotification.SelectedItems(0).SubItems(1).Text & " as your ElmeTro Partner.")
                'remove from notification.txt
                Dim fname As String
                fname = ObjConMod.LocalFolder + "\" & txtUserID.Text & "notification.txt"
                If File.Exists(fname) Then

                    ' Each non-blank line is decrypted and split on "ø". The line is kept, still
                    ' encrypted, unless its first field equals the selected item's text, ignoring
                    ' case and double quotes. Blank lines are dropped, and the rebuilt text starts
                    ' with a CR-LF.
                    Dim reader As StreamReader = New StreamReader(fname)
                    Dim stringSaved As String = ""
                    Dim aa As String
                    While reader.Peek() <> -1
                        aa = reader.ReadLine
                        If aa.Trim <> "" Then
                            Dim sm2() As String = ObjConMod.DecryptWithKey(aa, ShKey).Split("ø")
                            If sm2(0).ToString.ToLower.Replace("""", "") <> LvNotification.SelectedItems(0).Text.ToLower.Replace("""", "") Then
                                stringSaved = stringSaved + vbCrLf + aa
                            End If
                        End If
                    End While
                    reader.Close()

                    ' This StreamWriter overload overwrites the file with the filtered lines.
                    Dim tw As StreamWriter = New StreamWriter(fname)
                    tw.Write(stringSaved)
                    tw.Close()

                End If
                'end remove
                LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            End If

        Catch ex As Exception
            ' Any exception in the accept path, whatever its cause, shows this text in Label2.
            Label2.Text = "Please Check Internet."
        End Try
    End Sub

    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        Try

            ' Rejecting only sends unsubscribed. There is no web call, and the roster is left
            ' unchanged.
            If xmpp.Authenticated And ObjConMod.IsInternetOn Then
                Dim p As New Presence
                ' The rejection goes to the same partnerID plus UseSrvr JID that acceptance uses.
                p.To = New Jid(LvNotification.SelectedItems(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.unsubscribed
                xmpp.Send(p)
                xmpp.SendMyPresence()
                MsgBox("You have rejected request of " & LvNotification.SelectedItems(0).SubItems(1).Text & " to add as your ElmeTro Partner.")
                'remove from notification.txt
                Dim fname As String
                fname = ObjConMod.LocalFolder + "\" & txtUserID.Text & "notification.txt"
                If File.Exists(fname) Then

                    Dim reader As StreamReader = New StreamReader(fname)
                    Dim stringSaved As String = ""
                    Dim aa As String
                    While reader.Peek() <> -1
                        aa = reader.ReadLine
                        If aa.Trim <> "" Then
                            ' The same filter as in acceptance drops the rejected request's lines
                            ' from the file.
                            Dim sm2() As String = ObjConMod.DecryptWithKey(aa, ShKey).Split("ø")
                            If sm2(0).ToString.ToLower.Replace("""", "") <> LvNotification.SelectedItems(0).Text.ToLower.Replace("""", "") Then
                                stringSaved = stringSaved + vbCrLf + aa
                            End If
                        End If
                    End While
                    reader.Close()

                    Dim tw As StreamWriter = New StreamWriter(fname)
                    tw.Write(stringSaved)
                    tw.Close()

                End If

                LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            Else
                ' When offline or not authenticated, nothing is sent and the notification stays in
                ' the list and in the file.
                MsgBox("Please check Internet.")
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        ' Closing the alert sends nothing and keeps the notification, only re-enabling the list
        ' behind it.
        LvNotification.Enabled = True
        pnlAlert.Visible = False
    End Sub

    Private Sub SetSelectedNotificationName(ByVal StrStatus As String)
        ' DoEvents lets pending UI messages run before the selected item is changed.
        Application.DoEvents()
        ' The requester's display column is overwritten with the given name, which Button9 takes
        ' from lblCompanyName.
        LvNotification.SelectedItems(0).SubItems(1).Text = StrStatus
    End Sub

#End Region


    Private Sub txtAccID_Click(sender As System.Object, e As EventArgs) Handles txtAccID.Click
        ' LightGray marks the placeholder text, so only the placeholder is cleared and real input
        ' is kept.
        If txtAccID.ForeColor = Color.LightGray Then
            txtAccID.Text = ""

            txtAccID.ForeColor = Color.Black
        End If
    End Sub

    Private Sub txtAccID_GotFocus(sender As System.Object, e As EventArgs) Handles txtAccID.GotFocus
        If txtAccID.ForeColor = Color.LightGray Then
            txtAccID.Text = ""

            txtAccID.ForeColor = Color.Black
        End If
    End Sub

    Private Sub txtAccID_LostFocus(sender As System.Object, e As EventArgs) Handles txtAccID.LostFocus
        ' Leaving the box empty, or containing only spaces, puts the gray placeholder back.
        If txtAccID.Text.Trim = "" Then
            txtAccID.Text = "Enter ElmeTroID or MobileNo"

            txtAccID.ForeColor = Color.LightGray
        End If
    End Sub


    ''' <summary>
    ''' These delegate types mirror the parameter lists of list view update routines, so a matching
    ''' routine can be passed to Invoke or BeginInvoke the way Button9 does with its delegate.
    ''' </summary>
    Private Delegate Sub ListViewAddItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewAddPaymentItem_Delegate(ByRef LvOutbox As ListView, ByRef dt1 As DataTable, ByRef dtBank As DataTable, ByRef dtPayLedger As DataTable)
    Private Delegate Sub ListViewAddSalesItem_Delegate(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String)
    Private Delegate Sub ListViewNotification_Delegate(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String)
    Private Delegate Sub ListViewPostItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewSalesDetailAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label)
    Private Delegate Sub ListViewSalesDetailInboxAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label)
    Private Delegate Sub ListViewVoucherInboxAddItem_Delegate(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal SUBJECT As String, ByVal QUERY As String)

    Private Delegate Sub LvFriendListLoad_Delegate(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String)
    Private Delegate Sub ListViewVoucherOutboxAddItem_Delegate(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String,
                                                  ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String,
                                                  ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)


    Private Delegate Sub del()

End Class
