Imports System.Data.Odbc
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports Newtonsoft.Json.Linq
Imports Newtonsoft
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol
Imports System.IO
Imports System.Threading
Imports agsXMPP.protocol.iq
Imports System.Runtime.InteropServices

Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Connects the chat session to the accounting screens of this form. Roster entries for known
    ''' partners get presence and message callbacks, background threads keep presence alive and
    ''' reconnect, and the voucher and friend list views are filled from incoming data. New partners
    ''' are looked up and added through encrypted JSON web requests. Contacts added that way get the
    ''' same callback registration as roster entries. Shared state lives on the form and in
    ''' ObjConMod: the xmpp connection, the presence object p, dtRoaster, and txtUserID, which is
    ''' the current user's ID in every table filter, request and error-log file name.
    ''' </summary>
    Private Sub xmpp_roaster(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.iq.roster.RosterItem)
        Try
            ' Roster pushes can include the signed-in user's own entry, and this case-insensitive
            ' comparison keeps callbacks from being registered for self.
            If Msg.Jid.User.ToUpper = txtUserID.Text.ToUpper Then
                Exit Sub
            End If
            ' Callbacks are registered only when exactly one dtRoaster row matches this ledger and
            ' company. Zero matches and duplicate rows both skip registration.
            Dim dr() As DataRow = ObjConMod.dtRoaster.Select("LedgerID='" & Msg.Jid.User & "' and CompanyID='" & txtUserID.Text & "'")
            If dr.Length = 1 Then
                ' Keys are bare JIDs built as user name plus UseSrvr, and BareJidComparer makes
                ' any resource of that contact match the callback.
                xmpp.PresenceGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New Collections.BareJidComparer, AddressOf PresenceCallback, Nothing)
                xmpp.MesagageGrabber.Add(New Jid(Msg.Jid.User & UseSrvr), New Collections.BareJidComparer, AddressOf MessageCallBack, Nothing)
            End If
        Catch ex As Exception
            ' Appends to a per-user log in LocalFolder: user "abc" writes to "abcerrorlog.txt".
            ' The True argument opens the file for appending instead of overwriting it.
            Dim ErrWrite As New StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            ErrWrite.Write("Roaster : " & ex.Message & Now.ToString & vbNewLine)
            ErrWrite.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Keep-alive loop: every 500 ms it resends presence p with the status combo's current text.
    ''' PBExit is not changed inside, so the loop ends only when an exception reaches the outer
    ''' Catch or the background thread dies with the process.
    ''' </summary>
    Public Sub PhraseBuilder3()
        Dim PBExit As Boolean = False
        Try
            While PBExit = False
                p.Status = cmbStatus.Text
                xmpp.Send(p)
                System.Threading.Thread.Sleep(500)
                Try
                    If Not xmpp.Authenticated Then
                        ' While unauthenticated, a port-80 TCP connect to a public web host checks
                        ' the network first. If that connect throws, OpenConn is skipped and the
                        ' Connect button is re-enabled for a manual attempt. The check repeats on
                        ' the next 500 ms pass.
                        Dim tc As System.Net.Sockets.TcpClient = New System.Net.Sockets.TcpClient("www.google.com", 80)
                        tc.Close()
                        OpenConn()
                    End If
                Catch ex As Exception
                    Button1.Text = "Connect"
                    Button1.Enabled = True
                End Try


            End While
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Thread body for PhraseBuilder_Thread_LoadFrom; any exception from Connect is swallowed, so
    ''' the caller gets no failure signal.
    ''' </summary>
    Public Sub PhraseBuilder4()
        Try
            Connect()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs PhraseBuilder3 at lowest priority as a background thread, so the endless presence loop
    ''' does not keep the process alive after the form closes.
    ''' </summary>
    Public Sub PhraseBuilder_Thread_xmpp()
        Try
            Dim tester As New System.Threading.Thread(AddressOf PhraseBuilder3)
            tester.Priority = ThreadPriority.Lowest
            tester.IsBackground = True
            tester.Start()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' This thread is not marked background, so the process waits for Connect to return before it
    ''' can exit.
    ''' </summary>
    Public Sub PhraseBuilder_Thread_LoadFrom()
        Try
            Dim tester As New System.Threading.Thread(AddressOf PhraseBuilder4)
            tester.Priority = ThreadPriority.Lowest
            tester.Start()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Polling loop that runs for the life of the process: a normal pass sleeps 50 s, and a pass
    ''' where reading xmpp.Authenticated throws sleeps 10 s and starts over.
    ''' </summary>
    Public Sub PhraseBuilder()
        Dim PBExit As Boolean = False
        While PBExit = False
            Dim thing As String
            Try
                If xmpp.Authenticated = False Then
                Else
                    thing = ""
                End If
            Catch ex As Exception
                Thread.Sleep(10000)
                Continue While
            End Try
            Thread.Sleep(50000)
        End While
    End Sub

    ''' <summary>
    ''' Starts PhraseBuilder as a lowest-priority foreground thread.
    ''' </summary>
    Public Sub PhraseBuilder_Thread()
        Try
            Dim tester As New System.Threading.Thread(AddressOf PhraseBuilder)
            tester.Priority = ThreadPriority.Lowest
            tester.Start()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates an "Updating" form named "frm1" docked at the bottom-right of the work area, then
    ''' hides it right after showing it. Example: with a 1920×1080 screen, a 40 px taskbar and a
    ''' 300×100 form, X = 1920 − 300 = 1620 and Y = 1080 − 40 − 100 = 940.
    ''' </summary>
    Public Sub PhraseBuilder2()
        Try
            Dim frmProc As New frmProcess
            frmProc.Name = "frm1"
            frmProc.lblMessage.Text = "Updating"
            frmProc.DesktopLocation = New Point(My.Computer.Screen.Bounds.Size.Width - frmProc.Width, My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - frmProc.Height)
            frmProc.Show()
            frmProc.Visible = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs PhraseBuilder2 on a lowest-priority background thread.
    ''' </summary>
    Public Sub PhraseBuilder_Thread_Update()
        Try
            Dim tester As New System.Threading.Thread(AddressOf PhraseBuilder2)
            tester.Priority = ThreadPriority.Lowest
            tester.IsBackground = True
            tester.Start()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds a partner row or refreshes its status. On the first call the columns are built and the
    ''' row is appended without a lookup, because the list was just cleared. Later calls search
    ''' column 0 for LedgerID: a hit only updates Status, while a miss appends a new row.
    ''' </summary>
    Private Function LvFriendListLoad(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String) As Boolean
        LvFriendListLoad = False
        Try
            With LvFriendListMessage
                Dim ItmFound As ListViewItem
                If .Columns.Count = 0 Then
                    Dim myLVW As Integer = .Width
                    .Columns.Clear()
                    .Items.Clear()
                    ' The LedgerID column has zero width, so it stays hidden but still searchable.
                    ' Party and Status split the width 70/30: a 400 px list gives 0, 280 and 120
                    ' px.
                    .Columns.Add("LedgerID", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Party", CInt(myLVW * 70 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Status", CInt(myLVW * 30 / 100), HorizontalAlignment.Left)
                    .LabelWrap = True
                Else
                    If .Items.Count > 0 Then
                        ' Searches only the first column, whole-text rather than prefix, starting
                        ' from row 0.
                        ItmFound = .FindItemWithText(LedgerID, False, 0, False)
                        If ItmFound IsNot Nothing Then
                            ' Status and font change only when the presence text differs. "Online"
                            ' is shown bold and any other value regular.
                            If ItmFound.SubItems(2).Text <> Presence Then
                                .Items(ItmFound.Index).SubItems(2).Text = Presence
                                If Presence = "Online" Then
                                    .Items(ItmFound.Index).Font = New Font(.Font, FontStyle.Bold)
                                Else
                                    .Items(ItmFound.Index).Font = New Font(.Font, FontStyle.Regular)
                                End If
                            End If
                            ' Leaves while the result is still False, so the function returns True
                            ' only when a new row was appended.
                            Exit Function
                        End If
                    End If
                End If
                Dim item(1) As ListViewItem
                item(0) = .Items.Add(LedgerID)
                item(0).SubItems.Add(LedgerName)
                item(0).SubItems.Add(Presence)
                ' Invalidate plus Update repaints the new row's area at once instead of waiting
                ' for the next paint cycle.
                item(0).ListView.Invalidate(item(0).Bounds)
                item(0).ListView.Update()
                .View = View.Details
            End With
            LvFriendListLoad = True
        Catch ex As Exception
            LvFriendListLoad = False
        End Try
    End Function
    ''' <summary>
    ''' With DirectPost, runs the SQL text held in the second column of the first selected row. The
    ''' DSN, user and password come from the form labels, and a successful run is followed by a
    ''' one-second pause. With nothing selected, SelectedItems(0) throws and the Catch returns
    ''' False. Without DirectPost the function returns True without doing anything.
    ''' </summary>
    Private Function ShowVoucher(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean) As Boolean
        ShowVoucher = False
        Try
            If DirectPost Then
                If Not FireQuery(lvShowVoucher.SelectedItems(0).SubItems(1).Text, lblDsnName.Text, lblUid.Text, lblPwd.Text) Then Return False
                System.Threading.Thread.Sleep(1000)
            Else
            End If
            ShowVoucher = True
        Catch ex As Exception
            ShowVoucher = False
        End Try
    End Function

    ''' <summary>
    ''' Builds the connection string from its parts: DSN "Acc", UID "u", PWD "p" give
    ''' "DSN=Acc;UID=u;Pwd=p;". Returns True only once ExecuteNonQuery completes. Any open or
    ''' execute failure shows the driver message and returns False.
    ''' </summary>
    Private Function FireQuery(ByVal query As String, ByVal Dsn As String, ByVal UID As String, ByVal PWD As String) As Boolean
        FireQuery = False
        Try
            Dim connstr As String = "DSN=" & Dsn & ";UID=" & UID & ";Pwd=" & PWD & ";"
            Dim OdbcCon As OdbcConnection
            Dim OdbcCommand As OdbcCommand
            Dim i As Int32
            Try
                OdbcCon = New OdbcConnection(connstr)
                OdbcCon.Open()
                ' Removes a wrapping pair of quotes when the first character is a double quote, so
                ' "\"UPDATE T\"" becomes "UPDATE T". The last character is dropped whatever it is.
                ' An empty query makes Substring throw and lands in the Catch.
                If query.Substring(0, 1) = """" Then query = query.Substring(1, query.Length - 2)
                OdbcCommand = New OdbcCommand(query, OdbcCon)
                i = OdbcCommand.ExecuteNonQuery()
                FireQuery = True
            Catch ex As Exception
                MsgBox("Please check DSN." & vbNewLine & ex.Message)
            Finally
                ' OdbcCon is still Nothing if the constructor threw, hence the check before
                ' Dispose.
                If OdbcCon IsNot Nothing Then OdbcCon.Dispose()
            End Try
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Appends one outbox row with no duplicate check. Columns are built once from 90% of
    ''' ListViewWidth: a width of 1000 gives 900, so "NAME OF ACCOUNT" is 180 px and "VOUCHER TYPE"
    ''' 90 px. TransactionID and Date are hidden with zero width.
    ''' </summary>
    Private Sub LvVoucherOutbox_Load(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
        With LvVoucherOutbox
            If .Columns.Count = 0 Then
                Dim myLVW As Integer = ListViewWidth * 90 / 100
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(myLVW * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CInt(myLVW * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("Date", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CInt(myLVW * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("CURRENCY", CInt(myLVW * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("TYPE OF PAYMENT", CInt(myLVW * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CInt(myLVW * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("Parent", CInt(myLVW * 10 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CInt(myLVW * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO.", CInt(myLVW * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CInt(myLVW * 5 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CInt(myLVW * 10 / 100), HorizontalAlignment.Left)
            End If
            Dim item(1) As ListViewItem

            item(0) = .Items.Add(fld1)
            item(0).SubItems.Add(fld2)
            item(0).SubItems.Add(fld3)
            item(0).SubItems.Add(fld4)
            item(0).SubItems.Add(fld5)
            item(0).SubItems.Add(fld6)
            item(0).SubItems.Add(fld7)
            item(0).SubItems.Add(fld8)
            item(0).SubItems.Add(fld9)
            item(0).SubItems.Add(fld10)
            item(0).SubItems.Add(fld11)
            item(0).SubItems.Add(fld12)
            item(0).SubItems.Add(fld13)
            item(0).ListView.Invalidate(item(0).Bounds)
            item(0).ListView.Update()
            .View = View.Details
            ' The last row is the one just appended. Status 2 colours it orange on black, and any
            ' other value colours it white on red.
            If fld14 = 2 Then
                .Items.Item(.Items.Count - 1).BackColor = Color.Orange
                .Items.Item(.Items.Count - 1).ForeColor = Color.Black
            Else
                .Items.Item(.Items.Count - 1).BackColor = Color.Red
                .Items.Item(.Items.Count - 1).ForeColor = Color.White
            End If

        End With

    End Sub

    ''' <summary>
    ''' Appends an inbox voucher unless its TransactionID is already listed. Every field is stored
    ''' with its double quotes removed. Columns are built only on the first call, sized from 90% of
    ''' ListViewWidth, and several are hidden with zero width but still hold data.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String, ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String, ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, ByVal TAXRATE As String)
        With LvVoucherInbox
            If LvVoucherInbox.Columns.Count = 0 Then
                Dim myLVW As Integer = ListViewWidth * 90 / 100
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(myLVW * 23 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CInt(myLVW * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("DATE", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CInt(myLVW * 25 / 100), HorizontalAlignment.Left)
                .Columns.Add("CURRENCY", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT TYPE", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CInt(myLVW * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER GROUP", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CInt(myLVW * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CInt(myLVW * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("TAXRATE", CInt(myLVW * 15 / 100), HorizontalAlignment.Left)
            End If

            Dim str As String = ""
            Dim ItmFound As ListViewItem
            Dim item(1) As ListViewItem
            ' The duplicate check strips quotes from the ID the same way the stored IDs are
            ' stripped below, so "\"T1\"" and T1 count as the same voucher. The search covers the
            ' first column only.
            If .Items.Count > 0 Then
                str = TransactionID
                str = Replace(str, Chr(34), "")
                ItmFound = LvVoucherInbox.FindItemWithText(str, False, 0, False)
                If ItmFound IsNot Nothing Then
                    Exit Sub
                Else
                    ItmFound = Nothing
                End If
            End If
            item(0) = .Items.Add(TransactionID.Replace("""", ""))
            item(0).SubItems.Add(NAMEOFACCOUNT.Replace("""", ""))
            item(0).SubItems.Add(VOUCHERTYPE.Replace("""", ""))
            item(0).SubItems.Add(vDATE.Replace("""", ""))
            item(0).SubItems.Add(AMOUNT.Replace("""", ""))
            item(0).SubItems.Add(CURRENCY.Replace("""", ""))
            item(0).SubItems.Add(PAYMENTTYPE.Replace("""", ""))
            item(0).SubItems.Add(NARRATION.Replace("""", ""))
            item(0).SubItems.Add(VOUCHERGROUP.Replace("""", ""))
            item(0).SubItems.Add(PAYMENTMODE.Replace("""", ""))
            item(0).SubItems.Add(CHQNO.Replace("""", ""))
            item(0).SubItems.Add(CHQDATE.Replace("""", ""))
            item(0).SubItems.Add(VOUCHERDATE.Replace("""", ""))
            item(0).SubItems.Add(TAXRATE.Replace("""", ""))
            item(0).ListView.Invalidate(item(0).Bounds)
            item(0).ListView.Update()
            .View = View.Details

        End With
    End Sub

    Private Sub ListViewAddSalesItem(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String)

    End Sub

    ''' <summary>
    ''' Both branches set the same ListView.Sorting property, because Columns(i).ListView is the
    ''' list itself. The clicked column only picks which header raised the event. Ascending becomes
    ''' Descending, and any other state becomes Ascending.
    ''' </summary>
    Private Sub LvVoucherInbox_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LvVoucherInbox.ColumnClick
        Try


            If LvVoucherInbox.Columns(e.Column).ListView.Sorting = Windows.Forms.SortOrder.Ascending Then
                LvVoucherInbox.Columns(e.Column).ListView.Sorting = Windows.Forms.SortOrder.Descending
            Else
                LvVoucherInbox.Columns(0).ListView.Sorting = Windows.Forms.SortOrder.Ascending
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Blocks the calling thread until the company record is found. It pulls the company row by
    ''' name (dots removed, then encoded) and the ledgers under 'Bank Accounts' from the address and
    ''' port on the form. A pull error shows the message and retries after 60 s, and an empty
    ''' company result retries after 5 s. The form is shown once a company row exists. It always
    ''' returns an empty string.
    ''' </summary>
    Private Function LoadCompany() As String
        Try
            ipadd = txtIpAdd.Text
NextTimer:
            Dim ErrStr As String = ""
            ' VB's Or evaluates both sides, so the bank-ledger pull runs even when the company
            ' pull fails. ErrStr then holds whatever the second call left in it.
            If Not ObjConMod.PullData("", "Company", ipadd, "$Guid,$Name", "$Name=""" & ObjConMod.ConverToEncode(Replace(CmbCompany.Text, ".", "")) & """", dtCompany, ErrStr, "", "", txtPort.Text) Or Not ObjConMod.PullData(CmbCompany.Text, "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, ErrStr, "", "", txtPort.Text) Then
                Label2.Text = ErrStr & "! Retying.."
                Thread.Sleep(60000)
                GoTo NextTimer
            End If
            If dtCompany.Rows.Count > 0 Then
                Me.Show()
            Else
                Thread.Sleep(5000)
                GoTo NextTimer
            End If
        Catch ex As Exception
        End Try
        Return ("")
    End Function

    ''' <summary>
    ''' Two paths. A non-numeric ID sends an XMPP subscribe request to ID plus UseSrvr, then the
    ''' user's own presence, and succeeds only while authenticated. A numeric ID posts an encrypted
    ''' "addfriend" JSON request with the stored credentials. On success the contact is added to the
    ''' roster tree and gets the same callbacks as in xmpp_roaster. Exceptions return False
    ''' silently.
    ''' </summary>
    Public Function AddContact(ByVal accid As String, Optional ByVal CmpName As String = "") As Boolean
        AddContact = False
        Try
            Dim presencea As Presence
            If IsNumeric(accid) = False Then
                If xmpp.Authenticated Then
                    presencea = New Presence
                    presencea.To = New Jid(accid & UseSrvr)
                    presencea.Type = PresenceType.subscribe
                    xmpp.Send(presencea)
                    xmpp.SendMyPresence()
                    AddContact = True
                Else
                    AddContact = False
                End If
            Else
                Dim goResponseStr As String
                Dim RS, goRequestStr As String
                goRequestStr = "{""reqtype"":""addfriend"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """" & _
                     ",""requestid"":""" & txtUserID.Text & """" & _
                     ",""friendid"":""" & accid & """}"
                goResponseStr = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(goRequestStr, "ENCRYPTION_KEY_PLACEHOLDER"), ObjConMod.ApiUrl)
                Dim joResponse As JObject = JObject.Parse(ObjConMod.DecryptWithKey(goResponseStr, "ENCRYPTION_KEY_PLACEHOLDER"))
                RS = joResponse.SelectToken("response").ToString
                ' Success requires the response token text, upper-cased, to equal OK enclosed in
                ' double quotes. Any other reply shows "Add Failed." and returns False.
                If RS.ToUpper = """OK""" Then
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
    ''' Checks a partner ID and, after confirmation, adds it. btVerify passes the text lower-cased.
    ''' Numeric IDs get a leading '+', so "9198…" becomes "+9198…", while "+9198…" is unchanged
    ''' because IsNumeric accepts the sign. Empty input and the user's own ID are ignored.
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
            ' Doubling single quotes keeps IDs containing an apostrophe from breaking the
            ' DataTable filter. A match means the partner is already linked, and the third field
            ' of that row names it in the message.
            Dim dr() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & Replace(txtUserID.Text, "'", "''") & "' and LedgerID='" & Replace(accid, "'", "''") & "'")
            If dr.Length > 0 Then
                MsgBox(dr(0).Item(2).ToString & " is already added in your connection list. Please try another ElmeTro ID.")
                Exit Sub
            End If
            Dim goRequestStr As String
            goRequestStr = "{""reqtype"":""companyname"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """" & _
                 ",""code"":""" & accid & """}"
            Dim goResponseStr As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(goRequestStr, "ENCRYPTION_KEY_PLACEHOLDER"), ObjConMod.ApiUrl)
            Dim joResponse As JObject = JObject.Parse(ObjConMod.DecryptWithKey(goResponseStr, "ENCRYPTION_KEY_PLACEHOLDER"))
            ' A server response of OK supplies the partner name in "compname", which is used with
            ' its double quotes removed.
            Dim RS As String = joResponse.SelectToken("response").ToString
            Dim resp As MsgBoxResult
            Dim ret As Boolean
            Dim tst As Integer = 0
            If RS.ToUpper = """OK""" Then
                ' A second duplicate check by the returned name catches a partner already stored
                ' under a different ID.
                dr = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerName='" & Replace(joResponse.SelectToken("compname").ToString.Replace("""", ""), "'", "''") & "'")
                If dr.Length > 0 Then
                    MsgBox(dr(0).Item(2).ToString & " is already added in your connection list. Please try another ElmeTro ID.")
                    Exit Sub
                End If
                resp = MsgBox("ElmeTro Partner Name : " & joResponse.SelectToken("compname").ToString.Replace("""", "") & "." & vbNewLine & " Do you want to send connection request?", MsgBoxStyle.YesNo)
                If resp = MsgBoxResult.Yes Then
                    ' The ID passed on is the '+'-prefixed form, which sends numeric IDs down
                    ' AddContact's web-request path. The input box is cleared only on success.
                    ret = AddContact(accid, joResponse.SelectToken("compname").ToString.Replace("""", ""))
                    If ret Then
                        txtAccID.Text = ""
                    End If
                Else
                    MsgBox("Retry")
                End If
            Else
                ' Failure text depends on the ID's shape: numeric input is asked for a country
                ' code. In both cases the button turns to "Retry".
                If IsNumeric(accid) Then
                    MsgBox("Please enter mobile no with Country Code(eg. : +9198xxxxxxxxxx).")
                Else
                    MsgBox("Invalid ID. Please recheck ID and retry.")
                End If
                btVerify.Text = "Retry"
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStatus.SelectedIndexChanged
        ' Changes only the local presence object. PhraseBuilder3 sends it on its next 500 ms pass.
        p.Status = cmbStatus.Text
    End Sub

    Private Sub txtVDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub LvFriendListMessage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvFriendListMessage.Click
        LvFriendList_SingleClick()
    End Sub
End Class
