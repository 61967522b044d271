Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports Xunit

''' <summary>Jobs of the Tally company window (FrmTally) that need no Tally, and the rules they rest on.</summary>
Public Class TallyTests
    Implements IClassFixture(Of ApiFixture)

    ''' <summary>
    ''' Both ids are registered as partners through the fixture in the constructor, so messages from
    ''' Partner count as partner traffic and any other sender does not.
    ''' </summary>
    Private Const Me1 As String = "tltest01", Partner As String = "tltest02"
    ''' <summary>
    ''' xUnit builds a new TallyTests for every test, so each test gets its own form while the
    ''' ApiFixture is shared.
    ''' </summary>
    Private ReadOnly frm As ElmeTro.FrmTally

    ''' <summary>
    ''' Order matters: the API URL and local database are set before the partner is added and the
    ''' form is built, and the registry key is created so that OpenSubKey in the days test returns a
    ''' key.
    ''' </summary>
    Public Sub New(ByVal api As ApiFixture)
        ElmeTro.ObjConMod.ApiUrl = api.Url
        ElmeTro.MainModule.OpenLocalDatabase()
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(ElmeTro.MainModule._RegPath).Close()
        ApiFixture.AddPartner(Me1, Partner, "Test Partner")
        ' The inbox file is deleted so that msgids stored by an earlier test don't make the first
        ' delivery count as a duplicate.
        File.Delete(Path.Combine(ElmeTro.ObjConMod.LocalFolder, ElmeTro.ObjConMod.FileNameEncode(Me1) & "VoucherInbox.txt"))
        frm = New ElmeTro.FrmTally()
        frm.txtUserID.Text = Me1 : frm.txtIpAdd.Text = "127.0.0.1" : frm.txtPort.Text = "9" : frm.CmbCompany.Text = "Test Co"
    End Sub

    ''' <summary>
    ''' Calls a public or private instance method by name; a missing name fails with
    ''' NullReferenceException, and exceptions thrown inside the method arrive wrapped in
    ''' TargetInvocationException.
    ''' </summary>
    Private Shared Function Run(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    ''' <summary>A message from the partner, encrypted with the window's key as partners send it.</summary>
    Private Sub Receive(ByVal json As String, Optional ByVal from As String = Partner)
        ' The body is encrypted with the same key string that the test reads and writes files
        ' with.
        Dim msg As New agsXMPP.protocol.client.Message(New Jid(Me1 & "@localhost"), MessageType.chat, ElmeTro.ObjConMod.EncryptWithKey(json, "YOUR_ENCRYPTION_KEY"))
        msg.From = New Jid(from & "@localhost/x")
        ' Each stanza gets a new Id, so a repeat delivery can be recognised only by the msgid
        ' inside the JSON body.
        msg.Id = Guid.NewGuid().ToString("N")
        ' ManageMessage is given a Nothing sender, as the handler never sees one in these tests.
        Run(frm, "ManageMessage", Nothing, msg)
    End Sub

    <Fact>
    Public Sub PartnersPaymentArrivesAsReceiptInTheInboxAndItsFileOnce()
        ' The partner sends a Payment; from this side it must be booked as a Receipt.
        Dim json As String = "{""msgid"":""m1"",""vtype"":""Payment"",""vdate"":""20240510"",""amount"":""500"",""currency"":""INR"",""eledger"":""Cash"",""parent"":""Sundry Creditors"",""transby"":""Cash"",""chno"":"""",""chdate"":"""",""narration"":""Paid"",""fromuser"":""" & Partner & """}"
        Receive(json)
        Receive(json)
        ' The second, identical delivery adds no row.
        Assert.Equal(1, frm.LvVoucherInbox.Items.Count)
        Assert.Contains(frm.LvVoucherInbox.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem)(), Function(s) s.Text = "Receipt")
        ' Blank lines are skipped so that a trailing newline does not count as an entry.
        Dim lines = File.ReadAllLines(Path.Combine(ElmeTro.ObjConMod.LocalFolder, ElmeTro.ObjConMod.FileNameEncode(Me1) & "VoucherInbox.txt")).Where(Function(l) l <> "").ToArray()
        Assert.Single(lines)
        ' Each stored line begins with the encrypted msgid followed by a comma.
        Assert.StartsWith(ElmeTro.ObjConMod.EncryptWithKey("m1", "YOUR_ENCRYPTION_KEY") & ",", lines(0))
        ' A voucher whose id begins another's is a voucher of its own.
        Receive(json.Replace("""m1""", """m"""))
        ' "m" is a prefix of "m1" yet still counts as new, so the duplicate check compares whole
        ' ids.
        Assert.Equal(2, frm.LvVoucherInbox.Items.Count)
    End Sub

    <Fact>
    Public Sub StatementRequestBecomesANotificationFromPartnersOnly()
        Receive("{""msgid"":""s1"",""vtype"":""statementreq"",""fromdate"":""20240401"",""todate"":""20240430"",""fromuser"":""" & Partner & """}")
        ' Pumps pending window messages before the list is checked.
        Application.DoEvents()
        Assert.Contains(frm.LvNotification.Items.Cast(Of ListViewItem)(), Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Any(Function(s) s.Text = "Statement Request"))
        Dim count As Integer = frm.LvNotification.Items.Count
        ' Only the stanza sender changes, while the body's fromuser stays Partner, so the partner
        ' check goes by the stanza's From.
        Receive("{""msgid"":""s2"",""vtype"":""statementreq"",""fromdate"":""20240401"",""todate"":""20240430"",""fromuser"":""" & Partner & """}", "tlnobody")
        Application.DoEvents()
        Assert.Equal(count, frm.LvNotification.Items.Count)
        ' A stored partner request does not stop the rest from loading again.
        File.WriteAllText(Path.Combine(ElmeTro.ObjConMod.LocalFolder, ElmeTro.ObjConMod.FileNameEncode(Me1) & "notification.txt"),
                          ElmeTro.ObjConMod.EncryptWithKey("20240510101010123øfrndrequestø" & Partner & "øAdd ElmeTro Partner RequestøPartner Co", "YOUR_ENCRYPTION_KEY") & vbCrLf &
                          ElmeTro.ObjConMod.EncryptWithKey("20240511101010123østatementreqø" & Partner & "øStatement Requestø20240401ø20240430øTest Partner", "YOUR_ENCRYPTION_KEY"))
        ' The list is cleared so that the count reflects only what the reload reads from the file
        ' written above.
        frm.LvNotification.Items.Clear()
        Run(frm, "LoadNotifications")
        Assert.Equal(2, frm.LvNotification.Items.Count)
    End Sub

    <Fact>
    Public Sub PartnersPresenceMarksItsTreeNode()
        Dim main As New ElmeTro.MainMDIForm()
        ' The node key is the user id, "#", then the partner id; Tag holds the plain name that the
        ' text falls back to.
        Dim node As New TreeNode("Test Partner") With {.Name = Me1 & "#" & Partner, .Tag = "Test Partner"}
        ' TvCompany is reached through the class, so the node is added to the tree the presence
        ' handler searches.
        ElmeTro.MainMDIForm.TvCompany.Nodes.Add(node)
        Dim pres As New Presence(ShowType.chat, "Online") With {.From = New Jid(Partner & "@localhost/x"), .To = New Jid(Me1 & "@localhost")}
        frm.xmpp_Onpresence(Nothing, pres)
        ' An available presence appends a new line and the status in brackets.
        Assert.Equal("Test Partner" & Environment.NewLine & " (Online)", node.Text)
        pres.Type = PresenceType.unavailable
        frm.xmpp_Onpresence(Nothing, pres)
        ' An unavailable presence restores the node text from its Tag.
        Assert.Equal("Test Partner", node.Text)
        main.Dispose()
    End Sub

    <Fact>
    Public Sub DaysFieldsTakeDigitsOnlyAndAreKeptInTheRegistry()
        ' ChrW(8) is backspace, which must pass through alongside digits.
        Dim letter As New KeyPressEventArgs("a"c), digit As New KeyPressEventArgs("5"c), back As New KeyPressEventArgs(ChrW(8))
        For Each e As KeyPressEventArgs In {letter, digit, back}
            ' One handler serves the days fields and reads the field from its sender.
            Run(frm, "txtVoucherDays_KeyPress", frm.txtSalesVoucherDays, e)
        Next
        Assert.True(letter.Handled)
        Assert.False(digit.Handled)
        Assert.False(back.Handled)
        frm.txtSalesVoucherDays.Text = "12" : frm.txtPaymentVoucherDays.Text = "3"
        ' The same LostFocus handler saves each field under the user id plus a field-specific
        ' suffix, svdays or pvdays.
        Run(frm, "txtVoucherDays_LostFocus", frm.txtSalesVoucherDays, EventArgs.Empty)
        Run(frm, "txtVoucherDays_LostFocus", frm.txtPaymentVoucherDays, EventArgs.Empty)
        Dim key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(ElmeTro.MainModule._RegPath)
        Assert.Equal("12", CStr(key.GetValue(Me1 & "svdays")))
        Assert.Equal("3", CStr(key.GetValue(Me1 & "pvdays")))
    End Sub

    <Fact>
    Public Sub PaymentVouchersFromTallyEndInTheRefusalMessage()
        ' Nothing answers at the address and port set in the constructor, so the load ends in the
        ' message asking for Tally and the company to be open.
        Run(frm, "LoadLedgerThread", "")
        Assert.StartsWith("Tally and Selected Company should be open", frm.Label2.Text)
    End Sub

    <Fact>
    Public Sub CompanyWithoutAPortSaysWhyItDoesNotLoad()
        frm.txtPort.Text = ""
        Run(frm, "LoadCompany")
        ' An empty port fails VB's conversion to Integer, and the label shows that error text.
        Assert.Contains("Integer", frm.Label2.Text)
    End Sub

    <Fact>
    Public Sub ProofImageOfAnInboxLineIsShown()
        ' A random suffix keeps parallel or repeated runs from sharing the image file.
        Dim img As String = Path.Combine(Path.GetTempPath(), "tlproof" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".png")
        Using bmp As New Drawing.Bitmap(40, 20) : bmp.Save(img, Drawing.Imaging.ImageFormat.Png) : End Using
        Run(frm, "ListViewPostItem", "Travel", "120", "Expenses", "Cash", "", "", img)
        ' Reading Handle creates the controls' window handles without showing the form, which the
        ' double-click and any marshalled calls need.
        Dim created As IntPtr = frm.LvVoucherDetailInbox.Handle, shown As IntPtr = frm.picProof.Handle
        ' Continuations posted to this context run on this thread when DoEvents pumps messages.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        frm.LvVoucherDetailInbox.Items(0).Selected = True
        Run(frm, "LvVoucherDetailInbox_DoubleClick", frm.LvVoucherDetailInbox, EventArgs.Empty)
        ' The ledger name is filled at once, while the image loads asynchronously.
        Assert.Equal("Travel", frm.cmbExpInboxLedgerName.Text)
        Dim until As Date = Now.AddSeconds(10)
        ' Polls for up to 10 seconds, pumping messages every 50 ms.
        Do While frm.picProof.Image Is Nothing AndAlso Now < until
            Application.DoEvents() : Threading.Thread.Sleep(50)
        Loop
        Assert.NotNull(frm.picProof.Image)
        ' Tag keeps only the file name, not the full path.
        Assert.Equal(Path.GetFileName(img), CStr(frm.picProof.Tag))
    End Sub

    <Fact>
    Public Sub ZedSalesLoginThenImeiCheckAgainstTheSalesService()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "tlsales" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim probe As New TcpListener(IPAddress.Loopback, 0) : probe.Start()
        ' Port 0 lets the OS pick a free port; the probe is stopped so the stub can bind it.
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port : probe.Stop()
        Dim exe As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/SalesApi/bin/Debug/net48/SalesApi.exe"))
        ' The stub gets its data file and port as arguments; stdout is redirected so readiness can
        ' be read.
        Dim info As New ProcessStartInfo("mono", """" & exe & """ """ & Path.Combine(folder, "sales.json") & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' With no service the outbox lists its serials as not valid, not unchecked.
        frm.PnlZedSalesLogin.Tag = "http://127.0.0.1:" & port & "/api/User/"
        frm.txtVDateSales.Text = "14-12-2026" : frm.lblItemDescSalesOutbox.Text = "356000000000001,"
        Run(frm, "ListViewSalesOutBoxZedSales", "Phone", "1", "RDS001", "RDS002", "", "", "S-1")
        ' Column 6 holds the check result for the serial.
        Assert.Equal("Unknown", frm.LvZedSalesOutbox.Items(0).SubItems(6).Text)
        Using sales As Process = Process.Start(info)
            ' Blocks until the stub prints its first line, taken as the sign it is listening.
            sales.StandardOutput.ReadLine()
            Try
                frm.txtZedSalesUerID.Text = "zenbenor01" : frm.txtZedSalesPWD.Text = "wrong" : frm.txtZedSaleCode.Text = "RDS001"
                Run(frm, "BtZedZenbenor_Click", frm.BtZedZenbenor, EventArgs.Empty)
                ' A wrong password must leave the logo untagged as Registered.
                Assert.NotEqual("Registered", CStr(frm.PicLogoZenbenor.Tag))
                frm.txtZedSalesPWD.Text = "zen123"
                Run(frm, "BtZedZenbenor_Click", frm.BtZedZenbenor, EventArgs.Empty)
                Assert.Equal("Registered", CStr(frm.PicLogoZenbenor.Tag))
                frm.txtImeiNosVerify.Text = "356000000000001"
                Run(frm, "Button28_Click", frm.Button28, EventArgs.Empty)
                ' The checked IMEI appears in the first data cell of the grid.
                Assert.Equal("356000000000001", frm.gvZedItemDetail.Cell(1, 1).Text)
            Finally
                ' Kill runs even when an assertion fails, so no stub process outlives the test.
                sales.Kill()
            End Try
        End Using
    End Sub
End Class
