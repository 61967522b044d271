' Keeps an XMPP chat session and several ledger and voucher lists in step with an accounting data
' source reached through ObjConMod. Small starter methods each run one routine on a new
' lowest-priority thread: a keep-alive loop that resends presence and reconnects, a fifty-second
' poll of sales and payment vouchers, a one-time party-balance load, and a one-time loader that
' connects and then loads companies. agsXMPP roster callbacks register presence and message
' handlers for contacts listed in ObjConMod.dtRoaster, and incoming messages pass to
' ManageMessage. Pulled data lands in form-level tables such as dt, dt1, dtBank and dtPayLedger.
' It is then handed to list-view fillers, using Invoke or BeginInvoke when the caller is off the
' UI thread.
Imports System
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports System.Threading
Imports agsXMPP.protocol.iq.message
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.protocol.iq.vcard
Imports agsXMPP.protocol.iq
Imports System.Net.Sockets
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Called by agsXMPP for messages from a contact registered in xmpp_roaster; the data argument
    ''' is ignored and handling passes to ManageMessage.
    ''' </summary>
    Private Sub MessageCallBack(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.client.Message, ByVal data As Object)
        ManageMessage(sender, Msg)
    End Sub
    ''' <summary>
    ''' Runs for any presence packet routed here; the packet itself is not inspected, it only marks
    ''' the session as connected.
    ''' </summary>
    Private Sub PresenceCallbackSelf(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        Label1.Text = "Connected"
    End Sub

    ''' <summary>
    ''' Handles one roster item at a time, hooking presence and message callbacks for that contact
    ''' only when it is a ledger of the current company.
    ''' </summary>
    Private Sub xmpp_roaster(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.iq.roster.RosterItem)
        Try
            ' The case-insensitive comparison skips the logged-in user's own roster entry, so no
            ' callbacks are hooked to self.
            If Msg.Jid.User.ToUpper = txtUserID.Text.ToUpper Then
                Exit Sub
            End If
            ' Exactly one row must match LedgerID to the JID's user part and CompanyID to the
            ' typed user id; zero or duplicate rows leave the contact unregistered.
            If ObjConMod.dtRoaster.Select("LedgerID='" & Msg.Jid.User & "' and CompanyID='" & txtUserID.Text & "'").Length = 1 Then
                ' The JID is rebuilt from the user part plus UseSrvr, and BareJidComparer makes
                ' the grabber match that account on any resource.
                xmpp.PresenceGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New agsXMPP.Collections.BareJidComparer, New PresenceCB(AddressOf PresenceCallback), Nothing)
                xmpp.MesagageGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New agsXMPP.Collections.BareJidComparer, New MessageCB(AddressOf MessageCallBack), Nothing)
            End If
        Catch ex As Exception
            ' Errors are appended (append mode True) to a per-user file in LocalFolder named from
            ' the user id plus "errorlog.txt", tagged with the handler name and current time.
            Dim objWriter As New System.IO.StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            objWriter.Write("Roaster : " & ex.Message & DateTime.Now.ToString & vbNewLine)
            objWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Keep-alive loop started by PhraseBuilder_Thread_xmpp; Threadloop is never set True, so the
    ''' loop ends only when the thread ends or something escapes to the outer catch.
    ''' </summary>
    Public Sub PhraseBuilder3()
        Try
            Dim Threadloop As Boolean = False
            While Threadloop = False

                ' While flagged online, the shared presence object p is resent every pass with the
                ' status chosen in cmbStatus; send errors are swallowed so the loop keeps running.
                If ObjConMod.IsOnline = "Y" Then
                    Try
                        p.Status = cmbStatus.Text
                        xmpp.Send(p)
                    Catch ex As Exception
                    End Try
                End If
                ' The half-second pause sets the presence resend and reconnect check rate at about
                ' twice a second.
                System.Threading.Thread.Sleep(500)
                Try

                    ' When unauthenticated, opening a TCP connection to a public web host on port
                    ' 80 serves as a reachability test, and OpenConn runs only if that succeeds.
                    ' If the test or OpenConn throws, the Connect button is re-shown through
                    ' BeginInvoke on Button1's thread, and the next pass tries again.
                    If xmpp.Authenticated = False Then
                        Dim nettest As New TcpClient("www.google.com", 80)
                        nettest.Close()
                        Call OpenConn()
                    End If
                Catch ex As Exception
                    Button1.BeginInvoke(New MethodInvoker(AddressOf ShowConnectButton))
                End Try

            End While

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' One-shot loader for PhraseBuilder_Thread_LoadFrom; Connect must finish before LoadCompany,
    ''' and if Connect throws, LoadCompany is skipped and the error swallowed.
    ''' </summary>
    Public Sub PhraseBuilder4() ' 'Loading Process
        Try
            Connect()
            LoadCompany()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Unlike the update and ledger-check starters, IsBackground is left at its default here, so
    ''' this loop thread is a foreground thread.
    ''' </summary>
    Public Sub PhraseBuilder_Thread_xmpp()
        Try
            Dim th As New Thread(AddressOf PhraseBuilder3)
            th.Priority = ThreadPriority.Lowest
            th.Start()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub PhraseBuilder_Thread_LoadFrom()
        Try
            Dim th As New Thread(AddressOf PhraseBuilder4)
            th.Priority = ThreadPriority.Lowest
            th.Start()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Voucher poll started by PhraseBuilder_Thread: while authenticated and the form is enabled,
    ''' each pass refreshes sales and then payments for all ledgers (empty name), each skippable by
    ''' its checkbox.
    ''' </summary>
    Public Sub PhraseBuilder() ' 'Loading Process
        Dim Threadloop As Boolean = False
        While Threadloop = False
            Try
                ' Exit Try skips the loads but still reaches the fifty-second sleep, so an
                ' unauthenticated session is rechecked every fifty seconds.
                If xmpp.Authenticated = False Then
                    Exit Try
                End If
                Dim Msg As String = ""
                If Me.Enabled = True Then
                    If chkStopSalesVoucher.Checked = False Then
                        ' A False result from either loader shows the same check-the-source
                        ' message; both write Label2, so the payment result overwrites the sales
                        ' one.
                        If LoadInvoice("") = False Then
                            Label2.Text = "Please Check Tally is Open or Not."
                        End If
                    End If

                    If ChkStopPaymentVoucher.Checked = False Then
                        If LoadLedger("") = False Then
                            Label2.Text = "Please Check Tally is Open or Not."
                        End If
                    End If


                End If
            Catch ex As Exception
                ' Any exception shortens the wait to ten seconds, and Continue While bypasses the
                ' normal fifty-second sleep.
                System.Threading.Thread.Sleep(1000 * 10)
                Continue While
            End Try
            System.Threading.Thread.Sleep(1000 * 50)
        End While
    End Sub
    ''' <summary>
    ''' Merges dt into the party list, using column 0 (the name) as the key. An unseen name becomes
    ''' a new item only if its balance is nonzero; a known item is updated in place, one cell at a
    ''' time. The lookup uses Lv, while new items are added to ListView1; UpdateParty passes
    ''' ListView1 itself.
    ''' </summary>
    Private Sub ListViewLedgerBalance(ByRef Lv As ListView, ByRef dt As DataTable)
        Dim ListViewLastColumn As Int32
        Dim ldgguid As Int32 = 0
        Dim ListViewLastColumn1 As Int32 = 0
        Dim FoundItem() As ListViewItem
        Dim i As Integer
        Dim j As Integer
        Dim FoundItem1 As ListViewItem
        Dim txtqty As String = ""
        Dim ldgName As String = ""
        ListViewLastColumn1 = ListViewWidth
        Lv.View = View.Details
        ' Columns are built once, so ClearPartyList (which removes columns) forces a rebuild. Name
        ' takes 40% and balance 20% of ListViewWidth; the last two columns, named from dt's third
        ' and fourth columns, get zero width and stay hidden.
        If Lv.Columns.Count = 0 Then

            Lv.Columns.Add("Name", CInt(ListViewLastColumn1 * 0.4), HorizontalAlignment.Left)
            Lv.Columns.Add("Closing Balance", CInt(ListViewLastColumn1 * 0.2), HorizontalAlignment.Right)


            Lv.Columns.Add(dt.Columns(2).ColumnName, ListViewLastColumn1 * 0, HorizontalAlignment.Left)
            Lv.Columns.Add(dt.Columns(3).ColumnName, ListViewLastColumn1 * 0, HorizontalAlignment.Left)
        End If
        ' FoundItem gets one slot per row index, so each new row's item stays reachable while its
        ' subitems are appended column by column.
        ReDim FoundItem(dt.Rows.Count)

        With Lv
            For i = 0 To dt.Rows.Count - 1
                ' FindItemWithText matches only an item whose own text equals the name exactly.
                FoundItem1 = .FindItemWithText(dt.Rows(i)(0).ToString, False, 0, False)
                If FoundItem1 Is Nothing Then
                    For j = 0 To dt.Columns.Count - 1
                        ' Val returns 0 for zero or non-numeric text, so such rows add nothing.
                        ' For example, "-1500" gives "1500.00 Dr" and "250" gives "250.00 Cr".
                        If Val(dt.Rows(i)(1).ToString) <> 0 Then

                            If j = 0 Then
                                FoundItem(i) = ListView1.Items.Add(dt.Rows(i)(j).ToString)
                            ElseIf j = 1 Then
                                ' Non-positive amounts display as Dr and positive ones as Cr,
                                ' always as the absolute value with two decimals.
                                If Val(dt.Rows(i)(j).ToString) <= 0 Then

                                    FoundItem(i).SubItems.Add(Format(Math.Abs(Val(dt.Rows(i)(j).ToString)), "0.00") & " Dr")

                                Else
                                    FoundItem(i).SubItems.Add(Format(Math.Abs(Val(dt.Rows(i)(j).ToString)), "0.00") & " Cr")

                                End If
                            Else
                                FoundItem(i).SubItems.Add(dt.Rows(i)(j).ToString)
                            End If
                            FoundItem(i).ListView.Invalidate(FoundItem(i).Bounds)
                            FoundItem(i).ListView.Update()
                        End If
                    Next

                    ' txtqty collects the comma-separated indices of added items; adding items at
                    ' index 3 and then 4 gives "3,4".
                    txtqty = IIf(txtqty = "", ListView1.Items.Count - 1, txtqty & "," & ListView1.Items.Count - 1)
                Else
                    For j = 0 To dt.Columns.Count - 1
                        If j = 0 Then
                            If .Items.Item(FoundItem1.Index).Text <> dt.Rows(i)(j).ToString Then
                                .Items.Item(FoundItem1.Index).Text = dt.Rows(i)(j).ToString
                            End If
                        ElseIf j = 1 Then
                            ' The raw value is compared with formatted cell text, such as "-1500"
                            ' against "1500.00 Dr", so the balance cell is normally rewritten on
                            ' every merge.
                            If .Items.Item(FoundItem1.Index).SubItems(j).Text <> dt.Rows(i)(j).ToString Then
                                If Val(dt.Rows(i)(j).ToString) <= 0 Then

                                    .Items.Item(FoundItem1.Index).SubItems(j).Text = Format(Math.Abs(Val(dt.Rows(i)(j).ToString)), "0.00") & " Dr"

                                Else
                                    .Items.Item(FoundItem1.Index).SubItems(j).Text = Format(Math.Abs(Val(dt.Rows(i)(j).ToString)), "0.00") & " Cr"

                                End If

                            End If
                        Else
                            If .Items.Item(FoundItem1.Index).SubItems(j).Text <> dt.Rows(i)(j).ToString Then
                                .Items.Item(FoundItem1.Index).SubItems(j).Text = dt.Rows(i)(j).ToString
                            End If
                        End If
                    Next
                End If
                FoundItem1 = Nothing
            Next
        End With
    End Sub
    ''' <summary>
    ''' Pulls creditor and debtor ledgers into dt and currency mailing names into dtCurrency from
    ''' the selected company at txtIpAdd and txtPort. VB's Or does not short-circuit, so both pulls
    ''' always run, and a failure in either shows Msg and returns False.
    ''' </summary>
    Private Function UpdateParty() As Boolean
        Dim bol As Boolean = False
        Dim ldgguid As Int32 = 0
        Dim ListViewLastColumn1 As Int32 = 0
        Dim Msg As String = CmbCompany.Text
        Try
            ListViewLastColumn1 = 0
            ldgguid = 0
            Dim FilTxt As String = ""
            Dim RName As String = ""
            Dim RType As String = ""
            If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$Name,$Closing Balance,$Narration,$Masterid", "($Parent='Sundry Creditors' or $Parent='Sundry Debtors')", dt, Msg, , , CInt(txtPort.Text)) = False Or ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Currency", txtIpAdd.Text, "$MailingName", "", dtCurrency, Msg, , , CInt(txtPort.Text)) = False Then
                Label2.Text = Msg
            Else
                ' From a worker thread, the fill is posted with BeginInvoke, and True is returned
                ' before the list has actually changed.
                If ListView1.InvokeRequired Then
                    Dim d As New ListViewLedgerBalance_Delegate(AddressOf ListViewLedgerBalance)

                    ListView1.BeginInvoke(d, New Object() {ListView1, dt})

                Else
                    ListViewLedgerBalance(ListView1, dt)

                End If

                bol = True
            End If
        Catch ex As Exception
            ' Assigning to the function name is overridden by Return bol, which is still False on
            ' this path.
            UpdateParty = False
        End Try
        Return bol
    End Function
    ''' <summary>
    ''' Returns the first matching ledger's closing balance, or "" when the pull fails or nothing
    ''' matches. "&amp;&amp;" is collapsed first, so "A &amp;&amp; B" is looked up as "A &amp; B".
    ''' </summary>
    Function GetBalance(ByVal PartyName As String) As String
        Dim dt As New DataTable("DtBalance")
        Dim Msg As String = ""
        PartyName = PartyName.Replace("&&", "&")
        If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$ClosingBalance", "$Name='" & ObjConMod.ConverToEncode(PartyName) & "'", dt, Msg, , , CInt(txtPort.Text)) = False Then
            Return ""
        End If

        If dt.Rows.Count > 0 Then
            Return dt.Rows(0)(0).ToString

        Else
            Return ""
        End If
    End Function
    Public Sub PhraseBuilder_Thread()
        Try
            Dim th As New Thread(AddressOf PhraseBuilder)
            th.Priority = ThreadPriority.Lowest
            th.Start()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Although written as a loop, BolCheck is forced True at the end of the first pass. A failed
    ''' UpdateParty therefore gives one five-second wait and a cleared list, with no retry.
    ''' </summary>
    Public Sub PhraseBuilder1() ' 'Loading Process
        Dim threadloop As Boolean = False
        Dim BolCheck As Boolean = False
        Try
            While BolCheck = False
                BolCheck = UpdateParty()
                If BolCheck = False Then
                    Threading.Thread.Sleep(5000)
                    If ListView1.InvokeRequired Then
                        ListView1.Invoke(New MethodInvoker(AddressOf ClearPartyList))
                    Else
                        ClearPartyList()
                    End If
                Else
                    ' Re-enables the list that ClearPartyList disables.
                    ListView1.Enabled = True
                End If

                BolCheck = True
            End While
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Creates a hidden "Updating" frmProcess window in the bottom-right corner, just above the
    ''' taskbar. For example, on a 1920x1080 screen with a 1040-high working area and a 300x100
    ''' form, x = 1620 and y = 1080 - 40 - 100 = 940.
    ''' </summary>
    Public Sub PhraseBuilder2() ' 'For Update
        Try
            Dim F As New frmProcess
            F.Name = "frm1"
            F.lblMessage.Text = "Updating"
            F.DesktopLocation = New Point((My.Computer.Screen.Bounds.Size.Width) - F.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - F.Height)
            F.Show()
            F.Visible = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The background flag lets the process exit without waiting for this thread.
    ''' </summary>
    Public Sub PhraseBuilder_Thread_Update()
        Try
            Dim th As New Thread(AddressOf PhraseBuilder2)
            th.Priority = ThreadPriority.Lowest
            th.IsBackground = True
            th.Start()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub PhraseBuilder_Thread_CheckLd()
        Try
            Dim th As New Thread(AddressOf PhraseBuilder1)
            th.Priority = ThreadPriority.Lowest
            th.IsBackground = True
            th.Start()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Payment refresh, returning True untouched while pnlVoucher is shown so an open voucher isn't
    ''' disturbed. The end date is next year plus "0331", for example "20250331" when run in 2024.
    ''' Results fill dt1, dtBank and dtPayLedger, which hold bank and cash ledgers.
    ''' </summary>
    Private Function LoadLedger(ByVal LedgerName As String) As Boolean
        Dim bol As Boolean = False
        Dim LedgerID As Int32 = 0
        Dim ListViewLastColumn1 As Int32 = 0
        Dim Msg As String = ""
        Dim GuidNo As String = ""
        If pnlVoucher.Visible = True Then
            Return True
        End If
        Try
            ListViewLastColumn1 = 0
            LedgerID = 0
            Dim FilTxt As String = ""
            Dim RName As String = ""
            Dim RType As String = ""
            If ObjConMod.GetPartyVch(ObjConMod.ConverToEncode(CmbCompany.Text), "LEDGERNAME,DATE,AMOUNT,NARRATION,GUID,VOUCHERNUMBER", "Payment", ipadd & ":" & txtPort.Text, LedgerName, dt1, Msg, IIf(Val(lblPostFromDate.Text) = Val(lblBooksFromDate.Text), lblPostFromDate.Text, lblBooksFromDate.Text), CInt(Val(Format(Date.Now(), "yyyy"))) + 1 & "0331", txtUserID.Text, dtBank) = False _
                     Or ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Parent", "$Parent='Bank Accounts' or $Parent='Cash-In-Hand'", dtPayLedger, Msg, , , CInt(txtPort.Text)) = False Then
                Label2.Text = Msg
            Else
                If ListView2.InvokeRequired Then
                    Dim d As New ListViewAddPaymentItem_Delegate(AddressOf ListViewAddPaymentItem)
                    ListView2.BeginInvoke(d, New Object() {ListView2, dt1, dtBank, dtPayLedger})
                Else
                    ListViewAddPaymentItem(ListView2, dt1, dtBank, dtPayLedger)
                End If

            End If
            ' True is returned even after a failed pull, which is shown only in Label2; only an
            ' exception yields False.
            bol = True
        Catch ex As Exception
            bol = False
            Dim objWriter As New System.IO.StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            objWriter.Write("LoadLedger : " & ex.Message & DateTime.Now.ToString & vbNewLine)
            objWriter.Close()

        End Try
        Return bol

    End Function
    ''' <summary>
    ''' Sales refresh, skipped while pnlSales is shown. The out-box is cleared synchronously first,
    ''' so its rows are rebuilt from scratch on each poll.
    ''' </summary>
    Private Function LoadInvoice(ByVal LedgerName As String) As Boolean
        Dim bol As Boolean = False
        Dim LedgerID As Int32 = 0
        Dim ListViewLastColumn1 As Int32 = 0
        Dim FoundItem As ListViewItem
        Dim Msg As String = ""
        Dim GuidNo As String = ""
        If pnlSales.Visible = True Then
            Return True
        End If

        Try
            Dim dtSalesGrid As New DataTable
            ListViewLastColumn1 = 0
            LedgerID = 0
            Dim FilTxt As String = ""
            Dim RName As String = ""
            Dim RType As String = ""

            Dim i As Integer
            Dim SelLedName As String
            SelLedName = ""
            If LvSalesOutBox.InvokeRequired Then
                LvSalesOutBox.Invoke(New MethodInvoker(AddressOf ClearSalesOutBox))
            Else
                ClearSalesOutBox()
            End If
            If ObjConMod.GetPartySalesVch(ObjConMod.ConverToEncode(CmbCompany.Text), "LEDGERNAME,DATE,AMOUNT,NARRATION,GUID,VOUCHERNUMBER,PARENT", "Sales", ipadd & ":" & txtPort.Text, LedgerName, dtSalesGrid, Msg, IIf(Val(lblPostFromDate.Text) = Val(lblBooksFromDate.Text), lblPostFromDate.Text, lblBooksFromDate.Text), CInt(Val(Format(Date.Now(), "yyyy"))) + 1 & "0331", txtUserID.Text, dtBank) = False _
                 Or ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Parent", "$Parent='Bank Accounts' or $Parent='Cash-In-Hand'", dtSalesLedger, Msg, , , CInt(txtPort.Text)) = False Then
                Label2.Text = Msg
            Else
                SelLedName = ""
                Dim lv As ListView = LvSalesOutBox
                For i = 0 To dtSalesGrid.Rows.Count - 1
                    If LvSalesOutBox.InvokeRequired Then
                        Dim d As New ListViewAddSalesItem_Delegate(AddressOf ListViewAddSalesItem)
                        ' Invoke, unlike BeginInvoke, waits until the item is added, so the
                        ' selection below can use the last item. Columns 0 to 19 are passed, so
                        ' dtSalesGrid needs at least twenty columns.
                        LvSalesOutBox.Invoke(d, New Object() {dtSalesGrid.Rows(i)(0).ToString, dtSalesGrid.Rows(i)(1).ToString, dtSalesGrid.Rows(i)(2).ToString, dtSalesGrid.Rows(i)(3).ToString, dtSalesGrid.Rows(i)(4).ToString, dtSalesGrid.Rows(i)(5).ToString, dtSalesGrid.Rows(i)(6).ToString, dtSalesGrid.Rows(i)(7).ToString, dtSalesGrid.Rows(i)(8).ToString, dtSalesGrid.Rows(i)(9).ToString, dtSalesGrid.Rows(i)(10).ToString, dtSalesGrid.Rows(i)(11).ToString, dtSalesGrid.Rows(i)(12).ToString, dtSalesGrid.Rows(i)(13).ToString, dtSalesGrid.Rows(i)(14).ToString, dtSalesGrid.Rows(i)(15).ToString, dtSalesGrid.Rows(i)(16).ToString, dtSalesGrid.Rows(i)(17).ToString, dtSalesGrid.Rows(i)(18).ToString, dtSalesGrid.Rows(i)(19).ToString})
                    Else
                        ListViewAddSalesItem(dtSalesGrid.Rows(i)(0).ToString, dtSalesGrid.Rows(i)(1).ToString, dtSalesGrid.Rows(i)(2).ToString, dtSalesGrid.Rows(i)(3).ToString, dtSalesGrid.Rows(i)(4).ToString, dtSalesGrid.Rows(i)(5).ToString, dtSalesGrid.Rows(i)(6).ToString, dtSalesGrid.Rows(i)(7).ToString, dtSalesGrid.Rows(i)(8).ToString, dtSalesGrid.Rows(i)(9).ToString, dtSalesGrid.Rows(i)(10).ToString, dtSalesGrid.Rows(i)(11).ToString, dtSalesGrid.Rows(i)(12).ToString, dtSalesGrid.Rows(i)(13).ToString, dtSalesGrid.Rows(i)(14).ToString, dtSalesGrid.Rows(i)(15).ToString, dtSalesGrid.Rows(i)(16).ToString, dtSalesGrid.Rows(i)(17).ToString, dtSalesGrid.Rows(i)(18).ToString, dtSalesGrid.Rows(i)(19).ToString)
                    End If

                    Dim dtBalance As New DataTable
                    Dim address() As String
                    ' The party ledger's narration is split on commas. If it has more than ten
                    ' fields and field index 3 is "always", the just-added item is selected and
                    ' ShowInvoice runs with the list disabled during the call.
                    If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Narration", "$Name=""" & ObjConMod.ConverToEncode(dtSalesGrid.Rows(i).Item("LedgerName").ToString) & """", dtBalance, Msg, , , CInt(txtPort.Text)) = True Then
                        address = dtBalance.Rows(0).Item(1).ToString.Split(",")
                        If address.Length > 10 Then
                            If address(3) = "always" Then
                                lv.Items.Item(lv.Items.Count - 1).Selected = True
                                lv.Items.Item(lv.Items.Count - 1).Focused = True
                                lv.Enabled = False
                                ShowInvoice(LvSalesOutBox, True)
                                lv.Enabled = True
                            End If
                        End If
                    Else
                        Label2.Text = Msg
                    End If
                    dtBalance.Clear()
                Next
                lv = Nothing
            End If
            bol = True
        Catch ex As Exception
            bol = False
        End Try
        Return bol

    End Function
    Private Function PartyVoucher() As Boolean

    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
    End Sub

    ''' <summary>
    ''' Adds or updates one contact row keyed by LedgerID, which sits in a hidden zero-width column;
    ''' the first call also builds 0/70/30 percent columns. For an existing row only the status
    ''' changes, with bold for "Online" and regular otherwise. Exit Try then skips bol = True, so
    ''' updates return False and additions return True.
    ''' </summary>
    Private Function LvFriendListLoad(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String) As Boolean
        Dim bol As Boolean = False
        Dim strName As String = LedgerName
        Dim LvColWidth As Integer

        Dim lvs(1) As ListViewItem

        Try
            With LvFriendListMessage
                If .Columns.Count = 0 Then
                    LvColWidth = .Width
                    .Columns.Clear()

                    .Items.Clear()
                    .Columns.Add("LedgerID", CInt(LvColWidth * (0) / 100), HorizontalAlignment.Left)
                    .Columns.Add("Party", CInt(LvColWidth * (70) / 100), HorizontalAlignment.Left)
                    .Columns.Add("Status", CInt(LvColWidth * (30) / 100), HorizontalAlignment.Left)
                    .LabelWrap = True
                Else
                    If .Items.Count > 0 Then
                        Dim fldr As ListViewItem = .FindItemWithText(LedgerID, False, 0, False)
                        If fldr IsNot Nothing Then
                            If fldr.SubItems(2).Text <> Presence Then
                                .Items(fldr.Index).SubItems(2).Text = Presence
                                If Presence = "Online" Then
                                    .Items(fldr.Index).Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Bold)
                                Else
                                    .Items(fldr.Index).Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Regular)
                                End If
                            End If
                            Exit Try
                        End If
                    End If
                End If
                lvs(0) = .Items.Add(LedgerID)
                lvs(0).SubItems.Add(strName)
                lvs(0).SubItems.Add(Presence)
                lvs(0).ListView.Invalidate(lvs(0).Bounds)
                lvs(0).ListView.Update()
                .View = View.Details
            End With
            bol = True
        Catch ex As Exception
            bol = False
        End Try
        Return bol
    End Function

    ''' <summary>
    ''' Marshalled by PhraseBuilder3 through BeginInvoke when a reconnect attempt fails.
    ''' </summary>
    Private Sub ShowConnectButton()
        Button1.Text = "Connect"
        Button1.Enabled = True
    End Sub

    ''' <summary>
    ''' Clear also removes columns, which makes ListViewLedgerBalance rebuild them on its next call.
    ''' </summary>
    Private Sub ClearPartyList()
        ListView1.Clear()
        ListView1.Enabled = False
    End Sub

    ''' <summary>
    ''' Removes both items and columns, so the out-box starts empty before each sales poll refills
    ''' it.
    ''' </summary>
    Private Sub ClearSalesOutBox()
        LvSalesOutBox.Items.Clear()
        LvSalesOutBox.Columns.Clear()
    End Sub
End Class
