' Handles the tally form's voucher, sales and chat list events: deleting or skipping vouchers,
' reporting their status back to senders, keeping zero-width columns hidden, and sending chat
' messages. Inbox deletions first rewrite the per-user encrypted VoucherInbox.txt file. They then
' send an "expstatus" JSON message over XMPP through ObjConMod, drop the list row and hide the
' detail panel. Chat sends build a JSON payload and encrypt it for non-numeric recipients; they
' send it only while the XMPP session is authenticated and the internet check passes, then append
' it to a per-recipient log file. Several handlers share form fields such as JidRecv, outMessage,
' ShKey and Srvr, so each send overwrites the values the previous one left. Most handlers swallow
' exceptions, so a missing selection simply leaves the UI as it was.
Imports System.IO
Imports System.Math
Imports agsXMPP
Imports System.Web
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region

    ''' <summary>
    ''' Removes the selected row from ListView2 only when the panel's post type reads "Remote". With
    ''' no selection SelectedItems(0) throws, and the catch leaves the list and panel untouched.
    ''' When chkAsk is ticked the party is marked "never" with code 0; the sales and inbox handlers
    ''' make the same call with 3 and 2.
    ''' </summary>
    Private Sub txtVDelete_Click_1(sender As Object, e As EventArgs) Handles txtVDelete.Click
        Try
            If lblPostType.Text = "Remote" Then
                Dim i As Integer = ListView2.SelectedItems(0).Index
                ListView2.Items.Remove(ListView2.Items(i))

                If chkAsk.Checked Then
                    ObjConMod.UpdatePartyStatus(CmbCompany.Text, lblPartyName.Text, "never", ipadd, 0, txtPort.Text)
                End If

                pnlVoucher.Visible = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ListView2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView2.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Keeps columns hidden at width 0 from being dragged open: the resize is cancelled and the new
    ''' width pinned at the current 0. Visible columns resize normally. The four handlers below
    ''' apply the same rule to their own lists.
    ''' </summary>
    Private Sub ListView1_ColumnWidthChanging(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles ListView1.ColumnWidthChanging
        Try
            If Me.ListView1.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = Me.ListView1.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ListView2_ColumnWidthChanging(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles ListView2.ColumnWidthChanging
        Try
            If Me.ListView2.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = Me.ListView2.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LvVoucherOutbox_ColumnWidthChanging(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles LvVoucherOutbox.ColumnWidthChanging
        Try
            If Me.LvVoucherOutbox.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = Me.LvVoucherOutbox.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LvVoucherInbox_ColumnWidthChanging(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles LvVoucherInbox.ColumnWidthChanging
        Try
            If Me.LvVoucherInbox.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = Me.LvVoucherInbox.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LvVoucherDetail_ColumnWidthChanging(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles LvVoucherDetail.ColumnWidthChanging
        Try
            If Me.LvVoucherDetail.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = Me.LvVoucherDetail.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LvVoucherDetailInbox_ColumnWidthChanging(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles LvVoucherDetailInbox.ColumnWidthChanging
        Try
            If Me.LvVoucherDetailInbox.Columns(e.ColumnIndex).Width = 0 Then
                e.Cancel = True
                e.NewWidth = Me.LvVoucherDetailInbox.Columns(e.ColumnIndex).Width
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a locally posted inbox voucher in three steps. It drops the voucher's line from the
    ''' user's VoucherInbox.txt, tells a numeric sender it was "Not Approved", then removes the row
    ''' and hides the panel. An exception in any step stops the later ones.
    ''' </summary>
    Private Sub txtVDeleteInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVDeleteInbox.Click
        Try
            If lblPostTypeInbox.Text = "Local" Then

                ' Index and text are captured before the file rewrite, so the row removed
                ' afterwards is the one whose ID was matched.
                Dim selvoucherindex As Integer = LvVoucherInbox.SelectedItems(0).Index
                Dim selvoucherText As String = LvVoucherInbox.SelectedItems(0).Text
                Dim FileLoc As String = ""
                FileLoc = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                If File.Exists(FileLoc) Then
                    Using objReader As New StreamReader(FileLoc)
                    Dim sLine As String
                    Dim strdata As String = ""
                    ' Each line is "encryptedID,rest"; the ID is decrypted, compared upper-cased
                    ' with all double quotes stripped, and re-encrypted if kept. For example, a
                    ' stored "ab12" matches a selected "AB12" and is dropped. Lines whose first
                    ' field is empty are dropped too.
                    Do While objReader.Peek() <> -1
                        sLine = objReader.ReadLine()
                        Dim arr() As String = sLine.Split(",")
                        If arr(0).ToString <> "" Then
                            arr(0) = ObjConMod.DecryptWithKey(arr(0), ShKey)
                            If (Replace(arr(0).ToUpper, """", "")).Replace("""", "") <> selvoucherText.Replace("""", "").ToUpper Then
                                ' Lines are joined with vbNewLine only between entries, so the
                                ' rewritten file has no trailing newline and becomes empty when
                                ' every line is removed. Only the first two comma fields of each
                                ' kept line are written back.
                                strdata &= IIf(strdata.ToString <> "", vbNewLine & ObjConMod.EncryptWithKey(arr(0), ShKey) & "," & arr(1), ObjConMod.EncryptWithKey(arr(0), ShKey) & "," & arr(1))
                            End If
                        End If
                    Loop
                    objReader.Close()

                    ' The writer replaces the whole file with the filtered text; the reader is
                    ' closed just before, so the file can be opened again for writing.
                    Dim objWriter As New System.IO.StreamWriter(FileLoc)
                    objWriter.Write(strdata)
                    objWriter.Close()
                    End Using
                End If
                ' Sub-item 16 holds the sender's ID; quotes are stripped and "@" plus the server
                ' name appended to form the XMPP address. The status reply goes out only when that
                ' ID is numeric, and it carries the party's balance from GetBalance.
                JidRecv = LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace(Chr(34), "") & "@" & Srvr
                If IsNumeric(LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace(Chr(34), "")) Then
                    outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""Not Approved"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & """,""fromuser"":""" & txtUserID.Text & """}"
                    ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                End If
                LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(selvoucherindex))
                If chkAsk.Checked Then
                    ObjConMod.UpdatePartyStatus(CmbCompany.Text, lblPartyNameInbox.Text, "never", ipadd, 2, txtPort.Text)
                End If
                pnlVoucherInbox.Visible = False

            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ListView2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListView2.KeyPress
        Try
            If e.KeyChar = Convert.ToChar(Keys.Enter) Then ShowVoucher(ListView2, False)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ListView2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListView2.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then ShowVoucher(ListView2, False)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LvVoucherInbox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LvVoucherInbox.KeyPress
        Try
            If e.KeyChar = Convert.ToChar(Keys.Enter) Then ShowVoucherInbox("")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts on the inbox: Enter opens the voucher, F2 opens it with "Post", Delete
    ''' with "Del", and Ctrl+E exports the list to Excel. e.Modifiers must equal Control exactly, so
    ''' Ctrl+Shift+E does nothing.
    ''' </summary>
    Private Sub LvVoucherInbox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LvVoucherInbox.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                ShowVoucherInbox("")
            ElseIf e.KeyCode = Keys.F2 Then
                ShowVoucherInbox("Post")
            ElseIf e.KeyCode = Keys.Delete Then
                ShowVoucherInbox("Del")
            ElseIf e.KeyCode = Keys.E AndAlso e.Modifiers = Keys.Control Then
                ' Export repeats until it succeeds or the user picks Cancel in the retry box.
                Do While True
                    If Not ObjConMod.ExportToExcel(LvVoucherInbox, Label2) Then
                        If MsgBox("Unable to export. Try again", vbRetryCancel, _Company) = vbRetry Then
                            Continue Do
                        Else
                            Exit Do
                        End If

                    Else
                        Exit Do
                    End If
                Loop
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Marks the selected inbox voucher "On Hold" for its sender. Unlike the delete paths, this
    ''' sends through xmpp.Send directly, with no numeric-ID check, and only when authenticated and
    ''' online. And evaluates both sides, so IsInternetOn runs even when the session is not
    ''' authenticated.
    ''' </summary>
    Private Sub txtPostLaterInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPostLaterInbox.Click
        Try
            JidRecv = LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace(Chr(34), "") & "@" & Srvr
            outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""On Hold"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & """,""fromuser"":""" & txtUserID.Text & """}"
            If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                xmpp.Send(New agsXMPP.protocol.client.Message(New Jid(JidRecv), agsXMPP.protocol.client.MessageType.chat, outMessage))
            End If
        Catch ex As Exception

        End Try
        ' Outside the Try, so the panel hides even when nothing was selected or the send threw.
        pnlVoucherInbox.Visible = False
    End Sub

    Private Sub LvSalesOutBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvSalesOutBox.DoubleClick
        ShowInvoice(LvSalesOutBox, False)
    End Sub

    ''' <summary>
    ''' Closes the sales detail panel without changing the list; txtPostLaterSales does the same.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        pnlSales.Visible = False

    End Sub

    Private Sub txtPostLaterSales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPostLaterSales.Click
        pnlSales.Visible = False

    End Sub

    ''' <summary>
    ''' Same as the ListView2 delete but for the sales outbox: gated on "Remote", using chkAskSales
    ''' and status code 3.
    ''' </summary>
    Private Sub txtVDeleteSales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVDeleteSales.Click
        Try
            If lblPostTypeSales.Text = "Remote" Then

                Dim i As Integer = LvSalesOutBox.SelectedItems(0).Index
                LvSalesOutBox.Items.Remove(LvSalesOutBox.Items(i))

                If chkAskSales.Checked Then
                    ObjConMod.UpdatePartyStatus(CmbCompany.Text, lblPartyNameSales.Text, "never", ipadd, 3, txtPort.Text)
                End If

                pnlSales.Visible = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub BtPostVoucherSales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtPostVoucherSales.Click
        PostSales("Remote")
    End Sub


    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        pnlSalesInbox.Visible = False
    End Sub


    Private Sub txtVDeleteSalesInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVDeleteSalesInbox.Click
        SkipVoucher()
    End Sub

    ''' <summary>
    ''' Skips an inbox voucher using the same file rewrite and "Not Approved" reply as
    ''' txtVDeleteInbox. It runs when the sales inbox post type is "Local" or when KeyEvent is True.
    ''' The selection comes from LvVoucherInbox and the balance from lblPartyNameInbox, while the
    ''' party status uses the sales inbox label with code 3. Here the party status is updated before
    ''' the row is removed.
    ''' </summary>
    Private Sub SkipVoucher(Optional ByVal KeyEvent As Boolean = False)
        Try
            ' A True KeyEvent bypasses the label check entirely.
            If lblPostTypeSalesInbox.Text = "Local" Or KeyEvent Then

                Dim selvoucherindex As Integer = LvVoucherInbox.SelectedItems(0).Index
                Dim selvoucherText As String = LvVoucherInbox.SelectedItems(0).Text
                Dim FileLoc As String = ""
                FileLoc = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                If File.Exists(FileLoc) Then
                    Using objReader As New StreamReader(FileLoc)
                    Dim sLine As String
                    Dim strdata As String = ""
                    Do While objReader.Peek() <> -1
                        sLine = objReader.ReadLine()
                        Dim arr() As String = sLine.Split(",")
                        If arr(0).ToString <> "" Then
                            arr(0) = ObjConMod.DecryptWithKey(arr(0), ShKey)
                            ' Matching is the same as in the inbox delete: upper-cased with quotes
                            ' stripped. Upper-casing before removing quotes gives the same result.
                            If (Replace(arr(0).ToUpper, """", "")).Replace("""", "") <> selvoucherText.ToUpper.Replace("""", "") Then
                                strdata &= IIf(strdata.ToString <> "", vbNewLine & ObjConMod.EncryptWithKey(arr(0), ShKey) & "," & arr(1), ObjConMod.EncryptWithKey(arr(0), ShKey) & "," & arr(1))
                            End If
                        End If
                    Loop
                    objReader.Close()

                    Dim objWriter As New System.IO.StreamWriter(FileLoc)
                    objWriter.Write(strdata)
                    objWriter.Close()
                    End Using
                End If

                JidRecv = LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace(Chr(34), "") & "@" & Srvr
                If IsNumeric(LvVoucherInbox.SelectedItems(0).SubItems(16).Text.Replace(Chr(34), "")) Then
                    outMessage = "{""msgid"":""" & LvVoucherInbox.SelectedItems(0).Text.Replace("""", "") & """,""vtype"":""expstatus"",""vstatus"":""Not Approved"",""balance"":""" & GetBalance(lblPartyNameInbox.Text) & """,""fromuser"":""" & txtUserID.Text & """}"
                    ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                End If

                If chkAskSalesInbox.Checked Then
                    ObjConMod.UpdatePartyStatus(CmbCompany.Text, lblPartyNameSalesInbox.Text, "never", ipadd, 3, txtPort.Text)
                End If

                LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(selvoucherindex))
                pnlSalesInbox.Visible = False

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtPostLaterSalesInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPostLaterSalesInbox.Click
        pnlSalesInbox.Visible = False
    End Sub

    ''' <summary>
    ''' A voucher labelled "Sales Voucher" in the sales inbox is posted locally through
    ''' PostPurchase; any other type goes to PostSales.
    ''' </summary>
    Private Sub BtPostVoucherSalesInbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtPostVoucherSalesInbox.Click
        If lblVoucherTypeSalesInbox.Text = "Sales Voucher" Then
            PostPurchase("Local")
        Else
            PostSales("Local")
        End If
    End Sub

    ''' <summary>
    ''' Click, double-click, item selection and index change all route to LvFriendList_SingleClick,
    ''' so one click can run it several times. Each run resets and reloads the same conversation.
    ''' </summary>
    Private Sub LvFriendListMessage_Click(sender As Object, e As EventArgs) Handles LvFriendListMessage.Click
        LvFriendList_SingleClick()
    End Sub

    Private Sub LvFriendListMessage_DoubleClick(sender As Object, e As EventArgs) Handles LvFriendListMessage.DoubleClick
        LvFriendList_SingleClick()
    End Sub

    Private Sub LvFriendListMessage_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles LvFriendListMessage.ItemSelectionChanged
        LvFriendList_SingleClick()
    End Sub

    Private Sub LvFriendListMessage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LvFriendListMessage.SelectedIndexChanged
        LvFriendList_SingleClick()
    End Sub
    ''' <summary>
    ''' Opens the conversation with the selected friend. It clears the transcript, shows the
    ''' friend's name and loads the saved messages. It then resets two tree nodes to black regular
    ''' text and enables the outgoing box.
    ''' </summary>
    Private Sub LvFriendList_SingleClick()
        Try
            If LvFriendListMessage.SelectedItems.Count > 0 Then
                txtInboxMessage.Text = ""
                ' The name comes from sub-item 1 and the ID from the item text, which is kept in
                ' Tag for SendMessage. Ampersands are doubled so the label shows them rather than
                ' treating them as mnemonic markers.
                lblSendToParty.Text = LvFriendListMessage.SelectedItems(0).SubItems(1).Text.Replace("&", "&&")
                lblSendToParty.Tag = LvFriendListMessage.SelectedItems(0).Text
                LoadMessage(LvFriendListMessage.SelectedItems(0).Text)
                ' Both the "user#friend" node and the user's own node are reset.
                ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & LvFriendListMessage.SelectedItems(0).Text, Color.Black, FontStyle.Regular)
                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Black, FontStyle.Regular)
                txtOutboxMessage.Enabled = True

                ' The chat panels take the friend list's width less pnlfriendListWidth, and the
                ' list then collapses. For example, 300 - 100 gives 200.
                ' Only while the list is open, so a repeat run does not base the widths on 0.
                If pnlFriendList.Width > 0 Then
                    pnlInboxMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlSendMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlFriendList.Width = 0
                End If
            End If
            ' Runs even with nothing selected, so focus always returns to the outgoing box.
            txtOutboxMessage.Select(0, 0)
            txtOutboxMessage.Focus()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSendMessage.Click
        SendMessage()
    End Sub

    ''' <summary>
    ''' Sends the outgoing text to the friend whose ID is in lblSendToParty.Tag. Once sent, it
    ''' echoes the text into the transcript and appends it to a per-friend log file.
    ''' </summary>
    Private Sub SendMessage()
        Try
            ' The button is disabled for the send and re-enabled in Finally, so an exception
            ' cannot leave it greyed out.
            btSendMessage.Enabled = False
            ' The ID is a 17-digit timestamp down to milliseconds followed by the user ID, so one
            ' user's IDs sort by send time.
            Dim msgid As String = Date.Now.ToString("yyyyMMddHHmmssfff") & txtUserID.Text

            JidRecv = lblSendToParty.Tag & "@" & Srvr
            ' The message text is URL-encoded, so quotes and line breaks in it cannot break the
            ' hand-built JSON.
            outMessage = "{""msgid"":""" & msgid & """,""from"":""" & CmbCompany.Text & """,""to"":""" & lblSendToParty.Tag & """,""vtype"":""message"",""message"":""" & System.Web.HttpUtility.UrlEncode(txtOutboxMessage.Text) & """,""fromuser"":""" & txtUserID.Text & """}"

            ' Only non-numeric recipients get the encrypted payload; numeric IDs receive plain
            ' JSON.
            If Not IsNumeric(lblSendToParty.Tag) Then outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
            ' If offline or unauthenticated, nothing is sent or logged, and the outgoing text
            ' stays in the box for another try.
            If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                txtInboxMessage.Text = txtInboxMessage.Text + vbCrLf + vbCrLf + "You ->  " + txtOutboxMessage.Text

                ' The log file is named user ID + friend ID + "Message.txt" in the local folder
                ' and opened for append, so entries build up across sessions.
                Dim strPath As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & lblSendToParty.Tag & "Message.txt"
                Dim strlogtext As String = "You ->  " & txtOutboxMessage.Text & vbCrLf & vbCrLf
                Dim objWriter As New System.IO.StreamWriter(strPath, True)
                objWriter.Write(strlogtext)
                objWriter.Close()

                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()

                txtOutboxMessage.Text = ""
                txtOutboxMessage.Focus()
            Else
                Label12.Text = "Internet not working. Please check internet."
            End If
            btSendMessage.Enabled = True
        Catch ex As Exception

        Finally
            btSendMessage.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Sends a message on behalf of a socket caller and reports success through Bool. Bool is set
    ''' False first and True only after both the send and the log write finish. The recipient must
    ''' be in the roster for this user; otherwise the method returns with Bool still False.
    ''' </summary>
    Public Sub SendMessageFromSocket(ByVal FromParty As String, ByVal ToParty As String, ByVal MsgStr As String, ByRef Bool As Boolean, ByVal vType As String, ByVal Remark As String, ByVal msgid As String)
        Try
            Bool = False
            ' This local outMessage leaves the form's outMessage field untouched, but JidRecv is
            ' still the shared field and is overwritten.
            Dim outMessage As String = ""

            Dim dtPartyList As DataRow()
            ' The ID gets a "socket" prefix and the user ID as suffix; for example, "42" from user
            ' "7" becomes "socket427".
            msgid = "socket" & msgid & txtUserID.Text
            ' Single quotes are doubled so the values cannot end the string literal in the
            ' DataTable.Select filter.
            dtPartyList = ObjConMod.dtRoaster.Select("CompanyID='" & Replace(txtUserID.Text, "'", "''") & "' and LedgerID='" & Replace(ToParty, "'", "''") & "'")
            If dtPartyList.Length = 0 Then Exit Sub
            JidRecv = ToParty & "@" & Srvr
            ' Every field is escaped with JavaScriptStringEncode, vType is upper-cased, and
            ' "sendby" marks the message as socket-sent. Unlike in SendMessage, the payload is
            ' always encrypted, whatever the recipient ID.
            outMessage = "{""msgid"":""" & HttpUtility.JavaScriptStringEncode(msgid) & """,""from"":""" & HttpUtility.JavaScriptStringEncode(CmbCompany.Text) & """,""to"":""" & HttpUtility.JavaScriptStringEncode(ToParty) & """,""vtype"":""" & HttpUtility.JavaScriptStringEncode(vType.ToUpper) & """,""message"":""" & HttpUtility.JavaScriptStringEncode(MsgStr) & """,""sendby"":""socket"",""subject"":""" & HttpUtility.JavaScriptStringEncode(Remark) & """}"
            outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
            If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                ' Socket messages are logged to a separate "httpMessage.txt" file per recipient,
                ' not to the chat log.
                Dim strPath = ObjConMod.LocalFolder & "\" & txtUserID.Text & ToParty & "httpMessage.txt"
                Dim strlogtext As String = "You ->  " & MsgStr & vbCrLf & vbCrLf
                Dim objWriter As New System.IO.StreamWriter(strPath, True)
                objWriter.Write(strlogtext)
                objWriter.Close()

                Bool = True
            Else
                Label12.Text = "Internet not working. Please check internet."
            End If
            btSendMessage.Enabled = True
        Catch ex As Exception

        End Try

    End Sub

End Class
