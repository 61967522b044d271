Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The Busy company window (FrmBusy) and the ObjConMod Busy routines against the Busy stand-in
''' (Busy.exe beside the program; CreateObject finds it), with a demo company in a temp folder.
''' </summary>
Public Class BusyTests
    Implements IDisposable
    ''' <summary>
    ''' Each test instance gets its own temp folder, named with a hex GUID, so tests never share
    ''' company files; Dispose deletes it again.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "elmetro-busy-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Fields are joined by 'þ' as listed in the constructor comment, and the same string is passed
    ''' as both the connection and the data-source argument of every ObjConMod call below.
    ''' </summary>
    Private ReadOnly Conn As String
    Private ReadOnly Frm As ElmeTro.FrmBusy

    ''' <summary>
    ''' The order matters: the demo company must exist before Conn points at it, and LocalFolder,
    ''' the host and the registry key must be set before the window is constructed.
    ''' </summary>
    Public Sub New()
        ' Runs Busy.exe under mono with "demo" and the folder; both paths are quoted so spaces
        ' stay inside one argument, and WaitForExit blocks until the company files are written, so
        ' the later reads do not race it.
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Busy.exe") & """ demo """ & Folder & """") With {.UseShellExecute = False})
        p.WaitForExit()
        ' [0] type [1] version [2] Busy path [3] data path [4] server [5] user [6] password [7] code
        Conn = "msaccessþ17þ" & AppDomain.CurrentDomain.BaseDirectory & "þ" & Folder & "þþþþComp0001"
        ' Files the program writes locally land in the test folder; the inbox test later reads its
        ' inbox file from Folder.
        ElmeTro.ObjConMod.LocalFolder = Folder
        ' The window takes the XMPP host when it is made.
        ElmeTro.ObjConMod.Srvr = "localhost" : ElmeTro.ObjConMod.UseSrvr = "@localhost"
        ' Main makes the program's registry key before any company window (the window's flags live there).
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(ElmeTro.MainModule._RegPath).Close()
        ' Built after the shared settings above so it picks up the test folder, host and registry
        ' key.
        Frm = New ElmeTro.FrmBusy()
        Frm.txtUserID.Text = "bsytest1"
        Frm.txtIpAdd.Text = Conn
        Frm.txtPort.Text = "0"
        Frm.CmbCompany.Text = "Demo Traders"
        ' The private ipadd field is given the same string as txtIpAdd, so code that reads the
        ' field rather than the text box opens the same company.
        SetField("ipadd", Conn)
    End Sub

    ''' <summary>
    ''' The window is disposed first; removing the folder is best-effort, and any exception from
    ''' Directory.Delete is swallowed so cleanup never fails a test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Frm.Dispose()
        Try
            Directory.Delete(Folder, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Looks up an instance field of any visibility by name; an unknown name makes GetField return
    ''' Nothing and the call fails with NullReferenceException.
    ''' </summary>
    Private Sub SetField(name As String, value As Object)
        GetType(ElmeTro.FrmBusy).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(Frm, value)
    End Sub

    ''' <summary>
    ''' Invokes an instance method of any visibility by name; exceptions thrown inside it arrive
    ''' wrapped in TargetInvocationException, and an overloaded name makes GetMethod throw
    ''' AmbiguousMatchException.
    ''' </summary>
    Private Function CallForm(name As String, ParamArray args() As Object) As Object
        Return GetType(ElmeTro.FrmBusy).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Frm, args)
    End Function

    ''' <summary>
    ''' Calls Control's protected On&lt;Event&gt; method, which raises the event to the window's
    ''' handlers as user input would, without focus or a real mouse; lookup is on Control, so only
    ''' methods declared there (OnClick, OnMouseHover, OnMouseDown, OnKeyDown) are found, and
    ''' virtual dispatch still reaches overrides.
    ''' </summary>
    Private Shared Sub Raise(c As Control, onEvent As String, e As EventArgs)
        GetType(Control).GetMethod(onEvent, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {e})
    End Sub

    ''' <summary>The stand-in's data, read through the program's own PullDataFromBusy.</summary>
    Private Function Pull(table As String, fields As String, where As String) As DataTable
        Dim dt As New DataTable, msg As String = ""
        ' msg is the assertion message, so a failed read reports the program's own error text; 17
        ' and "msaccess" repeat the version and type fields of Conn.
        Assert.True(ElmeTro.ObjConMod.PullDataFromBusy(Conn, table, Conn, fields, where, dt, msg, "", "", 17, "msaccess"), msg)
        Return dt
    End Function

    <Fact>
    Public Sub ConnectionStringFieldsOpenTheCompanyAndAPortSuffixBreaksTheCode()
        Dim fi As Object = Nothing
        ' LoadBusyObj fills fi by reference with the opened company object.
        ElmeTro.ObjConMod.LoadBusyObj(fi, Conn)
        Assert.NotNull(fi)
        Dim broken As Object = Nothing
        ' Appending ":0" makes the last field "Comp0001:0", so no company matches the code and the
        ' object stays Nothing.
        ElmeTro.ObjConMod.LoadBusyObj(broken, Conn & ":0")
        Assert.Null(broken)
        Dim dt As New DataTable, msg As String = ""
        Assert.True(ElmeTro.ObjConMod.PullDataFromBusy(Conn, "Company", Conn, "Name", " where Name='Demo Traders'", dt, msg, "", "", 17, "msaccess"))
        Assert.Equal("Demo Traders", dt.Rows(0)(0))
        ' The SQL Server layout reads it the same way (the server field names the stand-in's folder).
        Dim server As String = "sqlserverþ17þ" & AppDomain.CurrentDomain.BaseDirectory & "þþ" & Folder & "þuþpþComp0001"
        dt = New DataTable
        ' Wrapping the call in MessageOf and expecting "" proves the SQL Server path shows no
        ' message box on the way.
        Assert.Equal("", MessageOf(Sub() Assert.True(ElmeTro.ObjConMod.PullDataFromBusy(server, "Company", server, "Name", " where Name='Demo Traders'", dt, msg, "", "", 17, "sqlserver"), msg)))
        Assert.Equal("Demo Traders", dt.Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PartyBalancesKeepANameThatBeginsAnotherOnItsOwnRow()
        Dim dt As New DataTable
        ' Columns carry the same "$"-prefixed names the ledger query returns, which
        ' ListViewLedgerBalance reads.
        For Each c As String In {"$Name", "$ClosingBalance", "$Parent", "$Guid"}
            dt.Columns.Add(c)
        Next
        ' The first party name begins with the second one, so a prefix match would merge the two
        ' rows into one.
        dt.Rows.Add("Sharma Traders", "-100", "Sundry Debtors", "g1")
        dt.Rows.Add("Sharma", "250.5", "Sundry Debtors", "g2")
        CallForm("ListViewLedgerBalance", Frm.ListView1, dt)
        ' The sign picks the side and the absolute value is shown with two decimals: -100 becomes
        ' "100.00 Dr" and 250.5 becomes "250.50 Cr".
        Assert.Equal({"Sharma Traders 100.00 Dr", "Sharma 250.50 Cr"}, Frm.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & " " & i.SubItems(1).Text))
    End Sub

    <Fact>
    Public Sub ZenbenorLogoAndPanelEventsShowAndHideTheLoginPanel()
        ' Shown first because a control on a hidden form always reports Visible as False, which
        ' would make the panel asserts meaningless.
        Frm.Show()
        Frm.PicLogoZenbenor.Tag = "Register"
        ' Hovering over the logo sets the window's cursor to Hand, and pressing the mouse restores
        ' Default.
        Raise(Frm.PicLogoZenbenor, "OnMouseHover", EventArgs.Empty)
        Assert.Equal(Cursors.Hand, Frm.Cursor)
        Raise(Frm.PicLogoZenbenor, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.Equal(Cursors.Default, Frm.Cursor)
        ' The logo click opens the login panel and the close button hides it again.
        Raise(Frm.PicLogoZenbenor, "OnClick", EventArgs.Empty)
        Assert.True(Frm.PnlZedSalesLogin.Visible)
        Raise(Frm.BtZedZenbenorClose, "OnClick", EventArgs.Empty)
        Assert.False(Frm.PnlZedSalesLogin.Visible)
        ' The designer places both buttons on the login panel.
        Assert.Same(Frm.PnlZedSalesLogin, Frm.BtZedZenbenor.Parent)
    End Sub

    <Fact>
    Public Sub SalesVouchersOfTheBooksFillTheSalesOutbox()
        ' The sales fetch looks the party up in the main window's company tree (a shared control).
        Dim main As New ElmeTro.MainMDIForm()
        Frm.Show()
        ' The fetch covers sale vouchers from the last 30 days.
        Frm.txtSalesVoucherDays.Text = "30"
        ' LoadInvoice takes three empty filters and returns True when the fetch succeeds.
        Assert.True(CallForm("LoadInvoice", "", "", ""))
        ' Lets queued UI updates run before the outbox is read.
        Application.DoEvents()
        Dim parties = Frm.LvSalesOutBox.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
        Assert.Contains("Sharma Traders", parties)
        Assert.Contains("Gupta Stores", parties)
        main.Dispose()
    End Sub

    <Fact>
    Public Sub LedgerBalanceIsTheBooksClosingBalance()
        ' Sharma Traders: sale S-1, 20000 + 3600 tax, debited (negative in the books).
        Assert.Equal("-23600.00", Frm.GetBalance("Sharma Traders"))
        ' An unknown party gives an empty string rather than "0.00".
        Assert.Equal("", Frm.GetBalance("No Such Party"))
    End Sub

    <Fact>
    Public Sub ReceivedJournalMakesEachNewLedgerOnceAndPostsTheVoucher()
        Dim fi As Object = Nothing, msg As String = ""
        Dim d As String = Date.Today.ToString("yyyyMMdd")
        ' Amounts and ledgers are parallel comma lists, so 100 goes to the first ledger and 50.5
        ' to the second, and the 150.5 total is posted against the party; fi comes back by
        ' reference with the company object used below.
        Assert.True(ElmeTro.ObjConMod.PostJournalVchInBusy("Demo Traders", "Sharma Traders", "Sundry Debtors", "", Conn, "100,50.5", "Tea,Taxi", "Indirect Expenses", msg, d, "m1", "Staff", "", "", "", fi), msg)
        ' Exactly two ledger masters (MasterType=2) for the two new names show that each was
        ' created once.
        Assert.Equal(2, Pull("Master1", "Name", " where Name in ('Tea','Taxi') and MasterType=2").Rows.Count)
        ' Journal vouchers (VchType=16) newest first, so row 0 is the one just posted.
        Dim v As DataTable = Pull("Tran1", "VchCode,Value1", " where VchType=16 order by VchCode desc")
        Assert.Equal("150.5", v.Rows(0)(1))
        ' Late-bound call on the Object returned by the post; GetVchXML gives the voucher as XML
        ' by its code.
        Dim xml As String = fi.GetVchXML(v.Rows(0)(0))
        ' The party side carries AmountType 2 with the whole 150.50, and each expense ledger
        ' carries AmountType 1 with its own amount, all with two decimals.
        Assert.Contains("<AccountName>Sharma Traders</AccountName><AmountType>2</AmountType><AmtMainCur>150.50</AmtMainCur>", xml)
        Assert.Contains("<AccountName>Taxi</AccountName><AmountType>1</AmountType><AmtMainCur>50.50</AmtMainCur>", xml)
    End Sub

    <Fact>
    Public Sub ReceivedSalesIsPostedAsAPurchaseInTheChosenSeries()
        Dim fi As Object = Nothing
        Dim d As String = Date.Today.ToString("yyyyMMdd")
        ' Items go through ConverToEncode with a trailing comma; quantities 1 and 4 at 9000 and
        ' 200 give amounts 9000 and 800, and 18% tax on 9800 is 1764, so the net is 11564; the
        ' series argument is "Main".
        Assert.True(ElmeTro.ObjConMod.PostPurchaseVchBusy("Demo Traders", "Mehta Distributors", ElmeTro.ObjConMod.ConverToEncode("Phone X1,Charger C2,"), "1,4", "Nos,Pcs,", "9000,200", "Input GST,", "18", "1764", "11564", Conn, "0", ElmeTro.ObjConMod.ConverToEncode("Stock & more"), d, "m2", "", "9000,800", "", "", "", "", "", "", "", "", "Local Purchase", "Main", "", False, "", False, fi))
        ' VchType=2 selects purchase vouchers.
        Dim v As DataTable = Pull("Tran1", "VchCode,Value1,Series", " where VchType=2")
        Assert.Equal("11564", v.Rows(0)(1))
        Dim xml As String = fi.GetVchXML(v.Rows(0)(0))
        Assert.Contains("<ItemName>Charger C2</ItemName><UnitName>Pcs</UnitName><Qty>4</Qty><Price>200.00</Price><Amt>800.00</Amt>", xml)
        ' The "&" encoded by ConverToEncode survives posting and is escaped as &amp; in the
        ' voucher XML.
        Assert.Contains("<Narration1>Stock &amp; more</Narration1>", xml)
        ' The party (credited) holds the net amount.
        Assert.Equal("11564.00", Frm.GetBalance("Mehta Distributors"))
    End Sub

    <Fact>
    Public Sub MarkThatTheBooksRefuseIsReportedAsNotWritten()
        Dim msg As String = ""
        ' Narration1 accepts the "***" mark, so the update succeeds.
        Assert.True(ElmeTro.ObjConMod.ExecuteQueryInBusy(Conn, "VchOtherInfo", Conn, "", " Set Narration1='***' where VchCode=1", msg, "", "", 17, "msaccess"), msg)
        ' The same mark on Remark is refused; the call returns False and sets msg to the program's
        ' fixed text instead of the error.
        Assert.False(ElmeTro.ObjConMod.ExecuteQueryInBusy(Conn, "VchOtherInfo", Conn, "", " Set Remark='***' where VchCode=1", msg, "", "", 17, "msaccess"))
        Assert.Equal("Please Check Busy.", msg)
    End Sub

    <Fact>
    Public Sub LedgerStatementListsTheLedgersVouchers()

        Dim fi As Object = Nothing
        ' The ledger code is read from the masters by name, so the statement is asked by code as
        ' the program does.
        Dim code As String = Pull("Master1", "Code", " where Name='Gupta Stores' and MasterType=2").Rows(0)(0)
        ' The period is the last five days up to today, as yyyyMMdd.
        Dim from As String = Date.Today.AddDays(-5).ToString("yyyyMMdd"), upto As String = Date.Today.ToString("yyyyMMdd")
        Dim xml As String = ElmeTro.ObjConMod.GetLedgerDetailBusy(Conn, code, from, upto, fi, "XML")
        ' The statement opens with the envelope and its Sale section, includes this party's sale
        ' S-2 and a sale return, and leaves out S-1, which belongs to the other party.
        Assert.StartsWith("<ENVELOP><Sale>", xml)
        Assert.Contains("<VchNo>S-2</VchNo>", xml)
        Assert.Contains("<SaleReturn>", xml)
        Assert.DoesNotContain("<VchNo>S-1</VchNo>", xml)
    End Sub
    ''' <summary>An XMPP account on the local prosody for a test company (password "pw").</summary>
    Private Shared Sub Register(user As String)
        ' Climbs five folders from the test binaries to the repository root, where the local XMPP
        ' server's config lives.
        Dim cfg As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/prosody/prosody.cfg.lua"))
        ' prosodyctl registers user@localhost with password "pw"; waiting for exit makes the
        ' account exist before any window logs in.
        Process.Start(New ProcessStartInfo("prosodyctl", "--config """ & cfg & """ register " & user & " localhost pw") With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Private Shared Sub AddRoster(company As String, partner As String, name As String)
        ' dtRoaster is shared program state, so its columns are added only on first use and rows
        ' pile up across tests.
        Dim dt As DataTable = ElmeTro.ObjConMod.dtRoaster
        If dt.Columns.Count = 0 Then
            For Each c As String In {"LedgerID", "CompanyID", "LedgerName", "Software", "IsApi", "MobileNo"}
                dt.Columns.Add(c, GetType(String))
            Next
        End If
        ' Each row makes partner a Busy partner of company, with IsApi "N" and no mobile number.
        dt.Rows.Add(partner, company, name, "Busy", "N", "")
    End Sub

    Private Shared Sub WaitFor(done As Func(Of Boolean))
        ' Polls for up to 20 seconds, pumping UI messages so timers and invoked updates can run;
        ' on timeout it just returns and the caller's next assertion reports the failure.
        Dim until As Date = Now.AddSeconds(20)
        Do While Not done() AndAlso Now < until
            Application.DoEvents() : Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>Both windows online, partners of each other; work gets the partner's window (bsytest2, Sharma Traders).</summary>
    Private Sub Online(work As Action(Of ElmeTro.FrmBusy))
        ' Points the program's internet check at the loopback address.
        ElmeTro.ObjConMod.InternetHost = "127.0.0.1"
        ' The internet check opens port 80 on that host: listen there unless something already does.
        Dim web As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 80)
        Try
            ' If port 80 is already in use Start throws SocketException, which is swallowed so the
            ' existing listener answers the check.
            web.Start()
        Catch ex As Net.Sockets.SocketException
        End Try
        Register("bsytest1") : Register("bsytest2")
        ' Each company lists the other as a partner, under the name its window shows.
        AddRoster("bsytest1", "bsytest2", "Sharma Traders") : AddRoster("bsytest2", "bsytest1", "Demo Traders")
        ' The main window is made because the company windows rely on its shared company tree.
        Dim main As New ElmeTro.MainMDIForm()
        Dim partner As New ElmeTro.FrmBusy()
        partner.txtUserID.Text = "bsytest2" : partner.txtPwd.Text = "pw" : partner.CmbCompany.Text = "Sharma Traders"
        partner.txtIpAdd.Text = Conn : partner.txtPort.Text = "0"
        partner.Show()
        Frm.txtPwd.Text = "pw"
        Frm.Show()
        Try
            ' Each window's connection loop brings it online.
            WaitFor(Function() Frm.lblConnectionState.Text.EndsWith(": Connected") And partner.lblConnectionState.Text.EndsWith(": Connected"))
            Assert.True(Frm.xmpp.Authenticated And partner.xmpp.Authenticated)
            Threading.Thread.Sleep(300)
            work(partner)
        Finally
            ' The Finally closes both XMPP sessions, disposes the partner and main window and
            ' stops the listener even when work fails.
            Frm.xmpp.Close() : partner.xmpp.Close()
            partner.Dispose() : main.Dispose() : web.Stop()
        End Try
    End Sub

    ''' <summary>Sends sale S-1 online to bsytest2 (Sharma Traders); work gets the partner's window and its selected inbox row.</summary>
    Private Sub SendToPartner(work As Action(Of ElmeTro.FrmBusy, ListViewItem))
        Online(Sub(partner)
            ' Fills this window's sales outbox from the books before one row is chosen.
            Assert.True(CallForm("LoadInvoice", "", "", ""))
            Application.DoEvents()
            Dim sent As ListViewItem = Frm.LvSalesOutBox.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Sharma Traders")
            ' The outbox's parent is cast to TabPage, so the list must sit directly on a tab;
            ' selecting that tab and row is what ShowInvoice and PostSales act on.
            Frm.TabControl1.SelectedTab = CType(Frm.LvSalesOutBox.Parent, TabPage)
            sent.Selected = True
            CallForm("ShowInvoice", Frm.LvSalesOutBox, False, False)
            ' Posting with "Remote" sends the voucher to the partner over XMPP, and the sent row
            ' turns LimeGreen.
            CallForm("PostSales", "Remote", False)
            Assert.Equal(Drawing.Color.LimeGreen, sent.BackColor)
            ' The row may be filled on the XMPP thread (the list has no handle yet): wait for all its columns.
            WaitFor(Function() partner.LvVoucherInbox.Items.Count > 0 AndAlso partner.LvVoucherInbox.Items(0).SubItems.Count = partner.LvVoucherInbox.Columns.Count)
            Dim row As ListViewItem = partner.LvVoucherInbox.Items(0)
            Assert.Equal("Demo Traders", row.SubItems(1).Text)
            Assert.Equal("Purchase", row.SubItems(2).Text)
            ' The books mark the voucher as sent.
            Assert.StartsWith("***Two phones", CStr(Pull("VchOtherInfo", "Narration1", " where Narration1 like '***%'").Rows(0)(0)))
            ' The partner's inbox tab and row are selected before work, since its handlers act on
            ' the selected item.
            partner.TabControl1.SelectedTab = CType(partner.LvVoucherInbox.Parent, TabPage)
            row.Selected = True
            work(partner, row)
        End Sub)
    End Sub

    <Fact>
    Public Sub StatementAskedFromTheTreeReachesThePartnerForThePeriod()
        Online(Sub(partner)
            ' The partner's node shows its presence; its Tag keeps the plain name. The menu opens the panel only
            ' while some Tally window is open.
            Dim window As ElmeTro.MainMDIForm = Global.ElmeTro.My.MyProject.Forms.MainMDIForm ' its tree is the shared one from here on
            ' Node keys follow company#partner under the company key; the text adds a presence
            ' line, so the plain name is kept in Tag.
            Dim node As TreeNode = ElmeTro.MainMDIForm.TvCompany.Nodes.Add("bsytest1", "Demo Traders").Nodes.Add("bsytest1#bsytest2", "Sharma Traders" & Environment.NewLine & " (Online)")
            node.Tag = "Sharma Traders"
            ElmeTro.MainMDIForm.TvCompany.SelectedNode = node
            ' DtOnlineCompany gets its column once; adding the user ID marks this company as
            ' online.
            If ElmeTro.ObjConMod.DtOnlineCompany.Columns.Count = 0 Then ElmeTro.ObjConMod.DtOnlineCompany.Columns.Add("UserID")
            ElmeTro.ObjConMod.DtOnlineCompany.Rows.Add("bsytest1")
            ' Company windows are named by company ID and tagged with their software, as the main
            ' window names the ones it opens.
            Frm.Name = "bsytest1" : Frm.Tag = "Busy"
            ' A Tally window is open only while the menu handler runs and is disposed right after.
            Using tally As New ElmeTro.FrmTally()
                tally.Show()
                ' The private menu handler is invoked on the shared main window with no sender.
                GetType(ElmeTro.MainMDIForm).GetMethod("StatementRequestToolStripMenuItem1_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(window, {Nothing, EventArgs.Empty})
            End Using
            ' The handler fills the ledger box from the selected node's Tag, not its two-line
            ' text.
            Assert.Equal("Sharma Traders", Frm.cmbLedgerName.Text)
            ' India's short date, as the program reads it (LANG=en_IN.UTF-8).
            Frm.txtFrmLedgerDate.Text = "01-04-2026" : Frm.txtToLedgerDate.Text = "15-12-2026"
            ' The send shows "Sent Successfully" in a message box, which MessageOf closes and
            ' returns.
            Assert.Equal("Sent Successfully", MessageOf(Sub() CallForm("BtSendStatement_Click", Frm.BtSendStatement, EventArgs.Empty)))
            WaitFor(Function() partner.LvNotification.Items.Count > 0)
            ' The dd-MM-yyyy dates travel as yyyyMMdd, so 01-04-2026 to 15-12-2026 becomes
            ' "20260401->20261215".
            Assert.Contains(partner.LvNotification.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem)(), Function(s) s.Text = "20260401->20261215")
        End Sub)
    End Sub

    <Fact>
    Public Sub SalesVoucherSentOnlineArrivesInThePartnersInbox()
        SendToPartner(Sub(partner, row)
            ' Rejecting it takes it out of the inbox and of the inbox file.
            Dim inbox As String = Path.Combine(Folder, ElmeTro.ObjConMod.FileNameEncode("bsytest2") & "VoucherInbox.txt")
            Assert.True(File.ReadAllText(inbox).Length > 0)
            Assert.Equal(1, partner.LvVoucherInbox.SelectedItems.Count)
            ' ShowVoucherInbox with "Del" drops the selected row and rewrites the file without it.
            GetType(ElmeTro.FrmBusy).GetMethod("ShowVoucherInbox", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(partner, {"Del"})
            Assert.Equal(0, partner.LvVoucherInbox.Items.Count)
            Assert.Equal("", File.ReadAllText(inbox))
        End Sub)
    End Sub

    <Fact>
    Public Sub ReceivedSalesApprovedInTheWindowIsAPurchaseInTheBooks()
        SendToPartner(Sub(partner, row)
            ' F2 on the inbox row approves it.
            Assert.Equal("", MessageOf(Sub() Raise(partner.LvVoucherInbox, "OnKeyDown", New KeyEventArgs(Keys.F2))))
            Assert.Equal("Posted Successfully.", partner.Label2.Text)
            Assert.Equal(0, partner.LvVoucherInbox.Items.Count)
            ' Sale S-1 (20000 + 3600 tax) is a purchase from Demo Traders in the books.
            Assert.Equal("23600", Pull("Tran1", "Value1", " where VchType=2").Rows(0)(0))
            Assert.Equal("23600.00", partner.GetBalance("Demo Traders"))
        End Sub)
    End Sub
    ''' <summary>Runs work; a message box it shows is closed at once and its text returned ("" if none).</summary>
    Private Shared Function MessageOf(work As Action) As String
        Dim shown As String = ""
        ' A Forms Timer ticks on the UI thread, and a modal message box pumps messages, so the
        ' tick runs while the box is open.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   ' Matched by type name and read through the private msgbox_text
                                   ' field of that form; if several boxes open, the last one read
                                   ' wins.
                                   If f.GetType().Name = "MessageBoxForm" Then
                                       shown = CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f))
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            work()
        Finally
            ' Stopped in Finally so the timer never outlives work, even when work throws.
            t.Stop()
        End Try
        Return shown
    End Function

    <Fact>
    Public Sub ZedLoginThenImeiCheckAgainstTheSalesService()
        ' SqlConn is shared program state; it is pointed at a file in this test's folder only when
        ' no earlier test left it open.
        If ElmeTro.ObjConMod.SqlConn.State <> ConnectionState.Open Then
            ElmeTro.ObjConMod.SqlConn.ConnectionString = "Data Source=" & Path.Combine(Folder, "ElmeTro.db")
            ElmeTro.ObjConMod.SqlConn.Open()
        End If
        ElmeTro.MainModule.OpenLocalDatabase()
        ' The port is picked before the service is started, so the first checks run with nothing
        ' listening there.
        Dim port As Integer = FreePort()
        Frm.Show()
        Frm.txtZedSalesUerID.Text = "zenbenor01" : Frm.txtZedSalesPWD.Text = "zen123" : Frm.txtZedSaleCode.Text = "RDS001"
        ' No service there: the window asks to check the internet.
        Frm.PnlZedSalesLogin.Tag = "http://127.0.0.1:" & port & "/api/User/"
        Assert.Equal("Please check internet.", MessageOf(Sub() Raise(Frm.BtZedZenbenor, "OnClick", EventArgs.Empty)))
        ' Nor can the outbox check its serials: they are listed as not valid, not left unchecked.
        Frm.txtVDateSales.Text = "14-12-2026" : Frm.lblItemDescSalesOutbox.Text = "356000000000009,"
        CallForm("ListViewSalesOutBoxZedSales", "Phone", "1", "RDS001", "RDS002", "", "", "S-1")
        Assert.Equal("Unknown", Frm.LvZedSalesOutbox.Items(0).SubItems(6).Text)
        ' Using disposes the process handle, and the Finally kills the service even if an
        ' assertion fails.
        Using sales As Process = StartSales(port)
            Try
                Frm.txtZedSalesPWD.Text = "wrong"
                ' A wrong password shows no message box and leaves the login panel open.
                Assert.Equal("", MessageOf(Sub() Raise(Frm.BtZedZenbenor, "OnClick", EventArgs.Empty)))
                Assert.True(Frm.PnlZedSalesLogin.Visible)
                Frm.txtZedSalesPWD.Text = "zen123"
                ' The right password closes the panel, and the login's service is used for the
                ' IMEI check below.
                Assert.Equal("", MessageOf(Sub() Raise(Frm.BtZedZenbenor, "OnClick", EventArgs.Empty)))
                Assert.False(Frm.PnlZedSalesLogin.Visible)
                ' The IMEI check asks the service the login named.
                Frm.PnlZedReport.Visible = True
                Frm.txtImeiNosVerify.Text = "356000000000009"
                Assert.Equal("", MessageOf(Sub() Raise(Frm.Button28, "OnClick", EventArgs.Empty)))
                ' Row 1 of the grid carries the serial in column 1 and the code "RDS002" in column
                ' 3.
                Assert.Equal("356000000000009", Frm.gvZedItemDetail.Cell(1, 1).Text)
                Assert.Equal("RDS002", Frm.gvZedItemDetail.Cell(1, 3).Text)
            Finally
                sales.Kill()
            End Try
        End Using
    End Sub
    Private Shared Function FreePort() As Integer
        ' Port 0 makes the system choose a free port, which is read back and released at once for
        ' the service to bind.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0) : probe.Start()
        FreePort = CType(probe.LocalEndpoint, Net.IPEndPoint).Port : probe.Stop()
    End Function

    ''' <summary>The sales-service stand-in (Zed and IMEI trust service) on the port, with fresh seed data.</summary>
    Private Function StartSales(port As Integer) As Process
        ' Climbs five folders from the test binaries to the built service under the repository's
        ' stubs folder.
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/SalesApi/bin/Debug/net48/SalesApi.exe")
        ' The service gets a JSON data file in this test's folder and the port; its output is
        ' redirected so the test can read it.
        StartSales = Process.Start(New ProcessStartInfo("mono", """" & exe & """ """ & Path.Combine(Folder, "sales.json") & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the service writes its first line, so no request is sent before it is
        ' ready.
        StartSales.StandardOutput.ReadLine()
    End Function

    <Fact>
    Public Sub ImeiTrustServiceChecksBoxesAndTakesASale()
        Dim port As Integer = FreePort()
        Dim url As String = "http://127.0.0.1:" & port & "/trust/"
        ' With nothing listening, CheckIMEI returns "FAILED" rather than throwing.
        Assert.Equal("FAILED", ElmeTro.ObjConMod.CheckIMEI("356000000000001", url))
        Using sales As Process = StartSales(port)
            Try
                Assert.Contains("""available"":""Y""", ElmeTro.ObjConMod.CheckIMEI("356000000000001", url))
                ' A box code returns its serials as one comma-joined list.
                Assert.Contains("356000000000001,356000000000002,356000000000003", ElmeTro.ObjConMod.GetBoxIMEI("BOX1", url))
                Dim sent As String = ""
                ' SaveIMEIinvoice takes serials separated by "||", sends them comma-joined in a
                ' "submitsale" request, and hands that request back through sent.
                Assert.Contains("OK", ElmeTro.ObjConMod.SaveIMEIinvoice("356000000000001||356000000000002", url, "20261214", "Sharma Traders", "S-9", sent))
                Assert.StartsWith("{""reqtype"":""submitsale"",""imei"":""356000000000001,356000000000002""", sent)
                ' A sold serial is then reported as not available.
                Assert.Contains("""available"":""N""", ElmeTro.ObjConMod.CheckIMEI("356000000000002", url))
            Finally
                sales.Kill()
            End Try
        End Using
    End Sub
End Class
