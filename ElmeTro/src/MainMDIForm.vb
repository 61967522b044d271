' Hosts the main MDI window. On load it fetches the user's company list and ledger roster from the
' remote API, fills the shared ObjConMod tables and builds the TvCompany tree, then sends tree
' clicks and context-menu commands to the per-company child forms. Every server call follows one
' pattern: a JSON string with the global e-mail and password is encrypted with EncryptWithKey,
' posted through GetWebData to ApiUrl, decrypted with DecryptWithKey and judged by its "response"
' field equalling OK. The tree is the state the handlers share: the root is named "-1", company
' nodes sit under it and are looked up as open forms by their node name, and ledger nodes below
' them have names that split on "#" into a company id and a ledger id. The context-menu handlers
' act on TvCompany.SelectedNode, which a right-click sets before the menu opens, and find child
' forms through Application.OpenForms by name and Tag.
Imports System.Threading
Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.Win32


Public Class MainMDIForm

    ''' <summary>
    ''' Root of TvCompany, built in LoadFormInBackground. Its Name "-1" is the marker the handlers
    ''' test through Parent.Name to tell a company node, whose parent is the root, from a ledger
    ''' node, whose parent is a company.
    ''' </summary>
    Dim root As TreeNode
    Dim EmailId As String = ""
    Dim Passwd As String = ""
    Private Declare Function PostMessage Lib "coredll.dll" (
        ByVal hWnd As IntPtr,
        ByVal Msg As Integer,
        ByVal wParam As Integer,
        ByVal lParam As Integer) As IntPtr

    ''' <summary>
    ''' Scrollbar selectors for ShowScrollBar. Only SB_BOTH is passed, which acts on the horizontal
    ''' and vertical bars together. WM_NCCALCSIZE is the message Windows sends when it recalculates
    ''' the window's non-client area.
    ''' </summary>
    Const SB_HORZ As Integer = &H0
    Const SB_VERT As Integer = &H1
    Const SB_CTL As Integer = &H2
    Const SB_BOTH As Integer = &H3
    Const WM_NCCALCSIZE As Integer = &H83

    ''' <summary>
    ''' Win32 ShowScrollBar from user32. A bShow value of zero hides the chosen bars instead of
    ''' showing them.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function ShowScrollBar(
        ByVal hWnd As IntPtr,
        ByVal wBar As Integer,
        ByVal bShow As Integer) As Integer
    End Function

    ''' <summary>
    ''' Each time the non-client area is recalculated, both scrollbars of this window's handle are
    ''' hidden before the base handler runs. The False argument converts to 0, the hide value. Every
    ''' message, this one included, still reaches MyBase.WndProc, so default processing is kept.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_NCCALCSIZE
                ShowScrollBar(m.HWnd, SB_BOTH, False)
        End Select
        MyBase.WndProc(m)
    End Sub
    ''' <summary>
    ''' Activation and deactivation switch ObjConMod.IsOnline between "Y" and "N" and show the same
    ''' state in the title as "&lt;company&gt; - Online" or "&lt;company&gt; - Available". The flag
    ''' therefore follows whether this window has focus.
    ''' </summary>
    Private Sub MainMDIForm_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ObjConMod.IsOnline = "Y"
        Me.Text = _Company + " - Online"
    End Sub

    Private Sub MainMDIForm_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        ObjConMod.IsOnline = "N"
        Me.Text = _Company + " - Available"
    End Sub

    ''' <summary>
    ''' Closing asks for confirmation first. On No, e.Cancel keeps the window open. On Yes, each
    ''' open child form is shut down according to its Tag, then the process ends with
    ''' Environment.Exit(-1), so no later closing handlers or normal shutdown run. Anything that
    ''' must be released has to happen before that call.
    ''' </summary>
    Private Sub MainMDIForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            If MsgBox("Are you sure to close ElmeTro?", MsgBoxStyle.YesNo, "ElmeTro Alert") = MsgBoxResult.Yes Then
                Try
                    ' Tags "Busy" and "Tally" are compared as written, while "URL" and "ODBC" are
                    ' upper-cased first, so only those two match in any letter case. Forms with no
                    ' Tag are skipped.
                    Dim fc As FormCollection = Application.OpenForms
                    For Each frm As Form In fc

                        If Not frm.Tag Is Nothing Then
                            If frm.Tag = "Busy" Then
                                Try
                                    ' CloseBusyConn runs in its own Try, so a failure there still
                                    ' lets the xmpp member be closed on the next line. The form is
                                    ' fetched again by name, which gives the first open form with
                                    ' that name.
                                    CType(fc(frm.Name), FrmBusy).CloseBusyConn()
                                Catch ex As Exception
                                End Try
                                ' Each branch casts by Tag, so a form's Tag must match its real
                                ' type. A mismatch throws, and the outer Catch ends the loop for
                                ' the remaining forms while shutdown still goes ahead below.
                                CType(frm, FrmBusy).xmpp.Close()
                            ElseIf frm.Tag = "Tally" Then
                                CType(frm, FrmTally).xmpp.Close()
                            ElseIf frm.Tag.ToString().ToUpper() = "URL" Then
                                CType(frm, FrmURL).xmpp.Close()
                            ElseIf frm.Tag.ToString().ToUpper() = "ODBC" Then
                                CType(frm, FrmODBC).xmpp.Close()
                            End If
                        End If

                    Next
                Catch ex As Exception
                End Try
                ' The tray icon is hidden and the shared SQL connection is closed before the
                ' process is ended, because nothing runs after Environment.Exit.
                NotifyIcon1.Visible = False
                ObjConMod.SqlConn.Close()
                Environment.Exit(-1)
            Else
                e.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs synchronously from Load on the UI thread. It builds the tree root and both shared
    ''' tables, requests the company list and the roster, then adds up to 25 companies through
    ''' AddOnlineCompany and their ledger nodes through AdRoasterTreeView, updating the splash label
    ''' as it goes.
    ''' </summary>
    Private Sub LoadFormInBackground()
        Try

            ' Turning this off disables the cross-thread access check for every control in the
            ' process, not just this form. Calls into controls from other threads are then no
            ' longer reported.
            Control.CheckForIllegalCrossThreadCalls = False
            Me.Text = _Company
            Splash.ShowInTaskbar = False
            ' The root's Name "-1" is what later handlers test through Parent.Name. Its Text
            ' "Company" is what the double-click and voucher handlers compare, to stop on the root
            ' or to accept only company nodes.
            root = New TreeNode("Company")
            root.Name = "-1"
            root.Text = "Company"
            root.Tag = "Company"
            TvCompany.Nodes.Add(root)

            ' Both tables lose their rows and columns and are redefined on each load. Column order
            ' in DtOnlineCompany matters, because SettingToolStripMenuItem_Click reads items 0 to
            ' 3 by position as UserID, CompanyName, IpAdd and PortNo.
            ObjConMod.DtOnlineCompany.Rows.Clear()
            ObjConMod.DtOnlineCompany.Columns.Clear()
            ObjConMod.dtRoaster.Rows.Clear()
            ObjConMod.dtRoaster.Columns.Clear()
            ObjConMod.DtOnlineCompany.Columns.Add("UserID", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("CompanyName", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("IpAdd", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("PortNo", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("MaxCompanyAdd", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("AllowPaymentVoucher", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("AllowSalesVoucher", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("software", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("DSN", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("DSNID", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("DSNPWD", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("frmbooksdate", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("postfromdate", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("passw", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("mobileno", GetType(System.String))
            ObjConMod.DtOnlineCompany.Columns.Add("importfromexcel", GetType(System.String))


            ObjConMod.dtRoaster.Columns.Add("LedgerID", GetType(System.String))
            ObjConMod.dtRoaster.Columns.Add("CompanyID", GetType(System.String))
            ObjConMod.dtRoaster.Columns.Add("LedgerName", GetType(System.String))
            ObjConMod.dtRoaster.Columns.Add("Software", GetType(System.String))
            ObjConMod.dtRoaster.Columns.Add("IsApi", GetType(System.String))
            ObjConMod.dtRoaster.Columns.Add("MobileNo", GetType(System.String))
            ObjConMod.dtRoaster.Columns.Add("RegID", GetType(System.String))


            Dim SResponse As String
            Dim LResponse As String
            Dim ResDs As DataSet
            Dim test As String
            Dim jsonString As String

            ' Both requests use the same envelope: a reqtype plus the stored e-mail and password,
            ' encrypted before GetWebData posts them to ApiUrl. The company-list reply is read as
            ' JSON and the friend-list reply as XML, both after DecryptWithKey.
            jsonString = "{""reqtype"":""companylist"",""userid"":""" & GlobleEMail &
                  """,""passwd"":""" & GloblePass & """}"
            SResponse = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)

            jsonString = "{""reqtype"":""friendlistnew"",""userid"":""" & GlobleEMail &
                         """,""passwd"":""" & GloblePass & """}"
            LResponse = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)
            Dim XMLSR As IO.StringReader
            ' ReadXml infers tables from the decrypted friend-list XML, and Tables(0) is the first
            ' table the reader creates.
            XMLSR = New IO.StringReader(DecryptWithKey(LResponse, "YOUR_ENCRYPTION_KEY"))
            ResDs = New DataSet
            ResDs.ReadXml(XMLSR)
            ' The roaster table is replaced by the first table of the friend-list XML, discarding
            ' the columns defined above. The lookups on CompanyID, LedgerID, LedgerName and IsApi
            ' therefore depend on the server response carrying those columns. A reply with no
            ' tables keeps the empty roster built above.
            If ResDs.Tables.Count > 0 Then ObjConMod.dtRoaster = ResDs.Tables(0)

            ' Every backslash in the decrypted text is doubled before parsing. A lone backslash
            ' inside a value, as in a path or DSN string, is therefore read as a literal character
            ' instead of starting a JSON escape. An already escaped pair becomes four backslashes
            ' and parses back as two.
            Dim obj As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(SResponse, "YOUR_ENCRYPTION_KEY").Replace("\", "\\"))
            Dim CResponse = obj.SelectToken("response").ToString()
            ' i indexes the companies array. last tells AddOnlineCompany whether the current entry
            ' is the final one in the whole server list. IsCompany records that at least one
            ' AddOnlineCompany call returned without throwing.
            Dim i As Integer = 0
            Dim cnt As Integer = 0
            Dim last As Boolean = False
            Dim IsCompany As Boolean = False

            ' The status is compared after trimming quote characters and upper-casing, so ok, OK
            ' and a quoted "OK" all pass. Any other value, an empty one included, goes to the
            ' failure branch.
            If CResponse.Trim(""""c).ToUpper = "OK" Then
                ' last becomes True only at the final index of the full list. With 40 companies
                ' the 25th call, which ends the loop, still receives False.
                For i = 0 To obj.SelectToken("companies").Count - 1
                    If (i = obj.SelectToken("companies").Count - 1) Then
                        last = True
                    End If

                    ' Each field is taken with ToString and has every double-quote character
                    ' removed, inside the value as well as around it. Arguments are positional, so
                    ' their order must match AddOnlineCompany's parameters; invoiceaddedit and
                    ' serverurl are also trimmed of spaces. A missing field makes SelectToken
                    ' return Nothing, ToString then throws, and loading ends in the Catch.
                    AddOnlineCompany(obj.SelectToken("companies")(i).SelectToken("userid").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("compname").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("ipaddress").ToString().Replace("""", ""), TvCompany, Me, last, obj.SelectToken("companies")(i).SelectToken("maxcompanyadd").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("allowpaymentvoucher").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("allowsalesvoucher").ToString().Replace("""", "") _
                       , obj.SelectToken("companies")(i).SelectToken("software").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("dsn").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("dsnid").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("dsnpwd").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("frmbooksdate").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("postfromdate").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("passwd").ToString().Replace("""", "") _
                        , obj.SelectToken("companies")(i).SelectToken("importfromexcel").ToString().Replace("""", ""), obj.SelectToken("companies")(i).SelectToken("invoiceaddedit").ToString().Replace("""", "").Trim, obj.SelectToken("companies")(i).SelectToken("serverurl").ToString().Replace("""", "").Trim, obj.SelectToken("companies")(i).SelectToken("mobileno").ToString().Replace("""", ""))
                    IsCompany = True

                    ' Off the UI thread, the label is updated through BeginInvoke with just the
                    ' company name. On the UI thread, the path Load takes, the text carries a
                    ' counter. With 40 companies the third entry reads "Loading (3/25) <name>";
                    ' with 7 it reads "Loading (3/7) <name>".
                    If Splash.lblAppStatus.InvokeRequired Then
                        Dim deleg As New SplashChange_Delegate(AddressOf SplashChange)
                        Splash.lblAppStatus.BeginInvoke(deleg, "Loading " & obj.SelectToken("companies")(i).SelectToken("compname").ToString().Replace("""", ""))
                    Else
                        SplashChange("Loading (" & (i + 1) & "/" &
                                     IIf(obj.SelectToken("companies").Count >= 25, 25, obj.SelectToken("companies").Count) & ") " & obj.SelectToken("companies")(i).SelectToken("compname").ToString().Replace("""", ""))
                    End If

                    ' Ledger children are added only for companies whose software value equals the
                    ' literal compared here. There is one AdRoasterTreeView call per roster row
                    ' whose CompanyID equals the company's userid, passing LedgerID, LedgerName
                    ' and that userid.
                    Dim nCounter As Integer = 0
                    If obj.SelectToken("companies")(i).SelectToken("software").ToString().Replace("""", "") = "Tally Solutions" Then
                        Dim drs As DataRow() = dtRoaster.Select("CompanyID='" & obj.SelectToken("companies")(i).SelectToken("userid").ToString().Replace("""", "") & "'")
                        For Each dr As DataRow In drs
                            nCounter = nCounter + 1
                            AdRoasterTreeView(dr("LedgerID"), dr("LedgerName"), obj.SelectToken("companies")(i).SelectToken("userid").ToString().Replace("""", ""))
                        Next
                    End If

                    ' The loop stops after index 24, so at most 25 companies are loaded. With 40
                    ' companies, entries 0 to 24 get nodes and the remaining 15 are skipped. The
                    ' splash counter's total is capped at 25.
                    If i = 24 Or i = obj.SelectToken("companies").Count - 1 Then
                        ' The inner test always succeeds because last was just set. The splash
                        ' gets its final message and is closed once, and Exit For leaves the loop.
                        last = True
                        If last = True Then
                            SplashChange("Loading Completed.")
                            Splash.Close()
                        End If
                        Exit For

                    End If
                Next

                ' An empty companies array skips the loop body entirely, so the splash is finished
                ' here instead.
                If obj.SelectToken("companies").Count = 0 Then
                    SplashChange("Loading Completed.")
                    Splash.Close()
                End If
                ' IsCompany is still False only when no company was added, the empty list
                ' included. In that case the registration form is opened as an MDI child.
                If IsCompany = False Then
                    RegisterCompany()
                End If

            Else
                ' A status other than OK closes the splash without adding any company nodes, so
                ' the tree holds only its root.
                Splash.Close()
                MsgBox("Unable to load companies.")
            End If
        Catch ex As Exception
            ' Any failure during loading closes the splash and shows a message; the tree keeps
            ' whatever nodes were added so far.
            Splash.Close()
            MsgBox("Unable to load companies.")
        End Try
    End Sub

    ''' <summary>
    ''' Loading runs inside Load, so the main window appears only after the company list, the roster
    ''' and the splash delays have all finished.
    ''' </summary>
    Public Sub MainMDIForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        LoadFormInBackground()
    End Sub
    ''' <summary>
    ''' Matches SplashChange's signature, so a status update can be queued on the splash label's
    ''' thread with BeginInvoke.
    ''' </summary>
    Private Delegate Sub SplashChange_Delegate(ByVal StrStatus As String)
    ''' <summary>
    ''' Loading runs on the UI thread from Load, so DoEvents lets the splash label repaint between
    ''' companies. The 200 ms sleep is paid on every call: 25 companies plus the final message add
    ''' about 5.2 s.
    ''' </summary>
    Private Sub SplashChange(ByVal StrStatus As String)
        Application.DoEvents()
        Splash.lblAppStatus.Text = StrStatus
        Threading.Thread.Sleep(200)
    End Sub

    ''' <summary>
    ''' When MaximumSizeChanged fires, the window is sent to the tray. It is taken off the taskbar,
    ''' hidden, minimized and made fully transparent, and the tray icon is shown.
    ''' </summary>
    Private Sub MainMDIForm_MaximumSizeChanged(sender As Object, e As EventArgs) Handles MyBase.MaximumSizeChanged
        Me.ShowInTaskbar = False
        Me.Hide()
        NotifyIcon1.Visible = True
        Me.WindowState = FormWindowState.Minimized
        Me.Opacity = 0
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        ' Use a notification icon to activate the form.
        Me.ShowInTaskbar = True
        ' This reverses the tray steps. Taskbar presence, opacity and visibility come back before
        ' the state returns to Normal, and the icon is hidden again.
        Me.Opacity = 1
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        NotifyIcon1.Visible = False
    End Sub

    ''' <summary>
    ''' Keeps one registration form at a time. An open RsCompany is found by the Name
    ''' "RegisterCompany", which the Else branch gives it, and is brought forward and kept on top.
    ''' Otherwise a new one is created with the stored e-mail and password, made an MDI child of
    ''' this window and docked to fill its client area.
    ''' </summary>
    Private Sub RegisterCompany()
        Dim FCollection As FormCollection
        FCollection = Application.OpenForms
        If FCollection.OfType(Of RsCompany).Any Then
            FCollection.Item("RegisterCompany").Activate()
            FCollection.Item("RegisterCompany").Visible = True
            FCollection.Item("RegisterCompany").TopMost = True
        Else
            Dim Rs As New RsCompany(ObjConMod.GlobleEMail, ObjConMod.GloblePass)
            Rs.Name = "RegisterCompany"
            Rs.MdiParent = Me
            Rs.Dock = DockStyle.Fill
            Rs.Show()

        End If


    End Sub

    ''' <summary>
    ''' Double-clicking a node brings up its company's child form. A ledger node is first resolved
    ''' to its parent company node, and the form is looked up by that node's Name. Blocks for
    ''' FrmODBC, FrmURL, FrmBusy and FrmTally are tried in that order, each entered only while at
    ''' least one form of that type is open. If no open form has that name, the indexer returns
    ''' Nothing, the Tag access throws, and the Catch ends the handler silently.
    ''' </summary>
    Public Shared Sub TvCompany_DoubleClick(sender As Object, e As EventArgs) Handles TvCompany.DoubleClick
        Try
            Dim FCollection As FormCollection
            Dim trn As TreeNode
            FCollection = Application.OpenForms
            If FCollection.OfType(Of FrmODBC).Any Then
                ' The root cannot be opened. The test is by text, so any node whose text is
                ' exactly "Company" also stops here.
                If TvCompany.SelectedNode.Text = "Company" Then Exit Sub
                If TvCompany.SelectedNode.Parent.Name <> "-1" Then
                    trn = TvCompany.SelectedNode.Parent
                Else
                    trn = TvCompany.SelectedNode
                End If

                ' Routing by Tag: forms tagged for FrmTally continue at ts, and URL forms continue
                ' at Urls. Any other tag, such as an ODBC form, is activated in this block.
                If FCollection(trn.Name).Tag = "Tally" Then
                    GoTo ts
                ElseIf FCollection(trn.Name).Tag = "URL" Then
                    GoTo Urls
                Else
                    FCollection(trn.Name).Activate()
                    FCollection(trn.Name).Visible = True
                    FCollection(trn.Name).TopMost = True
                    ' The test reads the selected node's color, but the tab is chosen from the
                    ' company node's color. The tab belongs to the form's first TabControl, found
                    ' inside the control named pnlBorder and then its child Panel2. Here Blue
                    ' opens index 2, Green index 0 and DarkMagenta index 3. The color reset must
                    ' stay after this search; otherwise both nodes would already be black and no
                    ' tab would be chosen.
                    If Not TvCompany.SelectedNode.ForeColor = Color.Black Then

                        For Each ctl As Control In FCollection(trn.Name).Controls
                            If ctl.Name = "pnlBorder" Then
                                For Each pnl As Object In ctl.Controls
                                    If pnl.Name = "Panel2" Then
                                        For Each ct As Object In pnl.Controls
                                            If TypeOf ct Is TabControl Then
                                                Dim tbc As TabControl = ct
                                                If trn.ForeColor = Color.Blue Then
                                                    tbc.SelectTab(2)
                                                ElseIf trn.ForeColor = Color.Green Then
                                                    tbc.SelectTab(0)
                                                ElseIf trn.ForeColor = Color.DarkMagenta Then
                                                    tbc.SelectTab(3)
                                                End If
                                                ' Exit For stops at the first TabControl in Panel2,
                                                ' so only that one is switched.
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                    ' The clicked node and its company node both go back to black with a regular
                    ' font. A second double-click therefore skips the tab switch.
                    TvCompany.SelectedNode.ForeColor = Color.Black
                    trn.ForeColor = Color.Black
                    TvCompany.SelectedNode.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)
                    trn.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)
                End If

            End If
' Reached either by GoTo or by falling through from the first block. If the first block already
' handled an ODBC form and a FrmURL is open, this block activates the same form again, but its
' nodes are already black, so no tab changes.
Urls:
            If FCollection.OfType(Of FrmURL).Any Then
                If TvCompany.SelectedNode.Text = "Company" Then Exit Sub
                If TvCompany.SelectedNode.Parent.Name <> "-1" Then
                    trn = TvCompany.SelectedNode.Parent
                Else
                    trn = TvCompany.SelectedNode
                End If

                If FCollection(trn.Name).Tag = "Tally" Then
                    GoTo ts
                Else
                    FCollection(trn.Name).Activate()
                    FCollection(trn.Name).Visible = True
                    FCollection(trn.Name).TopMost = True
                    If Not TvCompany.SelectedNode.ForeColor = Color.Black Then
                        For Each ctl As Control In FCollection(trn.Name).Controls
                            If ctl.Name = "pnlBorder" Then
                                For Each pnl As Object In ctl.Controls
                                    If pnl.Name = "Panel2" Then
                                        For Each ct As Object In pnl.Controls
                                            If TypeOf ct Is TabControl Then
                                                Dim tbc As TabControl = ct
                                                ' URL forms use the same tab indices as the first
                                                ' block: Blue 2, Green 0, DarkMagenta 3.
                                                If trn.ForeColor = Color.Blue Then
                                                    tbc.SelectTab(2)
                                                ElseIf trn.ForeColor = Color.Green Then
                                                    tbc.SelectTab(0)
                                                ElseIf trn.ForeColor = Color.DarkMagenta Then
                                                    tbc.SelectTab(3)
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                    TvCompany.SelectedNode.ForeColor = Color.Black

                    trn.ForeColor = Color.Black
                    TvCompany.SelectedNode.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)

                    trn.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)

                End If
Busy:
            End If
            If FCollection.OfType(Of FrmBusy).Any Then
                If TvCompany.SelectedNode.Text = "Company" Then Exit Sub
                If TvCompany.SelectedNode.Parent.Name <> "-1" Then
                    trn = TvCompany.SelectedNode.Parent
                Else
                    trn = TvCompany.SelectedNode
                End If

                If FCollection(trn.Name).Tag = "Tally" Then
                    GoTo ts
                Else

                    FCollection(trn.Name).Activate()
                    FCollection(trn.Name).Visible = True
                    FCollection(trn.Name).TopMost = True
                    If Not TvCompany.SelectedNode.ForeColor = Color.Black Then
                        For Each ctl As Control In FCollection(trn.Name).Controls
                            If ctl.Name = "pnlBorder" Then
                                For Each pnl As Object In ctl.Controls
                                    If pnl.Name = "Panel2" Then
                                        For Each ct As Object In pnl.Controls
                                            If TypeOf ct Is TabControl Then
                                                Dim tbc As TabControl = ct
                                                ' In FrmBusy forms, Blue selects the tab named
                                                ' "tbInbox" rather than an index, Green selects
                                                ' index 0 and DarkMagenta index 6.
                                                If trn.ForeColor = Color.Blue Then
                                                    tbc.SelectTab("tbInbox")
                                                ElseIf trn.ForeColor = Color.Green Then
                                                    tbc.SelectTab(0)
                                                ElseIf trn.ForeColor = Color.DarkMagenta Then
                                                    tbc.SelectTab(6)
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                    TvCompany.SelectedNode.ForeColor = Color.Black


                    trn.ForeColor = Color.Black
                    TvCompany.SelectedNode.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)

                    trn.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)
                End If
            End If
' Reached by GoTo from any earlier block or by falling through. The block leaves the handler when
' the resolved form is not tagged for FrmTally, so forms handled earlier are not activated a
' second time here.
ts:
            If FCollection.OfType(Of FrmTally).Any Then
                If TvCompany.SelectedNode.Text = "Company" Then Exit Sub
                If TvCompany.SelectedNode.Parent.Name <> "-1" Then
                    trn = TvCompany.SelectedNode.Parent
                Else
                    trn = TvCompany.SelectedNode
                End If

                If FCollection(trn.Name).Tag <> "Tally" Then
                    Exit Sub
                End If


                FCollection(trn.Name).Activate()
                FCollection(trn.Name).Visible = True
                FCollection(trn.Name).TopMost = True

                If Not TvCompany.SelectedNode.ForeColor = Color.Black Then
                    For Each ctl As Control In FCollection(trn.Name).Controls
                        If ctl.Name = "pnlBorder" Then
                            For Each pnl As Object In ctl.Controls
                                If pnl.Name = "Panel2" Then
                                    For Each ct As Object In pnl.Controls
                                        If TypeOf ct Is TabControl Then
                                            Dim tbc As TabControl = ct
                                            ' In FrmTally forms, Blue opens index 5, Green index 0
                                            ' and DarkMagenta index 6.
                                            If trn.ForeColor = Color.Blue Then
                                                tbc.SelectTab(5)
                                            ElseIf trn.ForeColor = Color.Green Then
                                                tbc.SelectTab(0)
                                            ElseIf trn.ForeColor = Color.DarkMagenta Then
                                                tbc.SelectTab(6)
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If

                TvCompany.SelectedNode.ForeColor = Color.Black
                trn.ForeColor = Color.Black
                TvCompany.SelectedNode.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)

                trn.NodeFont = New System.Drawing.Font(TvCompany.Font, FontStyle.Regular)

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The same entry point as the automatic call at the end of loading, so an already open
    ''' registration form is reused.
    ''' </summary>
    Private Sub tlRegisterCompany_Click(sender As Object, e As EventArgs) Handles tlRegisterCompany.Click
        RegisterCompany()
    End Sub

    ''' <summary>
    ''' Asks for confirmation, hides the tray icon and ends the process with exit code -1.
    ''' Environment.Exit stops the process directly, so the FormClosing steps above do not run on
    ''' this path.
    ''' </summary>
    Private Sub tlExit_Click(sender As Object, e As EventArgs)
        If MsgBox("Are you sure to close ElmeTro?", MsgBoxStyle.YesNo, "ElmeTro Alert") = MsgBoxResult.Yes Then
            NotifyIcon1.Visible = False
            Environment.Exit(-1)
        End If
    End Sub

    ''' <summary>
    ''' Minimizes the main window, hides the splash and shows the tray icon. The window stays on the
    ''' taskbar, while the MaximumSizeChanged path also hides it and sets its opacity to zero.
    ''' </summary>
    Private Sub tlMinimize_Click(sender As Object, e As EventArgs)
        Me.WindowState = FormWindowState.Minimized
        Splash.Visible = False
        NotifyIcon1.Visible = True

    End Sub

    ''' <summary>
    ''' A right-click first selects the node under the pointer, so the context-menu handlers, which
    ''' read SelectedNode, act on that node. The part of the node name before "#" names the company
    ''' form; a company node has no "#" and uses its whole name. Menu item 7 is shown, and
    ''' mnuTallyImport enabled, only for a form tagged for FrmTally whose BtnPaymentExcel.Tag is
    ''' "Y"; otherwise item 7 is hidden. Clicking empty space leaves SelectedNode as Nothing, the
    ''' name access throws, and no menu appears. Other mouse buttons do nothing here.
    ''' </summary>
    Public Shared Sub TvCompany_Click(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles TvCompany.Click
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim Fc As FormCollection
                Fc = Application.OpenForms

                Dim tn As TreeNode
                TvCompany.SelectedNode = TvCompany.GetNodeAt(e.Location)
                tn = TvCompany.SelectedNode

                If Fc(tn.Name.Split("#")(0)).Tag = "Tally" Then
                    Dim test As FrmTally = Fc(tn.Name.Split("#")(0))
                    If test.BtnPaymentExcel.Tag = "Y" Then
                        MainMDIForm.mnuTallyImport.Enabled = True
                        TreeViewMenu.Items(7).Visible = True
                    Else
                        MainMDIForm.mnuTallyImport.Enabled = False
                        TreeViewMenu.Items(7).Visible = False
                    End If
                Else
                    TreeViewMenu.Items(7).Visible = False
                End If
                TreeViewMenu.Show(TvCompany.PointToScreen(e.Location))

            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub DisconnectPartyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DisconnectPartyToolStripMenuItem.Click
    End Sub

    ''' <summary>
    ''' Opens settings for a ledger node only; a node whose parent is the root gets the prompt
    ''' instead. The company row is found by the parent node's name with single quotes doubled, as
    ''' DataTable filter syntax requires inside a quoted literal, so a name containing an apostrophe
    ''' matches as written.
    ''' </summary>
    Private Sub SettingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode
            Dim Drr As DataRow()

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then


                If Not TrevN.Parent.Name = "-1" And Not IsNothing(TrevN.Parent) Then
                    Drr = ObjConMod.DtOnlineCompany.Select("UserID='" & Replace(TrevN.Parent.Name, "'", "''") & "'")
                    If Drr.Length > 0 Then
                        Dim SettingForm As New frmSetting
                        ' Row items are read by position, so they rely on the column order defined
                        ' during loading: item 0, UserID, becomes the form Name; item 1,
                        ' CompanyName, its title; items 2 and 3, IpAdd and PortNo, fill the
                        ' labels. Splitting the ledger node's own name on "#" gives the company id
                        ' as part 0 and the ledger id as part 1.
                        SettingForm.lblIpAdd.Text = Drr(0).Item(2).ToString
                        SettingForm.lblCompanyName.Text = TrevN.Tag
                        SettingForm.LedgerID.Text = TrevN.Name.Split("#")(1)
                        SettingForm.lblCompanyID.Text = TrevN.Name.Split("#")(0)
                        SettingForm.lblPortNo.Text = Drr(0).Item(3).ToString
                        SettingForm.Name = Drr(0).Item(0).ToString
                        SettingForm.Text = Drr(0).Item(1).ToString
                        SettingForm.ShowInTaskbar = False

                        ' Shown modeless, centered and on top. Each use creates a new settings
                        ' form.
                        SettingForm.StartPosition = FormStartPosition.CenterScreen
                        SettingForm.TopMost = True
                        SettingForm.BringToFront()
                        SettingForm.Show()

                    End If
                Else
                    MsgBox("Please select party name under company.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new password-change form on each click and shows it modeless, centered and on top;
    ''' any exception is swallowed.
    ''' </summary>
    Private Sub tlSetting_Click(sender As Object, e As EventArgs) Handles tlSetting.Click
        Try
            Dim FrmPass As New frmChangePassword
            FrmPass.StartPosition = FormStartPosition.CenterScreen
            FrmPass.TopMost = True
            FrmPass.Show()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Each link label passes its own Tag as the target to NavigateWebURL with the "default"
    ''' option, so the destination is set on the control, not in the handler.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel6_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel6.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel3_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel4_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel4.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    Private Sub LinkLabel5_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel5.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    ''' <summary>
    ''' Logout opens the _RegPath key in the current user's registry hive for writing and overwrites
    ''' the email, passwd and islog values with empty strings. It then ends the process with exit
    ''' code -1.
    ''' </summary>
    Private Sub tlLogout_Click(sender As Object, e As EventArgs) Handles tlLogout.Click
        If MsgBox("Are you sure, you want to logout.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
            regKey.SetValue("email", "")
            regKey.SetValue("passwd", "")
            regKey.SetValue("islog", "")
            regKey.Close()
            Environment.Exit(-1)
        End If
    End Sub

    ''' <summary>
    ''' Same tray behavior as tlMinimize_Click, triggered when MinimumSizeChanged fires.
    ''' </summary>
    Private Sub MainMDIForm_MinimumSizeChanged(sender As System.Object, e As System.EventArgs) Handles Me.MinimumSizeChanged
        Me.WindowState = FormWindowState.Minimized
        Splash.Visible = False
        NotifyIcon1.Visible = True
    End Sub

    ''' <summary>
    ''' Requests an API key for a ledger node after confirmation. The generateapikey request carries
    ''' the ledger id, part 1 of the node name, as fromuserid; the company id, part 0, as touserid;
    ''' and the GetHDSno value as serialno. On OK, the first roster row matching both ids gets IsApi
    ''' "Y". Any other reply leaves the roster unchanged and shows nothing.
    ''' </summary>
    Private Sub GenerateApiStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles GenerateApiStripMenuItem.Click
        Try

            Dim TrevN As TreeNode
            Dim Drr As DataRow()

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then

                If Not TrevN.Parent.Name = "-1" And Not IsNothing(TrevN.Parent) Then
                    Drr = ObjConMod.DtOnlineCompany.Select("UserID='" & TrevN.Parent.Name & "'")
                    If Drr.Length > 0 Then

                        If MsgBox("Are you sure, you want to generate api key.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then


                            jsonString = "{""reqtype"":""generateapikey"",""userid"":""" & GlobleEMail &
                                        """,""passwd"":""" & GloblePass & """,""fromuserid"":""" & TrevN.Name.Split("#")(1) &
                                        """,""touserid"":""" & TrevN.Name.Split("#")(0) &
                                        """,""serialno"":""" & GetHDSno() & """}"

                            Dim AResponse As String
                            AResponse = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)

                            Dim obj = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(AResponse, "YOUR_ENCRYPTION_KEY"))
                            Dim CResponse = obj.SelectToken("response").ToString()
                            If CResponse.Trim(""""c).ToUpper = "OK" Then

                                ' Looking up the row index leads back to the same row as xDIS(0),
                                ' so only that first match is updated.
                                Dim xDIS As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & TrevN.Name.Split("#")(0) & "' and LedgerID='" & TrevN.Name.Split("#")(1) & "'")
                                If xDIS.Length > 0 Then
                                    ObjConMod.dtRoaster.Rows(ObjConMod.dtRoaster.Rows.IndexOf(xDIS(0)))("IsApi") = "Y"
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
    ''' Handles both kinds of node. A company node matches a DtOnlineCompany row by its own name and
    ''' sends generateapikeyinternal with the company id as both fromuserid and touserid. Any other
    ''' node falls to the Else, which sends the ledger id as fromuserid and the company id as
    ''' touserid. In both cases a reply other than OK shows a failure message.
    ''' </summary>
    Private Sub SendStatementToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SendStatementToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode
            Dim Drr As DataRow()

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then

                If Not IsNothing(TrevN.Parent) Then
                    Drr = ObjConMod.DtOnlineCompany.Select("UserID='" & TrevN.Name & "'")
                    If Drr.Length > 0 Then

                        If MsgBox("Are you sure, you want to generate api key.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then


                            jsonString = "{""reqtype"":""generateapikeyinternal"",""userid"":""" & GlobleEMail &
                                        """,""passwd"":""" & GloblePass & """,""fromuserid"":""" & TrevN.Name.Split("#")(0) &
                                        """,""touserid"":""" & TrevN.Name.Split("#")(0) &
                                        """,""serialno"":""" & GetHDSno() & """}"

                            Dim AResponse As String
                            AResponse = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)

                            Dim obj = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(AResponse, "YOUR_ENCRYPTION_KEY"))
                            Dim CResponse = obj.SelectToken("response").ToString()
                            If CResponse.Trim(""""c).ToUpper = "OK" Then
                                MsgBox("We have sent api key to your mail id. Please check email.")

                            Else
                                MsgBox("Unable to disable api. Check Internet.")
                            End If
                        End If
                    Else
                        Dim xDIS As DataRow() = ObjConMod.DtOnlineCompany.Select("UserID='" & TrevN.Parent.Name & "'")

                        If MsgBox("Are you sure, you want to generate api key.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then


                            jsonString = "{""reqtype"":""generateapikeyinternal"",""userid"":""" & GlobleEMail &
                                        """,""passwd"":""" & GloblePass & """,""fromuserid"":""" & TrevN.Name.Split("#")(1) &
                                        """,""touserid"":""" & TrevN.Name.Split("#")(0) &
                                        """,""serialno"":""" & GetHDSno() & """}"

                            Dim AResponse As String
                            AResponse = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)

                            Dim obj = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(AResponse, "YOUR_ENCRYPTION_KEY"))
                            Dim CResponse = obj.SelectToken("response").ToString()
                            If CResponse.Trim(""""c).ToUpper = "OK" Then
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
    ''' Disables the API for a ledger node with a disableapi request built from the same ids as key
    ''' generation. On OK, the first matching roster row's IsApi goes back to "N" and a success
    ''' message appears. Any other reply shows the failure message and leaves the roster as it was.
    ''' </summary>
    Private Sub StatementRequestToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StatementRequestToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode
            Dim Drr As DataRow()

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then
                If Not TrevN.Parent.Name = "-1" And Not IsNothing(TrevN.Parent) Then
                    Drr = ObjConMod.DtOnlineCompany.Select("UserID='" & TrevN.Parent.Name & "'")
                    If Drr.Length > 0 Then

                        If MsgBox("Are you sure, you want to disable api key for " & TrevN.Tag & ".", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then


                            jsonString = "{""reqtype"":""disableapi"",""userid"":""" & GlobleEMail &
                                        """,""passwd"":""" & GloblePass & """,""fromuserid"":""" & TrevN.Name.Split("#")(1) &
                                        """,""touserid"":""" & TrevN.Name.Split("#")(0) &
                                        """,""serialno"":""" & GetHDSno() & """}"

                            Dim AResponse As String
                            AResponse = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)

                            Dim obj = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(AResponse, "YOUR_ENCRYPTION_KEY"))
                            Dim CResponse = obj.SelectToken("response").ToString()
                            If CResponse.Trim(""""c).ToUpper = "OK" Then

                                Dim xDIS As DataRow() = ObjConMod.dtRoaster.Select("CompanyID='" & TrevN.Name.Split("#")(0) & "' and LedgerID='" & TrevN.Name.Split("#")(1) & "'")
                                If xDIS.Length > 0 Then
                                    ObjConMod.dtRoaster.Rows(ObjConMod.dtRoaster.Rows.IndexOf(xDIS(0)))("IsApi") = "N"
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

    Private Sub LinkLabel7_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel7.LinkClicked
        ObjConMod.NavigateWebURL(sender.Tag, "default")
    End Sub

    ''' <summary>
    ''' Disconnects locally, with no server request. For a company node, its form is closed by name
    ''' and the node removed, but only while at least one FrmTally is open. For a ledger node, every
    ''' roster row with the parent's CompanyID and the node's LedgerID is removed, and the node is
    ''' removed even when no row matched. A node with no parent gets the prompt.
    ''' </summary>
    Private Sub TemporaryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TemporaryToolStripMenuItem.Click
        Dim objOK As TreeNode = TvCompany.SelectedNode
        If Not (objOK Is Nothing) Then
            If Not (IsNothing(objOK.Parent)) Then
                If objOK.Parent.Name = "-1" Then 'Company
                    Dim FCollection As FormCollection
                    FCollection = Application.OpenForms
                    If FCollection.OfType(Of FrmTally).Any Then
                        FCollection(objOK.Name).Close()
                        TvCompany.SelectedNode.Remove()
                    End If

                Else
                    ' Select returns an array rather than a live view, so removing rows while
                    ' walking that array does not disturb the loop.
                    Dim drs As DataRow() = dtRoaster.Select("CompanyID='" & objOK.Parent.Name & "' and LedgerID='" & TvCompany.SelectedNode.Name.Split("#")(1) & "'")
                    Dim i As Integer = 0
                    If drs.Length > 0 Then
                        For i = 0 To drs.Length - 1
                            dtRoaster.Rows.Remove(drs(i))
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
    ''' A company node cannot be removed permanently. After the notice, each open form type is
    ''' checked: if a form with the node's name carries the matching tag, its xmpp member is closed,
    ''' the form is closed and the node removed.
    ''' </summary>
    Private Sub PermanentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PermanentToolStripMenuItem.Click
        Try

            Dim objOK As TreeNode = TvCompany.SelectedNode
            If Not (objOK Is Nothing) Then
                If Not (IsNothing(objOK.Parent)) Then

                    If MsgBox("Are you sure, you want to disconnect permanently?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        If objOK.Parent.Name = "-1" Then 'Company
                            MsgBox("Sorry! Company Can't disconnect permanently. It will be temporary.")
                            Dim FCollection As FormCollection
                            FCollection = Application.OpenForms
                            If FCollection.OfType(Of FrmTally).Any Then
                                If FCollection(objOK.Name).Tag = "Tally" Then

                                    CType(FCollection(objOK.Name), FrmTally).xmpp.Close()
                                    FCollection(objOK.Name).Close()
                                    TvCompany.SelectedNode.Remove()
                                End If
                            End If


                            If FCollection.OfType(Of FrmODBC).Any Then
                                If FCollection(objOK.Name) IsNot Nothing AndAlso FCollection(objOK.Name).Tag = "ODBC" Then

                                    CType(FCollection(objOK.Name), FrmODBC).xmpp.Close()
                                    FCollection(objOK.Name).Close()
                                    TvCompany.SelectedNode.Remove()
                                End If
                            End If


                            If FCollection.OfType(Of FrmURL).Any Then
                                If FCollection(objOK.Name) IsNot Nothing AndAlso FCollection(objOK.Name).Tag = "URL" Then

                                    CType(FCollection(objOK.Name), FrmURL).xmpp.Close()

                                    FCollection(objOK.Name).Close()
                                    TvCompany.SelectedNode.Remove()
                                End If
                            End If


                        Else
                            ' Ledger path: the delfriend request sends the company id as requestid
                            ' and the ledger id as friendid. It is sent only when the roster holds
                            ' a matching row, and on OK only the first match, drs(0), is removed
                            ' from the roster.
                            Dim drs As DataRow() = dtRoaster.Select("CompanyID='" & objOK.Parent.Name & "' and LedgerID='" & TvCompany.SelectedNode.Name.Split("#")(1) & "'")
                            Dim i As Integer = 0
                            If drs.Length > 0 Then

                                Dim jsonString As String
                                jsonString = "{""reqtype"":""delfriend"",""userid"":""" & GlobleEMail &
                                                      """,""passwd"":""" & GloblePass & """,""requestid"":""" & TvCompany.SelectedNode.Name.Split("#")(0) &
                                                      """,""friendid"":""" & TvCompany.SelectedNode.Name.Split("#")(1) & """}"

                                Dim FResponse As String
                                FResponse = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)

                                Dim obj = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(FResponse, "YOUR_ENCRYPTION_KEY"))
                                Dim CResponse = obj.SelectToken("response").ToString()
                                If CResponse.Trim(""""c).ToUpper = "OK" Then
                                    dtRoaster.Rows.Remove(drs(i))
                                Else
                                    MsgBox("Remove Failed.")
                                End If
                            End If

                            ' Whatever the server replied, the company's form, found by the parent
                            ' node's name and a matching tag, is passed to DisconnetUser with this
                            ' ledger id and then has its xmpp member closed. The node is removed
                            ' after these steps.
                            Dim FCollection As FormCollection

                            FCollection = Application.OpenForms
                            If FCollection.OfType(Of FrmTally).Any Then
                                If FCollection(objOK.Parent.Name).Tag = "Tally" Then

                                    ObjConMod.DisconnetUser(CType(FCollection(objOK.Parent.Name), FrmTally).xmpp, TvCompany.SelectedNode.Name.Split("#")(1))

                                    CType(FCollection(objOK.Parent.Name), FrmTally).xmpp.Close()

                                End If
                            End If


                            If FCollection.OfType(Of FrmODBC).Any Then
                                If FCollection(objOK.Parent.Name).Tag = "ODBC" Then

                                    ObjConMod.DisconnetUser(CType(FCollection(objOK.Parent.Name), FrmODBC).xmpp, TvCompany.SelectedNode.Name.Split("#")(1))

                                    CType(FCollection(objOK.Parent.Name), FrmODBC).xmpp.Close()

                                End If
                            End If


                            If FCollection.OfType(Of FrmURL).Any Then
                                If FCollection(objOK.Parent.Name).Tag = "URL" Then

                                    ObjConMod.DisconnetUser(CType(FCollection(objOK.Parent.Name), FrmURL).xmpp, TvCompany.SelectedNode.Name.Split("#")(1))

                                    CType(FCollection(objOK.Parent.Name), FrmURL).xmpp.Close()

                                End If
                            End If


                            TvCompany.SelectedNode.Remove()

                        End If

                    Else
                        MsgBox("Please select Company or Ledger")
                    End If

                End If
            Else
                MsgBox("Please select Company or Ledger")
            End If
        Catch ex As Exception
            ' Any exception, such as a form lookup returning Nothing, ends here with a single
            ' message. Steps already taken, such as a server-side removal, are not undone.
            MsgBox("Can't Remove.")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the statement-request panel for a ledger node on its company's form, found by part 0
    ''' of the node name. The FrmTally and FrmBusy variants get the same setup: the ledger-period
    ''' panel is shown and tagged with the ledger id, the combo gets the ledger name from the node's
    ''' Tag, the send button is tagged with the ledger id, and the display button is swapped for the
    ''' send and request buttons.
    ''' </summary>
    Private Sub StatementRequestToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles StatementRequestToolStripMenuItem1.Click
        Try

            Dim TrevN As TreeNode
            Dim Drr As DataRow()

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then
                If Not TrevN.Parent.Name = "-1" And Not IsNothing(TrevN.Parent) Then
                    Drr = ObjConMod.DtOnlineCompany.Select("UserID='" & TrevN.Parent.Name & "'")
                    If Drr.Length > 0 Then
                        Dim FCollection As FormCollection

                        FCollection = Application.OpenForms
                        If FCollection.OfType(Of FrmTally).Any Then
                            Dim frm As FrmTally

                            Dim busyForm As FrmBusy
                            Dim ltView As String
                            ltView = TrevN.Name.Split("#")(0)
                            Dim LtID As String
                            LtID = TrevN.Name.Split("#")(1)

                            ' The company form's Tag picks the variant. A form with any other tag
                            ' is left untouched and nothing is shown.
                            If FCollection(ltView).Tag = "Tally" Then
                                frm = FCollection(ltView)
                                frm.Show()
                                frm.Activate()
                                frm.Visible = True
                                frm.TopMost = True

                                frm.pnlLedgerPeriod.Visible = True
                                frm.pnlLedgerPeriod.Visible = True
                                frm.pnlLedgerPeriod.Tag = LtID
                                frm.cmbLedgerName.Text = TrevN.Tag
                                frm.BtSendStatement.Tag = LtID
                                frm.BtLedgerDisplay.Visible = False
                                frm.BtSendStatement.Visible = True
                                frm.BtSendStatmentRequest.Visible = True

                            ElseIf FCollection(ltView).Tag = "Busy" Then
                                busyForm = FCollection(ltView)
                                busyForm.Show()
                                busyForm.Activate()
                                busyForm.Visible = True
                                busyForm.TopMost = True

                                busyForm.pnlLedgerPeriod.Visible = True
                                busyForm.pnlLedgerPeriod.Visible = True
                                busyForm.pnlLedgerPeriod.Tag = LtID
                                busyForm.cmbLedgerName.Text = TrevN.Tag
                                busyForm.BtSendStatement.Tag = LtID
                                busyForm.BtLedgerDisplay.Visible = False
                                busyForm.BtSendStatement.Visible = True
                                busyForm.BtSendStatmentRequest.Visible = True
                            End If
                        End If
                    End If

                Else
                    MsgBox("Please select party name under company for statement request.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The voucher and master import commands share one pattern. Only a company node is accepted,
    ''' tested by its parent's text being "Company", and its form, looked up by the node name, must
    ''' be tagged for FrmTally. That form is brought forward and on top, then the matching import
    ''' routine is started on it. Ledger nodes get the prompt, and forms of other types are left
    ''' alone.
    ''' </summary>
    Private Sub PaymentVoucherToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PaymentVoucherToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then

                If TrevN.Parent.Text = "Company" Then
                    Dim FCollection As FormCollection
                    FCollection = Application.OpenForms
                    Dim ltView As String

                    If FCollection.OfType(Of FrmTally).Any Then

                        ltView = TrevN.Name.Split("#")(0)

                        If FCollection(ltView).Tag = "Tally" Then
                            Dim tallyForm As FrmTally
                            tallyForm = FCollection(ltView)
                            tallyForm.Show()
                            tallyForm.Activate()
                            tallyForm.Visible = True
                            tallyForm.TopMost = True
                            tallyForm.PaymentImportSub()

                        End If
                    End If
                Else
                    MsgBox("Please select party name under company for Payment Import.")
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Starts the receipt import on the company's FrmTally form, with the same node and tag checks
    ''' as the payment command.
    ''' </summary>
    Private Sub ReceiptVoucherToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReceiptVoucherToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then

                If TrevN.Parent.Text = "Company" Then
                    Dim FCollection As FormCollection
                    FCollection = Application.OpenForms
                    Dim ltView As String

                    If FCollection.OfType(Of FrmTally).Any Then

                        ltView = TrevN.Name.Split("#")(0)

                        If FCollection(ltView).Tag = "Tally" Then
                            Dim tallyForm As FrmTally
                            tallyForm = FCollection(ltView)
                            tallyForm.Show()
                            tallyForm.Activate()
                            tallyForm.Visible = True
                            tallyForm.TopMost = True
                            tallyForm.ReceiptImportSub()

                        End If
                    End If
                Else
                    MsgBox("Please select party name under company for Payment Import.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts the purchase import, with the same company-node and tag checks as the payment
    ''' command.
    ''' </summary>
    Private Sub PurchaseVoucherToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PurchaseVoucherToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then

                If TrevN.Parent.Text = "Company" Then
                    Dim FCollection As FormCollection
                    FCollection = Application.OpenForms
                    Dim ltView As String

                    If FCollection.OfType(Of FrmTally).Any Then

                        ltView = TrevN.Name.Split("#")(0)

                        If FCollection(ltView).Tag = "Tally" Then
                            Dim tallyForm As FrmTally
                            tallyForm = FCollection(ltView)
                            tallyForm.Show()
                            tallyForm.Activate()
                            tallyForm.Visible = True
                            tallyForm.TopMost = True
                            tallyForm.PurchaseImportSub()

                        End If
                    End If
                Else
                    MsgBox("Please select party name under company for Payment Import.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts the sales import, with the same company-node and tag checks as the payment command.
    ''' </summary>
    Private Sub SalesVoucherToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalesVoucherToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then

                If TrevN.Parent.Text = "Company" Then
                    Dim FCollection As FormCollection
                    FCollection = Application.OpenForms
                    Dim ltView As String

                    If FCollection.OfType(Of FrmTally).Any Then

                        ltView = TrevN.Name.Split("#")(0)

                        If FCollection(ltView).Tag = "Tally" Then
                            Dim tallyForm As FrmTally
                            tallyForm = FCollection(ltView)
                            tallyForm.Show()
                            tallyForm.Activate()
                            tallyForm.Visible = True
                            tallyForm.TopMost = True
                            tallyForm.SalesImportSub()

                        End If
                    End If
                Else
                    MsgBox("Please select party name under company for Payment Import.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts the journal import, with the same company-node and tag checks as the payment command.
    ''' </summary>
    Private Sub JournalVoucherToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles JournalVoucherToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then

                If TrevN.Parent.Text = "Company" Then
                    Dim FCollection As FormCollection
                    FCollection = Application.OpenForms
                    Dim ltView As String

                    If FCollection.OfType(Of FrmTally).Any Then

                        ltView = TrevN.Name.Split("#")(0)

                        If FCollection(ltView).Tag = "Tally" Then
                            Dim tallyForm As FrmTally
                            tallyForm = FCollection(ltView)
                            tallyForm.Show()
                            tallyForm.Activate()
                            tallyForm.Visible = True
                            tallyForm.TopMost = True
                            tallyForm.JournalImportSub()

                        End If
                    End If
                Else
                    MsgBox("Please select party name under company for Journal Import.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts the master import, with the same company-node and tag checks as the payment command.
    ''' </summary>
    Private Sub MastersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MastersToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then

                If TrevN.Parent.Text = "Company" Then
                    Dim FCollection As FormCollection
                    FCollection = Application.OpenForms
                    Dim ltView As String

                    If FCollection.OfType(Of FrmTally).Any Then

                        ltView = TrevN.Name.Split("#")(0)

                        If FCollection(ltView).Tag = "Tally" Then
                            Dim tallyForm As FrmTally
                            tallyForm = FCollection(ltView)
                            tallyForm.Show()
                            tallyForm.Activate()
                            tallyForm.Visible = True
                            tallyForm.TopMost = True
                            tallyForm.MasterImportSub()

                        End If
                    End If
                Else
                    MsgBox("Please select party name under company for Master Import.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts the advanced journal import through JournalAdvanceImportSub, with the same
    ''' company-node and tag checks as the payment command.
    ''' </summary>
    Private Sub AdvancedJournalVoucherToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AdvancedJournalVoucherToolStripMenuItem.Click
        Try

            Dim TrevN As TreeNode

            TrevN = TvCompany.SelectedNode
            If Not IsNothing(TrevN) And Not IsNothing(TrevN.Parent.Name) Then

                If TrevN.Parent.Text = "Company" Then
                    Dim FCollection As FormCollection
                    FCollection = Application.OpenForms
                    Dim ltView As String

                    If FCollection.OfType(Of FrmTally).Any Then

                        ltView = TrevN.Name.Split("#")(0)

                        If FCollection(ltView).Tag = "Tally" Then
                            Dim tallyForm As FrmTally
                            tallyForm = FCollection(ltView)
                            tallyForm.Show()
                            tallyForm.Activate()
                            tallyForm.Visible = True
                            tallyForm.TopMost = True
                            tallyForm.JournalAdvanceImportSub()

                        End If
                    End If
                Else
                    MsgBox("Please select party name under company for Advanced Journal Import.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
