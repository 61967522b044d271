Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' The start, sign-up and the main window's jobs, through the program's own handlers, against the web API
''' stand-in. Message boxes are answered Yes/OK and their texts kept. Company windows log in to the local
''' XMPP server only, with fresh company IDs it does not know.
''' </summary>
Public Class ShellTests
    Implements IClassFixture(Of ApiFixture), IDisposable

    ''' <summary>
    ''' IClassFixture gives one ApiFixture to every test in this class, while xUnit builds a new
    ''' ShellTests instance for each test.
    ''' </summary>
    Private ReadOnly api As ApiFixture
    ''' <summary>
    ''' Keeps the program's registry path so Dispose can put it back after each test.
    ''' </summary>
    Private ReadOnly regPath As String = MainModule._RegPath
    ''' <summary>
    ''' Shared so the user and company IDs made once by Load survive the per-test instances;
    ''' password is updated when the change-password test succeeds.
    ''' </summary>
    Private Shared tally, odbc, email As String, password As String = "pass123"

    ''' <summary>
    ''' Each test points the program at the fixture's API and the local XMPP host, and moves its
    ''' settings to a separate registry key so the program's own key is not written.
    ''' </summary>
    Public Sub New(ByVal fixture As ApiFixture)
        api = fixture
        ObjConMod.ApiUrl = fixture.Url
        ObjConMod.Srvr = "localhost"
        ObjConMod.UseSrvr = "@localhost"
        MainModule._RegPath = "SOFTWARE\elmeTro-shelltests"
        ' Main makes the program's registry key before any company window (the windows' flags live there).
        Registry.CurrentUser.CreateSubKey(MainModule._RegPath).Close()
        MainModule.OpenLocalDatabase()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MainModule._RegPath = regPath
    End Sub

    <Fact>
    Public Sub EncryptedRequestGetsTheStandInsAnswer()
        ' Ask encrypts the request, posts it to ApiUrl, decrypts the reply and parses it as JSON.
        Dim reply As JObject = Ask("{""reqtype"":""getversion""}")
        Assert.Equal("OK", reply("response").ToString())
        Assert.Equal("33", reply("vcode").ToString())
    End Sub

    <Fact>
    Public Sub CheckLoginAcceptsTheRightPasswordOnly()
        ' Only the matching e-mail and password pair passes; a wrong password or an unknown user
        ' both fail.
        Assert.True(MainModule.checkLogin("demo@example.com", "demo123"))
        Assert.False(MainModule.checkLogin("demo@example.com", "wrong"))
        Assert.False(MainModule.checkLogin("nobody@example.com", "demo123"))
    End Sub

    <Fact>
    Public Sub RememberedLoginOpensOnlyAValidStoredLogin()
        ' With islog "Y" and a valid stored pair the remembered login passes and sets GlobleEMail;
        ' a wrong stored password or an empty islog refuses it.
        Remember("Y", "partner123")
        Assert.True(MainModule.RememberedLogin())
        Assert.Equal("partner@example.com", ObjConMod.GlobleEMail)
        Remember("Y", "wrong")
        Assert.False(MainModule.RememberedLogin())
        Remember("", "partner123")
        Assert.False(MainModule.RememberedLogin())
    End Sub

    ''' <summary>Leaves what Register's "remember me" stores (islog, and the encrypted e-mail and password).</summary>
    Private Shared Sub Remember(ByVal islog As String, ByVal passwd As String)
        ' Writes under the unqualified _RegPath, which is MainModule's and, during these tests,
        ' the test key.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(_RegPath)
            key.SetValue("email", ObjConMod.EncryptWithKey("partner@example.com", ObjConMod.encKey))
            key.SetValue("passwd", ObjConMod.EncryptWithKey(passwd, ObjConMod.encKey))
            key.SetValue("islog", islog)
        End Using
    End Sub

    <Fact>
    Public Sub SignUpRefusesAWrongOtpThenSetsThePasswordAndOpensTheMainWindow()
        Load()
        Using boxes As New Answerer()
            Dim form As New Register()
            form.Show()
            form.TextBox1.Text = "signup" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
            ' Activation sends an OTP mail and shows the OTP panel.
            Run(form, "BtnActivate_Click")
            Assert.True(form.PnlOTP.Visible)
            Dim otp As String = api.LastMail(form.TextBox1.Text, "OTP")
            ' Chooses a six-digit code that differs from the mailed one, so the first verify
            ' always fails.
            form.TxtOTP.Text = If(otp = "123456", "654321", "123456")
            Run(form, "BtnVerify_Click")
            Assert.Contains("Invalid Attempt", boxes.Said)
            Assert.False(form.PnlPassword.Visible)
            form.TxtOTP.Text = otp
            Run(form, "BtnVerify_Click")
            Assert.True(form.PnlPassword.Visible)
            form.TxtNewPass.Text = "secret1"
            form.TxtConfirmPass.Text = "secret1"
            ' Setting the password hides the sign-up form and shows the main window, and the new
            ' pair then logs in.
            Run(form, "BtnSetPassw_Click")
            Assert.False(form.Visible)
            Assert.True(Window.Visible)
            Assert.True(MainModule.checkLogin(form.TextBox1.Text, "secret1"))
        End Using
    End Sub

    <Fact>
    Public Sub LoadPutsEachCompanyAndItsPartnersInTheTreeAndOpensItsWindowBySoftware()
        Load()
        ' Companies sit under the "-1" root keyed by ID and partners under company#partner; each
        ' company window is named by its ID and tagged with its software.
        Dim company As TreeNode = MainMDIForm.TvCompany.Nodes("-1").Nodes(tally)
        Assert.Equal("Shell Tally", company.Text)
        Assert.NotNull(company.Nodes(tally & "#et100002"))
        Assert.Equal("Tally", Application.OpenForms(tally).Tag)
        Assert.IsType(Of FrmTally)(Application.OpenForms(tally))
        Assert.IsType(Of FrmODBC)(Application.OpenForms(odbc))
        ' Only the Tally company was given partners, so the ODBC node has none.
        Assert.Equal(0, MainMDIForm.TvCompany.Nodes("-1").Nodes(odbc).Nodes.Count)
    End Sub

    <Fact>
    Public Sub RightClickSelectsTheNodeUnderTheMouseAndDoubleClickBringsItsWindowForward()
        Load()
        Dim party As TreeNode = MainMDIForm.TvCompany.Nodes("-1").Nodes(tally).Nodes(tally & "#et100002")
        MainMDIForm.TvCompany.ExpandAll()
        MainMDIForm.TvCompany.SelectedNode = MainMDIForm.TvCompany.Nodes(0)
        ' A point two pixels inside the node's bounds lies on the node, as a real right-click
        ' would.
        Dim at As Drawing.Point = party.Bounds.Location + New Drawing.Size(2, 2)
        MainMDIForm.TvCompany_Click(MainMDIForm.TvCompany, New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
        ' The right-click opens the tree menu, which is closed so it does not stay up for later
        ' tests.
        MainMDIForm.TreeViewMenu.Close()
        Assert.Same(party, MainMDIForm.TvCompany.SelectedNode)
        MainMDIForm.TvCompany.SelectedNode = MainMDIForm.TvCompany.Nodes("-1").Nodes(odbc)
        Using New Answerer()
            ' Double-clicking the selected company node makes its window the active MDI child.
            MainMDIForm.TvCompany_DoubleClick(Nothing, EventArgs.Empty)
        End Using
        Assert.Equal(odbc, Window.ActiveMdiChild.Name)
    End Sub

    <Fact>
    Public Sub GenerateApiKeySetsIsApiAndDisableExternalApiClearsIt()
        Load()
        Using New Answerer()
            Pick(tally & "#et100002")
            ' Generating a key sets IsApi to "Y" in the roster and the service mails a log line
            ' naming the company and partner.
            Run(Window, "GenerateApiStripMenuItem_Click")
            Assert.Equal("Y", Roster("et100002")("IsApi"))
            Assert.Contains("API key " & tally & " -> et100002", api.MailLog())
            ' This menu handler turns IsApi back to "N".
            Run(Window, "StatementRequestToolStripMenuItem_Click")
            Assert.Equal("N", Roster("et100002")("IsApi"))
            Pick(tally)
            ' On the company node itself the key is generated for the company toward itself.
            Run(Window, "SendStatementToolStripMenuItem_Click")
            Assert.Contains("API key " & tally & " -> " & tally, api.MailLog())
        End Using
    End Sub

    <Fact>
    Public Sub PermanentDisconnectDeletesThePartner()
        Load()
        Using New Answerer()
            Pick(tally & "#et100001")
            ' A permanent disconnect removes the partner node, and the server's friend list no
            ' longer has that ledger.
            Run(Window, "PermanentToolStripMenuItem_Click")
        End Using
        Assert.Null(MainMDIForm.TvCompany.Nodes("-1").Nodes(tally).Nodes(tally & "#et100001"))
        Assert.DoesNotContain("<LedgerID>et100001</LedgerID>", ObjConMod.DecryptWithKey(ObjConMod.GetWebData(ObjConMod.EncryptWithKey(Login("friendlistnew"), ObjConMod.encKey), ObjConMod.ApiUrl), ObjConMod.encKey))
    End Sub

    <Fact>
    Public Sub SettingsRenamesThePartnerInTheTree()
        Load()
        Using New Answerer()
            Pick(tally & "#et100002")
            Run(Window, "SettingToolStripMenuItem_Click")
            ' Last picks the settings window just opened by the menu.
            Dim setting As frmSetting = Application.OpenForms.OfType(Of frmSetting)().Last()
            Run(setting, "Button1_Click")
            setting.lblCompanyName.Text = "Renamed Partner"
            ' Button1 is clicked before and after the edit, with a key press raised on the name
            ' box in between; after that the tree shows the new name.
            Run(setting, "lblCompanyName_KeyPress", setting.lblCompanyName, New KeyPressEventArgs("d"c))
            Run(setting, "Button1_Click")
            ' Opening the choice again on a row clears the last pick without writing it.
            Dim row As ListViewItem = setting.LvSetting.Items.Add("Outgoing Payment Voucher")
            row.SubItems.Add("Ask Me") : row.Selected = True
            setting.rbtStatus1.Checked = True
            setting.lblStatus.Text = ""
            ' A double-click on the selected row disables the list while the choice is open and
            ' leaves the status empty.
            Run(setting, "LvSetting_MouseDoubleClick", setting.LvSetting, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
            Assert.False(setting.LvSetting.Enabled)
            Assert.Equal("", setting.lblStatus.Text)
            setting.Close()
        End Using
        Assert.Equal("Renamed Partner", MainMDIForm.TvCompany.Nodes("-1").Nodes(tally).Nodes(tally & "#et100002").Text)
    End Sub

    <Fact>
    Public Sub ChangePasswordRefusesAWrongOldOneAndRewritesTheRememberedOne()
        Load()
        ' Makes sure the test key exists before the password change writes to it.
        Registry.CurrentUser.CreateSubKey(_RegPath).Close()
        Using boxes As New Answerer()
            Dim form As New frmChangePassword()
            form.TxtOldPassword.Text = "wrong"
            form.TxtNewPassword.Text = "newpass1"
            form.txtRetypePassword.Text = "newpass1"
            Run(form, "BtnLogin_Click")
            Assert.Contains("Invalid old password. Please check and retry.", boxes.Said)
            form.TxtOldPassword.Text = ObjConMod.GloblePass
            Run(form, "BtnLogin_Click")
        End Using
        ' Later Load calls set GloblePass from this shared field, so it must follow the changed
        ' password.
        password = ObjConMod.GloblePass
        Assert.True(MainModule.checkLogin(email, "newpass1"))
        Dim stored As String = CStr(Registry.CurrentUser.OpenSubKey(_RegPath).GetValue("passwd"))
        ' The remembered password in the registry is rewritten, encrypted with encKey, to the new
        ' one.
        Assert.Equal("newpass1", ObjConMod.DecryptWithKey(stored, ObjConMod.encKey))
    End Sub

    <Fact>
    Public Sub TallyStepRefusesWhileTallyRunsThenRewritesTallyIniAndWritesTheTdlFiles()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "tally" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim ini As String = IO.Path.Combine(folder, "tally.ini")
        IO.File.WriteAllText(ini, "[Tally]" & vbCrLf & "User TDL = No" & vbCrLf & "Port=9000" & vbCrLf)
        ' Copies sleep as an executable named tally so a process called tally is running during
        ' the first step.
        IO.File.Copy("/bin/sleep", IO.Path.Combine(folder, "tally"))
        ' chmod sets the execute bit on the copy, which is then run for 30 seconds.
        Dim running As Process = Process.Start(New ProcessStartInfo("chmod", "+x " & IO.Path.Combine(folder, "tally")))
        running.WaitForExit()
        running = Process.Start(IO.Path.Combine(folder, "tally"), "30")
        Using boxes As New Answerer()
            Dim form As New RsCompany(ObjConMod.GlobleEMail, ObjConMod.GloblePass)
            form.Show()
            form.CmbSoftware.Text = "Tally Solutions"
            ' Choosing Tally shows the configuration panel.
            Assert.True(form.pnlConfig.Visible)
            form.txtFilePath.Text = folder
            Run(form, "Button2_Click")
            Assert.Contains("Tally is Running. Please close tally first.", boxes.Said)
            ' The refusal writes no TDL files.
            Assert.False(IO.File.Exists(IO.Path.Combine(folder, "partyvch.txt")))
            running.Kill()
            running.WaitForExit()
            Run(form, "Button2_Click")
            Dim once As String = IO.File.ReadAllText(ini)
            ' A second run leaves tally.ini unchanged, so the step adds its lines only once.
            Run(form, "Button2_Click")
            Assert.Equal(once, IO.File.ReadAllText(ini))
            Assert.True(form.Button1.Enabled)
            ' Test with the port box left empty asks Tally on the default port.
            form.txtPort.Text = ""
            Run(form, "Button1_Click")
            Assert.Contains("Please check tally. Tally and Company should be open.", boxes.Said)
            form.Close()
        End Using
        Dim tdl As String() = {"filtered-vouchers", "partyvch", "VchHavingSpecificGuid", "VchOfSpecificLedgerAll", "ElmeTroAllVoucher", "ElmeTroAllBatch"}
        ' The "User TDL = No" line becomes "User TDL=Yes", followed by one tdl= line per file with
        ' a backslash path, and the Port line is kept after them.
        Assert.Equal({"[Tally]", "User TDL=Yes"}.Concat(tdl.Select(Function(n) "tdl=" & folder & "\" & n & ".txt")).Concat({"Port=9000"}), IO.File.ReadAllLines(ini))
        For Each name As String In tdl
            ' Each file holds the resource string of the same name with "-" replaced by "_".
            Assert.Equal(Global.ElmeTro.My.Resources.ResourceManager.GetString(name.Replace("-", "_")), IO.File.ReadAllText(IO.Path.Combine(folder, name & ".txt")))
        Next
        IO.Directory.Delete(folder, True)
    End Sub

#Region "Helpers"
    Private Shared ReadOnly Property Window As MainMDIForm
        Get
            ' The project's default MainMDIForm instance, the same one the program's handlers use.
            Return Global.ElmeTro.My.MyProject.Forms.MainMDIForm
        End Get
    End Property

    ''' <summary>
    ''' Once per run: a new user (sign-up through the stand-in) with a Tally company that has two partners
    ''' and an ODBC company; then the main window loads as after a login (company windows are made once and
    ''' shared by the tests).
    ''' </summary>
    Private Sub Load()
        ' Runs the sign-up only once per run; the shared tally ID marks it done.
        If tally Is Nothing Then
            email = "shell" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
            Ask("{""reqtype"":""reqotp"",""email"":""" & email & """}")
            Ask("{""reqtype"":""validotp"",""email"":""" & email & """,""otpcode"":""" & api.LastMail(email, "OTP") & """}")
            Ask("{""reqtype"":""setpasswd"",""email"":""" & email & """,""passwd"":""pass123"",""hdsno"":""1""}")
            ObjConMod.GlobleEMail = email
            ObjConMod.GloblePass = password
            ' The IDs mail holds the two company IDs separated by a space: the first for Tally,
            ' the second for ODBC.
            Dim ids As String() = api.LastMail(email, "ElmeTro IDs").Split(" "c)
            tally = ids(0)
            odbc = ids(1)
            ' The login JSON loses its closing brace so more fields can be appended before it.
            Ask(Login("register").TrimEnd("}"c) & ",""compname"":""Shell Tally"",""software"":""Tally Solutions"",""softpath"":""127.0.0.1:9000"",""actvcode"":""" & tally & """}")
            Ask(Login("register").TrimEnd("}"c) & ",""compname"":""Shell ODBC"",""software"":""ODBC"",""softpath"":""127.0.0.1:9000"",""dsn"":""ElmeTroODBC"",""actvcode"":""" & odbc & """}")
            Ask(Login("addfriend").TrimEnd("}"c) & ",""requestid"":""" & tally & """,""friendid"":""et100002""}")
            Ask(Login("addfriend").TrimEnd("}"c) & ",""requestid"":""" & tally & """,""friendid"":""et100001""}")
        End If
        ObjConMod.GlobleEMail = email
        ObjConMod.GloblePass = password
        Using New Answerer()
            Window.Show()
            ' Reloads the tree only when the company is missing, so windows made by an earlier
            ' test are reused.
            If MainMDIForm.TvCompany.Nodes.Find(tally, True).Length = 0 Then
                MainMDIForm.TvCompany.Nodes.Clear()
                Run(Window, "LoadFormInBackground")
            End If
        End Using
    End Sub

    Friend Shared Function Login(ByVal reqtype As String) As String
        ' Builds the request JSON by concatenation with the current e-mail and password.
        Return "{""reqtype"":""" & reqtype & """,""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """}"
    End Function

    Friend Shared Function Ask(ByVal json As String) As JObject
        Return JObject.Parse(ObjConMod.DecryptWithKey(ObjConMod.GetWebData(ObjConMod.EncryptWithKey(json, ObjConMod.encKey), ObjConMod.ApiUrl), ObjConMod.encKey))
    End Function

    Private Shared Function Roster(ByVal ledger As String) As DataRow
        ' Throws IndexOutOfRangeException when no roster row has that LedgerID.
        Return ObjConMod.dtRoaster.Select("LedgerID='" & ledger & "'")(0)
    End Function

    Private Shared Sub Pick(ByVal name As String)
        ' Searches every level of the tree by key and takes the first match.
        MainMDIForm.TvCompany.SelectedNode = MainMDIForm.TvCompany.Nodes.Find(name, True)(0)
    End Sub

    ''' <summary>Calls a form's method (private ones too); a handler by default with (Nothing, EventArgs.Empty).</summary>
    Private Shared Sub Run(ByVal target As Object, ByVal name As String, ParamArray args() As Object)
        Dim handler As MethodInfo = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
        ' A method with no parameters gets no arguments; otherwise the given args, or (Nothing,
        ' EventArgs.Empty) when none are given.
        handler.Invoke(target, If(handler.GetParameters().Length = 0, Nothing, If(args.Length = 0, New Object() {Nothing, EventArgs.Empty}, args)))
    End Sub

    ''' <summary>Answers every message box with its Yes or OK button while in use, keeping the texts.</summary>
    Friend Class Answerer
        Implements IDisposable
        Public ReadOnly Said As New List(Of String)
        ''' <summary>
        ''' A Forms Timer ticks on the UI thread, and a modal message box pumps messages, so Answer
        ''' runs while the box is open.
        ''' </summary>
        Private WithEvents clock As New Timer With {.Interval = 50}

        Public Sub New()
            clock.Start()
        End Sub

        Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs) Handles clock.Tick
            For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible).ToList()
                ' "&Yes" matches after the ampersand is stripped; a box with neither Yes nor OK is
                ' left open and its text is not kept.
                Dim button As Button = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes" OrElse b.Text = "OK")
                If button Is Nothing Then Continue For
                ' The text is read from the box's private msgbox_text field before the button
                ' closes it.
                Said.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)))
                button.PerformClick()
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            clock.Stop()
        End Sub
    End Class
#End Region
End Class
