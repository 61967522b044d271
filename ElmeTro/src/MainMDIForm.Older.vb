' Loads the signed-in user's companies and roster from a remote API when the main MDI window
' opens, builds the company tree, and serves the tree's context-menu and toolbar actions. Each
' server call builds a JSON request with BuildRequest, encrypts it with EncryptWithKey, posts it
' to ApiUrl with GetWebData, decrypts the reply and checks its "response" field for "OK". Company
' rows go to ObjConMod.DtOnlineCompany and ledger rows to ObjConMod.dtRoaster, both shared tables.
' The handlers read a company node's Name as its UserID and a ledger node's Name as
' "CompanyID#LedgerID", and find each company window in OpenForms under the company node's Name.
' Load must run first, because it creates the tables' columns and the root node named "-1" that
' every tree handler tests against.
Imports System.Xml.XPath
Imports System.Data
Imports System.Data.SQLite
Imports System.IO
Imports agsXMPP
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol.client
Imports agsXMPP.net
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Web
Imports System.Net
Imports System.Xml.Linq.XElement
Imports Newtonsoft.Json.Linq
Imports Microsoft.Office.Interop
Imports Microsoft.Win32

Public Class MainMDIForm
    ''' <summary>
    ''' Root of TvCompany, named "-1". The handlers treat a node whose parent is named "-1" as a
    ''' company node and any deeper node as a ledger node.
    ''' </summary>
    Private root As TreeNode
    Dim EmailId As String = ""
    Dim Passwd As String = ""

#Region "Windows Style"

    Private Const SB_HORZ As Integer = 0
    Private Const SB_VERT As Integer = 1
    Private Const SB_CTL As Integer = 2
    ''' <summary>
    ''' SB_BOTH, value 3, tells ShowScrollBar to act on the horizontal and vertical bars together.
    ''' </summary>
    Private Const SB_BOTH As Integer = 3
    ''' <summary>
    ''' Sent when the size of the window's non-client area is being calculated. WndProc reacts to it
    ''' by hiding the scroll bars.
    ''' </summary>
    Private Const WM_NCCALCSIZE As Integer = &H83

    Private Declare Function PostMessage Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    ''' <summary>
    ''' Win32 ShowScrollBar. A zero bShow hides the bars and a nonzero one shows them.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Private Shared Function ShowScrollBar(ByVal hWnd As IntPtr, ByVal wBar As Integer, ByVal bShow As Integer) As Integer
    End Function


    ''' <summary>
    ''' Each time the non-client area is recalculated, both scroll bars on the form's own handle are
    ''' hidden first, so the bars stay hidden after resizes. Every message, including this one,
    ''' still goes on to MyBase.WndProc, so default handling is kept.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Select Case m.Msg
            Case WM_NCCALCSIZE
                ' In VB, False converts to 0, so this call hides both bars.
                ShowScrollBar(m.HWnd, SB_BOTH, False)
                Exit Select
        End Select
        MyBase.WndProc(m)

    End Sub

#End Region

    ''' <summary>
    ''' Activation marks the user online in the shared IsOnline flag and changes the title.
    ''' Deactivate reverses both, so the flag follows window focus.
    ''' </summary>
    Private Sub MainMDIForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ObjConMod.IsOnline = "Y"
        Me.Text = "ElmeTro - Online"
    End Sub


    Private Sub MainMDIForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

    End Sub

    Private Sub MainMDIForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ObjConMod.IsOnline = "N"
        Me.Text = "ElmeTro - Available"
    End Sub

    ''' <summary>
    ''' Environment.Exit ends the whole process with code -1 whenever this window closes, even if
    ''' other forms or threads are still running. The tray icon is hidden first so it does not stay
    ''' in the notification area after the process is gone.
    ''' </summary>
    Private Sub MainMDIForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        NotifyIcon1.Visible = False
        Environment.Exit(-1)
    End Sub

   
    ''' <summary>
    ''' Runs on the UI thread. It resets both shared tables, requests the company list and the
    ''' roster, and feeds up to 25 companies to PhraseBuilder_Thread_xmpp. The splash reports
    ''' progress and is closed on every path, including failure.
    ''' </summary>
    Public Sub MainMDIForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Turns off the cross-thread check for every control, so controls touched from other
            ' threads do not raise InvalidOperationException.
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
            Splash.ShowInTaskbar = False

            ' Name "-1" is the marker the other handlers compare parent names against. Text
            ' "Company" is what TvCompany_DoubleClick tests to ignore the root.
            root = New System.Windows.Forms.TreeNode("Company")
            root.Name = "-1"
            root.Text = "Company"
            root.Tag = "Company"
            TvCompany.Nodes.Add(root)
            ' Rows and columns are cleared before columns are added, because adding a column name
            ' that already exists throws DuplicateNameException on a second run.
            ObjConMod.DtOnlineCompany.Rows.Clear()
            ObjConMod.DtOnlineCompany.Columns.Clear()
            ObjConMod.dtRoaster.Rows.Clear()
            ObjConMod.dtRoaster.Columns.Clear()
            ' Order matters. SettingToolStripMenuItem_Click reads these columns by index: 0
            ' UserID, 1 CompanyName, 2 IpAdd, 3 PortNo.
            ObjConMod.DtOnlineCompany.Columns.Add("UserID", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("CompanyName", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("IpAdd", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("PortNo", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("MaxCompanyAdd", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("AllowPaymentVoucher", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("AllowSalesVoucher", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("software", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("DSN", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("DSNID", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("DSNPWD", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("frmbooksdate", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("postfromdate", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("passw", GetType(String))
            ObjConMod.DtOnlineCompany.Columns.Add("mobileno", GetType(String))

            ' These columns only describe an empty roster. If the friend-list reply holds a table,
            ' that table replaces dtRoaster and its columns come from the XML.
            ObjConMod.dtRoaster.Columns.Add("LedgerID", GetType(String))
            ObjConMod.dtRoaster.Columns.Add("CompanyID", GetType(String))
            ObjConMod.dtRoaster.Columns.Add("LedgerName", GetType(String))
            ObjConMod.dtRoaster.Columns.Add("Software", GetType(String))
            ObjConMod.dtRoaster.Columns.Add("IsApi", GetType(String))
            ObjConMod.dtRoaster.Columns.Add("MobileNo", GetType(String))


            ' The company list is requested first but decrypted only after the roster is loaded.
            ' This ordering is what lets the loop below look up each company's ledgers in
            ' dtRoaster.
            Dim jsonString As String = BuildRequest("reqtype", "companylist", "userid", ObjConMod.GlobleEMail, "passwd", ObjConMod.GloblePass)
            Dim ComJsonEncString As String = ObjConMod.EncryptWithKey(jsonString, "CHANGEME")
            Dim ComJsonDecString As String = ObjConMod.GetWebData(ComJsonEncString, ObjConMod.ApiUrl)

            ' The friend-list reply is XML read into a DataSet, unlike the JSON company list. If
            ' it holds no table, the empty roster built above is kept.
            Dim jsonString2 As String = BuildRequest("reqtype", "friendlistnew", "userid", ObjConMod.GlobleEMail, "passwd", ObjConMod.GloblePass)
            Dim FrjsonEncString As String = ObjConMod.EncryptWithKey(jsonString2, "CHANGEME")
            Dim FrjsonDecString As String = ObjConMod.GetWebData(FrjsonEncString, ObjConMod.ApiUrl)
            ' The decrypted reply is read through a StringReader because DataSet.ReadXml needs a
            ' reader, not a string.
            Dim stringR As New StringReader(ObjConMod.DecryptWithKey(FrjsonDecString, "CHANGEME"))
            Dim dS As DataSet = New DataSet()
            dS.ReadXml(stringR)
            ' This replaces the shared table object, not just its rows. Any code that kept a
            ' reference to the previous dtRoaster still sees the old, empty table.
            If dS.Tables.Count > 0 Then ObjConMod.dtRoaster = dS.Tables(0)

            Dim JsonDecrString As String = ObjConMod.DecryptWithKey(ComJsonDecString, "CHANGEME")

            ' The reply is expected to hold a "response" field and a "companies" array. A missing
            ' "response" makes classlist Nothing, and the ToString call then throws into the
            ' Catch.
            Dim job As JObject = JObject.Parse(JsonDecrString)
            Dim classlist As JToken = job.SelectToken("response")
            Dim response As String = classlist.ToString()
            Dim x As Integer = 0
            Dim count As Integer = 0
            Dim IsLastRecord As Boolean = False
            Dim IsComExist As Boolean = False

            ' JToken.ToString on a string value keeps the JSON quotes, so "OK" comes back as
            ' "\"OK\"". ToUpper makes the comparison ignore case, so "ok" also passes.
            If response.ToUpper() = """OK""" Then


                For x = 0 To job.SelectToken("companies").Count - 1
                    ' IsLastRecord becomes True only at the final index of the array. That is the
                    ' value passed to PhraseBuilder_Thread_xmpp for the current company.
                    If x = job.SelectToken("companies").Count - 1 Then
                        IsLastRecord = True
                    End If
                    ' Replace removes the quotes that ToString adds, and any quote characters
                    ' inside the value as well. For example, "\"ABC\"" becomes ABC.
                    Dim Userid As String = job.SelectToken("companies")(x).SelectToken("userid").ToString().Replace("""", "")
                    Dim CompName As String = job.SelectToken("companies")(x).SelectToken("compname").ToString().Replace("""", "")
                    Dim IpAdd As String = job.SelectToken("companies")(x).SelectToken("ipaddress").ToString().Replace("""", "")
                    ' The arguments are positional: the three values above, the tree, this form
                    ' and the last-record flag, then maxcompanyadd, allowpaymentvoucher,
                    ' allowsalesvoucher, software, dsn, dsnid, dsnpwd, frmbooksdate, postfromdate
                    ' and passwd from the same entry.
                    ObjConMod.PhraseBuilder_Thread_xmpp(Userid, CompName, IpAdd, TvCompany, Me, IsLastRecord, job.SelectToken("companies")(x).SelectToken("maxcompanyadd").ToString().Replace("""", ""), job.SelectToken("companies")(x).SelectToken("allowpaymentvoucher").ToString().Replace("""", ""), job.SelectToken("companies")(x).SelectToken("allowsalesvoucher").ToString().Replace("""", ""), job.SelectToken("companies")(x).SelectToken("software").ToString().Replace("""", ""), job.SelectToken("companies")(x).SelectToken("dsn").ToString().Replace("""", ""), job.SelectToken("companies")(x).SelectToken("dsnid").ToString().Replace("""", ""), job.SelectToken("companies")(x).SelectToken("dsnpwd").ToString().Replace("""", ""), job.SelectToken("companies")(x).SelectToken("frmbooksdate").ToString().Replace("""", ""), job.SelectToken("companies")(x).SelectToken("postfromdate").ToString().Replace("""", ""), job.SelectToken("companies")(x).SelectToken("passwd").ToString().Replace("""", ""))

                    ' Records that at least one company entry was handled. It is tested after the
                    ' loop to decide whether registration opens.
                    IsComExist = True

                    ' If the label belongs to another thread, the update is queued with
                    ' BeginInvoke and this method goes on without waiting. That message carries no
                    ' counter.
                    If Splash.lblAppStatus.InvokeRequired Then
                        Dim del As New SplashChange_Delegate(AddressOf SplashChange)
                        Splash.lblAppStatus.BeginInvoke(del, "Loading " & job.SelectToken("companies")(x).SelectToken("compname").ToString().Replace("""", ""))

                    Else

                        ' The counter's total is capped at 25 to match the loop's limit. With 40
                        ' companies the third one shows "Loading (3/25) name". With 10 companies
                        ' it shows "(3/10)".
                        SplashChange("Loading (" & x + 1 & "/" & IIf(job.SelectToken("companies").Count >= 25, 25, job.SelectToken("companies").Count) & ") " & job.SelectToken("companies")(x).SelectToken("compname").ToString().Replace("""", ""))
                    End If
                    Dim CntAdd As Integer = 0
                    ' Only companies whose software field equals this literal get ledger nodes
                    ' here. Every roster row whose CompanyID equals the company's userid is passed
                    ' to AdRoasterTreeView with its LedgerID and LedgerName.
                    If job.SelectToken("companies")(x).SelectToken("software").ToString().Replace("""", "") = "Tally Solutions" Then
                        ' The filter is built by concatenation, so a userid that contains a single
                        ' quote makes Select throw, and the Catch ends the whole load.
                        Dim foundRows As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" + job.SelectToken("companies")(x).SelectToken("userid").ToString().Replace("""", "") + "'")
                        Dim j As Integer
                        For j = 0 To foundRows.Length - 1
                            Dim dr As DataRow = foundRows(j)
                            CntAdd = CntAdd + 1
                            ObjConMod.AdRoasterTreeView(dr.Item("LedgerID"), dr.Item("LedgerName"), job.SelectToken("companies")(x).SelectToken("userid").ToString().Replace("""", ""))
                        Next
                    End If

                    ' The loop ends after index 24 or after the last index, so at most 25
                    ' companies are loaded. With 40 companies, indices 0 to 24 are processed. The
                    ' splash closes here.
                    If x = 24 Or x = job.SelectToken("companies").Count - 1 Then
                        IsLastRecord = True
                        If IsLastRecord = True Then
                            SplashChange("Loading Completed.")
                            Splash.Close()
                        End If
                        Exit For
                    End If
                Next
                ' With an empty companies array the loop body never runs, so the splash is closed
                ' here instead. IsComExist stays False, so the registration form opens next.
                If job.SelectToken("companies").Count = 0 Then
                    SplashChange("Loading Completed.")
                    Splash.Close()
                End If
                If IsComExist = False Then
                    RegisterCompany()
                End If
            Else
                ' Any response other than OK closes the splash without loading anything, and the
                ' tree keeps only the root.
                Splash.Close()
                MsgBox("Unable to load companies.")
            End If
        Catch ex As Exception
            ' Any failure in the requests, decryption or parsing ends here. The splash closes, a
            ' message is shown and the tree keeps only the root node.
            Splash.Close()
            MsgBox("Unable to load companies.")
        End Try
    End Sub

    ''' <summary>
    ''' Has the same signature as SplashChange, so BeginInvoke can run SplashChange on the label's
    ''' own thread.
    ''' </summary>
    Private Delegate Sub SplashChange_Delegate(ByVal StrStatus As String)
    ''' <summary>
    ''' DoEvents lets the splash repaint while Load runs on the UI thread. Each direct call then
    ''' blocks for 200 ms, so 25 companies plus the final message add about 5.2 s.
    ''' </summary>
    Private Sub SplashChange(ByVal StrStatus As String)
        Application.DoEvents()
        Splash.lblAppStatus.Text = StrStatus
        Thread.Sleep(200)
    End Sub

    ''' <summary>
    ''' Pairs the arguments as name, value, name, value into one JObject and serializes it without
    ''' indentation. For example, ("reqtype","companylist","userid","u") gives
    ''' {"reqtype":"companylist","userid":"u"}. The loop stops at Length-2, so with an odd count the
    ''' last name is dropped: five arguments give two pairs. With no arguments the result is "{}". A
    ''' repeated name makes JObject.Add throw ArgumentException.
    ''' </summary>
    Private Function BuildRequest(ByVal ParamArray fields() As String) As String
        Dim obj As New JObject()
        For i As Integer = 0 To fields.Length - 2 Step 2
            obj.Add(fields(i), New JValue(fields(i + 1)))
        Next
        Return obj.ToString(Newtonsoft.Json.Formatting.None)
    End Function
   

    ''' <summary>
    ''' Sends the window to the tray. It is hidden, taken off the taskbar, minimized and made fully
    ''' transparent, and the tray icon appears. NotifyIcon1_MouseDoubleClick reverses each of these
    ''' steps.
    ''' </summary>
    Private Sub MainMDIForm_MaximumSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MaximumSizeChanged
        Me.ShowInTaskbar = False
        Me.Hide()
        NotifyIcon1.Visible = True
        Me.WindowState = FormWindowState.Minimized
        Me.Opacity = 0
    End Sub

    ''' <summary>
    ''' Undoes the tray: the window is shown again on the taskbar, opaque and in its normal state,
    ''' and the tray icon is hidden.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Me.ShowInTaskbar = True
        Me.Opacity = 1
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        NotifyIcon1.Visible = False
    End Sub

    ''' <summary>
    ''' Opens at most one registration form through this method. If any RsCompany is already open,
    ''' the form named "RegisterCompany" is raised instead of creating another.
    ''' </summary>
    Private Sub RegisterCompany()
        Dim col As FormCollection = Application.OpenForms()

        If col.OfType(Of RsCompany)().Any Then
            col("RegisterCompany").Activate()
            col("RegisterCompany").Visible = True
            col("RegisterCompany").TopMost = True
            Exit Sub
        End If
        Dim frm As New RsCompany(ObjConMod.GlobleEMail, ObjConMod.GloblePass)
        ' This name is what the OpenForms lookup above searches for. Without it, the existing form
        ' could not be found and brought forward.
        frm.Name = "RegisterCompany"
        frm.MdiParent = Me
        frm.Dock = DockStyle.Fill
        frm.Show()
    End Sub

    ''' <summary>
    ''' Brings forward the company window for the double-clicked node and clears the node's
    ''' highlight. The window is found in OpenForms by the company node's Name, so each company
    ''' window's Name must equal its node's Name. There is one block per window type. Each block
    ''' runs when any window of its type is open, and the window's Tag decides which block acts.
    ''' Every exception, including a name with no matching open form, is swallowed by the empty
    ''' Catch.
    ''' </summary>
    Public Shared Sub TvCompany_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TvCompany.DoubleClick
        Try

            Dim col As FormCollection = Application.OpenForms()
            If col.OfType(Of FrmODBC)().Any Then
                ' The root node has no company window and no Parent, so it is handled by exiting
                ' before Parent is read.
                If TvCompany.SelectedNode.Text = "Company" Then
                    Exit Sub
                End If
                Dim trCom As TreeNode
                ' A ledger node resolves to its parent company node. A company node, whose parent
                ' is the root "-1", resolves to itself.
                If TvCompany.SelectedNode.Parent.Name <> "-1" Then
                    trCom = TvCompany.SelectedNode.Parent
                Else
                    trCom = TvCompany.SelectedNode
                End If

                ' The indexer returns Nothing when no open form has that name, so reading Tag then
                ' throws and the handler stops silently. Windows tagged as the other two types are
                ' skipped here.
                If col(trCom.Name).Tag = "Tally" Then
                ElseIf col(trCom.Name).Tag = "URL" Then

                Else
                    col(trCom.Name).Activate()
                    col(trCom.Name).Visible = True
                    col(trCom.Name).TopMost = True
                    ' Tabs are switched only when the node is not already black. The company
                    ' node's color picks the tab: blue selects index 2, green index 0, dark
                    ' magenta index 3. Any other color selects nothing. The TabControl is searched
                    ' as pnlBorder, then Panel2, then the first TabControl inside it.
                    If TvCompany.SelectedNode.ForeColor <> System.Drawing.Color.Black Then
                        For Each c As Control In col(trCom.Name).Controls
                            If c.Name = "pnlBorder" Then
                                For Each o In c.Controls
                                    If o.Name = "Panel2" Then
                                        For Each or1 In o.Controls
                                            If TypeOf (or1) Is TabControl Then
                                                Dim tcOrder As TabControl = DirectCast(or1, TabControl)
                                                If trCom.ForeColor = Color.Blue Then
                                                    tcOrder.SelectTab(2)
                                                ElseIf trCom.ForeColor = Color.Green Then
                                                    tcOrder.SelectTab(0)
                                                ElseIf trCom.ForeColor = Color.DarkMagenta Then
                                                    tcOrder.SelectTab(3)
                                                End If
                                                Exit For
                                            End If

                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If

                    ' Both nodes go back to black with a regular font, so the next double-click on
                    ' them skips the tab switch.
                    TvCompany.SelectedNode.ForeColor = System.Drawing.Color.Black
                    trCom.ForeColor = System.Drawing.Color.Black
                    TvCompany.SelectedNode.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)
                    trCom.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)

                End If
            End If

            ' Same steps as the block above, but only windows carrying the first excluded Tag are
            ' skipped.
            If col.OfType(Of FrmURL)().Any Then
                If TvCompany.SelectedNode.Text = "Company" Then
                    Exit Sub
                End If
                Dim trCom As TreeNode
                If TvCompany.SelectedNode.Parent.Name <> "-1" Then
                    trCom = TvCompany.SelectedNode.Parent
                Else
                    trCom = TvCompany.SelectedNode
                End If

                If col(trCom.Name).Tag = "Tally" Then
                Else
                    col(trCom.Name).Activate()
                    col(trCom.Name).Visible = True
                    col(trCom.Name).TopMost = True
                    If TvCompany.SelectedNode.ForeColor <> System.Drawing.Color.Black Then
                        For Each c As Control In col(trCom.Name).Controls
                            If c.Name = "pnlBorder" Then
                                For Each o In c.Controls
                                    If o.Name = "Panel2" Then
                                        For Each or1 In o.Controls
                                            If TypeOf (or1) Is TabControl Then
                                                Dim tcOrder As TabControl = DirectCast(or1, TabControl)
                                                If trCom.ForeColor = Color.Blue Then
                                                    tcOrder.SelectTab(2)
                                                ElseIf trCom.ForeColor = Color.Green Then
                                                    tcOrder.SelectTab(0)
                                                ElseIf trCom.ForeColor = Color.DarkMagenta Then
                                                    tcOrder.SelectTab(3)
                                                End If
                                                Exit For
                                            End If

                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If

                    TvCompany.SelectedNode.ForeColor = System.Drawing.Color.Black
                    trCom.ForeColor = System.Drawing.Color.Black
                    TvCompany.SelectedNode.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)
                    trCom.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)

                End If
            End If

            ' This window type acts only when the Tag equals the literal, and it uses different
            ' tab indices: blue selects 5, green 0, dark magenta 6.
            If col.OfType(Of FrmTally)().Any Then
                If TvCompany.SelectedNode.Text = "Company" Then
                    Exit Sub
                End If
                Dim trCom As TreeNode
                If TvCompany.SelectedNode.Parent.Name <> "-1" Then
                    trCom = TvCompany.SelectedNode.Parent
                Else
                    trCom = TvCompany.SelectedNode
                End If

                If col(trCom.Name).Tag <> "Tally" Then

                Else
                    col(trCom.Name).Activate()
                    col(trCom.Name).Visible = True
                    col(trCom.Name).TopMost = True
                    If TvCompany.SelectedNode.ForeColor <> System.Drawing.Color.Black Then
                        For Each c As Control In col(trCom.Name).Controls
                            If c.Name = "pnlBorder" Then
                                For Each o In c.Controls
                                    If o.Name = "Panel2" Then
                                        For Each or1 In o.Controls
                                            If TypeOf (or1) Is TabControl Then
                                                Dim tcOrder As TabControl = DirectCast(or1, TabControl)
                                                If trCom.ForeColor = Color.Blue Then
                                                    tcOrder.SelectTab(5)
                                                ElseIf trCom.ForeColor = Color.Green Then
                                                    tcOrder.SelectTab(0)
                                                ElseIf trCom.ForeColor = Color.DarkMagenta Then
                                                    tcOrder.SelectTab(6)
                                                End If
                                                Exit For
                                            End If

                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If

                    TvCompany.SelectedNode.ForeColor = System.Drawing.Color.Black
                    trCom.ForeColor = System.Drawing.Color.Black
                    TvCompany.SelectedNode.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)
                    trCom.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)
                End If
            ElseIf Not col.OfType(Of FrmODBC)().Any AndAlso Not col.OfType(Of FrmURL)().Any Then
                ' This message is shown only when no company window of any type is open.
                MsgBox(TvCompany.SelectedNode.Text & " Not Found.")
            End If


        Catch ex As Exception

        End Try
    End Sub

    Private Sub tlRegisterCompany_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlRegisterCompany.Click

        RegisterCompany()
    End Sub

    ''' <summary>
    ''' Asks for confirmation and then ends the process with code -1. The tray icon is hidden first,
    ''' as in FormClosing.
    ''' </summary>
    Private Sub tlExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MsgBox("Are you sure to close ElmeTro?", MsgBoxStyle.YesNo, "ElmeTro Alert") = MsgBoxResult.Yes Then
            NotifyIcon1.Visible = False
            System.Environment.Exit(-1)
        End If

    End Sub

    ''' <summary>
    ''' Minimizes the window and shows the tray icon, but unlike MainMDIForm_MaximumSizeChanged it
    ''' leaves the taskbar button and opacity unchanged. The splash is hidden in case it is still
    ''' visible.
    ''' </summary>
    Private Sub tlMinimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.WindowState = FormWindowState.Minimized
        Splash.Visible = False
        NotifyIcon1.Visible = True
    End Sub

   
    ''' <summary>
    ''' Shows the tree's context menu on a right-click. e.Location is relative to the tree, so
    ''' PointToScreen converts it before the menu is shown.
    ''' </summary>
    Public Shared Sub MenuAddToFavorites_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TvCompany.Click
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            TreeViewMenu.Show(TvCompany.PointToScreen(e.Location))
        End If
    End Sub
   
    Private Sub DisconnectPartyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisconnectPartyToolStripMenuItem.Click

    End Sub

   
    ''' <summary>
    ''' Opens frmSetting for a ledger node, filled from its company's DtOnlineCompany row and from
    ''' the IDs in the node's name. With no node selected, or the root selected, reading Parent
    ''' throws and the empty Catch ends the handler without a message.
    ''' </summary>
    Private Sub SettingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingToolStripMenuItem.Click
        Try
            Dim clrNode As TreeNode = TvCompany.SelectedNode
            If (clrNode IsNot Nothing) And (clrNode.Parent.Name IsNot Nothing) Then
                If ((clrNode.Parent.Name <> "-1") And (clrNode.Parent IsNot Nothing)) Then
                    ' Single quotes in the company ID are doubled so the Select literal stays
                    ' valid. For example, a'b becomes a''b.
                    Dim CompanyLedger() As DataRow = ObjConMod.DtOnlineCompany.Select("UserID='" + Replace(clrNode.Parent.Name, "'", "''") & "'")
                    If CompanyLedger.Length > 0 Then
                        Dim Opption As New frmSetting()
                        ' The row items are read by index, following the column order set in Load:
                        ' 2 is IpAdd, 3 is PortNo, 0 is UserID and 1 is CompanyName.
                        Opption.lblIpAdd.Text = CompanyLedger(0).Item(2).ToString
                        Opption.lblCompanyName.Text = clrNode.Text
                        ' A ledger node named "C1#L7" gives LedgerID L7 and CompanyID C1. A name
                        ' without "#" makes index 1 throw, which the Catch swallows.
                        Opption.LedgerID.Text = clrNode.Name.Split("#")(1)
                        Opption.lblCompanyID.Text = clrNode.Name.Split("#")(0)
                        Opption.lblPortNo.Text = CompanyLedger(0).Item(3).ToString
                        Opption.Name = CompanyLedger(0).Item(0).ToString
                        Opption.Text = CompanyLedger(0).Item(1).ToString
                        Opption.MdiParent = Me
                        Opption.StartPosition = FormStartPosition.CenterParent
                        Opption.TopMost = True
                        Opption.Show()
                    End If
                Else
                    MsgBox("Please select party name under company.")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub tlSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlSetting.Click
        Try
            Dim objChangePassword As New frmChangePassword()
            objChangePassword.StartPosition = FormStartPosition.CenterScreen
            objChangePassword.TopMost = True
            objChangePassword.Show()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The link's Tag holds the target passed to NavigateWebURL. The other LinkLabel handlers
    ''' follow the same pattern, each with its own Tag.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel6_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel6.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel4_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel4.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel5_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel5.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    ''' <summary>
    ''' After confirmation, the stored email, passwd and islog values under _RegPath in the
    ''' current-user hive are overwritten, then the process ends. These values are written before
    ''' Exit, so the change is already saved when the next start reads them.
    ''' </summary>
    Private Sub tlLogout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlLogout.Click
        If MsgBox("Are you sure, you want to logout.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
            regKey.SetValue("email", "")
            regKey.SetValue("passwd", "")
            regKey.SetValue("islog", "")
            regKey.Close()
            System.Environment.Exit(-1)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same tray state as tlMinimize_Click when the minimum size changes.
    ''' </summary>
    Private Sub MainMDIForm_MinimumSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MinimumSizeChanged
        Me.WindowState = FormWindowState.Minimized
        Splash.Visible = False
        NotifyIcon1.Visible = True
    End Sub

    ''' <summary>
    ''' For a ledger node, this asks the server to generate an API key. fromuserid is the ledger ID,
    ''' touserid is the company ID, and serialno comes from GetHDSno. On OK, the first roster row
    ''' matching both IDs is marked IsApi "Y". Any other reply shows no message.
    ''' </summary>
    Private Sub GenerateApiStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GenerateApiStripMenuItem.Click
        Try
            Dim clrNode As TreeNode = TvCompany.SelectedNode
            If (clrNode IsNot Nothing) And (clrNode.Parent.Name IsNot Nothing) Then
                If ((clrNode.Parent.Name <> "-1") And (clrNode.Parent IsNot Nothing)) Then

                    ' The parent company must exist in DtOnlineCompany. If it does not, nothing is
                    ' sent and nothing is shown.
                    Dim CompanyLedger() As DataRow = ObjConMod.DtOnlineCompany.Select("UserID='" + clrNode.Parent.Name + "'")
                    If CompanyLedger.Length > 0 Then
                        If MsgBox("Are you sure, you want to generate api key.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            jsonString = BuildRequest("reqtype", "generateapikey", "userid", ObjConMod.GlobleEMail, "passwd", ObjConMod.GloblePass, "fromuserid", clrNode.Name.Split("#")(1), "touserid", clrNode.Name.Split("#")(0), "serialno", ObjConMod.GetHDSno())
                            Dim ComJsonEncString As String = ObjConMod.EncryptWithKey(jsonString, "CHANGEME")
                            Dim ComJsonDecString As String = ObjConMod.GetWebData(ComJsonEncString, ObjConMod.ApiUrl)
                            Dim JsonDecrString As String = ObjConMod.DecryptWithKey(ComJsonDecString, "CHANGEME")
                            Dim job As JObject = JObject.Parse(JsonDecrString)
                            Dim classlist As JToken = job.SelectToken("response")
                            Dim response As String = classlist.ToString()
                            If response.ToUpper() = """OK""" Then
                                Dim ObjAPIStatus As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & clrNode.Name.Split("#")(0) & "' and LedgerID='" & clrNode.Name.Split("#")(1) & "'")
                                If ObjAPIStatus.Length > 0 Then
                                    ' Rows.IndexOf, followed by the indexer, returns the same
                                    ' DataRow as ObjAPIStatus(0). Only that first match is
                                    ' updated.
                                    ObjConMod.dtRoaster.Rows(ObjConMod.dtRoaster.Rows.IndexOf(ObjAPIStatus(0)))("IsApi") = "Y"

                                End If

                                MsgBox("We have sent api key to your mail id. Please check email.")

                            End If


                        End If
                    End If


                Else
                    MsgBox("Please select party name under company.")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sends the internal key request with reqtype "generateapikeyinternal". The selected node's
    ''' own Name is looked up as a company UserID. A company node matches, and its ID is sent as
    ''' both fromuserid and touserid. A ledger node such as "C1#L7" does not match, so the Else
    ''' branch sends L7 to C1.
    ''' </summary>
    Private Sub SendStatementToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendStatementToolStripMenuItem.Click
        Try
            Dim clrNode As TreeNode = TvCompany.SelectedNode
            If (clrNode IsNot Nothing) And (clrNode.Parent.Name IsNot Nothing) Then
                If (clrNode.Parent IsNot Nothing) Then

                    Dim CompanyLedger() As DataRow = ObjConMod.DtOnlineCompany.Select("UserID='" + clrNode.Name + "'")
                    If CompanyLedger.Length > 0 Then
                        If MsgBox("Are you sure, you want to generate api key.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            ' The company node's Name has no "#", so Split gives the whole name at
                            ' index 0.
                            jsonString = BuildRequest("reqtype", "generateapikeyinternal", "userid", ObjConMod.GlobleEMail, "passwd", ObjConMod.GloblePass, "fromuserid", clrNode.Name.Split("#")(0), "touserid", clrNode.Name.Split("#")(0), "serialno", ObjConMod.GetHDSno())
                            Dim ComJsonEncString As String = ObjConMod.EncryptWithKey(jsonString, "CHANGEME")
                            Dim ComJsonDecString As String = ObjConMod.GetWebData(ComJsonEncString, ObjConMod.ApiUrl)
                            Dim JsonDecrString As String = ObjConMod.DecryptWithKey(ComJsonDecString, "CHANGEME")
                            Dim job As JObject = JObject.Parse(JsonDecrString)
                            Dim classlist As JToken = job.SelectToken("response")
                            Dim response As String = classlist.ToString()
                            If response.ToUpper() = """OK""" Then
                                MsgBox("We have sent api key to your mail id. Please check email.")
                            Else
                                MsgBox("Unable to disable api. Check Internet.")
                            End If
                        End If


                    Else
                        ' This branch assumes a ledger name containing "#". Otherwise index 1
                        ' throws and the empty Catch ends the handler.
                        Dim CompanyLedgers() As DataRow = ObjConMod.DtOnlineCompany.Select("UserID='" + clrNode.Parent.Name + "'")
                        If MsgBox("Are you sure, you want to generate api key.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            jsonString = BuildRequest("reqtype", "generateapikeyinternal", "userid", ObjConMod.GlobleEMail, "passwd", ObjConMod.GloblePass, "fromuserid", clrNode.Name.Split("#")(1), "touserid", clrNode.Name.Split("#")(0), "serialno", ObjConMod.GetHDSno())
                            Dim ComJsonEncString As String = ObjConMod.EncryptWithKey(jsonString, "CHANGEME")
                            Dim ComJsonDecString As String = ObjConMod.GetWebData(ComJsonEncString, ObjConMod.ApiUrl)
                            Dim JsonDecrString As String = ObjConMod.DecryptWithKey(ComJsonDecString, "CHANGEME")
                            Dim job As JObject = JObject.Parse(JsonDecrString)
                            Dim classlist As JToken = job.SelectToken("response")
                            Dim response As String = classlist.ToString()
                            If response.ToUpper() = """OK""" Then
                                MsgBox("We have sent api key to your mail id. Please check email.")
                            Else
                                MsgBox("Unable to disable api. Check Internet.")
                            End If

                        End If
                    End If
                Else
                    MsgBox("Please select company.")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Asks the server to disable a ledger's API key, using the same IDs as
    ''' GenerateApiStripMenuItem_Click. On OK, the first matching roster row is set to IsApi "N" so
    ''' it mirrors the server. Any other reply shows a failure message.
    ''' </summary>
    Private Sub StatementRequestToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatementRequestToolStripMenuItem.Click
        Try
            Dim clrNode As TreeNode = TvCompany.SelectedNode
            If (clrNode IsNot Nothing) And (clrNode.Parent.Name IsNot Nothing) Then
                If ((clrNode.Parent.Name <> "-1") And (clrNode.Parent IsNot Nothing)) Then

                    Dim CompanyLedger() As DataRow = ObjConMod.DtOnlineCompany.Select("UserID='" + clrNode.Parent.Name + "'")
                    If CompanyLedger.Length > 0 Then
                        If MsgBox("Are you sure, you want to disable api key for " & clrNode.Text & ".", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            jsonString = BuildRequest("reqtype", "disableapi", "userid", ObjConMod.GlobleEMail, "passwd", ObjConMod.GloblePass, "fromuserid", clrNode.Name.Split("#")(1), "touserid", clrNode.Name.Split("#")(0), "serialno", ObjConMod.GetHDSno())
                            Dim ComJsonEncString As String = ObjConMod.EncryptWithKey(jsonString, "CHANGEME")
                            Dim ComJsonDecString As String = ObjConMod.GetWebData(ComJsonEncString, ObjConMod.ApiUrl)
                            Dim JsonDecrString As String = ObjConMod.DecryptWithKey(ComJsonDecString, "CHANGEME")
                            Dim job As JObject = JObject.Parse(JsonDecrString)
                            Dim classlist As JToken = job.SelectToken("response")
                            Dim response As String = classlist.ToString()
                            If response.ToUpper() = """OK""" Then
                                Dim ObjAPIStatus As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & clrNode.Name.Split("#")(0) & "' and LedgerID='" & clrNode.Name.Split("#")(1) & "'")
                                If ObjAPIStatus.Length > 0 Then
                                    ObjConMod.dtRoaster.Rows(ObjConMod.dtRoaster.Rows.IndexOf(ObjAPIStatus(0)))("IsApi") = "N"
                                End If
                                MsgBox("Api successfully disabled.")
                            Else
                                MsgBox("Unable to disable api. Check Internet.")
                            End If
                        End If
                    End If

                Else
                    MsgBox("Please select party name under company.")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LinkLabel7_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel7.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub


    ''' <summary>
    ''' Removes a node from the tree without any server call. A company node's window and node are
    ''' removed only while a window of the third type is open. A ledger node's matching roster rows
    ''' are deleted locally before its node is removed. This handler has no Try, so a missing window
    ''' name raises an unhandled exception.
    ''' </summary>
    Private Sub TemporaryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TemporaryToolStripMenuItem.Click
        Dim clrNode As TreeNode = TvCompany.SelectedNode
        If clrNode IsNot Nothing Then
            If Not IsNothing(clrNode.Parent) Then
                If clrNode.Parent.Name = "-1" Then
                    Dim col As FormCollection = Application.OpenForms()
                    If col.OfType(Of FrmTally)().Any Then
                        ' The window is looked up by the company node's Name. Because of the type
                        ' test above, nothing happens when only ODBC or URL windows are open.
                        col(clrNode.Name).Close()
                        TvCompany.SelectedNode.Remove()
                    End If
                Else
                    Dim CompanyLedger() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & clrNode.Parent.Name & "' and LedgerID='" & TvCompany.SelectedNode.Name.Split("#")(1) & "'")
                    Dim i As Integer = 0
                    If CompanyLedger.Length > 0 Then
                        ' Select returns a separate array, so removing its rows from the table
                        ' does not disturb this loop.
                        For i = 0 To CompanyLedger.Length - 1
                            ObjConMod.dtRoaster.Rows.Remove(CompanyLedger(i))
                        Next
                    End If
                    TvCompany.SelectedNode.Remove()
                End If
            Else
                MsgBox("Please select Company or Ledger")
            End If
        Else
            MsgBox("Please select Company or Ledger")
        End If
    End Sub

    ''' <summary>
    ''' Removes a node permanently. For a company node it only does a temporary removal: the window
    ''' whose Tag matches its type closes its XMPP connection, then the window closes and the node
    ''' goes. For a ledger node it sends "delfriend" with requestid set to the company ID and
    ''' friendid set to the ledger ID, then disconnects the user and removes the node. Any exception
    ''' shows "Can't Remove."
    ''' </summary>
    Private Sub PermanentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PermanentToolStripMenuItem.Click
        Try
            Dim clrNode As TreeNode = TvCompany.SelectedNode

            If clrNode IsNot Nothing Then
                If Not IsNothing(clrNode.Parent) Then
                    If MsgBox("Are you sure, you want to disconnect permanently?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        If clrNode.Parent.Name = "-1" Then
                            MsgBox("Sorry! Company Can't disconnect permanently. It will be temporary.")
                            Dim col As FormCollection = Application.OpenForms()

                            If col.OfType(Of FrmTally)().Any Then
                                If col(clrNode.Name).Tag = "Tally" Then
                                    ' The XMPP connection is closed before the window itself,
                                    ' while the window can still be reached through OpenForms.
                                    DirectCast(col(clrNode.Name), FrmTally).xmpp.Close()
                                    col(clrNode.Name).Close()
                                    TvCompany.SelectedNode.Remove()
                                End If

                            End If
                            If col.OfType(Of FrmODBC)().Any Then
                                If col(clrNode.Name).Tag = "ODBC" Then
                                    DirectCast(col(clrNode.Name), FrmODBC).xmpp.Close()
                                    col(clrNode.Name).Close()
                                    TvCompany.SelectedNode.Remove()
                                End If

                            End If
                            If col.OfType(Of FrmURL)().Any Then
                                If col(clrNode.Name).Tag = "URL" Then
                                    DirectCast(col(clrNode.Name), FrmURL).xmpp.Close()
                                    col(clrNode.Name).Close()
                                    TvCompany.SelectedNode.Remove()
                                End If
                            End If

                        Else
                            Dim CompanyLedger() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & clrNode.Parent.Name & "' and LedgerID='" & TvCompany.SelectedNode.Name.Split("#")(1) & "'")
                            Dim i As Integer = 0
                            If CompanyLedger.Length > 0 Then
                                ' The request is sent only when the ledger still has a roster row.
                                ' Without one, the server is not told, but the disconnect and node
                                ' removal below still run.
                                Dim jsonString As String = BuildRequest("reqtype", "delfriend", "userid", ObjConMod.GlobleEMail, "passwd", ObjConMod.GloblePass, "requestid", TvCompany.SelectedNode.Name.Split("#")(0), "friendid", TvCompany.SelectedNode.Name.Split("#")(1))
                                Dim ComJsonEncString As String = ObjConMod.EncryptWithKey(jsonString, "CHANGEME")
                                Dim ComJsonDecString As String = ObjConMod.GetWebData(ComJsonEncString, ObjConMod.ApiUrl)
                                Dim job As JObject = JObject.Parse(ObjConMod.DecryptWithKey(ComJsonDecString, "CHANGEME"))
                                Dim classlist As JToken = job.SelectToken("response")
                                Dim response As String = classlist.ToString()
                                If response.ToUpper() = """OK""" Then
                                    ' Only the first matching row is removed, because i is still
                                    ' 0. Other duplicates stay in dtRoaster.
                                    ObjConMod.dtRoaster.Rows.Remove(CompanyLedger(i))
                                Else
                                    MsgBox("Remove Failed.")
                                End If

                            End If

                            ' These steps run whether or not the server accepted the removal.
                            ' DisconnetUser is called over the company window's XMPP connection
                            ' with the ledger ID, and the node is removed.
                            Dim col As FormCollection = Application.OpenForms()

                            If col.OfType(Of FrmTally)().Any Then
                                If col(clrNode.Parent.Name).Tag = "Tally" Then
                                    ' Each block checks the parent company window's Tag, so only
                                    ' the window of the matching type sends the disconnect for
                                    ' this ledger ID.
                                    ObjConMod.DisconnetUser(DirectCast(col(clrNode.Parent.Name), FrmTally).xmpp, TvCompany.SelectedNode.Name.Split("#")(1))
                                End If
                            End If
                            If col.OfType(Of FrmODBC)().Any Then
                                If col(clrNode.Parent.Name).Tag = "ODBC" Then
                                    ObjConMod.DisconnetUser(DirectCast(col(clrNode.Parent.Name), FrmODBC).xmpp, TvCompany.SelectedNode.Name.Split("#")(1))
                                End If
                            End If
                            If col.OfType(Of FrmURL)().Any Then
                                If col(clrNode.Parent.Name).Tag = "URL" Then
                                    ObjConMod.DisconnetUser(DirectCast(col(clrNode.Parent.Name), FrmURL).xmpp, TvCompany.SelectedNode.Name.Split("#")(1))
                                End If

                            End If
                            TvCompany.SelectedNode.Remove()

                        End If
                    End If
                Else
                    MsgBox("Please select Company or Ledger")
                End If
            Else
                MsgBox("Please select Company or Ledger")
            End If
        Catch ex As Exception
            ' Covers failed requests, decryption and parse errors, and names with no matching open
            ' form. Any step already done before the failure, such as a closed connection or a
            ' removed row, is not undone.
            MsgBox("Can't Remove.")
        End Try
    End Sub

End Class
