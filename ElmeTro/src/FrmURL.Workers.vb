' Supports a chat-based partner and voucher client form. It loads an encrypted inbox file into a
' list view and registers presence and message callbacks for roster contacts. Background threads
' resend status and reconnect when authentication is lost. Friend, inbox and outbox lists are
' filled through helpers that build their columns only on the first add, so that first call fixes
' each list's layout. Incoming messages follow the path from roster event, to the per-contact
' grabbers, to MessageCallBack, and on to ManageMessage.
Imports System.Net.Sockets
Imports agsXMPP.Collections
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.protocol.Base
Imports System.IO
Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the per-user inbox file and sends matching entries to the inbox list. A missing file
    ''' does nothing. An error outside the per-line handling, such as failing to open the file, ends
    ''' the load silently.
    ''' </summary>
    Private Sub LoadVoucher()
        Try
            ' The file name is the user ID followed by a fixed suffix. For example, folder
            ' "C:\data" and user "abc" give "C:\data\abcVoucherInbox.txt".
            Dim fpath As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
            Dim LineCount As Integer = 0
            If File.Exists(fpath) Then
                Using fs As New StreamReader(fpath)
                ' Peek returns -1 only at end of stream, so every line is read, blank ones
                ' included.
                Do While fs.Peek() <> -1
                    LineCount = LineCount + 1
                    Dim Str As String = fs.ReadLine()
                    Try
                    ' A line with more than one comma still uses only its first two fields.
                    Dim PTYPE() As String = Str.Split(",")
                    ' A blank first field skips the line before anything is decrypted. Otherwise
                    ' the first field is decrypted in place.
                    If PTYPE(0).ToString <> "" Then
                        PTYPE(0) = ObjConMod.DecryptWithKey(PTYPE(0), ShKey)
                        ' Each nonblank line holds two comma-separated fields, both decrypted with
                        ' ShKey, and the second must be JSON with vtype and msgid. Any failure on
                        ' a line (no second field, bad decrypt, bad JSON, missing token) skips
                        ' that line only, and the load goes on with the next line.
                        Dim QueryResponce As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(PTYPE(1), ShKey))

                        Dim ToLoadBanner As String = (QueryResponce).SelectToken("vtype").ToString()
                        ' Double-quote characters are stripped so the comparisons below see bare
                        ' text.
                        ToLoadBanner = Replace(ToLoadBanner, Chr(34), "")

                        Dim MsgID As String = ""
                        MsgID = (QueryResponce).SelectToken("msgid").ToString()
                        ' The message ID is normalised the same way the inbox duplicate check
                        ' normalises its key. For example, "a,b" becomes "a$b", so a reloaded
                        ' entry matches the row it already has.
                        MsgID = Replace(Replace(MsgID, Chr(34), ""), ",", "$")
                        If (ToLoadBanner = "Payment Voucher") Then
                            ToLoadBanner = "Payment"
                        End If
                        ' Only entries whose vtype is "URL" reach the inbox list; every other
                        ' type, Payment included, is read and dropped here.
                        If (ToLoadBanner = "URL") Then
                            ' When called off the UI thread, BeginInvoke queues the add on the
                            ' list's thread and returns without waiting. On the UI thread the add
                            ' runs directly.
                            If Me.LvVoucherInbox.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                Me.LvVoucherInbox.BeginInvoke(d, New Object() {MsgID, (QueryResponce).SelectToken("from"), (QueryResponce).SelectToken("subject"), (QueryResponce).SelectToken("message")})
                            Else
                                ListViewVoucherInboxAddItem(MsgID, (QueryResponce).SelectToken("from"), (QueryResponce).SelectToken("subject"), (QueryResponce).SelectToken("message"))
                            End If
                        End If
                    End If
                    Catch exLine As Exception
                    End Try
                Loop
                End Using
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking a partner-request row (fourth column) opens the alert panel. If the
    ''' requester is already in the roster for this company, it reports that and stops, leaving the
    ''' panel open. Otherwise it fills the company label and disables the list until the request is
    ''' handled.
    ''' </summary>
    Private Sub LvNotification_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles LvNotification.MouseDoubleClick
        If LvNotification.SelectedItems.Count > 0 Then
            If LvNotification.SelectedItems(0).SubItems(3).Text = "Add ElmeTro Partner Request" Then
                pnlAlert.Visible = True
                ' Single quotes are doubled for the DataTable filter syntax. For example, A'B
                ' becomes 'A''B', so a quote in a name cannot end the literal early.
                Dim AccDtRows As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & Replace(txtUserID.Text, "'", "''") & "' and LedgerName='" & Replace(LvNotification.SelectedItems(0).SubItems(1).Text, "'", "''") & "'")
                If AccDtRows.Length > 0 Then
                    ' The message uses the third column of the first matching roster row.
                    MsgBox(AccDtRows(0).Item(2).ToString() + " is already added in your connection list. Please try another ElmeTro ID.")
                    AccDtRows = Nothing
                    Exit Sub
                End If
                lblCompanyName.Text = LvNotification.SelectedItems(0).SubItems(1).Text
                LvNotification.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the message callback registered for each contact in xmpp_roaster and AddContact. The
    ''' data argument is ignored.
    ''' </summary>
    Private Sub MessageCallBack(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.client.Message, ByVal data As Object)
        ManageMessage(sender, Msg)
    End Sub

    Private Sub PresenceCallbackSelf(ByVal sender As Object, ByVal pres As agsXMPP.protocol.client.Presence, ByVal data As Object)
        Label1.Text = "Connected"
    End Sub

    ''' <summary>
    ''' Handles each roster item. The user's own ID is skipped, compared case-insensitively. For any
    ''' other contact, callbacks are registered only when exactly one roster row matches both the
    ''' ledger ID and the company ID, so zero or duplicate rows leave the contact without callbacks.
    ''' BareJidComparer makes any resource of that contact's address match.
    ''' </summary>
    Private Sub xmpp_roaster(sender As Object, Msg As agsXMPP.protocol.iq.roster.RosterItem)
        Try
            If Msg.Jid.User.ToUpper = Me.txtUserID.Text.ToUpper Then
            Else
                Dim dRl As DataRow() = ObjConMod.dtRoaster.Select("LedgerID='" & Replace(Msg.Jid.User, "'", "''") & "' and CompanyID='" & Replace(txtUserID.Text, "'", "''") & "'")
                If dRl.Length = 1 Then
                    xmpp.PresenceGrabber.Add(New Jid(Msg.Jid.User + UseSrvr), New BareJidComparer(), New PresenceCB(AddressOf PresenceCallback), Nothing)
                    xmpp.MesagageGrabber.Add(New Jid(Msg.Jid.User + UseSrvr), New BareJidComparer(), New MessageCB(AddressOf MessageCallBack), Nothing)
                End If
            End If
        Catch ex As Exception
            ' Errors are appended to a per-user error log, since the True argument opens the file
            ' for append. Each entry is the prefix, the message and the current time.
            Dim filestrm As StreamWriter
            filestrm = New StreamWriter(ObjConMod.LocalFolder & "\" & Me.txtUserID.Text & "errorlog.txt", True)
            filestrm.Write("Roaster : " & ex.Message & DateTime.Now.ToString() & vbCrLf)
            filestrm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the thread started by StartXmppKeepAlive and blocks that thread until the form is
    ''' disposed.
    ''' </summary>
    Sub KeepXmppConnectionAlive()
        Dim flagExitloop As Boolean = False
        Try
            ' flagExitloop is set once the window is closed, so the loop ends with its window. It
            ' resends presence with the current status every 500 ms.
            Do Until flagExitloop
                ' A send that fails while the connection drops leaves the loop running.
                Try
                    p.Status = cmbStatus.Text
                    xmpp.Send(p)
                Catch ex As Exception
                End Try
                Threading.Thread.Sleep(500)
                ' Disposal is checked right after the sleep, so the loop ends within about 500 ms
                ' of the form closing and skips the reconnect on that final pass.
                flagExitloop = Me.IsDisposed
                Try
                    If Not flagExitloop AndAlso xmpp.Authenticated = False Then
                        ' Opening a connection to the internet-check host on port 80 serves as a network
                        ' check. OpenConn runs only if it succeeds, and failure of either resets
                        ' Button1 to "Connect".
                        Dim tc As New TcpClient(ObjConMod.InternetHost, 80)
                        ' Only the success of the connect matters here, so the socket is closed at
                        ' once.
                        tc.Close()
                        OpenConn()
                    End If
                Catch ex As Exception
                    Button1.Text = "Connect"
                    Button1.Enabled = True
                End Try
            Loop
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Exceptions from Connect are swallowed because an unhandled exception on a worker thread
    ''' would end the process.
    ''' </summary>
    Sub ConnectOnLoad()
        Try
            Connect()
        Catch ex As Exception
        End Try
    End Sub
    Sub StartXmppKeepAlive()
        Try
            ' As a background thread it does not keep the process alive after the main form exits.
            ' Lowest priority keeps it from competing with the UI.
            Dim workerThread As New Threading.Thread(AddressOf KeepXmppConnectionAlive)
            workerThread.IsBackground = True
            workerThread.Priority = Threading.ThreadPriority.Lowest
            workerThread.Start()
        Catch ex As Exception
        End Try
    End Sub
    Sub StartConnectOnLoad()
        Try
            Dim workerThread As New Threading.Thread(AddressOf ConnectOnLoad)
            workerThread.IsBackground = True
            workerThread.Priority = Threading.ThreadPriority.Lowest
            workerThread.Start()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' This loop has no exit condition, so its thread ends only with the process. It wakes every 50
    ''' seconds, or 10 seconds after an exception.
    ''' </summary>
    Sub IdleLoop()
        Dim flagExitloop As Boolean = False
        Do Until flagExitloop
            Try
                If xmpp.Authenticated = True Then
                    Dim xmlstr As String

                    xmlstr = ""
                End If
                Threading.Thread.Sleep(50000)
            Catch ex As Exception
                Threading.Thread.Sleep(10000)
            End Try
        Loop
    End Sub

    Sub StartIdleLoop()
        Try
            Dim workerThread As New Threading.Thread(AddressOf IdleLoop)
            workerThread.IsBackground = True
            workerThread.Priority = Threading.ThreadPriority.Lowest
            workerThread.Start()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Places the progress form at the bottom-right corner, just above the taskbar. For example,
    ''' with screen height 1080, working-area height 1040 and form height 100, y = 1080 - 40 - 100 =
    ''' 940. The form is shown and then hidden at once.
    ''' </summary>
    Sub ShowUpdatingWindow()
        Try
            Dim f1 As New frmProcess
            f1.Name = "frm1"
            f1.lblMessage.Text = "Updating"
            f1.DesktopLocation = New Drawing.Point(My.Computer.Screen.Bounds.Size.Width - f1.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - f1.Height)
            f1.Show()
            f1.Visible = False
        Catch ex As Exception
        End Try
    End Sub
    Sub StartUpdatingWindow()
        Try
            Dim workerThread As New Threading.Thread(AddressOf ShowUpdatingWindow)
            workerThread.Priority = Threading.ThreadPriority.Lowest
            workerThread.IsBackground = True
            workerThread.Start()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Updates a contact's status if its row exists, otherwise adds a row. It returns True only
    ''' when a new row is added; an update or no-change pass returns False, as does any exception.
    ''' An existing row is found by exact text in the hidden first column.
    ''' </summary>
    Private Function LvFriendListLoad(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String) As Boolean
        Dim ReturnValue As Boolean = False
        Try
            With LvFriendListMessage
                ' On the first call the columns are created, and control falls through to add the
                ' row.
                If .Columns.Count = 0 Then
                    Dim ListViewWidth As Integer
                    ListViewWidth = .Width
                    .Columns.Clear()
                    .Items.Clear()
                    ' A width of zero hides the ID column but keeps it searchable. For example, a
                    ' 400 px list gives Party 280 px and Status 120 px.
                    .Columns.Add("LedgerID", CInt(ListViewWidth * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Party", CInt(ListViewWidth * 70 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Status", CInt(ListViewWidth * 30 / 100), HorizontalAlignment.Left)
                    .LabelWrap = True
                Else
                    If .Items.Count > 0 Then
                        Dim LiItem As ListViewItem = .FindItemWithText(LedgerID, False, 0, False)
                        If Not LiItem Is Nothing Then
                            If LiItem.SubItems(2).Text <> Presence Then
                                .Items(LiItem.Index).SubItems(2).Text = Presence

                                ' Online contacts are shown in bold. Every other status reverts to
                                ' regular.
                                If Presence = "Online" Then
                                    .Items(LiItem.Index).Font = New System.Drawing.Font(.Font, FontStyle.Bold)
                                Else
                                    .Items(LiItem.Index).Font = New System.Drawing.Font(.Font, FontStyle.Regular)
                                End If
                            End If
                            Exit Function
                        End If
                    End If
                End If


                Dim AllItem(1) As ListViewItem

                AllItem(0) = .Items.Add(LedgerID)
                AllItem(0).SubItems.Add(LedgerName)
                AllItem(0).SubItems.Add(Presence)

                ' Invalidate followed by Update repaints the new row immediately instead of
                ' waiting for the next paint cycle.
                AllItem(0).ListView.Invalidate(AllItem(0).Bounds)
                AllItem(0).ListView.Update()

                .View = View.Details
            End With
            ReturnValue = True
        Catch ex As Exception
            ReturnValue = False
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' With DirectPost, it posts the second column of the first selected row, together with the two
    ''' label values. A "FAILED" reply returns False, and success waits one second before returning
    ''' True. Without DirectPost it returns True without posting. Any exception, such as having no
    ''' selection, returns False.
    ''' </summary>
    Private Function ShowVoucher(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean) As Boolean
        Dim ReturnValue As Boolean = False
        Try
            If DirectPost = True Then
                If ObjConMod.PostWebData(lvShowVoucher.SelectedItems(0).SubItems(1).Text, lblDsnName.Text, lblUid.Text) = "FAILED" Then Exit Try
                Threading.Thread.Sleep(1000)
            End If

            ReturnValue = True
            Exit Try
        Catch ex As Exception
            ReturnValue = False
            Exit Try
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Appends an outbox row, building 13 columns on the first call. fld1 to fld13 fill the columns
    ''' in order, and fld14 only chooses the row colours.
    ''' </summary>
    Private Sub ListViewVoucherOutboxAddItem(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)

        With LvVoucherOutbox
            Dim ColumnWidth As Integer

            If .Columns.Count = 0 Then
                ' Widths come from 90% of the shared ListViewWidth. For example, 1000 gives 900,
                ' so NAME OF ACCOUNT gets 180 px and zero-percent columns are hidden.
                ColumnWidth = ListViewWidth * 90 / 100
                .Columns.Clear()
                .Items.Clear()

                .Columns.Add("TransactionID", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(ColumnWidth * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CInt(ColumnWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("Date", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CInt(ColumnWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("CURRENCY", CInt(ColumnWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("TYPE OF PAYMENT", CInt(ColumnWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CInt(ColumnWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("Parent", CInt(ColumnWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CInt(ColumnWidth * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO.", CInt(ColumnWidth * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CInt(ColumnWidth * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CInt(ColumnWidth * 10 / 100), HorizontalAlignment.Left)
            End If

            Dim AllItem(1) As ListViewItem

            AllItem(0) = .Items.Add(fld1)
            AllItem(0).SubItems.Add(fld2)
            AllItem(0).SubItems.Add(fld3)
            AllItem(0).SubItems.Add(fld4)
            AllItem(0).SubItems.Add(fld5)
            AllItem(0).SubItems.Add(fld6)
            AllItem(0).SubItems.Add(fld7)
            AllItem(0).SubItems.Add(fld8)
            AllItem(0).SubItems.Add(fld9)
            AllItem(0).SubItems.Add(fld10)
            AllItem(0).SubItems.Add(fld11)
            AllItem(0).SubItems.Add(fld12)
            AllItem(0).SubItems.Add(fld13)
            AllItem(0).ListView.Invalidate(AllItem(0).Bounds)
            AllItem(0).ListView.Update()
            .View = View.Details

            ' A status of 2 gives orange on black; any other value gives red with white text. The
            ' last item is the row just added.
            If fld14 = 2 Then
                .Items(.Items.Count - 1).BackColor = Color.Orange
                .Items(.Items.Count - 1).ForeColor = Color.Black
            Else
                .Items(.Items.Count - 1).BackColor = Color.Red
                .Items(.Items.Count - 1).ForeColor = Color.White
            End If
        End With
    End Sub

    ''' <summary>
    ''' Appends an inbox row unless its transaction key is already listed. On the first call it
    ''' builds 14 columns, several at zero width so they stay hidden, and it strips double quotes
    ''' from every value before adding.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String, ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String, ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, ByVal TAXRATE As String)

        With LvVoucherInbox
            Dim ColumnWidth As Integer

            If LvVoucherInbox.Columns.Count = 0 Then
                ' For example, ListViewWidth 1000 gives 900, so AMOUNT is 225 px and NAME OF
                ' ACCOUNT is 207 px.
                ColumnWidth = ListViewWidth * 90 / 100
                .Columns.Clear()
                .Items.Clear()

                .Columns.Add("TransactionID", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(ColumnWidth * 23 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CInt(ColumnWidth * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("DATE", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CInt(ColumnWidth * 25 / 100), HorizontalAlignment.Left)
                .Columns.Add("CURRENCY", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT TYPE", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CInt(ColumnWidth * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER GROUP", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CInt(ColumnWidth * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("TAXRATE", CInt(ColumnWidth * 15 / 100), HorizontalAlignment.Left)
            End If
            ' The duplicate check runs only once the list has items. The match is exact, so
            ' an existing ID "AB12" does not make "AB1" count as already present.
            Dim TransActionKey As String = ""
            If .Items.Count > 0 Then
                TransActionKey = TransactionID
                TransActionKey = Replace(Replace(TransActionKey, Chr(34), ""), ",", "$")
                Dim LiItem As ListViewItem = LvVoucherInbox.FindItemWithText(TransActionKey, False, 0, False)
                If Not LiItem Is Nothing Then
                    Exit Sub
                End If
            End If

            Dim AllItem(1) As ListViewItem

            ' The stored ID only has its quotes stripped. Callers must already have replaced
            ' commas with "$" for later duplicate checks to match.
            AllItem(0) = .Items.Add(TransactionID.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(NAMEOFACCOUNT.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(VOUCHERTYPE.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(vDATE.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(AMOUNT.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(CURRENCY.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(PAYMENTTYPE.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(NARRATION.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(VOUCHERGROUP.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(PAYMENTMODE.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(CHQNO.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(CHQDATE.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(VOUCHERDATE.Replace(Chr(34), ""))
            AllItem(0).SubItems.Add(TAXRATE.Replace(Chr(34), ""))
            AllItem(0).ListView.Invalidate(AllItem(0).Bounds)
            AllItem(0).ListView.Update()
            .View = View.Details
        End With
    End Sub

    Private Sub ListViewAddSalesItem(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String)


    End Sub
    ''' <summary>
    ''' Each click toggles the list between ascending and descending. ListView.Sorting orders the
    ''' whole list by item text, so the clicked column does not change the sort key.
    ''' </summary>
    Private Sub LvVoucherInbox_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles LvVoucherInbox.ColumnClick
        Try
            If LvVoucherInbox.Columns(e.Column).ListView.Sorting = SortOrder.Ascending Then
                LvVoucherInbox.Columns(e.Column).ListView.Sorting = SortOrder.Descending
            Else
                LvVoucherInbox.Columns(0).ListView.Sorting = SortOrder.Ascending
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Retries until the named company is found. Each pass pulls the company (name with dots
    ''' removed, then encoded) into dtCompany and the bank ledgers into dtBank. If either pull
    ''' fails, the error text is shown and it waits 60 seconds. If both succeed but no company rows
    ''' come back, it waits 5 seconds. On success it shows the form. The return value is always an
    ''' empty string.
    ''' </summary>
    Private Function LoadCompany() As String
        Try
            ipadd = txtIpAdd.Text
            Do

                Dim xmlstr As String
                xmlstr = ""
                ' Or, unlike OrElse, evaluates both pulls on every pass even when the first fails.
                ' Both share xmlstr, so the text shown is whatever the last pull left there.
                If ObjConMod.PullData("", "Company", ipadd, "$Guid,$Name", "$Name=""" & ObjConMod.ConverToEncode(Replace(CmbCompany.Text, ".", "")) & """", dtCompany, xmlstr, "", "", txtPort.Text, "") = False Or ObjConMod.PullData(CmbCompany.Text, "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, xmlstr, "", "", txtPort.Text, "") = False Then
                    Label2.Text = xmlstr & "! Retying.."
                    Threading.Thread.Sleep(60000)
                Else
                    If dtCompany.Rows.Count > 0 Then
                        Me.Show()
                        Exit Do
                    Else
                        Threading.Thread.Sleep(5000)
                    End If
                End If
            Loop
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' A non-numeric ID is added by an XMPP subscribe, and only while authenticated; otherwise the
    ''' result is False. A numeric ID is sent to the web API, and an "OK" reply in any case adds it
    ''' to the roster tree and registers its callbacks. For example, "abc" takes the subscribe path
    ''' and "123" takes the API path. Exceptions show a failure message and return False.
    ''' </summary>
    Public Function AddContact(ByVal accid As String, Optional ByVal CmpName As String = "") As Boolean
        Dim Returnvalue As Boolean = False
        Try
            If IsNumeric(accid) = False Then
                If xmpp.Authenticated = True Then
                    Dim p As New agsXMPP.protocol.client.Presence
                    p.To = New Jid(accid + UseSrvr)
                    p.Type = agsXMPP.protocol.client.PresenceType.subscribe
                    xmpp.Send(p)
                    ' Sending own presence after the subscribe announces the user's current state
                    ' to the new contact.
                    xmpp.SendMyPresence()
                    ' Both the subscribe path and the API path return True once added.
                    Returnvalue = True
                End If
            Else
                ' The request JSON carries the account credentials, the user's ID as requester and
                ' the new contact's ID. It is encrypted before sending, and the reply is decrypted
                ' with the same key.
                Dim Wstr As String = "{""reqtype"":""addfriend"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & accid & """}"
                Dim RespApi As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(Wstr, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
                Dim getRespJson As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(RespApi, "YOUR_ENCRYPTION_KEY"))
                Dim AddFriend As String = (getRespJson).SelectToken("response").ToString()
                If AddFriend.ToUpper = "OK" Then
                    ObjConMod.AdRoasterTreeView(accid, CmpName, txtUserID.Text)
                    xmpp.PresenceGrabber.Add(New Jid(accid + UseSrvr), New BareJidComparer(), New PresenceCB(AddressOf PresenceCallback), Nothing)
                    xmpp.MesagageGrabber.Add(New Jid(accid + UseSrvr), New BareJidComparer(), New MessageCB(AddressOf MessageCallBack), Nothing)
                    MsgBox("Added Successfully.")
                    Returnvalue = True
                Else
                    MsgBox("Add Failed.")
                End If
            End If
        Catch ex As Exception
            MsgBox("Add Failed.")
        End Try

        Return Returnvalue
    End Function

    Private Sub btVerify_Click(sender As Object, e As EventArgs) Handles btVerify.Click
        ' The ID is lower-cased before verification.
        VerifyPartner(txtAccID.Text.ToLower)
    End Sub

End Class
