' Keeps a chat connection alive on worker threads and fills the form's list views. PhraseBuilder3
' resends the presence in p every half second and reconnects when the client is not authenticated,
' while the status combo writes the same p from the UI side. Roster events and AddContact attach
' per-contact presence and message callbacks, but only for contacts recorded in
' ObjConMod.dtRoaster under the current company. The friend, outbox and inbox list views each
' build their columns on the first add and then append rows. Adding a partner goes through
' populateLV, which checks the roster, asks the web API for the partner's name, asks the user to
' confirm, and then calls AddContact.
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports agsXMPP.protocol.iq.roster
Imports System.Windows
Imports System.Web

Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles one roster item. The user's own ID is skipped, compared without regard to case.
    ''' Callbacks are attached only when dtRoaster holds exactly one row with this LedgerID under
    ''' the current CompanyID, so zero or duplicate rows attach nothing. Any exception is appended
    ''' to the user's error log.
    ''' </summary>
    Private Sub xmpp_roaster(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.iq.roster.RosterItem)
        Try
            If Msg.Jid.User.ToUpper = txtUserID.Text.ToUpper Then
                Exit Sub
            End If


            If ObjConMod.dtRoaster.Select("LedgerID='" & Msg.Jid.User & "' and CompanyID='" & txtUserID.Text & "'").Length = 1 Then
                ' The JID is the user part with UseSrvr appended. BareJidComparer matches on user
                ' and server only, so presences and messages from any resource of the contact
                ' reach the callbacks.
                xmpp.PresenceGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New Collections.BareJidComparer, AddressOf PresenceCallback, Nothing)
                xmpp.MesagageGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New Collections.BareJidComparer, AddressOf MessageCallBack, Nothing)
            End If


        Catch ex As Exception
            ' The file name is the user ID followed by errorlog.txt in LocalFolder, and True opens
            ' it for appending so that earlier entries are kept.
            Dim objWriter As New System.IO.StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            objWriter.Write("Roaster : " & ex.Message & DateTime.Now.ToString & vbNewLine)
            objWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the background thread started by PhraseBuilder_Thread_xmpp. On each pass it reads
    ''' cmbStatus.Text through Invoke, because a control must be read on the UI thread. It copies
    ''' that text into the shared presence p, sends it, then waits 500 ms.
    ''' </summary>
    Public Sub PhraseBuilder3()
        Try
            Dim KillPhrase As Boolean = False
Loop1:
            p.Status = CStr(cmbStatus.Invoke(New Func(Of String)(Function() cmbStatus.Text)))
            xmpp.Send(p)
            Thread.Sleep(500)
            ' When not authenticated, it first opens and closes a TCP connection to a public web
            ' host on port 80, and it calls OpenConn only if that succeeds. If that step throws,
            ' the Connect button is reset and re-enabled on the UI thread instead.
            Try
                If Not xmpp.Authenticated Then
                    Dim client As New System.Net.Sockets.TcpClient("www.google.com", 80)
                    client.Close()
                    OpenConn()
                End If
            Catch ex As Exception
                Me.Invoke(New MethodInvoker(Sub()
                                                Button1.Text = "Connect"
                                                Button1.Enabled = True
                                            End Sub))
            End Try

            ' KillPhrase is never set in this method, so the loop repeats about every 500 ms for
            ' the life of the thread. If the send itself throws, the outer Catch ends the method
            ' and the thread stops without any message.
            If KillPhrase = False Then
                GoTo Loop1
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Calls Connect on the worker thread started by PhraseBuilder_Thread_LoadFrom, and any
    ''' exception it raises is swallowed.
    ''' </summary>
    Sub PhraseBuilder4()
        Try
            Connect()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts the presence loop as a lowest-priority background thread, so the loop never keeps the
    ''' process alive at exit.
    ''' </summary>
    Public Sub PhraseBuilder_Thread_xmpp()
        Try
            Dim BaseThread As New System.Threading.Thread(AddressOf PhraseBuilder3)
            BaseThread.IsBackground = True
            BaseThread.Priority = ThreadPriority.Lowest
            BaseThread.Start()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other starters, this thread is not marked as background, so it keeps the process
    ''' alive until Connect returns.
    ''' </summary>
    Public Sub PhraseBuilder_Thread_LoadFrom()
        Try
            Dim BaseThread As New System.Threading.Thread(AddressOf PhraseBuilder4)
            BaseThread.Priority = ThreadPriority.Lowest
            BaseThread.Start()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Pacing loop: it waits 50 seconds between passes and, after an exception, 10 seconds before
    ''' trying again.
    ''' </summary>
    Sub PhraseBuilder()
        Dim KillPhrase As Boolean = False
Loop1:
        Try

            If xmpp.Authenticated = False Then

            Else
                Dim MyString = ""
            End If
        Catch ex As Exception
            Thread.Sleep(10000)
            GoTo Loop1
        End Try
        Thread.Sleep(50000)


        If KillPhrase = False Then
            GoTo Loop1
        End If
    End Sub

    ''' <summary>
    ''' Runs PhraseBuilder on a lowest-priority background thread.
    ''' </summary>
    Public Sub PhraseBuilder_Thread()
        Try
            Dim BaseThread As New System.Threading.Thread(AddressOf PhraseBuilder)
            BaseThread.Priority = ThreadPriority.Lowest
            BaseThread.IsBackground = True
            BaseThread.Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows a frmProcess window labelled "Updating" in the bottom-right corner above the taskbar,
    ''' then hides it straight away.
    ''' </summary>
    Sub PhraseBuilder2()
        Try
            Dim smFrmProcess As New frmProcess
            smFrmProcess.Name = "frm1"
            smFrmProcess.lblMessage.Text = "Updating"
            ' X is the screen width minus the form width, and Y subtracts the taskbar height and
            ' the form height. Example: a 1920x1080 screen with a 1040-pixel working area and a
            ' 300x100 form gives X = 1620 and Y = 1080 - 40 - 100 = 940.
            smFrmProcess.DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - smFrmProcess.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - smFrmProcess.Height)
            smFrmProcess.Show()
            smFrmProcess.Visible = False

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs PhraseBuilder2 on a lowest-priority background thread.
    ''' </summary>
    Public Sub PhraseBuilder_Thread_Update()
        Try
            Dim BaseThread As New System.Threading.Thread(AddressOf PhraseBuilder2)
            BaseThread.Priority = ThreadPriority.Lowest
            BaseThread.IsBackground = True
            BaseThread.Start()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Adds or updates a contact row in LvFriendListMessage. The first call finds no columns, lays
    ''' them out, and then goes on to add the row. Later calls that find an existing LedgerID only
    ''' update its status, and those calls return False because the result is set to True only after
    ''' a new row is added.
    ''' </summary>
    Private Function LvFriendListLoad(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String) As Boolean
        LvFriendListLoad = False
        Try
            With LvFriendListMessage
                If .Columns.Count = 0 Then
                    Dim xListViewWidth As Integer = .Width


                    .Columns.Clear()
                    .Items.Clear()
                    ' The LedgerID column has zero width, so it stays hidden and serves only as
                    ' the key for FindItemWithText. Example: a 400-pixel list gives Party 280
                    ' pixels and Status 120 pixels.
                    .Columns.Add("LedgerID", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Party", CInt(xListViewWidth * 70 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Status", CInt(xListViewWidth * 30 / 100), HorizontalAlignment.Left)


                    .LabelWrap = True
                Else
                    If .Items.Count > 0 Then
                        Dim MsgItem As ListViewItem
                        ' Exact match on the first column only, starting at index 0, so a search
                        ' for "12" does not match "123".
                        MsgItem = .FindItemWithText(LedgerID, False, 0, False)
                        If Not (MsgItem Is Nothing) Then
                            ' The font is changed only when the status really differs: bold for
                            ' "Online" and regular for any other value.
                            If MsgItem.SubItems(2).Text <> Presence Then
                                .Items(MsgItem.Index).SubItems.Item(2).Text = Presence
                                If Presence = "Online" Then
                                    .Items(MsgItem.Index).Font = New Font(.Font, Drawing.FontStyle.Bold)
                                Else
                                    .Items(MsgItem.Index).Font = New Font(.Font, Drawing.FontStyle.Regular)
                                End If
                            End If
                            Exit Function
                        End If
                    End If
                End If


                Dim lvi(1) As ListViewItem


                lvi(0) = .Items.Add(LedgerID)
                lvi(0).SubItems.Add(LedgerName)
                lvi(0).SubItems.Add(Presence)

                ' Invalidating the new row's bounds and then calling Update repaints the row at
                ' once, without waiting for the next paint message.
                lvi(0).ListView.Invalidate(lvi(0).Bounds)
                lvi(0).ListView.Update()

                .View = View.Details
            End With
            LvFriendListLoad = True
        Catch ex As Exception
            LvFriendListLoad = False
        End Try
    End Function

    ''' <summary>
    ''' With DirectPost set, posts the second column of the first selected row through PostWebData,
    ''' passing the DSN and user labels. A "FAILED" reply returns False; otherwise the method waits
    ''' one second and returns True. With no row selected the lookup throws, and the method returns
    ''' False.
    ''' </summary>
    Private Function ShowVoucher(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean) As Boolean
        ShowVoucher = False
        Try
            If DirectPost Then
                If ObjConMod.PostWebData(lvShowVoucher.SelectedItems(0).SubItems(1).Text, lblDsnName.Text, lblUid.Text) = "FAILED" Then Exit Function
                Thread.Sleep(1000)
            End If
            ShowVoucher = True
        Catch ex As Exception
            ShowVoucher = False
        End Try
    End Function


    ''' <summary>
    ''' Appends an outbox voucher row with no duplicate check. Column widths are percentages of 90%
    ''' of ListViewWidth. Example: ListViewWidth 1000 gives 900, so NAME OF ACCOUNT gets 180 pixels
    ''' and PAYMENT MODE gets 45, while TransactionID and Date are hidden at width 0.
    ''' </summary>
    Private Sub LvVoucherOutbox_Load(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
        With LvVoucherOutbox
            If .Columns.Count = 0 Then
                Dim xListViewWidth As Integer = CInt(ListViewWidth * 90 / 100)


                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(xListViewWidth * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CInt(xListViewWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("Date", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CInt(xListViewWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("CURRENCY", CInt(xListViewWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("TYPE OF PAYMENT", CInt(xListViewWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CInt(xListViewWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("Parent", CInt(xListViewWidth * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CInt(xListViewWidth * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO.", CInt(xListViewWidth * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CInt(xListViewWidth * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CInt(xListViewWidth * 10 / 100), HorizontalAlignment.Left)
            End If
            Dim lvi(1) As ListViewItem

            lvi(0) = .Items.Add(fld1)
            lvi(0).SubItems.Add(fld2)
            lvi(0).SubItems.Add(fld3)
            lvi(0).SubItems.Add(fld4)
            lvi(0).SubItems.Add(fld5)
            lvi(0).SubItems.Add(fld6)
            lvi(0).SubItems.Add(fld7)
            lvi(0).SubItems.Add(fld8)
            lvi(0).SubItems.Add(fld9)
            lvi(0).SubItems.Add(fld10)
            lvi(0).SubItems.Add(fld11)
            lvi(0).SubItems.Add(fld12)
            lvi(0).SubItems.Add(fld13)
            lvi(0).ListView.Invalidate(lvi(0).Bounds)
            lvi(0).ListView.Update()
            .View = View.Details
            ' fld14 picks the colours of the row just added, which is the last item: 2 gives
            ' orange with black text, and any other value gives red with white text.
            If fld14 = 2 Then
                .Items(.Items.Count - 1).BackColor = Drawing.Color.Orange
                .Items(.Items.Count - 1).ForeColor = Drawing.Color.Black
            Else
                .Items(.Items.Count - 1).BackColor = Drawing.Color.Red
                .Items(.Items.Count - 1).ForeColor = Drawing.Color.White
            End If
        End With
    End Sub


    ''' <summary>
    ''' Appends an inbox voucher row unless a row with the same TransactionID already exists, and
    ''' every stored value has its double quotes removed. Only account, type, amount, narration,
    ''' voucher date and tax rate have nonzero widths. Example: ListViewWidth 1000 gives 900, so
    ''' AMOUNT gets 225 pixels.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String, ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String, ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, ByVal TAXRATE As String)
        Dim q As String
        With LvVoucherInbox
            If LvVoucherInbox.Columns.Count = 0 Then
                Dim xListViewWidth As Integer = CInt(ListViewWidth * 90 / 100)
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(xListViewWidth * 23 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CInt(xListViewWidth * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("DATE", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CInt(xListViewWidth * 25 / 100), HorizontalAlignment.Left)
                .Columns.Add("CURRENCY", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT TYPE", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CInt(xListViewWidth * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER GROUP", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CInt(xListViewWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CInt(xListViewWidth * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("TAXRATE", CInt(xListViewWidth * 15 / 100), HorizontalAlignment.Left)
            End If
            q = ""
            ' With an empty list there is nothing to clash with, so the lookup is skipped.
            If LvVoucherInbox.Items.Count > 0 Then
                q = TransactionID
                ' For the lookup, double quotes are stripped, as in the stored text.
                q = Replace(q, """", "")
                ' Exact search, so only an existing row with this same ID counts as a duplicate,
                ' and the new row is skipped.
                Dim Lvf = LvVoucherInbox.FindItemWithText(q, False, 0, False)
                If Not Lvf Is Nothing Then
                    Exit Sub
                End If
                Lvf = Nothing
            End If

            Dim lvi(1) As ListViewItem

            lvi(0) = .Items.Add(TransactionID.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(NAMEOFACCOUNT.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(VOUCHERTYPE.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(vDATE.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(AMOUNT.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(CURRENCY.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(PAYMENTTYPE.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(NARRATION.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(VOUCHERGROUP.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(PAYMENTMODE.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(CHQNO.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(CHQDATE.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(VOUCHERDATE.Replace(Chr(34), ""))
            lvi(0).SubItems.Add(TAXRATE.Replace(Chr(34), ""))
            lvi(0).ListView.Invalidate(lvi(0).Bounds)
            lvi(0).ListView.Update()

            .View = View.Details
        End With
    End Sub


    Private Sub ListViewAddSalesItem(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String)
    End Sub

    ''' <summary>
    ''' Sorting is a property of the whole ListView, so a click on any column sets the same value:
    ''' Descending when it is Ascending, otherwise Ascending. Without a custom sorter, the order
    ''' follows the text of each row's first column.
    ''' </summary>
    Private Sub LvVoucherInbox_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LvVoucherInbox.ColumnClick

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
    ''' Blocks until the company is found. Each pass pulls the record whose name matches
    ''' CmbCompany.Text, with dots removed and the name encoded, into dtCompany, and pulls the
    ''' ledgers whose parent is Bank Accounts into dtBank. A failed pull shows the error and waits
    ''' 60 seconds. A pull that succeeds but returns no company rows waits 5 seconds. When a company
    ''' row arrives, the form is shown and the loop ends. The return value is always an empty
    ''' string.
    ''' </summary>
    Private Function LoadCompany() As String

        Try
            ipadd = txtIpAdd.Text

            Do
                Dim ErrMsg As String = ""
                ' Because Or is used instead of OrElse, both pulls run on every pass even when the
                ' first one fails, and they share the same ErrMsg.
                If Not ObjConMod.PullData("", "Company", ipadd, "$Guid,$Name", "$Name=""" & ObjConMod.ConverToEncode(Replace(CmbCompany.Text, ".", "")) & """", dtCompany, ErrMsg, "", "", txtPort.Text) Or Not ObjConMod.PullData(CmbCompany.Text, "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, ErrMsg, "", "", txtPort.Text) Then
                    Label2.Text = ErrMsg & "! Retying.."
                    System.Threading.Thread.Sleep(60000)
                Else

                    If dtCompany.Rows.Count > 0 Then
                        Me.Show()
                        Exit Do
                    End If
                    System.Threading.Thread.Sleep(5000)
                End If
            Loop
        Catch ex As Exception

        End Try
        Return ""
    End Function


    ''' <summary>
    ''' A non-numeric ID is treated as a chat user. When authenticated, the method sends a subscribe
    ''' presence to that JID and then the user's own presence; when not authenticated, nothing is
    ''' sent and False is returned. A numeric ID is sent to the web API as an encrypted addfriend
    ''' request instead.
    ''' </summary>
    Public Function AddContact(ByVal accid As String, Optional ByVal CmpName As String = "") As Boolean
        AddContact = False

        Try


            If Not IsNumeric(accid) Then
                If xmpp.Authenticated = True Then
                    Dim p As New Presence()

                    p.To = New Jid(accid & UseSrvr)
                    p.Type = PresenceType.subscribe
                    xmpp.Send(p)

                    xmpp.SendMyPresence()
                    ' True is returned on the subscribe path, and on the API path after "Added
                    ' Successfully."
                    AddContact = True
                Else
                End If
            Else
                Dim xrqst = "{""reqtype"":""addfriend"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""friendid"":""" & accid & """}"
                Dim comid As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(xrqst, "ENCRYPTION_KEY"), ObjConMod.ApiUrl)


                ' The reply is decrypted with the same key. ToString on the token keeps the JSON
                ' quotes, which is why the comparison is with "OK" inside quotes. On success the
                ' contact is added to the roster tree and gets the same callbacks as in
                ' xmpp_roaster. A reply that cannot be parsed is swallowed, and the method returns
                ' False.
                Dim result As JObject = JObject.Parse(ObjConMod.DecryptWithKey(comid, "ENCRYPTION_KEY"))
                Dim first = result.SelectToken("response").ToString

                If first.ToUpper = """OK""" Then
                    ObjConMod.AdRoasterTreeView(accid, CmpName, txtUserID.Text)
                    xmpp.PresenceGrabber.Add(New Jid(accid & UseSrvr), New Collections.BareJidComparer, AddressOf PresenceCallback, Nothing)
                    xmpp.MesagageGrabber.Add(New Jid(accid & UseSrvr), New Collections.BareJidComparer, AddressOf MessageCallBack, Nothing)
                    MsgBox("Added Successfully.")
                    AddContact = True
                Else

                    MsgBox("Add Failed.")
                End If
            End If

        Catch ex As Exception

        End Try


    End Function

    Private Sub btVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btVerify.Click
        populateLV(txtAccID.Text.ToLower)
    End Sub


    ''' <summary>
    ''' A numeric ID gets a leading "+" so that a mobile number is in international form. An empty
    ''' ID and the user's own ID are ignored. Single quotes are doubled so the DataTable filter
    ''' stays valid.
    ''' </summary>
    Private Sub populateLV(ByVal accid As String)
        Try

            If IsNumeric(accid) Then
                If Not accid.StartsWith("+") Then
                    accid = "+" & accid
                End If
            End If
            If accid.Trim = "" Or txtUserID.Text.Trim = accid.Trim Then
                Exit Sub
            End If
            Dim selBank As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & Replace(txtUserID.Text, "'", "''") & "' and LedgerID='" & Replace(accid, "'", "''") & "'")

            ' A row already under this company with the same LedgerID stops here, and column 2 of
            ' that row supplies the name shown in the message.
            If selBank.Length > 0 Then
                MsgBox(selBank(0).Item(2).ToString + " is already added in your connection list. Please try another ElmeTro ID.")
                Exit Sub
            End If

            ' Asks the API for the company name registered for this code, sending the request and
            ' reading the reply through the same encrypt and decrypt round trip as AddContact.
            Dim xrqst = "{""reqtype"":""companyname"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""code"":""" & accid & """}"
            Dim resp As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(xrqst, "ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim result As JObject = JObject.Parse(ObjConMod.DecryptWithKey(resp, "ENCRYPTION_KEY"))
            Dim first = result.SelectToken("response").ToString
            Dim l As Integer = 0
            If first.ToUpper = """OK""" Then
                ' A second check, by the returned company name, catches a partner who was already
                ' added under a different ID.
                Dim sl As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & Replace(txtUserID.Text, "'", "''") & "' and LedgerName='" & Replace(result.SelectToken("compname").ToString.Replace(Chr(34), ""), "'", "''") & "'")
                If sl.Length > 0 Then
                    MsgBox(sl(0).Item(2).ToString + " is already added in your connection list. Please try another ElmeTro ID.")
                    sl = Nothing
                    Exit Sub
                End If
                ' Only a Yes answer goes on to AddContact, and the ID box is cleared only when
                ' AddContact returns True.
                Dim abcd = MsgBox("ElmeTro Partner Name : " & result.SelectToken("compname").ToString.Replace(Chr(34), "") & "." & vbNewLine & " Do you want to send connection request?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes
                If abcd Then


                    If AddContact(accid, result.SelectToken("compname").ToString.Replace(Chr(34), "")) Then
                        txtAccID.Text = ""
                    End If


                Else
                    MsgBox("Retry")
                End If

            Else
                ' After a non-OK reply, a numeric ID, now starting with "+", gets the country-code
                ' hint; any other ID gets the invalid-ID message.
                If IsNumeric(accid) Then
                    MsgBox("Please enter mobile no with Country Code(eg. : +9198xxxxxxxxxx).")
                Else
                    MsgBox("Invalid ID. Please recheck ID and retry.")
                End If
                btVerify.Text = "Retry"
            End If

        Catch ex As Exception
            ' Any error, including a reply that cannot be parsed, is shown to the user in a
            ' message box.
            MsgBox(ex.Message)
        End Try



    End Sub


    ''' <summary>
    ''' Keeps the shared presence status in step with the combo. PhraseBuilder3 reads the combo
    ''' again on each pass and sends that value.
    ''' </summary>
    Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStatus.SelectedIndexChanged
        p.Status = cmbStatus.Text
    End Sub

    Private Sub txtVDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Click, double-click, item selection change and selected index change all call
    ''' LvFriendList_SingleClick, so a single user action can run it more than once.
    ''' </summary>
    Private Sub LvFriendListMessage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.Click
        LvFriendList_SingleClick()
    End Sub

    Private Sub LvFriendListMessage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.DoubleClick
        LvFriendList_SingleClick()
    End Sub

    Private Sub LvFriendListMessage_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles LvFriendListMessage.ItemSelectionChanged
        LvFriendList_SingleClick()
    End Sub

    Private Sub LvFriendListMessage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.SelectedIndexChanged
        LvFriendList_SingleClick()
    End Sub

End Class
