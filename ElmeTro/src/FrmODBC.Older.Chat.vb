' Handles chat and partner requests on the form. Picking a partner in the friend list loads the
' saved conversation and swaps the panel layout. SendMessage builds a JSON message, sends it over
' the shared xmpp connection and appends it to a history file for that pair of IDs. The accept and
' reject handlers answer the selected notification with XMPP presence stanzas, and accept first
' registers the friendship through the web API. Both then remove the matching line from the
' encrypted notification file. Sends happen only while xmpp is authenticated, and the rest of the
' class supplies p, ShKey, Srvr and UseSrvr.
Imports System.Data.OleDb
Imports System.IO
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient


Imports System.Configuration.Install
Imports agsXMPP
Imports System.Xml.Linq
Imports agsXMPP.protocol.client
Imports agsXMPP.Collections
Imports agsXMPP.protocol.iq.vcard
Imports agsXMPP.protocol.iq.disco
Imports agsXMPP.protocol.iq.roster
Imports System.Net.Mail




Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Delegate types for handing UI updates to BeginInvoke from another thread, as Button9_Click
    ''' does with NameChange_Delegate.
    ''' </summary>
    Private Delegate Sub ListViewSalesDetailAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label)
    Private Delegate Sub ListViewSalesDetailInboxAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label)

    Private Delegate Sub ListViewVoucherInboxAddItem_Delegate(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal SUBJECT As String, ByVal QUERY As String)
    Private Delegate Sub ListViewAddSalesItem_Delegate(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String)
    Private Delegate Sub ListViewPostItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewAddItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewAddPaymentItem_Delegate(ByRef LvOutbox As ListView, ByRef dt1 As DataTable, ByRef dtBank As datatable, ByRef dtPayLedger As datatable)
    Private Delegate Sub ListViewNotification_Delegate(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String)
    Private Delegate Sub LvVoucherOutbox_Delegate(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
    Private Delegate Sub del()

    Private Delegate Sub NameChange_Delegate(ByVal StrStatus As String)
    Private Delegate Sub LvFriendListLoad_Delegate(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String)

    ''' <summary>
    ''' Double-click, ItemSelectionChanged and SelectedIndexChanged all call the same routine, so
    ''' one click can run it more than once; the layout guard inside keeps repeat runs harmless.
    ''' </summary>
    Private Sub LvFriendListMessage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.DoubleClick
        LvFriendList_SingleClick()
    End Sub
    Private Sub LvFriendListMessage_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles LvFriendListMessage.ItemSelectionChanged
        LvFriendList_SingleClick()
    End Sub

    Private Sub LvFriendListMessage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.SelectedIndexChanged
        LvFriendList_SingleClick()
    End Sub

    ''' <summary>
    ''' The item's Text is the partner ID, which is kept in lblSendToParty.Tag and later used for
    ''' the recipient JID and the history file name; SubItems(1) is the display name. Nothing
    ''' happens when no item is selected, and any exception is swallowed.
    ''' </summary>
    Private Sub LvFriendList_SingleClick()
        Try
            If LvFriendListMessage.SelectedItems.Count > 0 Then
                txtInboxMessage.Text = ""
                lblSendToParty.Text = LvFriendListMessage.SelectedItems(0).SubItems(1).Text
                lblSendToParty.Tag = LvFriendListMessage.SelectedItems(0).Text
                LoadMessage(LvFriendListMessage.SelectedItems(0).Text)
                ' Tree nodes are keyed "userID#partnerID" for the partner and by the user ID
                ' alone, and both are reset to black, regular text.
                ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & LvFriendListMessage.SelectedItems(0).Text, Color.Black, FontStyle.Regular)
                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Black, FontStyle.Regular)
                txtOutboxMessage.Enabled = True
                ' The new widths are read from pnlFriendList before it is collapsed to zero.
                ' LinkLabel1 undoes this layout.
                ' Only while the list is open, so a repeat run does not base the widths on 0.
                If pnlFriendList.Width > 0 Then
                    ' Example: with pnlFriendList at 400 and pnlfriendListWidth at 100, the inbox
                    ' and send panels both become 300 and the list then drops to 0.
                    pnlInboxMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlSendMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlFriendList.Width = 0
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSendMessage.Click
        SendMessage()
    End Sub

    ''' <summary>
    ''' Disables the send button for the duration, so a second click cannot send twice.
    ''' </summary>
    Private Sub SendMessage()
        Try
            btSendMessage.Enabled = False
            ' Seventeen digits of local time down to the millisecond, followed by the sender's
            ' user ID.
            Dim MsgID As String = DateTime.Now.ToString("yyyyMMddHHmmssfff") & txtUserID.Text
            JidRecv = lblSendToParty.Tag & "@" & Srvr
            ' JsonConvert.ToString returns the message text already quoted and escaped, which is
            ' why no quote marks are written around it; the other fields are inserted as they are.
            outMessage = "{""msgid"":""" & MsgID & """," & """from"":""" & CmbCompany.Text & """," & """to"":""" & lblSendToParty.Tag & """," & """vtype"":""message""," & """message"":" & JsonConvert.ToString(txtOutboxMessage.Text) & "," & """fromuser"":""" & txtUserID.Text & """}"
            ' A numeric recipient tag gets the plain JSON, and any other tag gets it encrypted
            ' with ShKey.
            If Not IsNumeric(lblSendToParty.Tag) Then outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)

            ' When xmpp is not authenticated the method ends silently and the button stays
            ' disabled until the next key press or text change re-enables it.
            If xmpp.Authenticated Then
                ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))

                txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & "You ->  " & txtOutboxMessage.Text
                ' The history file is named from the user ID, the partner ID and "Message.txt".
                ' LinkLabel2 clears this same path. Append mode creates the file if it does not
                ' exist.
                Dim path As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & lblSendToParty.Tag & "Message.txt"
                Dim CntnToWrite As String = "You ->  " & txtOutboxMessage.Text & vbCrLf & vbCrLf
                Dim sw As New System.IO.StreamWriter(path, True)
                sw.Write(CntnToWrite)
                sw.Close()
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()
                ' Clearing the text raises TextChanged, which disables the send button again until
                ' something is typed.
                txtOutboxMessage.Text = ""
                txtOutboxMessage.Focus()
            End If
        Catch ex As Exception
            ' Re-enabled so that the user can retry after a failure.
            btSendMessage.Enabled = True
            MsgBox("Message could not be sent: " & ex.Message)
        End Try
    End Sub

    Private Sub txtOutboxMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyDown
        ' Ctrl+B switches the selection between bold and regular, Tab leaves the box, and any
        ' other key marks the status as typing.
        If e.KeyCode = Keys.B AndAlso e.Modifiers = Keys.Control Then
            ' SelectionFont is Nothing when the selection mixes fonts, and that case is treated as
            ' regular, so it turns bold. Any non-regular style, such as italic, is set back to
            ' regular.
            If txtOutboxMessage.SelectionFont Is Nothing OrElse txtOutboxMessage.SelectionFont.Style = FontStyle.Regular Then
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, FontStyle.Bold)
            Else
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, FontStyle.Regular)
            End If
        ElseIf e.KeyCode = Keys.Tab Then
            cmbStatus.Text = "Online"
            ' Suppressing the key press keeps a tab character out of the box while focus moves to
            ' the send button.
            e.SuppressKeyPress = True
            btSendMessage.Focus()
        Else
            cmbStatus.Text = "typing..."
        End If
        ' KeyDown runs before the pressed character is inserted, so the first letter typed into an
        ' empty box leaves the button disabled here; TextChanged then enables it.
        If Len(Trim(Replace(txtOutboxMessage.Text, vbCrLf, ""))) = 0 Then btSendMessage.Enabled = False Else btSendMessage.Enabled = True
    End Sub

    Private Sub txtOutboxMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyUp
        ' KeyUp puts the status back to Online, so "typing..." shows only while a key is held.
        p.Show = ShowType.chat
        cmbStatus.Text = "Online"
    End Sub

    Private Sub txtOutboxMessage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtOutboxMessage.MouseDown
    End Sub

    Private Sub txtOutboxMessage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOutboxMessage.TextChanged
        ' Runs after the text has changed, so the button follows the current text.
        If Len(Trim(Replace(txtOutboxMessage.Text, vbCrLf, ""))) = 0 Then btSendMessage.Enabled = False Else btSendMessage.Enabled = True
    End Sub

    Private Sub FrmQuery_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Reverses LvFriendList_SingleClick: the friend list takes the inbox width and both
        ' message panels collapse to 0.
        pnlFriendList.Width = pnlInboxMessage.Width
        pnlInboxMessage.Width = 0
        pnlSendMessage.Width = 0
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ' On OK the history file is truncated to empty. It is touched, and the inbox cleared, only
        ' if the file already exists.
        If MsgBox("Arr you sure want to clear message history?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim path As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & lblSendToParty.Tag & "Message.txt"
            Dim CntnToWrite As String = ""
            If File.Exists(path) = True Then
                Dim sw As New System.IO.StreamWriter(path, False)
                sw.Write(CntnToWrite)
                sw.Close()
                txtInboxMessage.Text = ""
            End If
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Accepts the selected partner request. It renames the notification, registers the friendship
    ''' through the web API, and exchanges subscribed and subscribe presence. It then adds a roster
    ''' row, hooks the callbacks and removes the notification. If no item is selected,
    ''' SelectedItems(0) throws and any failure shows the internet hint in Label2.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try
            ' On the UI thread InvokeRequired is false, so NameChange runs directly.
            If Me.LvNotification.InvokeRequired Then
                Dim d As New NameChange_Delegate(AddressOf NameChange)
                LvNotification.BeginInvoke(d, New Object() {lblCompanyName.Text})
            Else
                NameChange(lblCompanyName.Text)
            End If

            ' The request carries the stored e-mail and password, the current user ID, the
            ' lowercased friend ID from SubItems(5) and the company name.
            jsonString = "{""reqtype"":""addfriend"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & Me.LvNotification.SelectedItems(0).SubItems(5).Text.ToLower() & """,""friendname"":""" & lblCompanyName.Text & """}"
            Dim jsonResult As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "ENCRYPTION_KEY_PLACEHOLDER"), ObjConMod.ApiUrl)
            Dim ja As JObject = JObject.Parse(ObjConMod.DecryptWithKey(jsonResult, "ENCRYPTION_KEY_PLACEHOLDER"))
            Dim response As String = ja.SelectToken("response").ToString

            ' ToString on a string token keeps its JSON quotes, so the reply is compared with "OK"
            ' in quotes, ignoring case. With And, all three conditions are evaluated even when the
            ' reply is not OK.
            If response.ToUpper = Chr(34) & "OK" & Chr(34) And ObjConMod.IsInternetOn() And xmpp.Authenticated Then
                p.To = New Jid(Me.LvNotification.SelectedItems(0).SubItems(5).Text.ToLower() & UseSrvr)
                ' subscribed grants the requester this user's presence, and the subscribe that
                ' follows asks for theirs.
                p.Type = PresenceType.subscribed
                xmpp.Send(p)
                xmpp.SendMyPresence()

                p.To = New Jid(Me.LvNotification.SelectedItems(0).SubItems(5).Text.ToLower() & UseSrvr)
                p.Type = PresenceType.subscribe
                xmpp.Send(p)

                xmpp.SendMyPresence()

                ' Single quotes are doubled for the DataTable.Select filter. A row is added only
                ' when this user ID and friend ID pair is not present, which keeps duplicates out.
                Dim ldr() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "' and LedgerID='" & Me.LvNotification.SelectedItems(0).SubItems(5).Text.ToLower().Replace("'", "''") & "'")
                If ldr.Length = 0 Then
                    Dim ldr1 As DataRow = ObjConMod.dtRoaster.NewRow
                    ' Roster columns in order: friend ID, own user ID, lowercased display name,
                    ' and an empty fourth value.
                    ldr1(0) = Me.LvNotification.SelectedItems(0).SubItems(5).Text.ToLower()
                    ldr1(1) = txtUserID.Text
                    ldr1(2) = Me.LvNotification.SelectedItems(0).SubItems(1).Text.ToLower()
                    ldr1(3) = ""
                    ObjConMod.dtRoaster.Rows.Add(ldr1)
                    ObjConMod.AdRoasterTreeView(Me.LvNotification.SelectedItems(0).SubItems(5).Text.ToLower(), Me.LvNotification.SelectedItems(0).SubItems(1).Text, txtUserID.Text)

                End If


                ' BareJidComparer matches any resource of the friend's JID, so their presence and
                ' messages reach PresenceCallback and MessageCallBack from every client.
                xmpp.PresenceGrabber.Add(New Jid(Me.LvNotification.SelectedItems(0).SubItems(5).Text.ToLower() & UseSrvr), New BareJidComparer, AddressOf PresenceCallback, Nothing)
                xmpp.MesagageGrabber.Add(New Jid(Me.LvNotification.SelectedItems(0).SubItems(5).Text.ToLower() & UseSrvr), New BareJidComparer, New MessageCB(AddressOf MessageCallBack), Nothing)

                MsgBox("You have successfully added " & Me.LvNotification.SelectedItems(0).SubItems(1).Text & " as your ElmeTro Partner.")

                ' Each line of the notification file is encrypted with ShKey, and after decryption
                ' its fields are split on "ø". Lines whose first field matches the item's Text,
                ' compared in lowercase with quotes removed, are dropped, as are blank lines.
                ' Example: three lines with one match leave two lines, each with a CRLF before it.
                Dim path As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "notification.txt"
                If File.Exists(path) = True Then
                    Dim sr2 As New System.IO.StreamReader(path)
                    Dim CntntoSave As String = ""
                    Dim s As String
                    While sr2.Peek <> -1
                        s = sr2.ReadLine()
                        If s.Trim <> "" Then
                            Dim ff() As String = ObjConMod.DecryptWithKey(s, ShKey).Split("ø")
                            If ff(0).ToString.ToLower.Replace(Chr(34), "") <> Me.LvNotification.SelectedItems(0).Text.ToLower.Replace(Chr(34), "") Then
                                CntntoSave = CntntoSave & vbCrLf & s
                            End If
                        End If
                    End While
                    sr2.Close()
                    Dim sw2 As New System.IO.StreamWriter(path)
                    sw2.Write(CntntoSave)
                    sw2.Close()
                End If
                ' Removes the answered notification and closes the alert so the list can be used
                ' again.
                Me.LvNotification.Items.Remove(Me.LvNotification.Items(Me.LvNotification.SelectedItems(0).Index))
                Me.LvNotification.Enabled = True
                pnlAlert.Visible = False
            End If
        Catch ex As Exception
            Me.Label2.Text = "Please Check Internet."
        End Try
    End Sub

    ''' <summary>
    ''' Rejects the selected request by sending unsubscribe, then cleans the notification file as
    ''' Button9_Click does. Exceptions, including having no item selected, are swallowed without a
    ''' message.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try
            If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                p.To = New Jid(Me.LvNotification.SelectedItems(0).SubItems(5).Text.ToLower() & UseSrvr)
                p.Type = PresenceType.unsubscribe
                xmpp.Send(p)
                xmpp.SendMyPresence()
                MsgBox("You have rejected request of " & Me.LvNotification.SelectedItems(0).SubItems(1).Text & " to add as your ElmeTro Partner.")

                Dim path As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "notification.txt"
                If File.Exists(path) = True Then
                    Dim sr2 As New System.IO.StreamReader(path)
                    Dim CntntoSave As String = ""
                    Dim s As String
                    While sr2.Peek <> -1
                        s = sr2.ReadLine()
                        If s.Trim <> "" Then
                            Dim ff() As String = ObjConMod.DecryptWithKey(s, ShKey).Split("ø")
                            If ff(0).ToString.ToLower.Replace(Chr(34), "") <> Me.LvNotification.SelectedItems(0).Text.ToLower.Replace(Chr(34), "") Then
                                CntntoSave = CntntoSave & vbCrLf & s
                            End If
                        End If
                    End While
                    sr2.Close()
                    Dim sw2 As New System.IO.StreamWriter(path)
                    sw2.Write(CntntoSave)
                    sw2.Close()
                End If
                Me.LvNotification.Items.Remove(Me.LvNotification.Items(Me.LvNotification.SelectedItems(0).Index))
                Me.LvNotification.Enabled = True
                pnlAlert.Visible = False
            Else
                MsgBox("Please check Internet.")
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        ' Dismisses the alert without answering; the notification stays both in the list and in
        ' the file.
        Me.LvNotification.Enabled = True
        pnlAlert.Visible = False
    End Sub

    Private Sub NameChange(ByVal StrStatus As String)
        ' DoEvents processes pending window messages before the selected notification's
        ' SubItems(1) receives the new name.
        Application.DoEvents()
        Me.LvNotification.SelectedItems(0).SubItems(1).Text = StrStatus
    End Sub

    Private Sub txtAccID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.Click
        ' A LightGray foreground marks the placeholder text, so a click or focus clears only the
        ' placeholder and never typed text.
        If txtAccID.ForeColor = Color.LightGray Then
            txtAccID.Text = ""
            txtAccID.ForeColor = Color.Black
        End If
    End Sub

    Private Sub txtAccID_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.GotFocus
        If txtAccID.ForeColor = Color.LightGray Then
            txtAccID.Text = ""
            txtAccID.ForeColor = Color.Black
        End If
    End Sub

    Private Sub txtAccID_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.LostFocus
        ' An empty or whitespace-only box gets the hint back in LightGray when focus leaves.
        If txtAccID.Text.Trim = "" Then
            txtAccID.Text = "Enter ElmeTroID or MobileNo"
            txtAccID.ForeColor = Color.LightGray
        End If

    End Sub
End Class
