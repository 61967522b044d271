' Runs the chat side of the form over an XMPP connection. Clicking a friend loads that
' conversation and hands the friend list's width to the message panels. SendMessage builds a JSON
' message, encrypts it with ShKey unless the recipient ID is numeric, sends it and appends it to a
' per-pair history file. Accepting a partner request first registers the friendship with the web
' API, then exchanges presence subscriptions, adds a roster row and registers callbacks. Accepting
' or rejecting both remove the request from the encrypted notification file and from the list. The
' presence object p, the xmpp connection and the key ShKey are shared across these handlers.
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.Xml.Dom

Imports Microsoft.Win32.RegistryKey
Imports System.Drawing
Imports agsXMPP.protocol.iq.roster
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SQLite

Imports Microsoft.Office.Interop
Imports agsXMPP.Idn

Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

    ''' <summary>
    ''' Delegate signatures for handing a call to a control's Invoke or BeginInvoke. In this file
    ''' only NameChange_Delegate is used that way, in Button9_Click.
    ''' </summary>
    Private Delegate Sub ListViewAddItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewPostItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewSalesDetailAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label)
    Private Delegate Sub del()
    Private Delegate Sub ListViewSalesDetailInboxAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label)
    Private Delegate Sub ListViewAddPaymentItem_Delegate(ByRef LvOutbox As ListView, ByRef dt1 As DataTable, ByRef dtBank As DataTable, ByRef dtPayLedger As DataTable)
    Private Delegate Sub ListViewAddSalesItem_Delegate(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String)
    Private Delegate Sub ListViewVoucherInboxAddItem_Delegate(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal SUBJECT As String, ByVal QUERY As String)
    Private Delegate Sub ListViewNotification_Delegate(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String)
    Private Delegate Sub LvFriendListLoad_Delegate(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String)
    Private Delegate Sub NameChange_Delegate(ByVal StrStatus As String)
    Private Delegate Sub LvVoucherOutbox_Delegate(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
#Region "Load Friend List View"


    Private Sub LvFriendList_SingleClick()
        Try
            If LvFriendListMessage.SelectedItems.Count > 0 Then
                txtInboxMessage.Text = ""
                ' The visible name (subitem 1) goes to the label and the ID (item text) to its
                ' Tag. SendMessage reads the Tag to address the message and to name the history
                ' file.
                lblSendToParty.Text = LvFriendListMessage.SelectedItems.Item(0).SubItems(1).Text
                lblSendToParty.Tag = LvFriendListMessage.SelectedItems.Item(0).Text
                LoadMessage(LvFriendListMessage.SelectedItems.Item(0).Text)
                ' Sets the tree node keyed "userID#friendID" back to a black regular font, and
                ' then the node keyed by the user ID alone.
                UpdateTreeViewDetail(txtUserID.Text & "#" & LvFriendListMessage.SelectedItems.Item(0).Text, Color.Black, FontStyle.Regular)
                UpdateTreeViewDetail(txtUserID.Text, Color.Black, FontStyle.Regular)
                txtOutboxMessage.Enabled = True
                ' The friend list's width is handed to the message panels, and the list collapses
                ' to zero. LinkLabel1 reverses this.
                ' Only while the list is open, so a repeat run does not base the widths on 0.
                If pnlFriendList.Width > 0 Then
                    pnlInboxMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlSendMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlFriendList.Width = 0
                End If
                Exit Sub
            Else
            End If
        Catch ex As Exception

        End Try
    End Sub


#End Region


#Region "SendMessage"
    Private Sub Button7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btSendMessage.Click
        SendMessage()
    End Sub

    Private Sub SendMessage()
        Dim StrMsgId As String
        Dim StrFilPath As String
        Dim strMsg As String
        Try
            ' The button is re-enabled only in Catch. If xmpp is not authenticated, nothing is
            ' sent or saved, and the button stays off until the outbox text changes.
            Me.btSendMessage.Enabled = False
            ' The ID is a 17-digit timestamp down to milliseconds with the user ID appended. It is
            ' unique per user unless two sends fall in the same millisecond.
            StrMsgId = Date.Now.ToString("yyyyMMddHHmmssfff") & Me.txtUserID.Text
            JidRecv = lblSendToParty.Tag & "@" & Srvr
            ' JsonConvert.ToString quotes and escapes each value, so quotes or line breaks typed
            ' in the message cannot break the JSON.
            outMessage = "{""msgid"":" & JsonConvert.ToString(StrMsgId) & ",""from"":" & JsonConvert.ToString(Me.CmbCompany.Text) & ",""to"":" & JsonConvert.ToString(CStr(Me.lblSendToParty.Tag)) & ",""vtype"":""message"",""message"":" & JsonConvert.ToString(Me.txtOutboxMessage.Text) & ",""fromuser"":" & JsonConvert.ToString(Me.txtUserID.Text) & "}"
            ' Recipients whose ID is numeric get the JSON unencrypted. Every other ID gets it
            ' encrypted with ShKey.
            If Not IsNumeric(lblSendToParty.Tag) Then
                outMessage = EncryptWithKey(outMessage, ShKey)
            End If
            If xmpp.Authenticated Then
                ' The sender JID is the user ID followed by UseSrvr, while the receiver JID is the
                ' Tag, "@" and Srvr.
                SendXmppMessage(outMessage, xmpp, New Jid(Me.txtUserID.Text & UseSrvr), New Jid(JidRecv))
                txtInboxMessage.Text = txtInboxMessage.Text & vbCrLf & vbCrLf & "You ->  " & txtOutboxMessage.Text
                ' Each user and partner pair has its own history file, e.g. user "abc" and partner
                ' "xyz" give "abcxyzMessage.txt". Opening with True appends, so earlier history is
                ' kept.
                StrFilPath = LocalFolder & "\" & txtUserID.Text & lblSendToParty.Tag & "Message.txt"
                strMsg = "You ->  " & txtOutboxMessage.Text & vbCrLf & vbCrLf
                Dim sWriter As IO.StreamWriter
                sWriter = New IO.StreamWriter(StrFilPath, True)
                sWriter.Write(strMsg)
                sWriter.Close()
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()
                ' Clearing the text raises TextChanged, which disables the send button again.
                txtOutboxMessage.Text = ""
                txtOutboxMessage.Focus()
            End If
        Catch ex As Exception
            Me.btSendMessage.Enabled = True
            MsgBox("Message could not be sent: " & ex.Message)
        End Try

    End Sub


    Private Sub txtOutboxMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyDown
        If e.KeyCode = Keys.B AndAlso e.Modifiers = Keys.Control Then
            ' SelectionFont is Nothing when the selection mixes fonts, so that case falls to
            ' Regular. The new font takes the family and size of the whole box, not of the
            ' selection.
            If txtOutboxMessage.SelectionFont IsNot Nothing AndAlso txtOutboxMessage.SelectionFont.Style = FontStyle.Regular Then
                txtOutboxMessage.SelectionFont = New System.Drawing.Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, System.Drawing.FontStyle.Bold)
            Else
                txtOutboxMessage.SelectionFont = New System.Drawing.Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, FontStyle.Regular)
            End If
        ElseIf e.KeyCode = Keys.Tab Then
            cmbStatus.Text = "Online"
            ' Stops Tab from inserting a tab character, so Tab moves focus to the send button.
            e.SuppressKeyPress = True
            btSendMessage.Focus()
        Else
            cmbStatus.Text = "typing..."
        End If
        ' KeyDown fires before the key's character is applied, so this check sees the text before
        ' the keystroke. TextChanged repeats it afterwards. Text made only of line breaks and
        ' spaces counts as empty.
        If Len(Trim(Replace(txtOutboxMessage.Text, vbCrLf, ""))) = 0 Then
            btSendMessage.Enabled = False
        Else
            btSendMessage.Enabled = True
        End If
    End Sub

    Private Sub txtOutboxMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyUp
        ' Paired with KeyDown, the status reads "typing..." only while a key is held and returns
        ' to "Online" on release.
        p.Show = ShowType.chat
        cmbStatus.Text = "Online"
    End Sub

    Private Sub txtOutboxMessage_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtOutboxMessage.MouseDown

    End Sub



    Private Sub txtOutboxMessage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOutboxMessage.TextChanged
        If Len(Trim(Replace(txtOutboxMessage.Text, vbCrLf, ""))) = 0 Then
            btSendMessage.Enabled = False
        Else
            btSendMessage.Enabled = True
        End If
    End Sub
#End Region


    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Reverses LvFriendList_SingleClick: the list takes the inbox panel's width and both
        ' message panels collapse.
        pnlFriendList.Width = pnlInboxMessage.Width
        pnlInboxMessage.Width = 0
        pnlSendMessage.Width = 0
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        If MsgBox("Arr you sure want to clear message history?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim strFilePath As String
            Dim strMsg As String
            strFilePath = LocalFolder & "\" & Me.txtUserID.Text & lblSendToParty.Tag & "Message.txt"
            strMsg = ""
            If System.IO.File.Exists(strFilePath) Then
                Dim sWriter As IO.StreamWriter
                ' Opening with False truncates, so the file remains but is empty. If the file does
                ' not exist, the textbox is not cleared either.
                sWriter = New IO.StreamWriter(strFilePath, False)
                sWriter.Write(strMsg)
                sWriter.Close()
                txtInboxMessage.Text = ""
            Else

            End If
        Else
        End If
    End Sub


    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try
            Dim o As JObject
            Dim jSonDataString As String
            ' Called from a click handler, so the direct branch normally runs. After this, subitem
            ' 1 of the selected request holds lblCompanyName's text, and later reads of
            ' SubItems(1) get that value.
            If LvNotification.InvokeRequired Then
                Dim d As New NameChange_Delegate(AddressOf NameChange)
                LvNotification.BeginInvoke(d, New Object() {lblCompanyName.Text})
            Else
                NameChange(lblCompanyName.Text)
            End If


            ' The friend ID is subitem 5 of the selected request, lowercased. The same lowercased
            ' value is used for the JIDs and the roster row below.
            jsonString = "{""reqtype"":""addfriend"",""userid"":" & JsonConvert.ToString(GlobleEMail) & ",""passwd"":" & JsonConvert.ToString(GloblePass) & ",""requestid"":" & JsonConvert.ToString(txtUserID.Text) & ",""friendid"":" & JsonConvert.ToString(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower) & ",""friendname"":" & JsonConvert.ToString(lblCompanyName.Text) & "}"

            ' The request is encrypted with a fixed key literal, and the reply is decrypted with
            ' that same literal.
            jSonDataString = GetWebData(EncryptWithKey(jsonString, "API_ENCRYPTION_KEY"), ApiUrl)

            ' The token's ToString returns the plain string value, which is why it is compared
            ' against "OK" without quotes.
            o = JObject.Parse(DecryptWithKey(jSonDataString, "API_ENCRYPTION_KEY"))
            ' If the reply has no "response" token, SelectToken returns Nothing and ToString
            ' throws. The Catch then shows the internet message.
            Dim reg As String = o.SelectToken("response").ToString

            ' "And" does not short-circuit, so IsInternetOn and xmpp.Authenticated are evaluated
            ' even when the reply is not OK.
            If reg.ToUpper = "OK" And IsInternetOn() And xmpp.Authenticated Then

                ' The shared presence object is reused. "subscribed" grants the requester our
                ' presence, and "subscribe" below asks for theirs, so both directions are set up.
                p.To = New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.subscribed
                xmpp.Send(p)
                xmpp.SendMyPresence()

                p.To = New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.subscribe
                xmpp.Send(p)
                xmpp.SendMyPresence()


                ' Adds a roster row only when none exists for this company and friend, so
                ' accepting twice does not duplicate the row or the tree node.
                Dim bb() As DataRow = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & "'")
                If bb.Length = 0 Then
                    Dim drnew As DataRow = dtRoaster.NewRow
                    drnew.Item(0) = LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower
                    drnew.Item(1) = txtUserID.Text
                    drnew.Item(2) = LvNotification.SelectedItems.Item(0).SubItems(1).Text.ToLower
                    drnew.Item(3) = ""
                    dtRoaster.Rows.Add(drnew)
                    AdRoasterTreeView(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower, LvNotification.SelectedItems.Item(0).SubItems(1).Text, txtUserID.Text)

                End If

                ' BareJidComparer matches on user@server only, so presence and messages from any
                ' resource of this contact reach the callbacks.
                xmpp.PresenceGrabber.Add(New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr), New agsXMPP.Collections.BareJidComparer, AddressOf PresenceCallback, Nothing)
                xmpp.MesagageGrabber.Add(New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr), New agsXMPP.Collections.BareJidComparer, AddressOf MessageCallBack, Nothing)
                MsgBox("You have successfully added " & LvNotification.SelectedItems.Item(0).SubItems(1).Text & " as your ElmeTro Partner.")


                Dim StrFilePath As String
                ' Each non-blank line is a record encrypted with ShKey, with fields separated by
                ' "ø". Field 0 is compared, ignoring case and quotes, to the selected item's text.
                ' For example, a decrypted record whose field 0 is "REQ1" is dropped when the item
                ' text is req1.
                StrFilePath = LocalFolder & "\" & txtUserID.Text & "notification.txt"
                If System.IO.File.Exists(StrFilePath) Then
                    Dim strFLine As String
                    Dim sReader As IO.StreamReader
                    sReader = New IO.StreamReader(StrFilePath)
                    Dim strNewFileText As String = ""
                    strFLine = ""
                    Do While sReader.Peek <> -1
                        strFLine = sReader.ReadLine
                        If strFLine.Trim <> "" Then
                            Dim strDecryptedFLine As String = DecryptWithKey(strFLine, ShKey)
                            Dim strParts() As String = strDecryptedFLine.Split("ø")
                            If strParts(0).ToString.ToLower.Replace("""", "") = Me.LvNotification.SelectedItems.Item(0).Text.ToLower.Replace("""", "") Then

                            Else
                                ' Kept lines are re-saved in their encrypted form, each preceded
                                ' by a line break. The file therefore starts with a blank line,
                                ' which the Trim check skips on the next read.
                                strNewFileText = strNewFileText & vbCrLf & strFLine
                            End If
                        End If
                    Loop
                    sReader.Close()
                    Dim sWriter As IO.StreamWriter
                    sWriter = New IO.StreamWriter(StrFilePath)
                    sWriter.Write(strNewFileText)
                    sWriter.Close()
                End If
                ' The request leaves the list only after the file is rewritten. An exception
                ' earlier in this block leaves it listed.
                Me.LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems.Item(0).Index))
                ' Re-enables the notification list and hides the alert panel, the same end state
                ' as Button11.
                Me.LvNotification.Enabled = True
                Me.pnlAlert.Visible = False
            End If

        Catch ex As Exception
            Me.Label2.Text = "Please Check Internet."
        End Try
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try
            If xmpp.Authenticated And IsInternetOn() Then

                ' A rejection sends only "unsubscribed". The web service and the roster table are
                ' not touched.
                p.To = New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr)
                p.Type = PresenceType.unsubscribed
                xmpp.Send(p)
                xmpp.SendMyPresence()

                MsgBox("You have rejected request of " & LvNotification.SelectedItems.Item(0).SubItems(1).Text & " to add as your ElmeTro Partner.")

                Dim StrFilePath As String
                StrFilePath = LocalFolder & "\" & txtUserID.Text & "notification.txt"
                ' Removes the request from the notification file by the same decrypt-and-compare
                ' pass as Button9_Click.
                If System.IO.File.Exists(StrFilePath) Then
                    Dim strFLine As String
                    Dim sReader As IO.StreamReader
                    sReader = New IO.StreamReader(StrFilePath)
                    Dim strNewFileText As String = ""
                    strFLine = ""
                    Do While sReader.Peek <> -1
                        strFLine = sReader.ReadLine
                        If strFLine.Trim <> "" Then
                            Dim strDecryptedFLine As String = DecryptWithKey(strFLine, ShKey)
                            Dim strParts() As String = strDecryptedFLine.Split("ø")
                            If strParts(0).ToString.ToLower.Replace("""", "") = Me.LvNotification.SelectedItems.Item(0).Text.ToLower.Replace("""", "") Then

                            Else
                                strNewFileText = strNewFileText & vbCrLf & strFLine
                            End If
                        End If
                    Loop
                    sReader.Close()
                    Dim sWriter As IO.StreamWriter
                    sWriter = New IO.StreamWriter(StrFilePath)
                    sWriter.Write(strNewFileText)
                    sWriter.Close()
                End If
                Me.LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems.Item(0).Index))
                Me.LvNotification.Enabled = True
                Me.pnlAlert.Visible = False

            Else
                MsgBox("Please check Internet.")
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click

        ' Closes the alert without accepting or rejecting, so the request stays in the list and in
        ' the notification file.
        Me.LvNotification.Enabled = True
        Me.pnlAlert.Visible = False
    End Sub

    Private Sub NameChange(ByVal StrStatus As String)
        ' Processes pending window messages before writing. SelectedItems.Item(0) throws if
        ' nothing is selected.
        Application.DoEvents()
        LvNotification.SelectedItems.Item(0).SubItems(1).Text = (StrStatus)
    End Sub


    Private Sub txtAccID_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.GotFocus
        ' The LightGray fore color, not the text, marks the placeholder. A user who types the
        ' placeholder text itself keeps it, because it is then black.
        If txtAccID.ForeColor = Color.LightGray Then
            txtAccID.Text = ""
            txtAccID.ForeColor = Color.Black
        End If
    End Sub

    Private Sub txtAccID_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.LostFocus
        ' Puts the placeholder back only when the box is left blank or holds only spaces.
        If txtAccID.Text.Trim = "" Then
            txtAccID.Text = "Enter ElmeTroID or MobileNo"
            txtAccID.ForeColor = Color.LightGray
        End If
    End Sub

    Private Sub txtAccID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.Click
        If txtAccID.ForeColor = Color.LightGray Then
            txtAccID.Text = ""
            txtAccID.ForeColor = Color.Black
        End If
    End Sub

    Private Sub FrmQuery_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

    End Sub

#Region "Variables"

#End Region

End Class
