' Runs the form's background work: XMPP presence and message handlers registered per roster
' contact, a keep-alive loop that resends presence and reconnects, a voucher polling loop, a
' single party-balance refresh that fills ListView1, a small status window, and loading of payment
' vouchers. Each Start* method launches its worker on a new lowest-priority thread. Workers reach
' controls through Invoke or BeginInvoke, and through ShowStatus for Label2. They share the xmpp
' client, the presence object p, and form-level tables such as dt, dt1, dtBank, dtPayLedger and
' ObjConMod.dtRoaster.
Imports Newtonsoft.Json
Imports agsXMPP
Imports System.IO
Imports System.Net.Mail
Imports System.Data.SQLite
Imports System.Net.Sockets

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Registered per contact by xmpp_roaster; passes every message from that contact, with its
    ''' sender, to ManageMessage.
    ''' </summary>
    Private Sub MessageCallBack(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.client.Message, ByVal data As Object)
        ManageMessage(sender, Msg)
    End Sub


    ''' <summary>
    ''' Any presence delivered to this handler sets Label1 to "Connected".
    ''' </summary>
    Private Sub PresenceCallbackSelf(ByVal sender As Object, ByVal pres As agsXMPP.protocol.client.Presence, ByVal data As Object)
        Label1.Text = "Connected"
    End Sub

    ''' <summary>
    ''' Skips the user's own account, compared case-insensitively. It registers presence and message
    ''' handlers only when dtRoaster has exactly one row for this LedgerID under the current
    ''' CompanyID, so zero or duplicate matches register nothing. Single quotes are doubled so a
    ''' name such as O'Neil becomes 'O''Neil' and the Select filter still parses.
    ''' </summary>
    Private Sub xmpp_roaster(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.iq.roster.RosterItem)
        Try
            If Msg.Jid.User.ToUpper = txtUserID.Text.ToUpper Then Exit Sub
            If ObjConMod.dtRoaster.Select("LedgerID='" & Msg.Jid.User.Replace("'", "''") & "' and CompanyID='" & txtUserID.Text.Replace("'", "''") & "'").Length = 1 Then
                ' BareJidComparer ignores the resource part, so messages from any resource of the
                ' contact reach the callbacks; the JID is the user name with UseSrvr appended.
                xmpp.PresenceGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New agsXMPP.Collections.BareJidComparer, AddressOf PresenceCallback, Nothing)
                xmpp.MesagageGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New agsXMPP.Collections.BareJidComparer, AddressOf MessageCallBack, Nothing)
            End If

        Catch ex As Exception
            ' Appends to a per-user log named from the encoded user ID plus "errorlog.txt"; the
            ' message is followed directly by the timestamp.
            Dim LogStream As New StreamWriter(LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
            LogStream.Write("Roaster : " & ex.Message & Date.Now.ToString & vbCrLf)
            LogStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps presence alive and reconnects while the window is open; StopThread is set once it is
    ''' closed, so the loop ends with its window.
    ''' </summary>
    Public Sub KeepXmppConnectionAlive()
        Try

            Dim StopThread As Boolean = False
            Do While StopThread = False
                ' Presence is resent on each pass, about every 500 ms, only while IsOnline is "Y",
                ' and carries the status chosen in cmbStatus.
                If ObjConMod.IsOnline = "Y" Then
                    ' A send that fails while the connection drops leaves the loop running.
                    Try
                        p.Status = cmbStatus.Text
                        xmpp.Send(p)
                    Catch ex As Exception
                    End Try
                End If
                System.Threading.Thread.Sleep(500)
                StopThread = Me.IsDisposed
                Try
                    ' Opening a TCP connection to InternetHost on port 80 acts as a reachability
                    ' probe. If it succeeds, OpenConn runs at once. If it throws, the catch shows
                    ' "Connecting...", waits 5 s and still calls OpenConn.
                    If Not StopThread AndAlso Not xmpp.Authenticated Then
                        Dim client As TcpClient
                        client = New TcpClient(ObjConMod.InternetHost, 80)     ' Connect using a TcpClient.

                        client.Close()
                        OpenConn()
                    End If
                Catch ex As Exception

                    ' BeginInvoke because this loop runs on a worker thread; it queues the UI
                    ' change without waiting for it.
                    Me.BeginInvoke(New MethodInvoker(Sub()
                                                         Button1.Enabled = True
                                                         Button1.Text = "Connecting..."
                                                         lblConnectionState.Text = "Connection Status : " & "Connecting..."
                                                     End Sub))
                    Threading.Thread.Sleep(5000)
                    OpenConn()
                End Try
            Loop
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Connect must finish before LoadCompany; an exception in Connect skips LoadCompany and is
    ''' swallowed.
    ''' </summary>
    Public Sub ConnectAndLoadCompany()
        Try

            Connect()
            LoadCompany()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The thread is not marked as background, so it keeps the process running until the loop sees
    ''' the form disposed.
    ''' </summary>
    Public Sub StartXmppKeepAlive()

        Try

            Dim thread As New System.Threading.Thread(AddressOf KeepXmppConnectionAlive)
            thread.Priority = Threading.ThreadPriority.Lowest

            thread.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs ConnectAndLoadCompany off the UI thread so the form stays responsive while connecting.
    ''' </summary>
    Public Sub StartConnectAndLoadCompany()

        Try

            Dim thread As New System.Threading.Thread(AddressOf ConnectAndLoadCompany)
            thread.Priority = Threading.ThreadPriority.Lowest
            thread.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each pass checks XMPP authentication, then takes a snapshot of form state and loads sales
    ''' invoices and payment ledgers unless the matching stop checkbox is ticked. Failures are
    ''' reported through ShowStatus.
    ''' </summary>
    Public Sub PollVouchers()
        Dim StopThread As Boolean = False
        Do While StopThread = False
            Try
                If Not xmpp.Authenticated Then
                    ' Exit Try jumps past the Catch to Delay(50), so an unauthenticated client is
                    ' checked again only after 50 seconds.
                    Exit Try
                End If
                Dim parentName, LastAlterID As String
                parentName = ""
                Dim formEnabled, stopSales, stopPayment As Boolean
                ' Invoke blocks until the UI thread has read all three values, so the worker acts
                ' on one consistent snapshot of the controls.
                Me.Invoke(New MethodInvoker(Sub()
                                                formEnabled = Me.Enabled
                                                stopSales = chkStopSalesVoucher.Checked
                                                stopPayment = ChkStopPaymentVoucher.Checked
                                            End Sub))
                If formEnabled = True Then
                    If stopSales = False Then
                        If Not LoadInvoice("", "", "") Then ShowStatus("Please Check Tally is Open or Not.")
                    End If
                    If stopPayment = False Then

                        If Not LoadLedger("", "") Then ShowStatus("Please Check Tally is Open or Not.")
                    End If
                End If

            Catch ex As Exception
                ' After an exception the retry comes after 10 s; Continue Do skips the normal 50 s
                ' wait.
                Delay(10)
                Continue Do
            End Try
            Delay(50)
        Loop
    End Sub

    ''' <summary>
    ''' Marshals to the UI thread by calling itself through BeginInvoke; that second call sees
    ''' InvokeRequired as False and sets the text.
    ''' </summary>
    Private Sub ShowStatus(ByVal text As String)
        If Label2.InvokeRequired Then
            Label2.BeginInvoke(New Action(Of String)(AddressOf ShowStatus), text)
        Else
            Label2.Text = text
        End If
    End Sub

    ''' <summary>
    ''' Pumps the message queue every 50 ms while waiting, on the window's own thread only (under Mono a worker's
    ''' DoEvents can take the UI thread's X events); the remaining time is measured before the
    ''' sleep, so the wait can overrun by up to 50 ms.
    ''' </summary>
    Private Sub Delay(ByVal DelayInSeconds As Integer)
        Dim dblWaitTil As Date
        Dim Remaining As TimeSpan
        ' The target uses wall-clock time, so changing the system clock shortens or lengthens the
        ' wait.
        dblWaitTil = Date.Now.AddSeconds(DelayInSeconds)
        Do
            Remaining = dblWaitTil.Subtract(Date.Now)
            If Not InvokeRequired Then System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        Loop While Remaining.TotalSeconds > 0
    End Sub

    ''' <summary>
    ''' Merges dt into the list, keyed on the first column's text. Columns are created only when the
    ''' list has none: Name takes 40% and balance 20% of ListViewWidth, and columns 2 and 3 of dt
    ''' get zero width. dt therefore needs at least four columns.
    ''' </summary>
    Private Sub ListViewLedgerBalance(ByRef Lv As ListView, ByRef dt As DataTable)
        Dim I As Integer = 0
        Dim J As Integer = 0
        Dim LvItem() As ListViewItem
        Dim LvSItem As ListViewItem
        Dim LastLoc As String = ""
        J = 0
        J = ListViewWidth
        Lv.View = View.Details
        If Lv.Columns.Count = 0 Then
            Lv.Columns.Add("Name", CInt(J * 0.4), HorizontalAlignment.Left)
            Lv.Columns.Add("Closing Balance", CInt(J * 0.2), HorizontalAlignment.Right)
            Lv.Columns.Add(dt.Columns(2).ColumnName, J * 0, HorizontalAlignment.Left)
            Lv.Columns.Add(dt.Columns(3).ColumnName, J * 0, HorizontalAlignment.Left)
        End If

        ' One slot per row index X (plus one spare); slots for rows that are skipped stay Nothing.
        ReDim LvItem(dt.Rows.Count)
        With Lv
            For X = 0 To dt.Rows.Count - 1
                ' An exact, non-prefix search on item text only, starting at index 0; the first
                ' match is the row updated.
                LvSItem = .FindItemWithText(dt.Rows(X)(0).ToString, False, 0, False)
                If LvSItem Is Nothing Then
                    For I = 0 To dt.Columns.Count - 1
                        ' New rows whose balance is zero, or which Val cannot read as a number,
                        ' are not added; existing rows are updated regardless.
                        If Val(dt.Rows(X)(1).ToString) <> 0 Then
                            If I = 0 Then
                                LvItem(X) = ListView1.Items.Add((dt.Rows(X)(I).ToString()))
                            Else
                                If I = 1 Then
                                    ' Zero or negative balances show as Dr and positive ones as
                                    ' Cr, as an absolute value with two decimals: "-1250.5"
                                    ' becomes "1250.50 Dr" and "300" becomes "300.00 Cr".
                                    If Val(dt.Rows(X)(I).ToString()) <= 0 Then
                                        LvItem(X).SubItems.Add(Format(Math.Abs(Val(dt.Rows(X)(I).ToString())), "0.00") & " Dr")
                                    Else
                                        LvItem(X).SubItems.Add(Format(Math.Abs(Val(dt.Rows(X)(I).ToString())), "0.00") & " Cr")
                                    End If
                                Else
                                    LvItem(X).SubItems.Add((dt.Rows(X)(I).ToString()))
                                End If
                            End If
                            ' Repaints the row right away after each subitem so the list fills
                            ' visibly while it loads.
                            LvItem(X).ListView.Invalidate(LvItem(X).Bounds)
                            LvItem(X).ListView.Update()
                        End If
                    Next
                    ' Collects the indexes of newly added items as a comma list, for example
                    ' "3,4".
                    LastLoc = IIf(LastLoc = "", ListView1.Items.Count - 1, LastLoc & "," & ListView1.Items.Count - 1)
                Else
                    ' Existing rows are rewritten column by column, and only where the shown text
                    ' differs from the new value.
                    For I = 0 To dt.Columns.Count - 1
                        If I = 0 Then
                            If .Items(LvSItem.Index).Text <> dt.Rows(X)(I).ToString Then
                                .Items(LvSItem.Index).Text = dt.Rows(X)(I).ToString
                            End If
                        ElseIf I = 1 Then
                            If .Items(LvSItem.Index).SubItems(I).Text <> dt.Rows(X)(I).ToString Then
                                If Val(dt.Rows(X)(I).ToString) <= 0 Then
                                    .Items(LvSItem.Index).SubItems(I).Text = Format(Math.Abs(Val(dt.Rows(X)(I).ToString())), "0.00") & " Dr"
                                Else
                                    .Items(LvSItem.Index).SubItems(I).Text = Format(Math.Abs(Val(dt.Rows(X)(I).ToString())), "0.00") & " Cr"
                                End If

                            End If
                        Else
                            If .Items(LvSItem.Index).SubItems(I).Text <> dt.Rows(X)(I).ToString Then
                                .Items(LvSItem.Index).SubItems(I).Text = dt.Rows(X)(I).ToString
                            End If
                        End If
                    Next
                End If
                LvSItem = Nothing
            Next
        End With



    End Sub

    ''' <summary>
    ''' Both PullData calls run even if the first fails, because Or evaluates both sides: ledgers
    ''' under Sundry Creditors or Sundry Debtors go into dt, and currency mailing names into
    ''' dtCurrency. On failure Label2 shows what PullData left in parentName. On success the list
    ''' update is queued with BeginInvoke, so True can be returned before the list is filled.
    ''' </summary>
    Private Function UpdateParty() As Boolean
        UpdateParty = False
        Try
            Dim ReturnCount, CurrentCount As Integer
            Dim parentName, LastAlterID, CompName As String
            CurrentCount = 0
            ReturnCount = 0
            parentName = ""
            LastAlterID = ""
            CompName = CmbCompany.Text
            If Not PullData(ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$Name,$Closing Balance,$Narration,$Masterid", "($Parent='Sundry Creditors' or $Parent='Sundry Debtors')", dt, parentName, "", "", txtPort.Text, "") Or Not PullData(ConverToEncode(CmbCompany.Text), "Currency", txtIpAdd.Text, "$MailingName", "", dtCurrency, parentName, "", "", txtPort.Text, "") Then
                Label2.Text = parentName
            Else

                If ListView1.InvokeRequired Then
                    Dim cx As New ListViewLedgerBalance_Delegate(AddressOf ListViewLedgerBalance)
                    ListView1.BeginInvoke(cx, New Object() {ListView1, dt})
                Else
                    ListViewLedgerBalance(ListView1, dt)
                End If

                UpdateParty = True

            End If
        Catch ex As Exception
            UpdateParty = False
        End Try

    End Function


    ''' <summary>
    ''' Returns the raw closing balance text of one ledger, or "" when the pull fails or finds no
    ''' row. Doubled ampersands are collapsed first, so "A&amp;&amp;B" is looked up as "A&amp;B" in
    ''' the $Name filter.
    ''' </summary>
    Function GetBalance(ByVal PartyName As String) As String
        Dim clsdt As New DataTable("DtBalance")
        Dim Str As String = ""
        PartyName = PartyName.Replace("&&", "&")
        If Not PullData(ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$ClosingBalance", "$Name='" & ConverToEncode(PartyName) & "'", clsdt, Str, "", "", txtPort.Text, "") Then
            GetBalance = ""
        Else
            If clsdt.Rows.Count > 0 Then
                GetBalance = clsdt.Rows(0)(0).ToString
            Else
                GetBalance = ""
            End If
        End If
        GetBalance = GetBalance
    End Function

    ''' <summary>
    ''' Starts PollVouchers on a foreground thread, which keeps the process running while it polls.
    ''' </summary>
    Public Sub StartVoucherPolling()
        Try
            Dim thread As New System.Threading.Thread(AddressOf PollVouchers)
            thread.Priority = Threading.ThreadPriority.Lowest

            thread.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The loop body runs once, because StopThread is set after the first pass. On failure it waits
    ''' 5 s, then clears ListView1 and disables it. Clear also removes the columns, so the next
    ''' successful load recreates them in ListViewLedgerBalance.
    ''' </summary>
    Public Sub RefreshPartyBalances()
        Dim StopThread As Boolean = False
        Dim result As Boolean = False
        Try
            Do While StopThread = False
                result = UpdateParty()
                If result = False Then
                    Delay(5)
                    ListView1.Invoke(New MethodInvoker(Sub()
                                                           ListView1.Clear()
                                                           ListView1.Enabled = False
                                                       End Sub))

                Else

                    ListView1.Invoke(New MethodInvoker(Sub() ListView1.Enabled = True))
                End If
                StopThread = True
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs frmProcess with its own message loop on this thread, so Application.Run returns only
    ''' when that form closes. The y position reduces to working-area height minus form height: with
    ''' a 1080 screen, a 1040 working area and a 100 form, y is 940, just above the taskbar.
    ''' </summary>
    Public Sub ShowUpdatingWindow()
        Dim frm As frmProcess
        Try
            frm = New frmProcess
            frm.Name = "frm1"
            frm.lblMessage.Text = "Updating"
            frm.DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - frm.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - frm.Height)
            Application.Run(frm)
            frm.Visible = False
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Windows Forms needs an STA thread. Marking it as background lets the process exit while the
    ''' window is still open.
    ''' </summary>
    Public Sub StartUpdatingWindow()
        Try
            Dim thread As New System.Threading.Thread(AddressOf ShowUpdatingWindow)
            thread.Priority = Threading.ThreadPriority.Lowest
            thread.SetApartmentState(Threading.ApartmentState.STA)
            thread.IsBackground = True
            thread.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Background thread, so a refresh still running does not keep the application alive.
    ''' </summary>
    Public Sub StartPartyBalanceRefresh()
        Try
            Dim thread As New System.Threading.Thread(AddressOf RefreshPartyBalances)
            thread.Priority = Threading.ThreadPriority.Lowest
            thread.IsBackground = True
            thread.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while pnlVoucher is visible. Otherwise it fetches payment vouchers for
    ''' LedgerName into dt1 (with dtBank) and the Bank Accounts or Cash-In-Hand ledgers into
    ''' dtPayLedger. Both are then shown through ListViewAddPaymentItem on the UI thread.
    ''' </summary>
    Private Sub LoadLedgerThread(ByVal LedgerName As String)
        Dim result As Boolean = False
        If pnlVoucher.Visible = True Then
        Else
            Dim CurrentCount, ReturnCount As Integer
            Dim parentName, strLastAlterID, GuidList As String
            Try
                ReturnCount = 0
                CurrentCount = 0
                parentName = ""
                strLastAlterID = ""
                GuidList = ""
                CurrentCount = 0
                ' The range starts txtPaymentVoucherDays days back (0 when the box is empty or not
                ' a number) and ends on 31 March of next year, built as next year's number
                ' followed by "0331".
                Dim Fromdate As String = Format(Date.Today.AddDays(-Val(txtPaymentVoucherDays.Text)), "yyyyMMdd")
                ' GetPartyVch takes host and port joined as "ipadd:port", while PullData takes
                ' them as separate arguments.
                If Not GetPartyVch(ConverToEncode(CmbCompany.Text), "LEDGERNAME,DATE,AMOUNT,NARRATION,GUID,VOUCHERNUMBER", "Payment", ipadd & ":" & txtPort.Text, LedgerName, dt1, parentName, Fromdate, (Val(Format(Date.Now, "yyyy")) + 1) & "0331", txtUserID.Text, dtBank) Or Not PullData(ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Parent", "$Parent='Bank Accounts' or $Parent='Cash-In-Hand'", dtPayLedger, parentName, "", "", txtPort.Text, "") Then
                    Label2.Text = parentName
                Else

                    If ListView2.InvokeRequired Then

                        Dim cx As New ListViewAddPaymentItem_Delegate(AddressOf ListViewAddPaymentItem)
                        ListView2.BeginInvoke(cx, New Object() {ListView2, dt1, dtBank, dtPayLedger})
                    Else


                        ListViewAddPaymentItem(ListView2, dt1, dtBank, dtPayLedger)
                    End If

                End If

                result = True
            Catch ex As Exception
                result = False
                ' Writes to the same per-user log as xmpp_roaster, with a "LoadLedger : " prefix.
                Dim LogStream As New StreamWriter(LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
                LogStream.Write("LoadLedger : " & ex.Message & Date.Now.ToString & vbCrLf)
                LogStream.Close()

            End Try
        End If
    End Sub
End Class
