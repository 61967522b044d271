' Manages the notification list on the form: opening, accepting, rejecting and deleting entries,
' plus a small panel for retesting the accounting server's address and port. Enter or a
' double-click on the list calls NotificationClick, which branches on the type text in subitem 3.
' A partner request opens an alert panel, a statement request prefills the ledger period panel,
' and an account statement is parsed from XML into a grid. Accepting or rejecting a request sends
' XMPP presence packets; accepting also posts an encrypted JSON request to the web API and updates
' the roster. A handled entry is removed from the list and from the per-user notification file.
' The list's first selected item is shared state that most handlers read, so the alert panel
' disables the list until one of its three buttons re-enables it.
Imports System.Data.OleDb
Imports System.IO
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.Collections
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the first selected item: subitem 1 holds the partner name, subitem 3 the notification
    ''' type, subitem 4 a period text and subitem 5 a payload (a partner ID or XML). The outer catch
    ''' swallows every exception, so a malformed entry leaves the UI as far as it got.
    ''' </summary>
    Private Sub NotificationClick()
        Try
            If LvNotification.SelectedItems.Count > 0 Then
                If LvNotification.SelectedItems.Item(0).SubItems(3).Text = "Add ElmeTro Partner Request" Then
                    pnlAlert.Visible = True
                    ' Looks for a roster row for this company with the same ledger name. Single
                    ' quotes are doubled so a name containing an apostrophe does not break the
                    ' DataTable filter expression.
                    Dim ExistCompany() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerName='" & LvNotification.SelectedItems.Item(0).SubItems(1).Text.Replace("'", "''") & "'")
                    ' A match ends the click before the name label is filled or the list is
                    ' disabled.
                    If ExistCompany.Length > 0 Then
                        MsgBox(ExistCompany(0).Item(2).ToString & " is already connected in your connection list. Please try another ElmeTro ID.")
                        ExistCompany = Nothing
                        Exit Sub
                    End If
                    lblCompanyName.Text = LvNotification.SelectedItems.Item(0).SubItems(1).Text
                    ' Disabling the list keeps the selected item fixed while the alert panel is
                    ' open; Button9, Button10 and Button11 read that item or re-enable the list.
                    LvNotification.Enabled = False
                ElseIf LvNotification.SelectedItems.Item(0).SubItems(3).Text = "Statement Request" Then
                    ' Subitem 4 reads "Period:<from>-><to>". The label is stripped and the
                    ' two-character arrow becomes a single separator character, so Split can break
                    ' on it: index 0 is the start date and index 1 the end date.
                    Dim Frmdate As String = LvNotification.SelectedItems(0).SubItems(4).Text.Replace("Period:", "").Replace("->", "ÿ").Split(CChar("ÿ"))(0)
                    Dim Todate As String = LvNotification.SelectedItems(0).SubItems(4).Text.Replace("Period:", "").Replace("->", "ÿ").Split(CChar("ÿ"))(1)
                    ' CDate throws on text that is not a date. That jumps to the outer catch
                    ' before the panel is made visible, so the panel stays hidden.
                    txtFrmLedgerDate.Text = CDate(Frmdate)
                    txtToLedgerDate.Text = CDate(Todate)
                    pnlLedgerPeriod.Visible = True
                    BtSendStatement.Visible = True
                    BtLedgerDisplay.Visible = True
                    ' The tags carry the request context for the buttons' handlers to read: the
                    ' item's main text on the panel, the partner name on the display button, and
                    ' subitem 5 on the send button.
                    pnlLedgerPeriod.Tag = LvNotification.SelectedItems(0).SubItems(0).Text
                    BtLedgerDisplay.Tag = LvNotification.SelectedItems(0).SubItems(1).Text
                    cmbLedgerName.Text = LvNotification.SelectedItems(0).SubItems(1).Text
                    BtSendStatement.Tag = LvNotification.SelectedItems(0).SubItems(5).Text
                    BtSendStatmentRequest.Visible = False

                ElseIf LvNotification.SelectedItems.Item(0).SubItems(3).Text = "Account Statement" Then
                    lblAccountStatement.Text = "Account Statement of <" & LvNotification.SelectedItems.Item(0).SubItems(1).Text & "> for the " & LvNotification.SelectedItems.Item(0).SubItems(4).Text
                    Dim i As Integer = 0
                    ' Subitem 5 holds the statement as a flat run of XML elements, not a single
                    ' document. The steps below rewrite it until it parses.
                    Dim Xmlstring As String = LvNotification.SelectedItems.Item(0).SubItems(5).Text
                    With gvAccountStatement
                        ' Rows is read once when the loop starts, so with 5 rows row 1 is deleted
                        ' 4 times, leaving only the header; the next line then restores one empty
                        ' data row.
                        For i = 1 To .Rows - 1
                            .Row(1).Delete()
                        Next
                        .Rows = 2
                        Dim xmlDocument As New MSXML2.DOMDocument30Class
                        With xmlDocument
                            .async = False
                            ' When the data has no balance element, an empty DSPVCHLEDBALANCE is
                            ' inserted before each voucher number tag, in both open and
                            ' self-closing form. Every entry then has a balance node for the
                            ' lookup below.
                            If Not (Xmlstring.Contains("DSPVCHLEDBALANCE")) Then
                                Xmlstring = Xmlstring.Replace("<DSPEXPLVCHNUMBER>", "<DSPVCHLEDBALANCE></DSPVCHLEDBALANCE><DSPEXPLVCHNUMBER>")
                                Xmlstring = Xmlstring.Replace("<DSPEXPLVCHNUMBER/>", "<DSPVCHLEDBALANCE></DSPVCHLEDBALANCE><DSPEXPLVCHNUMBER/>")
                            End If
                            ' The voucher number counts as the last element of each entry. Closing
                            ' and reopening ENVELOPE right after it splits the stream into one
                            ' ENVELOPE per entry and adds one more ENVELOPE after the last entry.
                            Xmlstring = Xmlstring.Replace("<DSPEXPLVCHNUMBER/>", "<DSPEXPLVCHNUMBER/></ENVELOPE><ENVELOPE>")
                            Xmlstring = Xmlstring.Replace("</DSPEXPLVCHNUMBER>", "</DSPEXPLVCHNUMBER></ENVELOPE><ENVELOPE>")
                            If Not Xmlstring.StartsWith("<doc>") Then
                                ' Wraps everything in doc/assembly/name and doc/members, giving
                                ' one root element; Chr(60) is the "<" character. loadXML fails on
                                ' text with several top-level elements.
                                Xmlstring = "<doc>" & Chr(60) & "assembly>" & Chr(60) & "name>ElmeTro" & Chr(60) & "/name>" & Chr(60) & "/assembly>" & Chr(60) & "members>" & Xmlstring & Chr(60) & "/members>" & "</doc>"
                            End If
                            ' loadXML returns False on a parse error. The grid then stays cleared
                            ' with just its two rows, and the statement panel is not shown.
                            If .loadXML(Xmlstring) Then
                                With gvAccountStatement
                                    .Cols = 8
                                    ' Widths are percentages of the grid width: at 1000 pixels,
                                    ' column 0 gets 50 and column 3 gets 150. Together the eight
                                    ' columns add up to 128 percent.
                                    .Column(0).Width = Val(gvAccountStatement.Width * 5 / 100) 'Sno
                                    .Column(1).Width = Val(gvAccountStatement.Width * 18 / 100) 'Date
                                    .Column(2).Width = Val(gvAccountStatement.Width * 18 / 100) 'Particulars
                                    .Column(3).Width = Val(gvAccountStatement.Width * 15 / 100) 'Voucher Type
                                    .Column(4).Width = Val(gvAccountStatement.Width * 18 / 100) 'Debit
                                    .Column(4).Alignment = FlexCell.AlignmentEnum.RightCenter
                                    .Column(5).Width = Val(gvAccountStatement.Width * 18 / 100) 'Credit
                                    .Column(5).Alignment = FlexCell.AlignmentEnum.RightCenter
                                    .Column(6).Width = Val(gvAccountStatement.Width * 18 / 100) 'Balance
                                    .Column(6).Alignment = FlexCell.AlignmentEnum.RightCenter
                                    .Column(7).Width = Val(gvAccountStatement.Width * 18 / 100) 'Voucher No
                                    Dim RowCnt As Integer = 0
                                    .Cell(RowCnt, 0).Text = "Sno"
                                    .Cell(RowCnt, 1).Text = "Date"
                                    .Cell(RowCnt, 2).Text = "Particulars"
                                    .Cell(RowCnt, 3).Text = "Voucher Type"
                                    .Cell(RowCnt, 4).Text = "Debit"
                                    .Cell(RowCnt, 5).Text = "Credit"
                                    .Cell(RowCnt, 6).Text = "Balance"
                                    .Cell(RowCnt, 7).Text = "Voucher No."
                                    Dim rootNode As MSXML2.IXMLDOMNode = xmlDocument.selectSingleNode("/doc/members")
                                    Dim LedgAllCounter As Integer = 1
                                    Dim rowList As MSXML2.IXMLDOMNodeList
                                    ' getElementsByTagName returns the elements in document order,
                                    ' so grid rows follow the order of entries in the statement.
                                    rowList = xmlDocument.getElementsByTagName("ENVELOPE")
                                    ' Stops at length - 2 to skip the last ENVELOPE, the one added
                                    ' after the final voucher number. Three entries give four
                                    ' elements, so jj runs from 0 to 2.
                                    For jj As Integer = 0 To rowList.length - 2
                                        ' Blank envelopes are skipped without advancing
                                        ' LedgAllCounter, so serial numbers stay consecutive.
                                        If Not (rowList.item(jj).text.Trim = "") Then
                                            .Cell(LedgAllCounter, 0).Text = LedgAllCounter
                                            ' item(0) is Nothing when a child element is missing,
                                            ' so .text throws. The outer catch then ends the
                                            ' statement part-filled, and the panel stays hidden.
                                            .Cell(LedgAllCounter, 1).Text = rowList.item(jj).selectNodes("DSPVCHDATE").item(0).text
                                            .Cell(LedgAllCounter, 2).Text = rowList.item(jj).selectNodes("DSPVCHLEDACCOUNT").item(0).text
                                            .Cell(LedgAllCounter, 3).Text = rowList.item(jj).selectNodes("DSPVCHTYPE").item(0).text
                                            ' An empty amount is copied as is. Any other amount is
                                            ' shown unsigned with two decimals, so "-1250.5"
                                            ' becomes "1250.50"; the Debit or Credit column
                                            ' carries the direction.
                                            If rowList.item(jj).selectNodes("DSPVCHDRAMT").item(0).text = "" Then
                                                .Cell(LedgAllCounter, 4).Text = rowList.item(jj).selectNodes("DSPVCHDRAMT").item(0).text
                                            Else
                                                .Cell(LedgAllCounter, 4).Text = Format(Math.Abs(CDbl(rowList.item(jj).selectNodes("DSPVCHDRAMT").item(0).text)), "0.00")
                                            End If
                                            If rowList.item(jj).selectNodes("DSPVCHCRAMT").item(0).text = "" Then
                                                .Cell(LedgAllCounter, 5).Text = rowList.item(jj).selectNodes("DSPVCHCRAMT").item(0).text
                                            Else
                                                .Cell(LedgAllCounter, 5).Text = Format(Math.Abs(CDbl(rowList.item(jj).selectNodes("DSPVCHCRAMT").item(0).text)), "0.00")
                                            End If
                                            Try
                                                ' A negative balance is shown as Dr and zero or
                                                ' positive as Cr, so "-300" shows "300.00 Dr". Val
                                                ' turns empty or non-numeric text into 0, but CDbl
                                                ' then throws, and the catch leaves the cell blank.
                                                If Val(rowList.item(jj).selectNodes("DSPVCHLEDBALANCE").item(0).text.Trim) < 0 Then
                                                    .Cell(LedgAllCounter, 6).Text = Format(Math.Abs(CDbl(rowList.item(jj).selectNodes("DSPVCHLEDBALANCE").item(0).text)), "0.00") & " Dr"
                                                Else
                                                    .Cell(LedgAllCounter, 6).Text = Format(Math.Abs(CDbl(rowList.item(jj).selectNodes("DSPVCHLEDBALANCE").item(0).text)), "0.00") & " Cr"
                                                End If
                                            Catch ex As Exception
                                                .Cell(LedgAllCounter, 6).Text = ""
                                            End Try

                                            ' A missing voucher number only blanks this cell; it
                                            ' does not end the loop.
                                            Try
                                                'Voucher No
                                                .Cell(LedgAllCounter, 7).Text = rowList.item(jj).selectNodes("DSPEXPLVCHNUMBER").item(0).text
                                            Catch ex As Exception
                                                .Cell(LedgAllCounter, 7).Text = ""
                                            End Try
                                            ' The counter and the row count rise together. This
                                            ' keeps one empty row below the last filled one, ready
                                            ' for the next entry; Rows started at 2 (header plus
                                            ' first data row).
                                            LedgAllCounter += 1
                                            .Rows += 1
                                        End If
                                    Next
                                    pnlAccountStatement.Visible = True
                                    ' The panel is shown only after every entry has been written.
                                    pnlAccountStatement.Dock = DockStyle.Fill
                                End With
                            End If
                        End With
                    End With
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The Delete key removes exactly one selected notification, from the notification file and
    ''' from the list.
    ''' </summary>
    Private Sub LvNotification_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LvNotification.KeyDown
        Try
            If e.KeyCode = Keys.Delete Then
                If LvNotification.SelectedItems.Count = 1 Then
                    ' One notification file per user: the local folder plus the encoded user ID,
                    ' followed by "notification.txt".
                    Dim NotificationFile As String = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "notification.txt"
                    If File.Exists(NotificationFile) Then
                        Dim sr As StreamReader = New StreamReader(NotificationFile)
                        Dim MsgFormat() As String
                        Dim ReadData As String, UpdateLocalFile As String = ""
                        Do While sr.Peek() <> -1
                            ReadData = sr.ReadLine()
                            If ReadData.Trim <> "" Then
                                ' Each non-blank line is decrypted with ShKey and split on a
                                ' delimiter character. Field 0 is compared with the item's main
                                ' text, ignoring case and double quotes, so every line with that
                                ' first field is dropped.
                                MsgFormat = ObjConMod.DecryptWithKey(ReadData, ShKey).Split(CChar("ø"))
                                If MsgFormat(0).ToString.ToLower.Replace("""", "") <> LvNotification.SelectedItems.Item(0).Text.ToLower.Replace("""", "") Then
                                    ' Kept lines stay encrypted as read. Each is prefixed with a
                                    ' newline, so the rewritten file starts with an empty line,
                                    ' which the blank-line check skips on the next read.
                                    UpdateLocalFile &= vbNewLine & ReadData
                                End If
                            End If
                        Loop
                        ' The reader must be closed before the writer opens the same path. A
                        ' StreamWriter built from a path alone overwrites the file.
                        sr.Close()
                        Dim sw As StreamWriter = New StreamWriter(NotificationFile)
                        sw.Write(UpdateLocalFile)
                        sw.Close()
                    End If
                    ' The list item is removed even when no notification file exists.
                    LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems.Item(0).Index))
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub LvNotification_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LvNotification.KeyPress
        ' The Enter key opens the selected notification the same way a double-click does.
        If (e.KeyChar = Convert.ToChar(Keys.Return)) Then
            NotificationClick()
        End If
    End Sub

    Private Sub LvNotification_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LvNotification.MouseDoubleClick
        NotificationClick()
    End Sub

    ''' <summary>
    ''' Writes a new partner name into subitem 1 of the selected item. DoEvents first lets pending
    ''' window messages run.
    ''' </summary>
    Private Sub SetSelectedNotificationName(ByVal StrStatus As String)
        System.Windows.Forms.Application.DoEvents()
        LvNotification.SelectedItems.Item(0).SubItems(1).Text = StrStatus
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try
            ' When called off the UI thread, the update is posted to the list's thread with
            ' BeginInvoke and is not awaited.
            If LvNotification.InvokeRequired Then
                Dim d As New SetSelectedNotificationName_Delegate(AddressOf SetSelectedNotificationName)
                LvNotification.BeginInvoke(d, New Object() {lblCompanyName.Text})
            Else
                SetSelectedNotificationName(lblCompanyName.Text)
            End If
            ' The request carries the user's credentials, this company as requestid, the
            ' lowercased partner ID from subitem 5 as friendid, and the label text as friendname.
            jsonString = "{""reqtype"":""addfriend"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & """,""friendname"":""" & lblCompanyName.Text & """}"
            ' The request is encrypted, posted to the API URL by GetWebData, and the reply
            ' decrypted with the same key before parsing. An unreadable reply throws into the
            ' catch below.
            Dim strPacket As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim result As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(strPacket, "YOUR_ENCRYPTION_KEY"))
            Dim Response As String = result.SelectToken("response").ToString
            ' VB's And does not short-circuit, so IsInternetOn is called even when the response is
            ' not OK. If any of the three checks fails, nothing happens and the alert panel stays
            ' open.
            If Response.Trim(""""c).ToUpper = "OK" And ObjConMod.IsInternetOn() And xmpp.Authenticated Then
                ' "subscribed" approves the partner's request to see our presence. The following
                ' "subscribe" asks for theirs, so presence flows both ways. They go in a Presence
                ' of their own: p is the one KeepXmppConnectionAlive re-sends as our status.
                Dim pSub As New Presence()
                ' The partner's JID is the lowercased ID with UseSrvr appended.
                pSub.To = New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr)  'CREATING A STATUS.
                pSub.Type = PresenceType.subscribed
                xmpp.Send(pSub)
                xmpp.SendMyPresence()
                pSub.To = New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr)  'CREATING A STATUS.
                pSub.Type = PresenceType.subscribe
                xmpp.Send(pSub)
                xmpp.SendMyPresence()
                ' A roster row is added only if none exists for this company and partner ID. It
                ' holds the partner ID, company ID, lowercased name and an empty fourth column,
                ' and the tree view gets the name with its case kept.
                Dim ExistCompany() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & "'")
                If ExistCompany.Length = 0 Then
                    Dim DR As DataRow = ObjConMod.dtRoaster.NewRow
                    DR.Item(0) = LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower
                    DR.Item(1) = txtUserID.Text
                    DR.Item(2) = LvNotification.SelectedItems.Item(0).SubItems(1).Text.ToLower
                    DR.Item(3) = ""
                    ObjConMod.dtRoaster.Rows.Add(DR)
                    ObjConMod.AdRoasterTreeView(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower, LvNotification.SelectedItems.Item(0).SubItems(1).Text, txtUserID.Text)
                End If
                ' The grabbers send presence and messages from the partner to this form's
                ' callbacks. BareJidComparer matches on the bare JID, so any resource of the
                ' partner qualifies.
                xmpp.PresenceGrabber.Add(New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr), New BareJidComparer, New PresenceCB(AddressOf PresenceCallback), Nothing)
                xmpp.MesagageGrabber.Add(New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr), New BareJidComparer, New MessageCB(AddressOf MessageCallBack), Nothing)
                MsgBox("You have successfully connected " & LvNotification.SelectedItems.Item(0).SubItems(1).Text & " as your ElmeTro Partner.")
                ' The same file cleanup as the Delete key drops the handled request, then the list
                ' item is removed.
                Dim NotificationFile As String = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "notification.txt"
                If File.Exists(NotificationFile) Then
                    Dim sr As StreamReader = New StreamReader(NotificationFile)
                    Dim MsgFormat() As String
                    Dim ReadData As String, UpdateLocalFile As String = ""
                    Do While sr.Peek() <> -1
                        ReadData = sr.ReadLine()
                        If ReadData.Trim <> "" Then
                            MsgFormat = ObjConMod.DecryptWithKey(ReadData, ShKey).Split(CChar("ø"))
                            If MsgFormat(0).ToString.ToLower.Replace("""", "") <> LvNotification.SelectedItems.Item(0).Text.ToLower.Replace("""", "") Then
                                UpdateLocalFile &= vbNewLine & ReadData
                            End If
                        End If
                    Loop
                    sr.Close()
                    Dim sw As StreamWriter = New StreamWriter(NotificationFile)
                    sw.Write(UpdateLocalFile)
                    sw.Close()
                End If
                LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems.Item(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            End If
        Catch ex As Exception
            ' Any failure lands here, including a reply with no "response" token, where
            ' SelectToken returns Nothing and ToString throws.
            Label2.Text = "Please Check Internet."
        End Try
    End Sub

    ''' <summary>
    ''' Rejection only sends an unsubscribed presence to the partner. It makes no API call and
    ''' leaves the roster unchanged.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try
            If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                Dim pSub As New Presence()
                pSub.To = New Jid(LvNotification.SelectedItems.Item(0).SubItems(5).Text.ToLower & UseSrvr)  'CREATING A STATUS.
                pSub.Type = PresenceType.unsubscribed
                xmpp.Send(pSub)
                xmpp.SendMyPresence()
                MsgBox("You have rejected request of " & LvNotification.SelectedItems.Item(0).SubItems(1).Text & " to add as your ElmeTro Partner.")
                Dim NotificationFile As String = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "notification.txt"
                If File.Exists(NotificationFile) Then
                    Dim sr As StreamReader = New StreamReader(NotificationFile)
                    Dim MsgFormat() As String
                    Dim ReadData As String, UpdateLocalFile As String = ""
                    Do While sr.Peek() <> -1
                        ReadData = sr.ReadLine()
                        If ReadData.Trim <> "" Then
                            MsgFormat = ObjConMod.DecryptWithKey(ReadData, ShKey).Split(CChar("ø"))
                            If MsgFormat(0).ToString.ToLower.Replace("""", "") <> LvNotification.SelectedItems.Item(0).Text.ToLower.Replace("""", "") Then
                                UpdateLocalFile &= vbNewLine & ReadData
                            End If
                        End If
                    Loop
                    sr.Close()
                    Dim sw As StreamWriter = New StreamWriter(NotificationFile)
                    sw.Write(UpdateLocalFile)
                    sw.Close()
                End If
                LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems.Item(0).Index))
                LvNotification.Enabled = True
                pnlAlert.Visible = False
            Else
                MsgBox("Please check Internet.")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Closes the alert without answering; the request stays in the list and in the file.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        LvNotification.Enabled = True
        pnlAlert.Visible = False
    End Sub

    ''' <summary>
    ''' The first call enables the name field and disables Button1. Later calls, once Button1 reads
    ''' "Save", send an updatefriendname request; on OK they rename the tree node and roster row and
    ''' reset the button.
    ''' </summary>
    Private Sub btEditName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lblCompanyName.Enabled = False Then
            lblCompanyName.Enabled = True
            Button1.Enabled = False
            Exit Sub
        End If
        If Button1.Text = "Save" Then
            Dim FriendID As String = LvNotification.SelectedItems(0).SubItems(5).Text.ToLower()
            jsonString = "{""reqtype"":""updatefriendname"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & FriendID & """,""friendname"":""" & lblCompanyName.Text & """}"
            Dim strPacket As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim result As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(strPacket, "YOUR_ENCRYPTION_KEY"))
            Dim Response As String = result.SelectToken("response").ToString
            If Response.Trim(""""c).ToUpper = "OK" Then
                Dim SearchValue As String = txtUserID.Text & "#" & FriendID
                ' Tree nodes are keyed "companyID#friendID", and Find searches every level. The
                ' path rebuilt below assumes the match sits two levels under the first root node.
                Dim TnSearch() As TreeNode = MainMDIForm.TvCompany.Nodes.Find(SearchValue, True)
                If TnSearch.Length > 0 Then
                    MainMDIForm.TvCompany.Nodes(0).Nodes(TnSearch(0).Parent.Index).Nodes(TnSearch(0).Index).Text = lblCompanyName.Text
                End If
                Dim ExistCompany() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & FriendID & "'")
                If ExistCompany.Length > 0 Then
                    ' Updating LedgerName in the roster means the duplicate-name check in
                    ' NotificationClick sees the new name.
                    ObjConMod.dtRoaster.Rows(ObjConMod.dtRoaster.Rows.IndexOf(ExistCompany(0))).Item("LedgerName") = lblCompanyName.Text
                End If
                MsgBox("Updated Successfully")
                Button1.Text = "Edit Name"
                lblCompanyName.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts only backspace (code 8) and the digits 0 to 9 (codes 48 to 57). Other keys are
    ''' marked handled, so they are not inserted.
    ''' </summary>
    Private Sub TxtMobileNo_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMobileNo.KeyPress
        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the server panel prefilled with the current IP, port and company. Update stays
    ''' disabled until a test succeeds.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        PnlUpdateServer.Visible = True
        btTallyServerUpdate.Enabled = False
        txtNewIp.Text = txtIpAdd.Text
        txtNewPort.Text = txtPort.Text
        txtCompName.Text = CmbCompany.Text
        Button12.Text = "Test"
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Dim dtCompany As New DataTable("dtCompany")
        Dim ErrorMsg As String = ""
        ' Queries the Company collection at the new IP and port, filtered by the company name.
        ' "&&" is turned back into "&" because a WinForms label shows "&&" as "&".
        If ObjConMod.PullData("", "Company", txtNewIp.Text, "$Name,$CountryName,$StateName,$Address,$MobileNumbers,$PhoneNumbers,$Email,$BooksFrom", "$Name=""" & ObjConMod.ConverToEncode(lblCmpName.Text.Replace("&&", "&")) & """", dtCompany, ErrorMsg, "", "", txtNewPort.Text, "") = False Then
            MsgBox("Please check tally. Tally and Company should be open.")
            Button12.Text = "Retry"
        Else
            ' Update is enabled only when the query succeeds and returns at least one row; the
            ' test button then reads OK, otherwise Retry.
            If dtCompany.Rows.Count = 0 Then
                MsgBox("Please check tally. Tally and Company should be open.")
                Button12.Text = "Retry"
                btTallyServerUpdate.Enabled = False
            Else
                btTallyServerUpdate.Enabled = True
                Button12.Text = "OK"
            End If
        End If
    End Sub

    Private Sub txtNewIp_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewIp.KeyPress
        ' Any edit to the IP makes the earlier test invalid, so Update is disabled until the next
        ' test.
        btTallyServerUpdate.Enabled = False
        Button12.Text = "Test"
    End Sub

    Private Sub txtNewPort_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewPort.KeyPress
        ' Editing the port makes the earlier test invalid in the same way.
        btTallyServerUpdate.Enabled = False
        Button12.Text = "Test"
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        ' Closes the server panel without applying the new address.
        PnlUpdateServer.Visible = False
    End Sub

    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        ' Also closes the panel without applying anything.
        PnlUpdateServer.Visible = False
    End Sub

End Class
