' Handles the chat and notification side of FrmBusy. Selecting a partner in LvFriendListMessage
' stores the partner ID in lblSendToParty.Tag, loads that history and collapses the friend list.
' SendMessage and SendMessageFromSocket use the partner ID to build a JSON payload, send it over
' the authenticated xmpp connection to ID@Srvr, and append a line to a text file under
' LocalFolder. That file is named by FileNameEncode of the user ID plus the partner ID, with a
' suffix. Notifications are dispatched on the text in column 3 of the selected LvNotification row:
' one kind opens a partner request, one prefills a statement period, and one renders an XML
' statement into gvAccountStatement.
Imports System.Windows.Forms
Imports System
Imports System.IO
Imports System.Math
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Data.SQLite
Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both selection events call the same method, so one click can run it more than once. It only
    ''' changes the chat when an item is selected, so the extra runs repeat the same load.
    ''' </summary>
    Private Sub LvFriendListMessage_ItemSelectionChanged(sender As Object, e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles LvFriendListMessage.ItemSelectionChanged
        OpenSelectedPartnerChat()
    End Sub

    Private Sub LvFriendListMessage_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles LvFriendListMessage.SelectedIndexChanged
        OpenSelectedPartnerChat()
    End Sub

    ''' <summary>
    ''' Column 0 of the selected row holds the partner ID, which goes into lblSendToParty.Tag.
    ''' SendMessage and the clear-history link later read that Tag for the recipient JID and the
    ''' history file name. Column 1 holds the name shown to the user.
    ''' </summary>
    Private Sub OpenSelectedPartnerChat()
        Try
            If LvFriendListMessage.SelectedItems.Count > 0 Then
                txtInboxMessage.Text = ""
                ' A Label treats a single & as a mnemonic marker, so each & is doubled to display
                ' literally.
                lblSendToParty.Text = LvFriendListMessage.SelectedItems(0).SubItems(1).Text.Replace("&", "&&")
                lblSendToParty.Tag = LvFriendListMessage.SelectedItems(0).Text
                LoadMessage(LvFriendListMessage.SelectedItems(0).Text)
                ' Resets two tree view entries to black regular text: the one keyed by
                ' user#partner and the one keyed by the user ID alone.
                ObjConMod.UpdateTreeViewDetail(txtUserID.Text & "#" & LvFriendListMessage.SelectedItems(0).Text, Color.Black, FontStyle.Regular)
                ObjConMod.UpdateTreeViewDetail(txtUserID.Text, Color.Black, FontStyle.Regular)
                txtOutboxMessage.Enabled = True
                ' Moves the friend list's width, less pnlfriendListWidth, to the inbox and send
                ' panels; for example 400 and 20 give both panels 380. Once the list is 0 wide the
                ' block is skipped, so later selections don't shrink the panels again.
                If pnlFriendList.Width > 0 Then
                    pnlInboxMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlSendMessage.Width = pnlFriendList.Width - pnlfriendListWidth
                    pnlFriendList.Width = 0
                End If
            End If
            ' Runs even when nothing is selected, so the caret goes to the start of the outbox and
            ' it takes focus.
            txtOutboxMessage.Select(0, 0)
            txtOutboxMessage.Focus()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btSendMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSendMessage.Click
        SendMessage()
    End Sub
    ''' <summary>
    ''' The button is disabled for the duration of a send and re-enabled at the end of the Try.
    ''' </summary>
    Private Sub SendMessage()
        Try
            btSendMessage.Enabled = False
            ' A 17-digit local timestamp to the millisecond, followed by the user ID.
            Dim msgid As String = DateTime.Now.ToString("yyyyMMddHHmmssfff") & txtUserID.Text
            ' JidRecv is a shared field that holds the recipient JID built from the partner ID.
            JidRecv = lblSendToParty.Tag & "@" & Srvr

            ' The JSON is built by concatenation. The company name passes through JsonText and the
            ' body is URL-encoded, so quotes and line breaks in the text can't end a string early.
            ' The to and fromuser values are inserted as they are.
            outMessage = "{""msgid"":""" & msgid & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & lblSendToParty.Tag & """,""vtype"":""message"",""message"":""" & UrlEncode(txtOutboxMessage.Text) & """,""fromuser"":""" & txtUserID.Text & """}"
            ' A numeric partner ID gets the JSON as plain text; any other ID gets it encrypted
            ' with ShKey.
            If Not IsNumeric(lblSendToParty.Tag) Then outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
            ' Because And does not short-circuit, IsInternetOn is called even when xmpp is not
            ' authenticated. If either check fails, nothing is shown, written or cleared.
            If xmpp.Authenticated And IsInternetOn() Then
                ObjConMod.SendXmppMessage(outMessage, xmpp, New agsXMPP.Jid(txtUserID.Text & UseSrvr), New agsXMPP.Jid(JidRecv), "Notification")
                ' The on-screen history puts two line breaks before each entry, while the file
                ' puts them after it.
                txtInboxMessage.Text = txtInboxMessage.Text & vbNewLine & vbNewLine & "You ->  " & txtOutboxMessage.Text
                ' This is the same file name that the clear-history link truncates.
                Dim filename As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text & lblSendToParty.Tag) & "Message.txt"
                Dim content As String = "You ->  " & txtOutboxMessage.Text & vbNewLine & vbNewLine
                ' Append mode adds to the file and creates it if it does not exist.
                Dim sw As New StreamWriter(filename, True)
                sw.Write(content)
                sw.Close()
                ' Moves the caret to the end so the view scrolls to the newest entry.
                txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
                txtInboxMessage.ScrollToCaret()
                txtOutboxMessage.Text = ""
                txtOutboxMessage.Focus()
            Else
                Label12.Text = "Internet not working. Please check internet."
            End If
            btSendMessage.Enabled = True
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Bool is set False first and turns True only after both the send and the file write succeed.
    ''' That way the caller can tell an unknown recipient, no connection or an exception apart from
    ''' success.
    ''' </summary>
    Public Sub SendMessageFromSocket(ByVal FromParty As String, ByVal ToParty As String, ByVal MsgStr As String, ByRef Bool As Boolean, ByVal vType As String, ByVal Remark As String, ByVal msgid As String)
        Try
            Bool = False
            Dim urMessage As String = ""
            Dim drRecv As DataRow()
            ' The ID is prefixed with "socket" and suffixed with the user ID.
            msgid = "socket" & msgid & txtUserID.Text
            ' The parties are appended as query-string style pairs without URL encoding, unlike
            ' the chat body in SendMessage.
            MsgStr = MsgStr & "&" & "elmetrofromparty=" & FromParty & "&elmetrotoparty=" & ToParty
            ' The recipient must be a row of dtRoaster for this CompanyID. Single quotes are
            ' doubled so a quote in ToParty can't end the filter literal early. With no matching
            ' row the method exits and Bool stays False.
            drRecv = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & ToParty.Replace("'", "''") & "'")
            If drRecv.Length = 0 Then Exit Sub
            JidRecv = ToParty & "@" & Srvr
            ' vtype is upper-cased, sendby is fixed to socket and Remark becomes the subject.
            urMessage = "{""msgid"":""" & msgid & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & ToParty & """,""vtype"":""" & vType.ToUpper & """,""message"":""" & MsgStr & """,""sendby"":""socket""" & ",""subject"":""" & Remark & """" & "}"
            ' Unlike SendMessage, this payload is encrypted with ShKey whatever the recipient ID
            ' looks like.
            urMessage = ObjConMod.EncryptWithKey(urMessage, ShKey)
            If xmpp.Authenticated And IsInternetOn() Then
                ObjConMod.SendXmppMessage(urMessage, xmpp, New agsXMPP.Jid(txtUserID.Text & UseSrvr), New agsXMPP.Jid(JidRecv), "Notification")
                ' Uses the httpMessage.txt suffix, so these entries are kept apart from the
                ' Message.txt chat file.
                Dim filename As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text & ToParty) & "httpMessage.txt"
                Dim content As String = "You ->  " & MsgStr & vbNewLine & vbNewLine
                Dim sw As New StreamWriter(filename, True)
                sw.Write(content)
                sw.Close()
                Bool = True
            Else
                Label12.Text = "Internet not working. Please check internet."
            End If
            btSendMessage.Enabled = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+B toggles between bold and regular on the selection. SelectionFont is Nothing when the
    ''' selection mixes fonts, and that case becomes bold. Any style other than exactly Regular
    ''' becomes Regular. Both branches use the control's base family and size, so a selection in
    ''' another font or size takes the base one.
    ''' </summary>
    Private Sub txtOutboxMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyDown
        If e.KeyCode = Keys.B And e.Modifiers = Keys.Control Then
            If txtOutboxMessage.SelectionFont Is Nothing OrElse txtOutboxMessage.SelectionFont.Style = FontStyle.Regular Then
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, FontStyle.Bold)
            Else
                txtOutboxMessage.SelectionFont = New Font(txtOutboxMessage.Font.FontFamily, txtOutboxMessage.Font.Size, FontStyle.Regular)
            End If
        ElseIf e.KeyCode = Keys.Tab Then
            ' Suppressing the key stops a tab character from entering the text while focus moves
            ' to the send button.
            cmbStatus.Text = "Online" : e.SuppressKeyPress = True
            btSendMessage.Focus()
        ElseIf e.KeyCode = Keys.Enter And e.Modifiers = Keys.Control Then
            ' Suppressing the key keeps Ctrl+Enter from inserting a line break before the text is
            ' sent.
            e.SuppressKeyPress = True
            SendMessage()
        Else
            ' KeyUp sets the status back to Online, so "typing..." shows only while a key is down.
            cmbStatus.Text = "typing..."
        End If
        ' The button stays disabled unless something is left after removing vbNewLine and
        ' trimming. In KeyDown this sees the text before the key is applied, and TextChanged
        ' repeats the check afterwards.
        If Len(Trim(Replace(txtOutboxMessage.Text, vbNewLine, ""))) = 0 Then btSendMessage.Enabled = False Else btSendMessage.Enabled = True
    End Sub

    Private Sub txtOutboxMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOutboxMessage.KeyUp
        ' Sets the Show of p to chat on every key release.
        p.Show = agsXMPP.protocol.client.ShowType.chat
        cmbStatus.Text = "Online"
    End Sub

    Private Sub txtOutboxMessage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtOutboxMessage.MouseDown
    End Sub

    Private Sub txtOutboxMessage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOutboxMessage.TextChanged
        If Len(Trim(Replace(txtOutboxMessage.Text, vbNewLine, ""))) = 0 Then btSendMessage.Enabled = False Else btSendMessage.Enabled = True
    End Sub

    Private Sub FrmBusy_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

    End Sub

    ''' <summary>
    ''' Reverses the collapse done when a partner is selected. The friend list takes the inbox
    ''' panel's current width, without adding pnlfriendListWidth back, and both message panels go to
    ''' 0.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        pnlFriendList.Width = pnlInboxMessage.Width : pnlInboxMessage.Width = 0
        pnlSendMessage.Width = 0

    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As System.EventArgs) Handles ListView1.DoubleClick
        OpenLedger(sender, e)
    End Sub
    ''' <summary>
    ''' Opens the ledger period panel in display mode. The statement buttons are hidden here,
    ''' whereas the Statement Request notification shows BtSendStatement. The method needs a
    ''' selected row in ListView1; without one the exception ends it before any dates are filled.
    ''' </summary>
    Private Sub OpenLedger(sender As Object, e As System.EventArgs)
        Try
            BtLedgerDisplay.Visible = True
            BtSendStatmentRequest.Visible = False
            pnlLedgerPeriod.Visible = True
            BtSendStatement.Visible = False
            txtFrmLedgerDate.ValidatingType = GetType(System.DateTime)
            txtToLedgerDate.ValidatingType = GetType(System.DateTime)

            ' Both labels are expected to hold yyyyMMdd text. The post date is used when it equals
            ' the books date numerically, and the books date otherwise. IIf evaluates both
            ' arguments either way.
            Dim CmpFrmDate As String = IIf(Val(lblPostFromDate.Text) = Val(lblBooksFromDate.Text), lblPostFromDate.Text, lblBooksFromDate.Text)
            ' Gives the text of next calendar year followed by 0331; in year N it is (N+1)0331.
            Dim CmpTodate As String = (CInt(Val(Format(Date.Now, "yyyy"))) + 1) & "0331"

            BtLedgerDisplay.Tag = ListView1.SelectedItems(0).SubItems(0).Text
            cmbLedgerName.Text = ListView1.SelectedItems(0).SubItems(0).Text
            ' Splits the yyyyMMdd text into day, month name and year, for example a value ending
            ' 0401 gives 01April plus the year. CDate then parses that under the current culture,
            ' and the Date is turned back into text by the assignment.
            txtFrmLedgerDate.Text = CDate(CmpFrmDate.Substring(6, 2).ToString & MonthName(CInt(CmpFrmDate.Substring(4, 2))) & CmpFrmDate.Substring(0, 4))
            txtToLedgerDate.Text = CDate(CmpTodate.Substring(6, 2).ToString & MonthName(CInt(CmpTodate.Substring(4, 2))) & CmpTodate.Substring(0, 4))
            txtFrmLedgerDate.Focus()
            txtFrmLedgerDate.SelectionStart = 0
            txtFrmLedgerDate.SelectionLength = txtFrmLedgerDate.Text.Length
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Truncates only the chat file for the partner in lblSendToParty.Tag; the httpMessage.txt file
    ''' is untouched. The inbox box is cleared only when that file exists.
    ''' </summary>
    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        If MsgBox("Arr you sure want to clear message history?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim filename As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text & lblSendToParty.Tag) & "Message.txt"
            Dim content As String = ""
            If File.Exists(filename) Then
                Dim sw As New StreamWriter(filename, False)
                sw.Write(content)
                sw.Close()
                txtInboxMessage.Text = ""
            Else
            End If
        Else
        End If

    End Sub

    Private Sub txtAccID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.Click
        ' LightGray forecolor marks the placeholder. Click and GotFocus clear the text only in
        ' that state, so typed text survives.
        If txtAccID.ForeColor = Color.LightGray Then txtAccID.Text = "" : txtAccID.ForeColor = Color.Black
    End Sub

    Private Sub txtAccID_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAccID.GotFocus
        If txtAccID.ForeColor = Color.LightGray Then txtAccID.Text = "" : txtAccID.ForeColor = Color.Black
    End Sub

    Private Sub txtAccID_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccID.LostFocus
        ' A blank or all-space entry brings the placeholder text and the gray marker back.
        If txtAccID.Text.Trim = "" Then txtAccID.Text = "ElmeTroID or MobileNo" : txtAccID.ForeColor = Color.LightGray
    End Sub

    ''' <summary>
    ''' Dispatches on the kind text in column 3. The other columns used are 0, the notification key;
    ''' 1, the party name; 4, the period or description; and 5, the payload. Any other kind does
    ''' nothing.
    ''' </summary>
    Private Sub NotificationClick()
        Try
            If LvNotification.SelectedItems.Count > 0 Then
                Dim FrmDate As String
                Dim ToDate As String
                If LvNotification.SelectedItems(0).SubItems(3).Text = "Add ElmeTro Partner Request" Then
                    ' The alert panel is shown before the duplicate check, so it stays visible
                    ' even when an existing connection ends the method.
                    pnlAlert.Visible = True
                    ' The party name is matched against LedgerName in the roster for this
                    ' CompanyID, with single quotes doubled for the filter expression.
                    Dim drRecv As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerName='" & LvNotification.SelectedItems(0).SubItems(1).Text.Replace("'", "''") & "'")
                    If drRecv.Length > 0 Then
                        MsgBox(drRecv(0)(2).ToString & " is already connected in your connection list. Please try another ElmeTro ID.")
                        drRecv = Nothing
                        Exit Sub
                    End If
                    lblCompanyName.Text = LvNotification.SelectedItems(0).SubItems(1).Text
                    ' The list stays disabled after this point; this method never re-enables it.
                    LvNotification.Enabled = False
                ElseIf LvNotification.SelectedItems(0).SubItems(3).Text = "Statement Request" Then
                    ' Column 4 reads "Period:A->B". The arrow is replaced with ÿ so a
                    ' single-character Split gives A at index 0 and B at index 1. CDate then
                    ' parses each part under the current culture.
                    FrmDate = (LvNotification.SelectedItems(0).SubItems(4).Text.Replace("Period:", "").Replace("->", "ÿ").Split("ÿ"))(0)
                    ToDate = (LvNotification.SelectedItems(0).SubItems(4).Text.Replace("Period:", "").Replace("->", "ÿ").Split("ÿ"))(1)
                    txtFrmLedgerDate.Text = CDate(FrmDate)
                    txtToLedgerDate.Text = CDate(ToDate)
                    pnlLedgerPeriod.Visible = True
                    BtSendStatement.Visible = True
                    BtLedgerDisplay.Visible = True
                    ' The notification key, the party name and the payload are kept in control
                    ' Tags for the statement buttons to read.
                    pnlLedgerPeriod.Tag = LvNotification.SelectedItems(0).SubItems(0).Text
                    BtLedgerDisplay.Tag = LvNotification.SelectedItems(0).SubItems(1).Text
                    cmbLedgerName.Text = LvNotification.SelectedItems(0).SubItems(1).Text
                    BtSendStatement.Tag = LvNotification.SelectedItems(0).SubItems(5).Text
                    BtSendStatmentRequest.Visible = False
                ElseIf LvNotification.SelectedItems(0).SubItems(3).Text = "Account Statement" Then
                    lblAccountStatement.Text = "Account Statement of <" & LvNotification.SelectedItems(0).SubItems(1).Text & "> for the " & LvNotification.SelectedItems(0).SubItems(4).Text
                    Dim l As Integer = 0
                    Dim vMsg As String = LvNotification.SelectedItems(0).SubItems(5).Text
                    With gvAccountStatement
                        ' Deletes row 1 repeatedly to drop earlier entries. Setting Rows to 2 then
                        ' leaves header row 0 and one empty row 1 for the first entry.
                        For l = 1 To .Rows - 1
                            .Row(1).Delete()
                        Next
                        .Rows = 2
                        Dim thdr As MSXML2.IXMLDOMNode
                        Dim tdocGSTR1 As New MSXML2.DOMDocument30
                        tdocGSTR1.async = False
                        ' When the payload has no balance tags at all, an empty DSPVCHLEDBALANCE
                        ' is inserted before each DSPEXPLVCHNUMBER, in both its open and
                        ' self-closing forms. Every record then has the element, and an empty
                        ' balance later fails CDbl, which leaves the balance cell blank.
                        If vMsg.Contains("DSPVCHLEDBALANCE") = False Then
                            vMsg = vMsg.Replace("<DSPEXPLVCHNUMBER>", "<DSPVCHLEDBALANCE></DSPVCHLEDBALANCE><DSPEXPLVCHNUMBER>")
                            vMsg = vMsg.Replace("<DSPEXPLVCHNUMBER/>", "<DSPVCHLEDBALANCE></DSPVCHLEDBALANCE><DSPEXPLVCHNUMBER/>")
                        End If

                        ' After each voucher number, one ENVELOPE is closed and another opened,
                        ' which turns the flat stream into one ENVELOPE per record. The text after
                        ' the last voucher number becomes a final ENVELOPE of its own.
                        vMsg = vMsg.Replace("<DSPEXPLVCHNUMBER/>", "<DSPEXPLVCHNUMBER/></ENVELOPE><ENVELOPE>")
                        vMsg = vMsg.Replace("</DSPEXPLVCHNUMBER>", "</DSPEXPLVCHNUMBER></ENVELOPE><ENVELOPE>")
                        ' Wraps the text in a single doc/members root so loadXML can parse it.
                        ' When loadXML returns False, the grid is left cleared and the panel is
                        ' not shown.
                        If Not vMsg.StartsWith("<doc>") Then vMsg = "<doc>" & "<assembly><name>ElmeTro</name></assembly><members>" & vMsg & "</members></doc>"
                        If tdocGSTR1.loadXML(vMsg) Then
                            With gvAccountStatement
                                .Cols = 8
                                .Column(0).Width = Val(.Width * 5 / 100)
                                .Column(1).Width = Val(.Width * 18 / 100)
                                .Column(2).Width = Val(.Width * 18 / 100)
                                .Column(3).Width = Val(.Width * 15 / 100)
                                .Column(4).Width = Val(.Width * 18 / 100) : .Column(4).Alignment = FlexCell.AlignmentEnum.RightCenter
                                .Column(5).Width = Val(.Width * 18 / 100) : .Column(5).Alignment = FlexCell.AlignmentEnum.RightCenter
                                .Column(6).Width = Val(.Width * 18 / 100) : .Column(6).Alignment = FlexCell.AlignmentEnum.RightCenter
                                .Column(7).Width = Val(.Width * 18 / 100)
                                Dim j As Integer = 0
                                .Cell(j, 0).Text = "Sno"
                                .Cell(j, 1).Text = "Date"
                                .Cell(j, 2).Text = "Particulars"
                                .Cell(j, 3).Text = "Voucher Type"
                                .Cell(j, 4).Text = "Debit"
                                .Cell(j, 5).Text = "Credit"
                                .Cell(j, 6).Text = "Balance"
                                .Cell(j, 7).Text = "Voucher No."
                                thdr = tdocGSTR1.selectSingleNode("/doc/members")

                                Dim z As Integer = 1
                                Dim nsBs As MSXML2.IXMLDOMNodeList = tdocGSTR1.getElementsByTagName("ENVELOPE")
                                ' Stops at length - 2 to skip the final ENVELOPE created by the
                                ' split after the last voucher number.
                                For k = 0 To nsBs.length - 2
                                    ' Whitespace-only envelopes are skipped. z advances only on
                                    ' written rows, so Sno stays consecutive.
                                    If nsBs.item(k).text.Trim <> "" Then
                                        .Cell(z, 0).Text = z
                                        ' The date, account and type elements must exist. A
                                        ' missing one makes item(0) Nothing, and the outer Catch
                                        ' ends the method with the grid partly filled and the
                                        ' panel still hidden.
                                        .Cell(z, 1).Text = nsBs.item(k).selectNodes("DSPVCHDATE").item(0).text
                                        .Cell(z, 2).Text = nsBs.item(k).selectNodes("DSPVCHLEDACCOUNT").item(0).text
                                        .Cell(z, 3).Text = nsBs.item(k).selectNodes("DSPVCHTYPE").item(0).text
                                        ' An empty amount is copied as empty. Otherwise the sign
                                        ' is dropped and two decimals are kept, for example -1500
                                        ' becomes 1500.00, since the column already says debit or
                                        ' credit.
                                        If nsBs.item(k).selectNodes("DSPVCHDRAMT").item(0).text = "" Then
                                            .Cell(z, 4).Text = nsBs.item(k).selectNodes("DSPVCHDRAMT").item(0).text
                                        Else
                                            .Cell(z, 4).Text = Format(Math.Abs(CDbl(nsBs.item(k).selectNodes("DSPVCHDRAMT").item(0).text)), "0.00")
                                        End If
                                        If nsBs.item(k).selectNodes("DSPVCHCRAMT").item(0).text = "" Then
                                            .Cell(z, 5).Text = nsBs.item(k).selectNodes("DSPVCHCRAMT").item(0).text
                                        Else
                                            .Cell(z, 5).Text = Format(Math.Abs(CDbl(nsBs.item(k).selectNodes("DSPVCHCRAMT").item(0).text)), "0.00")
                                        End If
                                        Try
                                            ' A negative balance is shown as Dr and anything else
                                            ' as Cr, for example -250.5 becomes 250.50 Dr. Text
                                            ' that CDbl rejects, such as the empty inserted
                                            ' element, leaves the cell blank.
                                            If Val(nsBs.item(k).selectNodes("DSPVCHLEDBALANCE").item(0).text.Trim) < 0 Then
                                                .Cell(z, 6).Text = Format(Math.Abs(CDbl(nsBs.item(k).selectNodes("DSPVCHLEDBALANCE").item(0).text)), "0.00") & " Dr"
                                            Else
                                                .Cell(z, 6).Text = Format(Math.Abs(CDbl(nsBs.item(k).selectNodes("DSPVCHLEDBALANCE").item(0).text)), "0.00") & " Cr"
                                            End If
                                        Catch ex As Exception
                                            .Cell(z, 6).Text = ""
                                        End Try
                                        Try
                                            ' A record without a voucher number gets an empty cell
                                            ' instead of ending the loop.
                                            .Cell(z, 7).Text = nsBs.item(k).selectNodes("DSPEXPLVCHNUMBER").item(0).text
                                        Catch ex As Exception
                                            .Cell(z, 7).Text = ""
                                        End Try
                                        z = z + 1
                                        ' The grid grows one row after each write so the next
                                        ' record has a row, which leaves one blank row at the end.
                                        .Rows += 1
                                    End If
                                Next
                                pnlAccountStatement.Visible = True
                                pnlAccountStatement.Dock = DockStyle.Fill
                            End With
                        End If

                    End With
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>Rewrites the user's notification file without the lines whose first ø field matches the selected notification, ignoring case and double quotes.</summary>
    Private Sub RemoveSelectedNotificationFromFile()
        ' Every line is encrypted with ShKey. Blank lines are dropped, and each kept line is
        ' written after a line break, so the file starts with a blank line that reading skips.
        ' A line that fails to decrypt throws to the caller, after the reader is closed.
        Dim fln As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "notification.txt"
        If Not File.Exists(fln) Then Return
        Dim kept As String = ""
        Using rdr As New StreamReader(fln)
            While rdr.Peek <> -1
                Dim ln As String = rdr.ReadLine()
                If ln.Trim <> "" Then
                    Dim first As String = DecryptWithKey(ln, ShKey).Split("ø"c)(0).ToLower.Replace("""", "")
                    ' With no notification selected the first test is True, so every non-blank
                    ' line is kept.
                    If LvNotification.SelectedItems.Count = 0 OrElse first <> LvNotification.SelectedItems(0).Text.ToLower.Replace("""", "") Then kept &= vbCrLf & ln
                End If
            End While
        End Using
        ' File.WriteAllText writes UTF-8 without a BOM, as New StreamWriter(path) did.
        File.WriteAllText(fln, kept)
    End Sub

    Private Sub LvNotification_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles LvNotification.KeyDown
        Try
            If e.KeyCode = Keys.Delete Then
                If LvNotification.SelectedItems.Count = 1 Then
                    ' The file is rewritten before the row is removed, because the rewrite reads
                    ' the selected item's text, and that is gone once the row is removed.
                    RemoveSelectedNotificationFromFile()
                    LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems(0).Index))
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub

    Private Sub LvNotification_KeyPress(sender As Object, e As KeyPressEventArgs) Handles LvNotification.KeyPress
        ' Enter produces KeyChar 13, the same value as Keys.Enter, so this matches the Enter key.
        If e.KeyChar = Convert.ToChar(Keys.Enter) Then
            NotificationClick()
        End If
    End Sub

    Private Sub LvNotification_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles LvNotification.MouseDoubleClick
        NotificationClick()
    End Sub

    ''' <summary>
    ''' Calls DoEvents to process pending window messages, then writes StrStatus into column 1 of
    ''' the first selected notification. It throws when nothing is selected.
    ''' </summary>
    Private Sub SetSelectedNotificationName(ByVal StrStatus As String)
        Application.DoEvents()
        LvNotification.SelectedItems(0).SubItems(1).Text = StrStatus
        Exit Sub

    End Sub
End Class
