' Background work for a form that links an XMPP chat session with accounting data. Roster items
' for this company's ledgers get presence and message handlers, and a keep-alive loop resends
' presence and reconnects when authentication is lost. Separate low-priority threads poll invoices
' and ledgers, refresh party closing balances into ListView1, and load payment vouchers into
' ListView2. Data is fetched off the UI thread into shared tables such as dt, dt1, dtBank and
' dtPayLedger. It is then handed to the list-filling methods through BeginInvoke when the list
' belongs to another thread. Most failures are swallowed; some are shown in Label2 or appended to
' a per-user errorlog.txt in the local folder.
Imports System.IO
Imports System.Net.Sockets
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.Xml.Dom
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Microsoft.Office.Interop

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handler registered per contact in xmpp_roaster; every incoming chat message from that
    ''' contact is passed on to ManageMessage together with its sender.
    ''' </summary>
    Private Sub MessageCallBack(ByVal sender As Object, ByVal Msg As Message, ByVal data As Object)
        ManageMessage(sender, Msg)
    End Sub

    ''' <summary>
    ''' Only sets the status label; the content of the presence stanza is ignored.
    ''' </summary>
    Private Sub PresenceCallbackSelf(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        Label1.Text = "Connected"
    End Sub


    Private Sub xmpp_roaster(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.iq.roster.RosterItem)
        Try
            ' Skips the logged-in user's own roster entry, compared case-insensitively.
            If Msg.Jid.User.ToUpper = txtUserID.Text.ToUpper Then Exit Sub

            ' A contact is followed only when exactly one dtRoaster row has its user part as
            ' LedgerID for the current CompanyID; zero or duplicate matches register nothing.
            If ObjConMod.dtRoaster.Select("LedgerID='" & Msg.Jid.User & "' and CompanyID='" & txtUserID.Text & "'").Length = 1 Then
                ' Both grabbers compare bare JIDs (user plus UseSrvr), so presence and messages
                ' from any resource of that contact reach the callbacks.
                xmpp.PresenceGrabber.Add(New Jid(Msg.Jid.User + UseSrvr), New Collections.BareJidComparer(), New PresenceCB(AddressOf PresenceCallback), Nothing)
                xmpp.MesagageGrabber.Add(New Jid(Msg.Jid.User + UseSrvr), New Collections.BareJidComparer(), New MessageCB(AddressOf MessageCallBack), Nothing)

            End If
        Catch ex As Exception
            ' The log is opened in append mode; each failure adds one line with a prefix, the
            ' exception text and the current time.
            Dim wr As New StreamWriter(ObjConMod.LocalFolder + "\" + ObjConMod.FileNameEncode(txtUserID.Text) + "errorlog.txt", True)
            wr.Write("Roaster : " + ex.Message + DateTime.Now.ToString + vbCrLf)
            wr.Close()
        End Try
    End Sub

    Public Sub KeepXmppConnectionAlive() 'update Connection
        Try
            Dim blnStop As Boolean = False
            ' blnStop is set once the window is closed, so the loop ends with its window. Presence
            ' with the current status is resent every 500 ms while online.
            While blnStop = False
                If ObjConMod.IsOnline = "Y" Then
                    ' A send that fails while the connection drops leaves the loop running.
                    Try
                        p.Status = cmbStatus.Text
                        xmpp.Send(p)
                    Catch ex As Exception
                    End Try
                End If
                Threading.Thread.Sleep(500)
                blnStop = Me.IsDisposed
                Try
                    ' When the session is not authenticated, a TCP connection to InternetHost on
                    ' port 80 is opened and closed first. OpenConn runs only if that succeeds;
                    ' otherwise the exception re-enables Button1 as Connect so the user can
                    ' reconnect by hand.
                    If Not blnStop AndAlso xmpp.Authenticated = False Then
                        Dim client As New TcpClient(ObjConMod.InternetHost, 80)
                        client.Close()
                        OpenConn()

                    End If
                Catch ex As Exception
                    Button1.Text = "Connect"
                    Button1.Enabled = True
                End Try
            End While
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Connect must finish before LoadCompany runs; an exception from Connect skips LoadCompany and
    ''' is discarded.
    ''' </summary>
    Public Sub ConnectAndLoadCompany()
        Try
            Connect()
            LoadCompany()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub StartXmppKeepAlive()
        Try
            ' Not marked IsBackground, so this thread keeps the process alive until
            ' KeepXmppConnectionAlive sees the form disposed.
            Dim pb As New Threading.Thread(AddressOf KeepXmppConnectionAlive)
            pb.Priority = Threading.ThreadPriority.Lowest
            pb.Start()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub StartConnectAndLoadCompany()
        Try
            Dim pb As New Threading.Thread(AddressOf ConnectAndLoadCompany)
            pb.Priority = Threading.ThreadPriority.Lowest
            pb.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Nothing inside the loop sets blnStop, so it runs for the life of the thread. Each pass loads
    ''' invoices and ledgers unless the form is disabled or the matching check box stops them, then
    ''' waits 50 seconds through Delay.
    ''' </summary>
    Public Sub PollVouchers() 'Update Payment
        Dim blnStop As Boolean = False
        While blnStop = False
            Try
                ' Exit Try jumps straight to the 50-second Delay, so an unauthenticated session is
                ' rechecked about once every 50 seconds.
                If xmpp.Authenticated = False Then Exit Try
                Dim Scr As String = ""
                If Me.Enabled Then
                    If chkStopSalesVoucher.Checked = False Then
                        ' A False result from either loader is reported as the accounting program
                        ' not being open.
                        If LoadInvoice(Scr, "", "") = False Then Label2.Text = "Please Check Busy is Open or Not."
                    End If
                    If ChkStopPaymentVoucher.Checked = False Then
                        If LoadLedger("", "") = False Then Label2.Text = "Please Check Busy is Open or Not."
                    End If
                End If
            Catch ex As Exception
                ' After an exception the wait is shortened to 10 seconds and the normal 50-second
                ' delay is skipped.
                Delay(10)
                Continue While
            End Try
            Delay(50)
        End While
    End Sub

    ''' <summary>
    ''' Messages are pumped every 50 ms while waiting, on the window's own thread only (under Mono a worker's
    ''' DoEvents can take the UI thread's X events). The remaining time is checked after each
    ''' sleep, so it ends within about 50 ms past the target.
    ''' </summary>
    Private Sub Delay(ByVal DelayInSeconds As Integer)
        ' Do...Loop While tests after the body, so even Delay(0) pumps messages once and sleeps 50
        ' ms.
        Dim DelayTo As DateTime = DateTime.Now.AddSeconds(DelayInSeconds)
        Dim ts As TimeSpan
        Do
            ts = DelayTo.Subtract(DateTime.Now)
            If Not InvokeRequired Then System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop While ts.TotalSeconds > 0
    End Sub

    Private Sub ListViewLedgerBalance(ByRef Lv As ListView, ByRef dt As DataTable)
        Dim j As Integer = 0
        Dim I As Integer = 0
        Dim strlid As String = ""
        Dim A As Integer = 0
        ' VB array bounds are inclusive, so this holds dt.Rows.Count + 1 slots, indexed by row
        ' number.
        Dim MyItem(dt.Rows.Count) As ListViewItem
        Dim LvT1 As ListViewItem

        A = ListViewWidth

        Lv.View = View.Details

        ' Columns are created only on the first fill. With ListViewWidth 500, Name gets 200 px and
        ' Closing Balance 100 px, while the last two columns take their headers from dt and have
        ' zero width, keeping them hidden.
        If Lv.Columns.Count = 0 Then
            Lv.Columns.Add("Name", CInt(A * 0.4), HorizontalAlignment.Left)
            Lv.Columns.Add("Closing Balance", CInt(A * 0.2), HorizontalAlignment.Right)
            Lv.Columns.Add(dt.Columns(2).ColumnName, A * 0, HorizontalAlignment.Left)
            Lv.Columns.Add(dt.Columns(3).ColumnName, A * 0, HorizontalAlignment.Left)

        End If

        For j = 0 To dt.Rows.Count - 1

            ' The whole name must match (no prefix search; this overload throws on an empty list),
            ' and a match updates that row in place instead of adding a new one.
            LvT1 = If(Lv.Items.Count = 0, Nothing, Lv.FindItemWithText(dt.Rows(j).Item(0).ToString, False, 0, False))

            If LvT1 Is Nothing Then
                For I = 0 To dt.Columns.Count - 1
                    ' A row whose balance parses to zero is skipped for every column, so no list
                    ' item is created for it.
                    If (Val(dt.Rows(j).Item(1).ToString) = 0) Then Continue For

                    If (I = 0) Then
                        MyItem(j) = ListView1.Items.Add(dt.Rows(j).Item(I).ToString)
                    Else
                        If I = 1 Then
                            ' The sign picks the suffix and the absolute value is shown with two
                            ' decimals: -1250.5 becomes 1250.50 Dr and 300 becomes 300.00 Cr.
                            If Val(dt.Rows(j).Item(I).ToString) <= 0 Then
                                MyItem(j).SubItems.Add(Format(Math.Abs(Val(dt.Rows(j).Item(I).ToString)), "0.00") & " Dr")
                            Else
                                MyItem(j).SubItems.Add(Format(Math.Abs(Val(dt.Rows(j).Item(I).ToString)), "0.00") & " Cr")
                            End If
                        Else
                            MyItem(j).SubItems.Add(dt.Rows(j).Item(I).ToString)
                        End If
                    End If
                    ' Each added cell forces an immediate repaint of the item's area, so rows
                    ' appear while the loop is still running.
                    MyItem(j).ListView.Invalidate(MyItem(j).Bounds)
                    MyItem(j).ListView.Update()

                Next
                ' strlid collects the indices of added items as a comma-separated list, for
                ' example 0,1,2.
                strlid = IIf(strlid = "", ListView1.Items.Count - 1, strlid & "," & ListView1.Items.Count - 1)

            Else
                For I = 0 To dt.Columns.Count - 1
                    If I = 0 Then
                        ' For an existing item each cell is rewritten only when its text differs,
                        ' which avoids needless repaints.
                        If Lv.Items(LvT1.Index).Text <> dt.Rows(j).Item(I).ToString Then
                            Lv.Items(LvT1.Index).Text = dt.Rows(j).Item(I).ToString
                        End If
                        Continue For
                    Else
                        If I = 1 Then
                            If (Lv.Items(LvT1.Index).SubItems(I).Text <> dt.Rows(j).Item(I).ToString) Then
                                If Val(dt.Rows(j).Item(I).ToString) <= 0 Then
                                    Lv.Items(LvT1.Index).SubItems(I).Text = Format(Math.Abs(Val(dt.Rows(j).Item(I).ToString)), "0.00") & " Dr"
                                Else
                                    Lv.Items(LvT1.Index).SubItems(I).Text = Format(Math.Abs(Val(dt.Rows(j).Item(I).ToString)), "0.00") & " Cr"
                                End If
                            End If

                        Else
                            If (Lv.Items(LvT1.Index).SubItems(I).Text <> dt.Rows(j).Item(I).ToString) Then
                                Lv.Items(LvT1.Index).SubItems(I).Text = dt.Rows(j).Item(I).ToString
                            End If
                        End If
                    End If
                Next

            End If

        Next

    End Sub


    ''' <summary>
    ''' Fetches ledgers under Sundry Creditors or Sundry Debtors into dt: name, closing balance,
    ''' narration and master id, in the column order ListViewLedgerBalance reads. Currency mailing
    ''' names go into dtCurrency.
    ''' </summary>
    Private Function UpdateParty() As Boolean
        Dim blnReply As Boolean = False
        Try
            Dim j As Integer = 0
            Dim I As Integer = 0

            Dim Lid As Integer = 0

            Dim ErrDesc As String = "", strWhere As String = ""
            Dim _Ipdatetime As String = ""
            Dim _CurDate As String = ""

            Dim Delcom As String = CmbCompany.Text

            ' If either pull fails, its error text goes to Label2 and Exit Function returns False.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$Name,$Closing Balance,$Narration,$Masterid", "($Parent='Sundry Creditors' or $Parent='Sundry Debtors')", dt, ErrDesc, "", "", CInt(txtPort.Text)) = False Then Label2.Text = ErrDesc : Exit Function
            If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Currency", txtIpAdd.Text, "$MailingName", "", dtCurrency, ErrDesc, "", "", CInt(txtPort.Text)) = False Then Label2.Text = ErrDesc : Exit Function

            ' BeginInvoke queues the fill on ListView1's thread without waiting, so True can be
            ' returned before the list has been updated.
            If ListView1.InvokeRequired Then
                Dim MyList As New ListViewLedgerBalance_Delegate(AddressOf ListViewLedgerBalance)
                ListView1.BeginInvoke(MyList, New Object() {ListView1, dt})
            Else
                ListViewLedgerBalance(ListView1, dt)

            End If

            blnReply = True
        Catch ex As Exception
            blnReply = False
        End Try
        Return blnReply
    End Function

    ''' <summary>
    ''' Two lookups: first the party's Code from Master1 by exact name, then its balance as of today
    ''' in dd-MM-yyyy form. A failed lookup, a missing party or a non-numeric reply all yield an
    ''' empty string.
    ''' </summary>
    Public Function GetBalance(ByVal PartyName As String) As String
        Dim dtBalance As New DataTable("DtBalance")
        Dim dt As New DataTable("Dt")

        Dim strRetMsg As String = ""
        Try
            Dim blnReply As Boolean = False
            PartyName = PartyName.Replace("&&", "&")
            ' Doubled ampersands are collapsed above, and single quotes are doubled here so the
            ' name fits inside the quoted SQL literal. txtIpAdd.Text is split on the þ character,
            ' and its second and first parts are passed as separate arguments.
            blnReply = ObjConMod.PullDataFromBusy(txtIpAdd.Text, "Master1", txtIpAdd.Text, "Code", " where Name='" & ObjConMod.ConverToEncodeBusy(PartyName).Replace("'", "''") & "' and MasterType=2 ", dt, strRetMsg, "", "", txtIpAdd.Text.Split("þ"c)(1), txtIpAdd.Text.Split("þ"c)(0), "", FIObj)
            If blnReply = False Then
                Return ""
            End If
            ' If no party matched, dt has no rows and dt.Rows(0) throws, which ends in the Catch
            ' that returns an empty string.
            ObjConMod.GetBalaceFromBusy(txtIpAdd.Text, dt.Rows(0).Item(0).ToString, txtIpAdd.Text, Format(Date.Now, "dd-MM-yyyy"), strRetMsg, txtIpAdd.Text.Split("þ"c)(1), txtIpAdd.Text.Split("þ"c)(0), FIObj)
            blnReply = IsNumeric(strRetMsg)
            If blnReply Then
                Return strRetMsg

            Else
                Return ""

            End If

        Catch ex As Exception
            Return ""

        End Try

    End Function

    Public Sub StartVoucherPolling()

        Try
            Dim pb As New Threading.Thread(AddressOf PollVouchers)
            pb.Priority = Threading.ThreadPriority.Lowest
            pb.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' blnReply is forced to True at the end of each pass, so the loop body runs once. On failure
    ''' it waits about 5 seconds, then clears and disables ListView1; on success it enables the
    ''' list.
    ''' </summary>
    Sub RefreshPartyBalances()
        Dim blnStop As Boolean = False
        Dim blnReply As Boolean = False
        Try
            Do Until blnReply = True
                blnReply = UpdateParty()
                If blnReply = False Then
                    Delay(5)
                    ListView1.Clear()
                    ListView1.Enabled = False
                Else
                    ListView1.Enabled = True
                End If

                blnReply = True
            Loop
        Catch ex As Exception

        End Try
    End Sub

    Sub ShowUpdatingWindow()
        Try
            Dim pb As New frmProcess
            pb.Name = "frm1"
            pb.lblMessage.Text = "Updating"

            ' Places the window at the bottom-right corner, above the taskbar. On a 1920x1080
            ' screen with a 1040-pixel working area and a 300x100 form, the location is (1620,
            ' 940).
            pb.DesktopLocation = New Point((My.Computer.Screen.Bounds.Size.Width - pb.Width), My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - pb.Height)
            pb.Show()
            ' The form is shown and then hidden at once, so it is created and positioned but not
            ' left visible.
            pb.Visible = False
        Catch ex As Exception

        End Try
    End Sub

    Public Sub StartUpdatingWindow()

        Try
            Dim pb As New Threading.Thread(AddressOf ShowUpdatingWindow)
            pb.Priority = Threading.ThreadPriority.Lowest
            ' IsBackground lets the process exit without waiting for this thread.
            pb.IsBackground = True
            pb.Start()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub StartPartyBalanceRefresh()

        Try
            Dim pb As New Threading.Thread(AddressOf RefreshPartyBalances)
            pb.Priority = Threading.ThreadPriority.Lowest
            ' As a background thread, the refresh is cut off if the process exits while it is
            ' still waiting or fetching.
            pb.IsBackground = True
            pb.Start()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LoadLedgerThread(ByVal LedgerName As String)
        Dim blnReply As Boolean = False
        Dim J As Integer = 0
        Dim I As Integer = 0
        Dim Lid As Integer = 0
        Dim ErrDesc As String = ""
        Dim strWhere As String = ""
        Dim _Ipdatetime As String = ""
        Dim StartDate As String
        Dim prevNFinDate As String


        ' Nothing is loaded while pnlVoucher is visible, and the list is left untouched.
        If pnlVoucher.Visible Then Exit Sub
        Try
            J = 0 : I = 0
            Dim strNarrWhere As String = "", strLid As String = ""
            Dim _TDLName As String = "" : Dim _CurDate As String = ""

            ' With txtPaymentVoucherDays set to 7, StartDate is today minus 7 days in yyyyMMdd
            ' form. A non-numeric entry gives Val 0, which means today.
            StartDate = Format(DateTime.Today.AddDays(-Val(txtPaymentVoucherDays.Text)), "yyyyMMdd")

            ' The end date is 31 March of the next calendar year, built as that year followed by
            ' 0331.
            prevNFinDate = CStr(Val(Format(DateTime.Now, "yyyy")) + 1) & "0331"

            ' Payment vouchers for LedgerName in that range fill dt1 and dtBank, then bank and
            ' cash ledgers fill dtPayLedger. The first failure shows its error in Label2 and
            ' stops.
            If ObjConMod.GetPartyVch(ObjConMod.ConverToEncode(CmbCompany.Text), "LEDGERNAME,DATE,AMOUNT,NARRATION,GUID,VOUCHERNUMBER", "Payment", ipadd & ":" & txtPort.Text, LedgerName, dt1, ErrDesc, StartDate, prevNFinDate, txtUserID.Text, dtBank) = False Then Label2.Text = ErrDesc : Exit Sub
            If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Parent", "$Parent='Bank Accounts' or $Parent='Cash-In-Hand'", dtPayLedger, ErrDesc, "", "", CInt(txtPort.Text)) = False Then Label2.Text = ErrDesc : Exit Sub

            ' The three tables go to ListViewAddPaymentItem on ListView2's thread; BeginInvoke
            ' does not wait for the fill to finish.
            If ListView2.InvokeRequired Then
                Dim MyList As New ListViewAddPaymentItem_Delegate(AddressOf ListViewAddPaymentItem)
                ListView2.BeginInvoke(MyList, New Object() {ListView2, dt1, dtBank, dtPayLedger})
            Else
                ListViewAddPaymentItem(ListView2, dt1, dtBank, dtPayLedger)

            End If
            blnReply = True
        Catch ex As Exception
            blnReply = False
            ' Only exceptions are written to the log, with a LoadLedger prefix; failures reported
            ' by the pulls appear in Label2 only.
            Dim wr As New StreamWriter(ObjConMod.LocalFolder + "\" + ObjConMod.FileNameEncode(txtUserID.Text) + "errorlog.txt", True)
            wr.Write("LoadLedger : " + ex.Message + DateTime.Now.ToString + vbCrLf)
            wr.Close()
        End Try
    End Sub

End Class
