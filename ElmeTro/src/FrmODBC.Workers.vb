Imports System.IO
Imports System.Web
Imports System.Web.Mail
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.SQLite
Imports System.Math
Imports Newtonsoft.Json.Linq
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.Base
Imports agsXMPP
Imports agsXMPP.protocol
Imports agsXMPP.protocol.iq
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.Collections
Imports System.Threading
Imports System.Net.Sockets
Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the user's inbox file into LvVoucherInbox. Each line holds two comma-separated
    ''' encrypted fields, and the second decrypts to a JSON message whose vtype, msgid, from,
    ''' subject and message tokens are read. Any exception ends the whole load silently, so rows
    ''' added before the failing line stay and later lines are never read.
    ''' </summary>
    Private Sub LoadVoucher()
        Try
            ' The path is LocalFolder plus the user id plus "VoucherInbox.txt", so each user id
            ' has its own inbox file. A missing file leaves the list unchanged.
            Dim vuoucherInbox = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
            Dim i As Integer = 0

            If File.Exists(vuoucherInbox) Then
                Using filereader As New StreamReader(vuoucherInbox)

                Do While filereader.Peek() <> -1

                    Dim mess As String = filereader.ReadLine
                    i = i + 1
                    ' A line with no comma has no DataMessage(1), so the decrypt below throws and
                    ' the outer Catch stops the load at that line.
                    Dim DataMessage() = mess.Split(",")
                    ' Lines whose first field is empty are skipped without being decrypted.
                    If DataMessage(0).ToString() <> "" Then
                        DataMessage(0) = ObjConMod.DecryptWithKey(DataMessage(0), ShKey)
                        Dim decrypt = ObjConMod.DecryptWithKey(DataMessage(1), ShKey)
                        Dim msgjson = JObject.Parse(decrypt)
                        ' SelectToken returns Nothing for a missing key, so a message without
                        ' vtype, or without msgid below, throws on ToString and ends the load.
                        Dim vt As String = msgjson.SelectToken("vtype").ToString

                        ' Any double quotes in the value are removed before it is compared, so
                        ' ODBC matches with or without surrounding quotes.
                        vt = Replace(vt, """", "")
                        Dim mgid As String = ""
                        mgid = msgjson.SelectToken("msgid").ToString
                        mgid = Replace(mgid, """", "")
                        ' Commas in the id become "$", so "12,7" becomes "12$7". The id then
                        ' carries no comma, the field separator of the inbox file.
                        mgid = Replace(mgid, ",", "$")
                        If vt = "Payment Voucher" Then
                            vt = "Payment"
                        End If

                        ' Only ODBC entries reach the list; every other type is read and dropped.
                        If vt = "ODBC" Then
                            ' LoadVoucher may run off the UI thread. BeginInvoke queues the add on
                            ' the list's thread and returns at once, so rows can appear after
                            ' LoadVoucher has finished. The direct call is used only on the UI
                            ' thread.
                            If Me.LvVoucherInbox.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf Me.ListViewVoucherInboxAddItem)
                                Me.LvVoucherInbox.BeginInvoke(d, New Object() {mgid, msgjson.SelectToken("from"), msgjson.SelectToken("subject"), msgjson.SelectToken("message")})
                            Else
                                Me.ListViewVoucherInboxAddItem(mgid, msgjson.SelectToken("from"), msgjson.SelectToken("subject"), msgjson.SelectToken("message"))
                            End If
                        End If


                    End If
                Loop
                End Using

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only rows whose fourth column is "Add ElmeTro Partner Request" react. The panel is shown
    ''' first, then the requester in SubItems(1) is checked against this company's roster. A match
    ''' shows a message and stops; otherwise the name goes to lblCompanyName.
    ''' </summary>
    Private Sub LvNotification_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LvNotification.MouseDoubleClick

        If LvNotification.SelectedItems.Count > 0 Then
            If LvNotification.SelectedItems(0).SubItems(3).Text = "Add ElmeTro Partner Request" Then
                pnlAlert.Visible = True

                ' The DataTable.Select filter matches both CompanyID and LedgerName. The ledger
                ' name is escaped for the filter syntax before it is inserted.
                Dim dtChk() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerName='" & ObjConMod.EscapeFilterValue(LvNotification.SelectedItems(0).SubItems(1).Text) & "'")
                If dtChk.Length > 0 Then
                    ' Item(2) is the roster row's third column, used as the display name in the
                    ' message.
                    MsgBox(dtChk(0).Item(2).ToString() & " is already added in your connection list. Please try another ElmeTro ID.")
                    dtChk = Nothing
                    Exit Sub
                End If

                lblCompanyName.Text = LvNotification.SelectedItems(0).SubItems(1).Text
                ' The list stays disabled when this handler returns, so no second request can be
                ' opened while the alert is pending.
                LvNotification.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Registered per contact by xmpp_roaster and AddContact. The data argument is not used, and
    ''' every message goes to ManageMessage.
    ''' </summary>
    Private Sub MessageCallBack(ByVal sender As Object, ByVal msg As agsXMPP.protocol.client.Message, ByVal data As Object)
        ManageMessage(sender, msg)
    End Sub
    ''' <summary>
    ''' Any presence that reaches this callback sets Label1 to "Connected".
    ''' </summary>
    Private Sub PresenceCallbackSelf(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
        Label1.Text = "Connected"
    End Sub
    ''' <summary>
    ''' Runs for each roster item. The user's own id is skipped, compared case-insensitively. Other
    ''' contacts get presence and message callbacks only when this company's roster table lists
    ''' them.
    ''' </summary>
    Private Sub xmpp_roaster(ByVal sender As Object, ByVal Msg As RosterItem)
        Try
            If Msg.Jid.User.ToUpper = txtUserID.Text.ToUpper Then
                Exit Sub
            End If

            ' Exactly one matching row is required. No row, or a duplicated row, means no
            ' callbacks are registered for that contact.
            If ObjConMod.dtRoaster.Select("LedgerID='" & Msg.Jid.User & "' and CompanyID='" & txtUserID.Text & "'").Length = 1 Then
                ' The Jid is rebuilt from the user part and UseSrvr, and BareJidComparer ignores
                ' the resource, so stanzas from any resource of that contact reach the callbacks.
                xmpp.PresenceGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New BareJidComparer(), AddressOf PresenceCallback, Nothing)
                xmpp.MesagageGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New BareJidComparer(), AddressOf MessageCallBack, Nothing)
            End If
        Catch ex As Exception
            ' Errors are appended to a per-user errorlog.txt. The message is followed by the
            ' timestamp with no separator between them.
            Dim objWriter As New System.IO.StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            objWriter.Write("Roaster : " & ex.Message + DateTime.Now.ToString + vbCrLf)
            objWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the background thread started by StartXmppKeepAlive. Each round resends the shared
    ''' presence p with the status chosen in cmbStatus and then waits half a second. When not
    ''' authenticated, it reconnects through OpenConn only after a TCP probe of InternetHost on port
    ''' 80 succeeds.
    ''' </summary>
    Sub KeepXmppConnectionAlive()
        Try
            Dim OK As Boolean = False
            While OK = False
                ' A send that fails while the connection drops leaves the loop running.
                Try
                    ' p is the form's shared presence. Its status is refreshed from the combo box
                    ' each round, so a change there is sent within about half a second.
                    p.Status = cmbStatus.Text
                    xmpp.Send(p)
                Catch ex As Exception
                End Try
                Thread.Sleep(500)
                ' Checked right after the sleep, so the reconnect below is skipped once the window
                ' is gone, and the loop ends within half a second of closing.
                OK = Me.IsDisposed ' the window is closed: the loop ends with it

                Try
                    If Not OK AndAlso Not xmpp.Authenticated Then
                        ' The TcpClient constructor connects at once and throws when the host is
                        ' unreachable. That skips OpenConn and resets Button1 so the user can
                        ' connect by hand, while the loop keeps probing.
                        Dim tcpClient As New TcpClient(ObjConMod.InternetHost, 80)
                        tcpClient.Close()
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
    ''' Connect exceptions are swallowed so the thread started by StartConnectOnLoad ends quietly.
    ''' </summary>
    Sub ConnectOnLoad()
        Try
            Connect()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' As a background thread it does not keep the process alive, so the keep-alive loop ends with
    ''' the application.
    ''' </summary>
    Sub StartXmppKeepAlive()

        Try
            Dim Thr1 As New Thread(AddressOf KeepXmppConnectionAlive)
            Thr1.IsBackground = True
            Thr1.Priority = ThreadPriority.Lowest
            Thr1.Start()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Connecting on its own thread keeps form loading from waiting on the network.
    ''' </summary>
    Sub StartConnectOnLoad()

        Try
            Dim Thr1 As New Thread(AddressOf ConnectOnLoad)
            Thr1.IsBackground = True
            Thr1.Priority = ThreadPriority.Lowest
            Thr1.Start()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' OK is never set, so the loop lasts as long as the thread. An authenticated round does
    ''' nothing more and sleeps 50 seconds; an exception makes it sleep 10 seconds instead.
    ''' </summary>
    Sub IdleLoop()

        Dim OK As Boolean = False

        Do Until OK = True

            Try
                If xmpp.Authenticated Then
                    Dim sr As String = ""
                End If

            Catch ex As Exception
                Thread.Sleep(10000)
                ' Jumps to the Loop statement, skipping the 50-second sleep, so a failed round
                ' waits 10 seconds in all.
                GoTo Line1
            End Try

            Thread.Sleep(50000)
Line1:
        Loop

    End Sub


    Sub StartIdleLoop()

        Try
            Dim Thr1 As New Thread(AddressOf IdleLoop)
            Thr1.IsBackground = True

            Thr1.Priority = ThreadPriority.Lowest
            Thr1.Start()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Creates a frmProcess named "frm1" with the text "Updating" and places it in the bottom-right
    ''' corner of the working area. It is hidden right after being shown.
    ''' </summary>
    Sub ShowUpdatingWindow()
        Try
            Dim pg As frmProcess = New frmProcess()
            pg.Name = "frm1"
            pg.lblMessage.Text = "Updating"
            ' The y value reduces to working-area height minus form height. With a 1080 screen, a
            ' 1040 working area and a 100-high form, 1080 - 40 - 100 = 940, just above the
            ' taskbar. The x value puts the form's right edge on the screen's right edge.
            pg.DesktopLocation = New Point((My.Computer.Screen.Bounds.Size.Width - pg.Width), ((My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height)) - pg.Height))
            pg.Show()
            pg.Visible = False
        Catch ex As Exception

        End Try
    End Sub


    Sub StartUpdatingWindow()

        Try
            Dim Thr1 As New Thread(AddressOf ShowUpdatingWindow)

            Thr1.Priority = ThreadPriority.Lowest
            Thr1.IsBackground = True
            Thr1.Start()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adds or updates one contact row in LvFriendListMessage. The first call builds the columns
    ''' and adds the row. Later calls look up LedgerID in the first column and update the status of
    ''' an existing row, or else append a new one.
    ''' </summary>
    Private Function LvFriendListLoad(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String) As Boolean
        LvFriendListLoad = False
        Try
            With Me.LvFriendListMessage
                If .Columns.Count = 0 Then
                    Dim LvWidth As Integer = .Width
                    .Columns.Clear()
                    .Items.Clear()
                    ' A width of 0 keeps LedgerID as a hidden key column. Party and Status share
                    ' the visible width 70:30, so 400 pixels gives 280 and 120.
                    .Columns.Add("LedgerID", CInt(LvWidth * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Party", CInt(LvWidth * 70 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Status", CInt(LvWidth * 30 / 100), HorizontalAlignment.Left)
                    .LabelWrap = True
                Else
                    If .Items.Count > 0 Then
                        ' With includeSubItems False only the first column, the LedgerID, is
                        ' searched. With isPrefixSearch False the whole text must match.
                        Dim lvir As ListViewItem = .FindItemWithText(LedgerID, False, 0, False)
                        If lvir IsNot Nothing Then
                            ' The row changes only when the presence differs. "Online" is shown
                            ' bold and any other status regular.
                            If lvir.SubItems(2).Text <> Presence Then
                                .Items(lvir.Index).SubItems(2).Text = Presence
                                If Presence = "Online" Then
                                    .Items(lvir.Index).Font = New Font(.Font, FontStyle.Bold)
                                Else
                                    .Items(lvir.Index).Font = New Font(.Font, FontStyle.Regular)
                                End If
                            End If
                            ' Exits with the result still False, so True means only that a new row
                            ' was added. An update and a failure both return False.
                            Exit Function
                        End If
                    End If
                End If
                Dim lv() As ListViewItem = New ListViewItem(1) {}
                lv(0) = .Items.Add(LedgerID)
                lv(0).SubItems.Add(LedgerName)
                lv(0).SubItems.Add(Presence)
                ' Invalidate and Update repaint the new row at once rather than at the next paint.
                lv(0).ListView.Invalidate(lv(0).Bounds)
                lv(0).ListView.Update()


                .View = View.Details
            End With
            LvFriendListLoad = True
        Catch ex As Exception
            LvFriendListLoad = False
        End Try
    End Function
    ''' <summary>
    ''' With DirectPost True, the text in SubItems(1) of the selected row is run as a statement
    ''' through FireQuery on the DSN shown in the labels, then the thread waits one second. With
    ''' DirectPost False nothing is done. The result is True whenever no exception escapes;
    ''' FireQuery's own result is not checked.
    ''' </summary>
    Private Function ShowVoucher(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean) As Boolean
        ShowVoucher = False
        Try

            If DirectPost Then
                FireQuery(lvShowVoucher.SelectedItems(0).SubItems(1).Text, lblDsnName.Text, lblUid.Text, lblPwd.Text)
                Thread.Sleep(1000)
            Else


            End If

            ShowVoucher = True
        Catch ex As Exception
            ShowVoucher = False
        End Try
    End Function

    ''' <summary>
    ''' Opens an ODBC connection from a DSN string and runs the statement with ExecuteNonQuery. It
    ''' returns True only when the statement ran. Any failure of the connection or the statement
    ''' shows one "Please check DSN" message and returns False.
    ''' </summary>
    Private Function FireQuery(ByVal query As String, ByVal Dsn As String, ByVal UID As String, ByVal PWD As String) As Boolean
        Try
            FireQuery = False
            ' For DSN Books, UID u and an empty PWD this gives DSN=Books;UID=u;Pwd=;
            Dim cnPath As String = "DSN=" & Dsn & ";UID=" & UID & ";Pwd=" & PWD & ";"

            Try
                Dim DBConnectionTemp = New OdbcConnection(cnPath)
                DBConnectionTemp.Open()
                ' Only the first character is tested. When it is a quote, both the first and the
                ' last character are removed. An empty query throws here and is reported as a DSN
                ' problem.
                If query.Substring(0, 1) = """" Then
                    query = query.Substring(1, query.Length - 2)
                End If
                ' The sender's routing fields ("&elmetrofromparty=...") are no part of the statement.
                query = query.Split(New String() {"&elmetrofromparty="}, StringSplitOptions.None)(0)

                ' A query wrapped in quotes as "DELETE FROM t&elmetrofromparty=42" loses its
                ' quotes and is cut at the marker, leaving DELETE FROM t.
                Dim sqldw As New OdbcCommand(query, DBConnectionTemp)
                Dim rt = sqldw.ExecuteNonQuery()
                FireQuery = True
            Catch ex As Exception
                MsgBox("Please check DSN." & vbNewLine & ex.Message)

            End Try

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Appends one outbox row. On the first call 13 columns are built, sized as percentages of 90%
    ''' of ListViewWidth; TransactionID and Date get width 0 and stay hidden. fld14 picks the
    ''' colors: 2 gives orange with black text, and any other value gives red with white text.
    ''' </summary>
    Private Sub ListViewVoucherOutboxAddItem(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)

        Dim width As Integer

        With Me.LvVoucherOutbox
            If .Columns.Count = 0 Then
                ' A ListViewWidth of 1000 gives 900, so NAME OF ACCOUNT is 180 and PAYMENT MODE is
                ' 45. The visible percentages add to 105, so the columns together are slightly
                ' wider than width.
                width = ListViewWidth * 90 / 100
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(width * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CInt(width * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("Date", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CInt(width * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("CURRENCY", CInt(width * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("TYPE OF PAYMENT", CInt(width * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CInt(width * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("Parent", CInt(width * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CInt(width * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO.", CInt(width * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CInt(width * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CInt(width * 10 / 100), HorizontalAlignment.Left)

            End If

            Dim lv() As ListViewItem = New ListViewItem(1) {}
            lv(0) = .Items.Add(fld1)
            lv(0).SubItems.Add(fld2)
            lv(0).SubItems.Add(fld3)
            lv(0).SubItems.Add(fld4)
            lv(0).SubItems.Add(fld5)
            lv(0).SubItems.Add(fld6)
            lv(0).SubItems.Add(fld7)
            lv(0).SubItems.Add(fld8)
            lv(0).SubItems.Add(fld9)
            lv(0).SubItems.Add(fld10)
            lv(0).SubItems.Add(fld11)
            lv(0).SubItems.Add(fld12)
            lv(0).SubItems.Add(fld13)

            lv(0).ListView.Invalidate(lv(0).Bounds)
            lv(0).ListView.Update()


            .View = View.Details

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
    ''' Appends one inbox row unless a row with the same TransactionID is already listed. Every
    ''' value has its double quotes removed before it is stored, so quoted and unquoted ids compare
    ''' equal.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String, ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String, ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, ByVal TAXRATE As String)

        Dim width As Integer

        With LvVoucherInbox
            If LvVoucherInbox.Columns.Count = 0 Then
                ' Six columns are visible, at 23, 15, 25, 20, 15 and 15 percent; the other eight
                ' get width 0 and are hidden. With ListViewWidth 1000, width is 900 and AMOUNT is
                ' 225.
                width = ListViewWidth * 90 / 100
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(width * 23 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CInt(width * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("DATE", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CInt(width * 25 / 100), HorizontalAlignment.Left)
                .Columns.Add("CURRENCY", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT TYPE", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CInt(width * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER GROUP", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CInt(width * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CInt(width * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("TAXRATE", CInt(width * 15 / 100), HorizontalAlignment.Left)

            End If
            Dim findmsgid As String = ""
            ' Only the first column is searched. A TransactionID of 77 in quotes is searched as
            ' 77, matches a row stored as 77, and the call returns without adding.
            If .Items.Count > 0 Then
                findmsgid = TransactionID
                findmsgid = Replace(findmsgid, """", "")
                Dim lvir As ListViewItem = Me.LvVoucherInbox.FindItemWithText(findmsgid, False, 0, False)
                If lvir IsNot Nothing Then
                    Exit Sub
                End If
                lvir = Nothing
            End If


            Dim lv() As ListViewItem = New ListViewItem(1) {}
            lv(0) = .Items.Add(TransactionID.Replace(Chr(34), ""))
            lv(0).SubItems.Add(NAMEOFACCOUNT.Replace(Chr(34), ""))
            lv(0).SubItems.Add(VOUCHERTYPE.Replace(Chr(34), ""))
            lv(0).SubItems.Add(vDATE.Replace(Chr(34), ""))
            lv(0).SubItems.Add(AMOUNT.Replace(Chr(34), ""))
            lv(0).SubItems.Add(CURRENCY.Replace(Chr(34), ""))
            lv(0).SubItems.Add(PAYMENTTYPE.Replace(Chr(34), ""))
            lv(0).SubItems.Add(NARRATION.Replace(Chr(34), ""))
            lv(0).SubItems.Add(VOUCHERGROUP.Replace(Chr(34), ""))
            lv(0).SubItems.Add(PAYMENTMODE.Replace(Chr(34), ""))
            lv(0).SubItems.Add(CHQNO.Replace(Chr(34), ""))
            lv(0).SubItems.Add(CHQDATE.Replace(Chr(34), ""))
            lv(0).SubItems.Add(VOUCHERDATE.Replace(Chr(34), ""))
            lv(0).SubItems.Add(TAXRATE.Replace(Chr(34), ""))
            lv(0).ListView.Invalidate(lv(0).Bounds)
            lv(0).ListView.Update()

            .View = View.Details
        End With
    End Sub
    Private Sub ListViewAddSalesItem(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String)
    End Sub

    ''' <summary>
    ''' Toggles the list between descending and ascending order. The clicked column only decides the
    ''' check, because the order is set on the whole ListView. Without a custom sorter, the ListView
    ''' orders by item text, the first column.
    ''' </summary>
    Private Sub LvVoucherInbox_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LvVoucherInbox.ColumnClick
        Try
            If LvVoucherInbox.Columns(e.Column).ListView.Sorting = System.Windows.Forms.SortOrder.Ascending Then
                LvVoucherInbox.Columns(e.Column).ListView.Sorting = System.Windows.Forms.SortOrder.Descending
            Else
                LvVoucherInbox.Columns(0).ListView.Sorting = System.Windows.Forms.SortOrder.Ascending
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Blocks the calling thread until CmbCompany's company and its ledgers under Bank Accounts are
    ''' both fetched into dtCompany and dtBank. A failed fetch shows the error in Label2 and waits
    ''' 60 seconds, and an empty company table waits 5 seconds; then both are tried again. It
    ''' returns only after showing the form or on an exception.
    ''' </summary>
    Private Function LoadCompany() As String
        Try
            ipadd = txtIpAdd.Text

Line1:
            Dim ErrMsg As String = ""
            ' Or, not OrElse, is used, so the bank ledger pull runs even when the company pull
            ' failed. Dots are removed from the company name before encoding, so "No.1 Traders" is
            ' sent as "No1 Traders".
            If (ObjConMod.PullData("", "Company", ipadd, "$Guid,$Name", "$Name=""" & ObjConMod.ConverToEncode(Replace(CmbCompany.Text, ".", "")) & """", dtCompany, ErrMsg, "", "", txtPort.Text, "") = False Or ObjConMod.PullData(CmbCompany.Text, "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, ErrMsg, "", "", txtPort.Text, "") = False) Then
                Label2.Text = ErrMsg & "! Retying.."
                Thread.Sleep(60000)
            Else
                If dtCompany.Rows.Count > 0 Then
                    Me.Show()
                    Return ""
                End If
                Thread.Sleep(5000)
            End If
            GoTo Line1
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Non-numeric ids are added as XMPP subscriptions: a subscribe presence plus the user's own
    ''' presence, returning True only when authenticated. Numeric ids go to the web API as an
    ''' encrypted addfriend request. An OK response adds the party to the roster tree and registers
    ''' the same callbacks as xmpp_roaster. Any exception returns False without a message.
    ''' </summary>
    Public Function AddContact(ByVal accid As String, Optional ByVal CmpName As String = "") As Boolean
        AddContact = False
        Try

            If Not IsNumeric(accid) Then
                If xmpp.Authenticated Then
                    ' The local p shadows the form's shared presence, so the presence resent by
                    ' KeepXmppConnectionAlive keeps its own type and status.
                    Dim p As New agsXMPP.protocol.client.Presence
                    p.To = New Jid(accid & UseSrvr)
                    p.Type = PresenceType.subscribe
                    xmpp.Send(p)
                    xmpp.SendMyPresence()
                    AddContact = True
                End If
                Exit Function
            End If
            ' Values are concatenated without JSON escaping, so none of them may contain a double
            ' quote.
            Dim reqstring As String = "{""reqtype"":""addfriend"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & accid & """}"
            Dim reqstringEncode As String = ObjConMod.EncryptWithKey(reqstring, "YOUR_ENCRYPTION_KEY")

            Dim st As String = ObjConMod.GetWebData(reqstringEncode, ObjConMod.ApiUrl)

            Dim msgjson = JObject.Parse(ObjConMod.DecryptWithKey(st, "YOUR_ENCRYPTION_KEY"))
            Dim resp As String = msgjson.SelectToken("response").ToString

            ' The comparison is case-insensitive, so "ok" is accepted too.
            If resp.ToUpper = "OK" Then
                ObjConMod.AdRoasterTreeView(accid, CmpName, txtUserID.Text)
                xmpp.PresenceGrabber.Add(New Jid(accid & UseSrvr), New BareJidComparer(), AddressOf PresenceCallback, Nothing)
                xmpp.MesagageGrabber.Add(New Jid(accid & UseSrvr), New BareJidComparer(), AddressOf MessageCallBack, Nothing)
                MsgBox("Added Successfully.")
                AddContact = True
            Else
                MsgBox("Add Failed.")
            End If

        Catch ex As Exception

        End Try
    End Function


End Class
