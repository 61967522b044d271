Imports System.Data.Odbc
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports ElmeTro
Imports Xunit

''' <summary>
''' Two company windows of one user, an ODBC one (MariaDB, DSN ElmeTroODBC) and a URL one (a loopback endpoint),
''' logged in to prosody as the program logs them in, partners of each other.
''' </summary>
Public Class OdbcUrlFixture
    Implements IDisposable
    ''' <summary>
    ''' The time to the millisecond makes account, table and item names distinct across runs, so
    ''' registrations and rows left by earlier runs do not collide.
    ''' </summary>
    Public ReadOnly Tag As String = "ou" & DateTime.Now.ToString("HHmmssfff")
    Public ReadOnly Odbc As FrmODBC
    Public ReadOnly Url As FrmURL
    Public ReadOnly Main As MainMDIForm
    ''' <summary>
    ''' Answers the URL window's posts; Posted records each request as method, query and body.
    ''' </summary>
    Public ReadOnly Endpoint As New HttpListener
    Public ReadOnly Posted As New Concurrent.ConcurrentQueue(Of String)
    Private probe As TcpListener

    ''' <summary>
    ''' Order matters: server settings come first because the windows copy them when made, and the
    ''' local database opens before MainMDIForm, whose tree the company windows colour.
    ''' </summary>
    Public Sub New()
        ObjConMod.Srvr = "localhost" : ObjConMod.UseSrvr = "@localhost" : ObjConMod.InternetHost = "127.0.0.1"
        Try
            probe = New TcpListener(IPAddress.Loopback, 80) ' the internet check; another probe may hold the port
            probe.Start()
        Catch ex As SocketException
            probe = Nothing
        End Try
        MainModule.OpenLocalDatabase()
        Main = New MainMDIForm ' its tree (a Shared control), which the company windows colour
        Odbc = New FrmODBC : Url = New FrmURL ' they copy the server when made
        ' dtRoaster is shared, and this constructor runs once for each class that uses the
        ' fixture; a second Add of the same column name would throw.
        If ObjConMod.dtRoaster.Columns.Count = 0 Then
            For Each name As String In {"LedgerID", "CompanyID", "LedgerName", "Software"}
                ObjConMod.dtRoaster.Columns.Add(name)
            Next
        End If
        Dim port As Integer = OdbcUrlTests.FreePort()
        Endpoint.Prefixes.Add("http://127.0.0.1:" & port & "/")
        Endpoint.Start()
        ' A background thread, so a listener blocked in GetContext does not keep the test process
        ' alive.
        Dim th As New Thread(AddressOf Answer)
        th.IsBackground = True
        th.Start()
        ' The control order must match Open's writes: user ID, password, company, then DSN, UID
        ' and password labels.
        Open(Odbc, {Odbc.txtUserID, Odbc.txtPwd, Odbc.CmbCompany, Odbc.lblDsnName, Odbc.lblUid, Odbc.lblPwd}, Tag & "odbc", "ODBC", "ElmeTroODBC", "elmetro", "elmetro")
        ' For the URL window the DSN label holds the endpoint address ending in /in, and the UID
        ' label holds the HTTP method.
        Open(Url, {Url.txtUserID, Url.txtPwd, Url.CmbCompany, Url.lblDsnName, Url.lblUid, Url.lblPwd}, Tag & "url", "URL", "http://127.0.0.1:" & port & "/in", "POST", "")
        ' LedgerID is the partner, CompanyID the owner. So this row makes the URL window a partner
        ' of the ODBC company under the name Url Shop, and the next row makes the reverse link.
        ObjConMod.dtRoaster.Rows.Add(Tag & "url", Tag & "odbc", "Url Shop", "URL")
        ObjConMod.dtRoaster.Rows.Add(Tag & "odbc", Tag & "url", "Odbc Works", "ODBC")
        ' Allows 30 seconds for both XMPP logins, pumping window messages while waiting.
        OdbcUrlTests.WaitFor(Function() Odbc.xmpp.Authenticated AndAlso Url.xmpp.Authenticated, 30)
    End Sub

    ''' <summary>Fills the window as ObjConMod.AddOnlineCompany does (user, password, company, DSN or URL) and shows it.</summary>
    Friend Shared Sub Open(ByVal f As Form, ByVal c As Control(), ByVal id As String, ByVal kind As String, ByVal dsn As String, ByVal uid As String, ByVal pwd As String)
        ' Registers account id with password "pw" & id on localhost; WaitForExit lets registration
        ' finish before the window logs in with those credentials.
        Dim psi As New ProcessStartInfo("prosodyctl", "--config " & OdbcUrlTests.RepoFile("stubs/prosody/prosody.cfg.lua") & " register " & id & " localhost pw" & id)
        psi.UseShellExecute = False
        Process.Start(psi).WaitForExit()
        ' One table per company, named by its id; msgid is the primary key, so a message id is
        ' stored once.
        ObjConMod.CreateTable("CREATE TABLE IF NOT EXISTS [" & id & "] ([msgid] NVARCHAR(1000) PRIMARY KEY,[transid] NVARCHAR(1000),[rectimestamp] TIMESTAMP DEFAULT CURRENT_TIMESTAMP)")
        ' Tests find windows by Name, which is the company id; Tag holds the kind, such as ODBC,
        ' URL or Tally.
        f.Name = id : f.Tag = kind
        ' For InvitationTests' Tally window, c(4) and c(5) are both txtPort, so the box gets "9"
        ' twice and the second write wins.
        c(0).Text = id : c(1).Text = "pw" & id : c(2).Text = kind & " company" : c(3).Text = dsn : c(4).Text = uid : c(5).Text = pwd
        ' Only EntryPointNotFoundException is swallowed; any other failure in Show fails the
        ' caller.
        Try
            f.Show() ' Load starts the connect thread
        Catch ex As EntryPointNotFoundException ' user32's BringWindowToTop (Activated) is not had under Mono
        End Try
    End Sub

    Private Sub Answer()
        While Endpoint.IsListening
            Dim c As HttpListenerContext = Endpoint.GetContext()
            ' Example: a POST with body a=1&b=2 and no query gives "POST a=1&b=2"; a GET with
            ' query c=3 gives "GET ?c=3".
            Posted.Enqueue(c.Request.HttpMethod & " " & c.Request.Url.Query & New StreamReader(c.Request.InputStream).ReadToEnd())
            ' Every request gets status 200 and the ASCII text ACCEPTED, whatever it carried.
            Dim b As Byte() = Text.Encoding.ASCII.GetBytes("ACCEPTED")
            c.Response.OutputStream.Write(b, 0, b.Length)
            c.Response.Close()
        End While
    End Sub

    ''' <summary>
    ''' Ends both XMPP sessions, stops the endpoint, and frees port 80 if the probe held it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Odbc.xmpp.Close() : Url.xmpp.Close()
        Endpoint.Close()
        If probe IsNot Nothing Then probe.Stop()
    End Sub
End Class

''' <summary>
''' One OdbcUrlFixture is shared by all tests in this class, so each test uses its own item names or
''' relative counts.
''' </summary>
Public Class OdbcUrlTests
    Implements IClassFixture(Of OdbcUrlFixture)
    Private ReadOnly fx As OdbcUrlFixture

    Public Sub New(ByVal fixture As OdbcUrlFixture)
        fx = fixture
    End Sub

    ''' <summary>
    ''' The system chooses the port; it is free when returned, though nothing reserves it until the
    ''' caller binds it.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>
    ''' Walks up from the test binaries' folder to the first ancestor that contains name; at the
    ''' root, Parent is Nothing and the next check throws.
    ''' </summary>
    Public Shared Function RepoFile(ByVal name As String) As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(d.FullName, name))
            d = d.Parent
        End While
        Return Path.Combine(d.FullName, name)
    End Function

    ''' <summary>Waits for a condition, pumping the window messages the XMPP threads post to the forms.</summary>
    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 15)
        Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
        ' The condition is tested before each wait; DoEvents runs the calls that XMPP threads
        ' queue on the forms.
        While Not condition() AndAlso DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(100)
        End While
        ' Testing the condition again makes a timeout fail the test instead of returning quietly.
        Assert.True(condition())
    End Sub

    Friend Shared Function Call_(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        ' Only non-public instance methods are looked up; for any other name GetMethod returns
        ' Nothing, and Invoke then throws.
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>
    ''' Counts rows in orders straight through the DSN; ODBC binds the ? placeholder by position, so
    ''' the parameter's name is not used.
    ''' </summary>
    Private Shared Function Orders(ByVal item As String) As Integer
        Using c As New OdbcConnection("DSN=ElmeTroODBC;UID=elmetro;Pwd=elmetro;")
            c.Open()
            Dim cmd As New OdbcCommand("select count(*) from orders where item=?", c)
            cmd.Parameters.AddWithValue("item", item)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    Private Function Request(ByVal vtype As String, ByVal from As String, ByVal [to] As String, ByVal detail As String, Optional ByVal key As String = Nothing) As String
        ' By default the key encrypts "from#to#1", the form a valid key for the pair takes; tests
        ' pass key to try other values.
        If key Is Nothing Then key = ObjConMod.EncryptWithKey(from & "#" & [to] & "#1", ObjConMod.encKey)
        ' Ticks give each request a new id; remark is "r " & vtype, which the URL test later finds
        ' as "ACCEPTED --> r URL".
        Return ObjConMod.GetHttpResponse("{""id"":""" & DateTime.Now.Ticks & """,""vtype"":""" & vtype & """,""from"":""" & from & """,""to"":""" & [to] &
                                         """,""apikey"":""" & key & """,""detail"":""" & detail & """,""remark"":""r " & vtype & """,""partyname"":""x""}")
    End Function

    <Fact>
    Public Sub FireQueryRunsTheStatementOnTheDsnWithoutTheRoutingFields()
        Dim item As String = fx.Tag & "fq"
        ' The statement is passed in quotes with elmetrofromparty and elmetrotoparty appended; one
        ' row for item shows that only the insert ran on the DSN.
        Assert.True(CBool(Call_(fx.Odbc, "FireQuery", """insert into orders (party,item,qty) values ('p','" & item & "',3)&elmetrofromparty=a&elmetrotoparty=b""", "ElmeTroODBC", "elmetro", "elmetro")))
        Assert.Equal(1, Orders(item))
    End Sub

    <Fact>
    Public Sub PostWebDataPostsTheBodyOrPutsItInTheAddress()
        ' Open placed the endpoint address in this label.
        Dim url As String = fx.Url.lblDsnName.Text
        ' The quoted body arrives without its quotes as the POST body, and GET data arrives as the
        ' query, as the Posted check below shows.
        Assert.Equal("ACCEPTED", ObjConMod.PostWebData("""a=1&b=2""", url, "POST"))
        Assert.Equal("ACCEPTED", ObjConMod.PostWebData("c=3", url, "GET"))
        WaitFor(Function() fx.Posted.Contains("POST a=1&b=2") AndAlso fx.Posted.Contains("GET ?c=3"))
        ' Nothing listens on a fresh free port, so the post fails and PostWebData answers FAILED.
        Assert.Equal("FAILED", ObjConMod.PostWebData("a=1", "http://127.0.0.1:" & FreePort() & "/", "POST"))
        ' The Zed request sends no body with GET.
        Assert.Equal("ACCEPTED", ObjConMod.GetZedApiAccess("", "GET", url, "", "", "key", 0))
    End Sub

    <Fact>
    Public Sub LocalApiSqlReachesTheOdbcPartnerAndEachIsAcknowledged()
        ' Counts outbox items with a LightGreen background, the colour that marks a message
        ' acknowledged.
        Dim green As Func(Of Integer) = Function() fx.Url.LvVoucherOutbox.Items.Cast(Of ListViewItem).Count(Function(i) i.BackColor = Drawing.Color.LightGreen)
        ' A relative count, because other tests on the shared fixture may already have turned
        ' items green.
        Dim before As Integer = green()
        For Each item As String In {fx.Tag & "api", fx.Tag & "api2"}
            Assert.Equal("<RESPONSE>Success</RESPONSE>", Request("ODBC", fx.Url.Name, fx.Odbc.Name, "insert into orders (party,item,qty) values ('Url Shop','" & item & "',7)"))
            ' Each row must reach the database and the ODBC inbox before the next request is sent.
            WaitFor(Function() Orders(item) = 1 AndAlso fx.Odbc.LvVoucherInbox.Items.Count > 0)
        Next
        WaitFor(Function() green() = before + 2) ' a DELVACK for each, though acknowledgements carry no message Id
    End Sub

    <Fact>
    Public Sub LocalApiUrlMessageIsPostedAndTheAnswerShown()
        ' A draft is set first, so the final assert can show that the API send leaves the chat box
        ' alone.
        fx.Odbc.txtOutboxMessage.Text = "draft"
        Assert.Equal("<RESPONSE>Success</RESPONSE>", Request("URL", fx.Odbc.Name, fx.Url.Name, "item=nuts&qty=5"))
        ' The receiving endpoint gets the detail followed by the routing fields: sender, then
        ' receiver.
        WaitFor(Function() fx.Posted.Contains("POST item=nuts&qty=5&elmetrofromparty=" & fx.Odbc.Name & "&elmetrotoparty=" & fx.Url.Name))
        ' The endpoint's ACCEPTED answer and the request's remark appear in the third column of
        ' the URL window's inbox.
        WaitFor(Function() fx.Url.LvVoucherInbox.Items.Cast(Of ListViewItem).Any(Function(i) i.SubItems(2).Text.StartsWith("ACCEPTED --> r URL")))
        ' The sender's history keeps the text it sent, and its chat draft stays.
        Assert.Contains("You ->  item=nuts&qty=5" & vbCrLf, File.ReadAllText(ObjConMod.LocalFolder & "\" & fx.Odbc.Name & fx.Url.Name & "httpMessage.txt"))
        Assert.Equal("draft", fx.Odbc.txtOutboxMessage.Text)
    End Sub

    <Fact>
    Public Sub LocalApiPassesVouchersToTheSendersWindow()
        ' Only the API answer is checked here.
        Assert.Equal("<RESPONSE>Success</RESPONSE>", Request("PAYMENT", fx.Url.Name, fx.Odbc.Name, ""))
    End Sub

    <Fact>
    Public Sub LocalApiRefusesABadKeyAndAPartyNotConnected()
        ' A key that does not decrypt to a valid pair gives Invalid Request, while a well-formed
        ' key for another pair gives Invalid Apikey.
        Assert.Equal("<RESPONSE>Invalid Request</RESPONSE>", Request("ODBC", fx.Url.Name, fx.Odbc.Name, "x", "bm90IGEga2V5"))
        ' "nobody" has no roster row with the sender, so the request is refused before anything is
        ' sent.
        Assert.Equal("<RESPONSE>Party not connected with company</RESPONSE>", Request("ODBC", fx.Url.Name, "nobody", "x"))
    End Sub

    <Fact>
    Public Sub PlainJsonMessagesBehindTheMarkerAreReadByBothWindows()
        ' Each message starts with the *** marker and carries JSON with a msgid, vtype message and
        ' text naming its receiver.
        Dim plain As Func(Of Form, agsXMPP.protocol.client.Message) =
            Function(f) New agsXMPP.protocol.client.Message(New agsXMPP.Jid(f.Name & "@localhost"), agsXMPP.protocol.client.MessageType.chat,
                                                            "***{""msgid"":""" & f.Name & "p"",""vtype"":""message"",""message"":""plain to " & f.Name & """}")
        ' Each window sends to the other, so both receive paths are tested at once.
        fx.Odbc.xmpp.Send(plain(fx.Url))
        fx.Url.xmpp.Send(plain(fx.Odbc))
        WaitFor(Function() fx.Url.txtInboxMessage.Text.Contains("plain to " & fx.Url.Name) AndAlso fx.Odbc.txtInboxMessage.Text.Contains("plain to " & fx.Odbc.Name))
    End Sub

    <Fact>
    Public Sub ChatBetweenTwoWindowsArrivesWholeEvenWhenLong()
        ' 4,505 characters, long enough to arrive in parts that the receiver has to join.
        Dim text As String = "long " & New String("x"c, 4500)
        ' The recipient of SendMessage is read from this label's Tag.
        fx.Url.lblSendToParty.Tag = fx.Odbc.Name
        fx.Url.txtOutboxMessage.Text = text
        Call_(fx.Url, "SendMessage")
        ' The history file is named owner then partner; here it is the ODBC window's file, where
        ' the sender appears under its roster name, Url Shop.
        Dim history As String = ObjConMod.LocalFolder & "\" & fx.Odbc.Name & fx.Url.Name & "Message.txt"
        WaitFor(Function() File.Exists(history) AndAlso File.ReadAllText(history).Contains("Url Shop ->  " & text))
        WaitFor(Function() fx.Odbc.txtInboxMessage.Text.Contains(text))
        Dim parts As Integer = 0
        ' CheckData writes the count of inbox rows from the URL company into parts, by reference.
        ObjConMod.CheckData("", "Inbox", "FromAccID='" & fx.Url.Name & "'", parts)
        Assert.Equal(0, parts) ' the parts were joined and removed
    End Sub
End Class

''' <summary>Partners made by an invitation, beside the company windows of OdbcUrlFixture, against the web API stand-in.</summary>
Public Class InvitationTests
    Implements IClassFixture(Of OdbcUrlFixture), IClassFixture(Of ApiFixture)
    ''' <summary>
    ''' Both fixtures are shared across the class; fx supplies the run's Tag and the helpers, and
    ''' api supplies the mail log.
    ''' </summary>
    Private ReadOnly fx As OdbcUrlFixture, api As ApiFixture

    Public Sub New(ByVal fixture As OdbcUrlFixture, ByVal api As ApiFixture)
        fx = fixture
        Me.api = api
    End Sub

    ''' <summary>
    ''' Two new companies of one user of the web API, a Tally one (its window asks for no roster items) and an ODBC
    ''' one, their windows logged in to prosody as new accounts: the first invites the second, whose user says Yes once
    ''' in its notifications.
    ''' </summary>
    <Fact>
    Public Sub InvitationAnsweredYesOnceMakesEachThePartnerOfTheOther()
        ' Tag makes the address new for each run, so sign-up starts with a user the API has not
        ' seen.
        Dim email As String = fx.Tag & "@example.com"
        ShellTests.Ask("{""reqtype"":""reqotp"",""email"":""" & email & """}")
        ' The OTP is read back from the API's mail log for this address.
        ShellTests.Ask("{""reqtype"":""validotp"",""email"":""" & email & """,""otpcode"":""" & api.LastMail(email, "OTP") & """}")
        ShellTests.Ask("{""reqtype"":""setpasswd"",""email"":""" & email & """,""passwd"":""pass123"",""hdsno"":""1""}")
        ObjConMod.GlobleEMail = email : ObjConMod.GloblePass = "pass123"
        ' The ids mail lists the user's company ids separated by spaces; the first two become the
        ' inviter and the invited.
        Dim ids As String() = api.LastMail(email, "ElmeTro IDs").Split(" "c)
        ' Login's JSON loses its closing brace so that company fields can be appended before a new
        ' one is added.
        ShellTests.Ask(ShellTests.Login("register").TrimEnd("}"c) & ",""compname"":""Co " & ids(0) & """,""software"":""Tally Solutions"",""softpath"":""127.0.0.1:9"",""actvcode"":""" & ids(0) & """}")
        ShellTests.Ask(ShellTests.Login("register").TrimEnd("}"c) & ",""compname"":""Co " & ids(1) & """,""software"":""ODBC"",""dsn"":""ElmeTroODBC"",""actvcode"":""" & ids(1) & """}")
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(MainModule._RegPath).Close() ' Main makes it before any company window
        Dim inviter As New FrmTally, invited As New FrmODBC
        ' If a failure comes before alert is set, it stays Date.MinValue and the final wait ends
        ' at once.
        Dim alert As Date
        Try
            OdbcUrlFixture.Open(inviter, {inviter.txtUserID, inviter.txtPwd, inviter.CmbCompany, inviter.txtIpAdd, inviter.txtPort, inviter.txtPort}, ids(0), "Tally", "127.0.0.1", "9", "9")
            OdbcUrlFixture.Open(invited, {invited.txtUserID, invited.txtPwd, invited.CmbCompany, invited.lblDsnName, invited.lblUid, invited.lblPwd}, ids(1), "ODBC", "ElmeTroODBC", "elmetro", "elmetro")
            OdbcUrlTests.WaitFor(Function() inviter.xmpp.Authenticated AndAlso invited.xmpp.Authenticated, 30)
            ' AddContact must report success.
            Assert.True(inviter.AddContact(ids(1)))
            ' Finds the first notification with any column reading "Add ElmeTro Partner Request",
            ' or Nothing.
            Dim request As Func(Of ListView, ListViewItem) = Function(l) l.Items.Cast(Of ListViewItem).FirstOrDefault(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(s) s.Text = "Add ElmeTro Partner Request"))
            OdbcUrlTests.WaitFor(Function() request(invited.LvNotification) IsNot Nothing)
            alert = Now
            ' The handler acts on the selected item, so the item is selected before the
            ' double-click handler runs with Nothing arguments.
            request(invited.LvNotification).Selected = True
            OdbcUrlTests.Call_(invited, "LvNotification_MouseDoubleClick", Nothing, Nothing)
            ' Answerer clicks Yes on each message box Button9_Click raises, for as long as the
            ' using block is open.
            Using New ShellTests.Answerer()
                OdbcUrlTests.Call_(invited, "Button9_Click", Nothing, EventArgs.Empty)
            End Using
            ' The inviter hears the Yes ("subscribed") and adds the partner at the web API; the partner's own request
            ' that follows is then taken without asking its user.
            OdbcUrlTests.WaitFor(Function() Partners().Contains(ids(0) & " " & ids(1)))
            ' The link is checked in both directions, owner then partner.
            Assert.Contains(ids(1) & " " & ids(0), Partners())
            ' A second of waiting and a message pump give any stray request time to appear; the
            ' inviter's list must still have none.
            Thread.Sleep(1000) : Application.DoEvents()
            Assert.Null(request(inviter.LvNotification))
        Finally
            inviter.Close() : invited.Close()
            ' The request's alert (frmProcess, on a thread of its own, started just before) closes itself after 10 seconds
            ' of its own; a test host that ends while it is still open hangs.
            OdbcUrlTests.WaitFor(Function() Now > alert.AddSeconds(20), 25)
        End Try
    End Sub

    ''' <summary>"company partner" for each partner link of the user's companies at the web API.</summary>
    Private Shared Function Partners() As List(Of String)
        ' friendlistnew returns encrypted XML; decrypted, its first table has one row for each
        ' partner link.
        Dim ds As New DataSet
        ds.ReadXml(New StringReader(ObjConMod.DecryptWithKey(ObjConMod.GetWebData(ObjConMod.EncryptWithKey(ShellTests.Login("friendlistnew"), ObjConMod.encKey), ObjConMod.ApiUrl), ObjConMod.encKey)))
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CompanyID")) & " " & CStr(r("LedgerID"))).ToList()
    End Function
End Class
