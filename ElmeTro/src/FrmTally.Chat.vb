' Runs the chat and voucher-inbox side of the form. It rejects an inbox voucher and notifies its
' sender, opens a partner's conversation from the friend list, and sends typed or socket-relayed
' messages as hand-built JSON over XMPP. Each sent message is appended to a per-partner local log
' file. The methods share form-level state (xmpp, JidRecv, outMessage, ShKey, Srvr, UseSrvr,
' LocalFolder). The current chat partner's ID lives in lblSendToParty.Tag. OpenSelectedPartnerChat
' must set that Tag before SendMessage or clearing the history can target the right JID and log
' file.
Imports System.IO
Imports agsXMPP
Imports System.Data.OleDb
Imports agsXMPP.protocol.client
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Net.Mail
Imports System.Windows.Forms.ListView
Imports System.Xml.Serialization

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does nothing unless KeyEvent is True, so the default call is a no-op. A row must be selected
    ''' in LvVoucherInbox; with none, Item(0) throws and the empty Catch ends the call with nothing
    ''' changed.
    ''' </summary>
    Private Sub SkipVoucher(Optional ByVal KeyEvent As Boolean = False, Optional ByVal ItemID As Integer = 0)
        Try
            If KeyEvent Then
                ' The index is captured before the other calls so the same row can be removed from
                ' the list at the end.
                Dim SelectIdx As Integer = LvVoucherInbox.SelectedItems.Item(0).Index
                Dim SelectItem As String = LvVoucherInbox.SelectedItems.Item(0).Text
                ' The row's text is its message ID, the same value sent back as msgid in the
                ' rejection notice below.
                RemoveFromVoucherInbox(txtUserID.Text, ShKey, SelectItem)
                ''Purchase Reject msg

                JidRecv = LvVoucherInbox.SelectedItems.Item(0).SubItems(16).Text.Replace("""", "") & "@" & Srvr
                ' Column 16 holds the sender's ID, with quotes stripped; for example "1234" with
                ' quotes becomes 1234@ followed by Srvr. Only numeric sender IDs get the
                ' plain-JSON "Not Approved" expstatus notice.
                If IsNumeric(LvVoucherInbox.SelectedItems.Item(0).SubItems(16).Text.Replace("""", "")) Then
                    outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems.Item(0).Text.Replace("""", "") & """,""vtype"":""" & "expstatus" & """,""vstatus"":""Not Approved"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & """,""fromuser"":""" & txtUserID.Text & """}"
                    SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                End If
                ' When the ask option is ticked, the party's status is updated with "never" before
                ' the row disappears.
                If chkAskSalesInbox.Checked = True Then
                    UpdatePartyStatus(CmbCompany.Text, lblPartyNameSalesInbox.Text, "never", ipadd, 3, txtPort.Text)
                End If
                LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(SelectIdx))
                pnlSalesInbox.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub txtPostLaterSalesInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPostLaterSalesInbox.Click
        pnlSalesInbox.Visible = False
    End Sub

    ''' <summary>
    ''' A received "Sales Voucher" is posted through PostPurchase; every other voucher type goes
    ''' through PostSales.
    ''' </summary>
    Private Sub BtPostVoucherSalesInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtPostVoucherSalesInbox.Click

        If lblVoucherTypeSalesInbox.Text = "Sales Voucher" Then
            PostPurchase("Local", 0)
        Else
            PostSales("Local", False, 0)
        End If

    End Sub

    ''' <summary>
    ''' Click, DoubleClick, ItemSelectionChanged and SelectedIndexChanged all call
    ''' OpenSelectedPartnerChat, so one click can clear and reload the conversation more than once.
    ''' </summary>
    Private Sub LvFriendListMessage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.Click
        OpenSelectedPartnerChat()

    End Sub

    Private Sub LvFriendListMessage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.DoubleClick
        OpenSelectedPartnerChat()
    End Sub
    Private Sub LvFriendListMessage_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles LvFriendListMessage.ItemSelectionChanged
        OpenSelectedPartnerChat()
    End Sub
    Private Sub LvFriendListMessage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.SelectedIndexChanged
        OpenSelectedPartnerChat()
    End Sub

    ''' <summary>
    ''' Column 0 of the friend row is the partner ID, kept in the label's Tag; column 1 is the
    ''' display name. Ampersands are doubled so the Label shows them instead of treating them as
    ''' mnemonic markers.
    ''' </summary>
    Private Sub OpenSelectedPartnerChat()
        Try
            If LvFriendListMessage.SelectedItems.Count > 0 Then
                txtInboxMessage.Text = ""
                lblSendToParty.Text = LvFriendListMessage.SelectedItems.Item(0).SubItems(1).Text.Replace("&", "&&")
                lblSendToParty.Tag = LvFriendListMessage.SelectedItems.Item(0).Text
                LoadMessage(LvFriendListMessage.SelectedItems.Item(0).Text)
                ' Resets both the user#partner tree node and the user's own node to black regular
                ' text once the conversation is opened.
                UpdateTreeViewDetail(txtUserID.Text & "#" & LvFriendListMessage.SelectedItems.Item(0).Text, Color.Black, FontStyle.Regular)
                UpdateTreeViewDetail(txtUserID.Text, Color.Black, FontStyle.Regular)
                txtOutboxMessage.Enabled = True
                ' Collapses the friend list only while it is still visible. For example, a
                ' 600-wide list with pnlfriendListWidth 200 makes both chat panels 400 wide, and
                ' LinkLabel1 later reverses this.
                If pnlFriendList.Width > 0 Then
                    pnlInboxMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlSendMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlFriendList.Width = 0
                End If
            End If
            ' Runs even when nothing is selected, so focus always returns to the compose box.
            txtOutboxMessage.Select(0, 0)
            txtOutboxMessage.Focus()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btSendMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSendMessage.Click

        SendMessage()

    End Sub
    Private Sub SendMessage()
        Try
            ' The button is disabled for the send and re-enabled on both the normal and the
            ' exception path.
            btSendMessage.Enabled = False
            ' A 17-digit millisecond timestamp followed by the user ID, so two sends from the same
            ' user differ unless they fall in the same millisecond.
            Dim MsgID As String = Date.Now.ToString("yyyyMMddHHmmssfff") & txtUserID.Text
            JidRecv = lblSendToParty.Tag & "@" & Srvr
            ' The body is URL-encoded so quotes and line breaks cannot break the concatenated
            ' JSON; the company name goes through JsonText.
            outMessage = "{""msgid"":""" & MsgID & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & lblSendToParty.Tag & """,""vtype"":""" & "message" & """,""message"":""" & System.Web.HttpUtility.UrlEncode(txtOutboxMessage.Text) & """,""fromuser"":""" & txtUserID.Text & """}"
            ' Numeric partner IDs receive plain JSON, matching the numeric check in SkipVoucher;
            ' all other IDs get the payload encrypted with ShKey.
            If Not IsNumeric(lblSendToParty.Tag) Then
                outMessage = EncryptWithKey(outMessage, ShKey)
            End If
            If xmpp.Authenticated = True And IsInternetOn() = True Then
                SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                txtInboxMessage.Text += vbCrLf + vbCrLf + "You ->  " & txtOutboxMessage.Text
                ' The log is opened in append mode under LocalFolder, named from the encoded
                ' user+partner pair plus "Message.txt". LinkLabel2 truncates this same file.
                Dim FileName As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text & lblSendToParty.Tag) & "Message.txt"
                '''rewrite msg file
                Dim Msgstr As String = "You ->  " & txtOutboxMessage.Text & vbCrLf & vbCrLf
                Dim objWriter As New System.IO.StreamWriter(FileName, True)
                objWriter.Write(Msgstr)
                objWriter.Close()
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()

                txtOutboxMessage.Text = ""
                txtOutboxMessage.Focus()
            Else
                ' The compose text is left in place, so the user can send it again once the
                ' connection returns.
                Label12.Text = "Internet not working. Please check internet."
            End If
            btSendMessage.Enabled = True
        Catch e As Exception
            btSendMessage.Enabled = True
            Label12.Text = "Message could not be sent."
        End Try
    End Sub

    ''' <summary>
    ''' Bool is the caller's result flag. It is reset to False first and set True only after both
    ''' the send and the log write succeed, so a roster miss, being offline or an exception all
    ''' leave it False.
    ''' </summary>
    Public Sub SendMessageFromSocket(ByVal FromParty As String, ByVal ToParty As String, ByVal MsgStr As String, ByRef Bool As Boolean, ByVal vType As String, ByVal Remark As String, ByVal msgid As String)
        Try

            Bool = False
            Dim outMessage As String = ""
            ' A message ID of 42 becomes "socket42" followed by the user ID.
            msgid = "socket" & msgid & txtUserID.Text
            '''Send From Socket

            MsgStr &= "&elmetrofromparty=" & FromParty & "&elmetrotoparty=" & ToParty
            ' Single quotes are doubled for the DataTable.Select expression, so A'B becomes A''B.
            ' A recipient missing from dtRoaster ends the call with Bool still False.
            Dim DRS As DataRow() = dtRoaster.Select("CompanyID='" & Replace(txtUserID.Text, "'", "''") & "' and LedgerID='" & Replace(ToParty, "'", "''") & "'")
            If DRS.Length = 0 Then Exit Sub
            JidRecv = ToParty & "@" & Srvr
            outMessage = "{""msgid"":""" & msgid & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & ToParty & """,""vtype"":""" & vType.ToUpper & """,""message"":""" & MsgStr & """,""sendby"":""socket"",""subject"":""" & Remark & """}"

            ' Socket messages are always encrypted, whatever the recipient ID looks like.
            outMessage = EncryptWithKey(outMessage, ShKey)

            If xmpp.Authenticated = True And IsInternetOn() = True Then
                SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")

                ' Socket traffic is logged to a separate "httpMessage.txt" file, not the chat log
                ' that LinkLabel2 clears.
                Dim FileName As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text & ToParty) & "httpMessage.txt"
                '''rewrite msg file
                Dim LogStr As String = "You ->  " & MsgStr & vbCrLf & vbCrLf
                Dim objWriter As New System.IO.StreamWriter(FileName, True)
                objWriter.Write(LogStr)
                objWriter.Close()
                Bool = True
            Else
                Label12.Text = "Internet not working. Please check internet."
            End If
            btSendMessage.Enabled = True


        Catch e As Exception
        End Try
    End Sub

    Private Sub txtOutboxMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyDown
        ' Ctrl+B toggles bold. A mixed selection (SelectionFont is Nothing) or a regular one
        ' becomes bold, and anything else becomes regular. Both cases rebuild the font from the
        ' box's base family and size.
        If e.KeyCode = Keys.B AndAlso e.Modifiers = Keys.Control Then

            If txtOutboxMessage.SelectionFont Is Nothing OrElse txtOutboxMessage.SelectionFont.Style = System.Drawing.FontStyle.Regular Then
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, System.Drawing.FontStyle.Bold)
            Else
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, System.Drawing.FontStyle.Regular)
            End If
        ElseIf e.KeyCode = Keys.Tab Then

            cmbStatus.Text = "Online"
            ' Suppressing the key keeps Tab and Ctrl+Enter from inserting text before focus moves
            ' or the message is sent.
            e.SuppressKeyPress = True
            btSendMessage.Focus()

        ElseIf e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.Control Then
            e.SuppressKeyPress = True
            SendMessage()

        Else        '''Start show typing...
            ' Any other key shows "typing..."; KeyUp sets the status back to Online.
            cmbStatus.Text = "typing..."

        End If
        ''''''Sendend button disable/enable'''
        If Len(Trim(Replace(txtOutboxMessage.Text, vbNewLine, ""))) = 0 Then
            ' KeyDown fires before the key changes the text, so this check sees the old text;
            ' TextChanged repeats it with the new text.
            btSendMessage.Enabled = False
        Else
            btSendMessage.Enabled = True
        End If
        ''''''Endof Sendend button disable/enable'''

    End Sub
    Private Sub txtOutboxMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyUp
        p.Show = ShowType.chat
        cmbStatus.Text = "Online"
    End Sub

    Private Sub txtOutboxMessage_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtOutboxMessage.MouseDown
    End Sub
    Private Sub txtOutboxMessage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOutboxMessage.TextChanged
        ' Text made only of spaces and line breaks counts as empty and disables sending.
        If Len(Trim(Replace(txtOutboxMessage.Text, vbNewLine, ""))) = 0 Then btSendMessage.Enabled = False Else btSendMessage.Enabled = True
    End Sub

    Private Sub FrmTally_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Gives the friend list the inbox panel's width and hides both chat panels, undoing the
        ' collapse in OpenSelectedPartnerChat.
        pnlFriendList.Width = pnlInboxMessage.Width
        pnlInboxMessage.Width = 0
        pnlSendMessage.Width = 0
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        OpenLedger(sender, e)
    End Sub
    ''' <summary>
    ''' Needs a selected row in ListView1; without one, Item(0) throws and the Catch leaves the
    ''' panel half set up.
    ''' </summary>
    Private Sub OpenLedger(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            BtLedgerDisplay.Visible = True
            BtSendStatmentRequest.Visible = False
            pnlLedgerPeriod.Visible = True
            BtSendStatement.Visible = False
            txtFrmLedgerDate.ValidatingType = GetType(System.DateTime)
            txtToLedgerDate.ValidatingType = GetType(System.DateTime)
            ' The dates are yyyyMMdd strings. When the post-from and books-from values are equal,
            ' the post-from label is used, otherwise the books-from label.
            Dim FDate As String = IIf(Val(lblPostFromDate.Text) = Val(lblBooksFromDate.Text), lblPostFromDate.Text, lblBooksFromDate.Text)
            ' The end date is 31 March of the next calendar year: year Y gives the text (Y+1)
            ' followed by 0331.
            Dim ToDate As String = CInt(Val(Format(DateTime.Now, "yyyy"))) + 1 & "0331"
            BtLedgerDisplay.Tag = ListView1.SelectedItems.Item(0).SubItems(0).Text
            cmbLedgerName.Text = ListView1.SelectedItems.Item(0).SubItems(0).Text
            ' Rebuilds yyyyMMdd as day, month name and year, then parses it with CDate under the
            ' current culture.
            txtFrmLedgerDate.Text = CDate(FDate.Substring(6, 2).ToString & MonthName(FDate.Substring(4, 2)) & FDate.Substring(0, 4))
            txtToLedgerDate.Text = CDate(ToDate.Substring(6, 2).ToString & MonthName(ToDate.Substring(4, 2)) & ToDate.Substring(0, 4))
            txtFrmLedgerDate.Focus()
            txtFrmLedgerDate.SelectionStart = 0
            txtFrmLedgerDate.SelectionLength = txtFrmLedgerDate.Text.Length
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ' On OK, the partner's Message.txt is overwritten with an empty string. If the file does
        ' not exist, the text box is not cleared either.
        If MsgBox("Arr you sure want to clear message history?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim FileName As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text & lblSendToParty.Tag) & "Message.txt"
            Dim Msgstr As String = ""
            If System.IO.File.Exists(FileName) = True Then
                Dim objWriter As New System.IO.StreamWriter(FileName, False)
                objWriter.Write(Msgstr)
                objWriter.Close()
                txtInboxMessage.Text = ""
            Else
            End If
        Else
        End If
    End Sub

    Private Sub txtAccID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.Click
        ' LightGray marks the placeholder text. Click and focus both clear it, and LostFocus
        ' restores it when the box is left blank.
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
        If txtAccID.Text.Trim = "" Then
            txtAccID.Text = "ElmeTroID or MobileNo"
            txtAccID.ForeColor = Color.LightGray
        End If
    End Sub

End Class
