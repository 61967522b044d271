' Runs the form's lifecycle: it loads the screen, handles keyboard shortcuts, links to the Busy
' data object held in FIObj, and shows saved chat messages. Load restyles the controls and fills
' the friend list from roster rows that match the user ID. It then copies txtIpAdd into ipadd and
' passes FIObj and ipadd to ObjConMod.LoadBusyObj, and afterwards loads vouchers, notifications
' and the company connection. CloseDb_Sub reads ipadd to pick the close method, so Load must set
' it before any Activated or Deactivate close. For some user-ID prefixes, ApiAccess gets ZedSales
' login details from cached fields or from a local SQLite table before calling ZedSalesLogin.
Imports System.IO
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports agsXMPP
Imports System.IO.Ports
Imports Microsoft.Office.Interop
Imports System.Data.SQLite
Imports Newtonsoft
Imports System.Security.Cryptography

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Late-bound object, so CloseDB and CloseCSDB are resolved at run time. LoadBusyObj fills it,
    ''' and the close routines set it back to Nothing.
    ''' </summary>
    Dim FIObj As Object

    ''' <summary>
    ''' Runs each time the form gains focus, raising the window and then releasing FIObj.
    ''' </summary>
    Private Sub FrmBusy_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        BringWindowToTop(Me.Handle)
        CloseDb_Sub(FIObj)
    End Sub
    ''' <summary>
    ''' Obj is ByRef so that setting it to Nothing also clears the caller's FIObj field. Errors are
    ''' swallowed, and a failed close skips the reset, so Obj keeps its value and a later call tries
    ''' again.
    ''' </summary>
    Private Sub CloseDb_Sub(ByRef Obj)
        Try
            If Not Obj Is Nothing Then
                ' ToUpper makes the prefix test ignore case, so a value starting "MsAccess" uses
                ' CloseDB and anything else uses CloseCSDB.
                If ipadd.ToUpper.StartsWith("MSACCESS") Then
                    Obj.CloseDB()
                Else
                    Obj.CloseCSDB()
                End If

                Obj = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub FrmBusy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

        ' Clicking any bare part of the form hides Splash.
        Splash.Visible = False
    End Sub

    ''' <summary>
    ''' Always uses CloseDB, whatever ipadd holds. The inner Try swallows any close error, including
    ''' one from an FIObj that is already Nothing, so FIObj is still cleared.
    ''' </summary>
    Public Sub CloseBusyConn()
        Try
            Try
                FIObj.CloseDB()
            Catch ex As Exception
            End Try
            FIObj = Nothing
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Losing focus also releases FIObj, so the object is closed on every focus change.
    ''' </summary>
    Private Sub FrmBusy_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        CloseDb_Sub(FIObj)
    End Sub
    Private Sub FrmBusy_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Holding Ctrl keeps the form open, and then CloseCurrentForm is skipped, so xmpp is only
        ' closed when the form really closes.
        If My.Computer.Keyboard.CtrlKeyDown Then e.Cancel = True
        If Not e.Cancel Then CloseCurrentForm()
    End Sub
    ''' <summary>
    ''' Only closes the xmpp connection, and other code can call it without closing the form.
    ''' </summary>
    Public Sub CloseCurrentForm()
        xmpp.Close()


    End Sub
    Private Sub FrmBusy_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Try

            If e.KeyCode = Keys.Escape Then
                If TabControl1.SelectedTab.Name = "tbMessage" Then
                    ' Must run before the next line zeroes pnlInboxMessage. With an inbox 400
                    ' wide, the friend list becomes 400 and both message panels become 0.
                    pnlFriendList.Width = pnlInboxMessage.Width
                    pnlInboxMessage.Width = 0
                    pnlSendMessage.Width = 0
                End If
                Exit Sub
            End If
            ' Modifiers must equal Control exactly, so Ctrl+Shift+F1 matches none of these
            ' shortcuts.
            If e.KeyCode = Keys.F1 AndAlso e.Modifiers = Keys.Control Then
                MsgBox("Ctrl+F1")
                TabControl1.SelectTab(tbLedgerDetail)
                Exit Sub
            End If

            If e.KeyCode = Keys.F2 AndAlso e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbPending)
                Exit Sub
            End If

            If e.KeyCode = Keys.F3 AndAlso e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbSalesOutbox)
                Exit Sub
            End If

            If e.KeyCode = Keys.F4 AndAlso e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbSent)
                Exit Sub
            End If

            If e.KeyCode = Keys.F5 AndAlso e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbMessage)
                Exit Sub
            End If


            If e.KeyCode = Keys.Return Then
                ' The exact type name is compared, so a control derived from TextBox takes the
                ' Else branch. An error such as a null ActiveControl is swallowed by the outer
                ' Try.
                If Me.ActiveControl.GetType.Name = "TextBox" Then
                    If DirectCast(Me.ActiveControl, TextBox).Multiline = False Then
                        ' Enter acts as Tab in single-line boxes, while multiline boxes keep Enter
                        ' for new lines.
                        System.Windows.Forms.SendKeys.Send(vbTab)
                    End If
                Else
                    System.Windows.Forms.SendKeys.Send(vbTab)

                End If

            End If

        Catch ex As Exception
        End Try
    End Sub
    Private Sub FrmBusy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Label15.Text = "ElmeTro Version " & ObjConMod.AccVersion & " - For Busy Users"
            ' Turns off the cross-thread check for all controls, so code on other threads can set
            ' control properties without an exception.
            Control.CheckForIllegalCrossThreadCalls = False
            Dim ctl As Control
            ' Only top-level controls and the direct children of Panels are restyled. Each takes
            ' Label4's family and size but keeps its own style, so bold labels stay bold.
            For Each ctl In Me.Controls
                If TypeOf ctl Is Label Or TypeOf ctl Is ListView Or TypeOf ctl Is TextBox Or TypeOf ctl Is CheckBox Then
                    ctl.Font = New Font(Label4.Font, ctl.Font.Style)
                ElseIf TypeOf ctl Is Panel Then
                    Dim ctl1 As Control
                    For Each ctl1 In ctl.Controls
                        If TypeOf ctl1 Is Label Or TypeOf ctl1 Is ListView Or TypeOf ctl1 Is TextBox Or TypeOf ctl1 Is CheckBox Then
                            ctl1.Font = New Font(Label4.Font, ctl1.Font.Style)
                        End If

                    Next
                End If
            Next

            ' The ampersand is doubled so the label shows a literal "&" instead of treating it as
            ' a mnemonic.
            lblCmpName.Text = CmbCompany.Text.Replace("&", "&&")
            pnlfriendListWidth = pnlFriendList.Width

            ListViewWidth = 800
            pnlVoucher.BackgroundImage = My.Resources.FormBgFull
            pnlVoucherInbox.BackgroundImage = My.Resources.FormBgFull
            pnlSales.BackgroundImage = My.Resources.FormBgFull
            pnlSalesInbox.BackgroundImage = My.Resources.FormBgFull
            pnlAlert.BackgroundImage = My.Resources.FormBG
            pnlBorder.Width = Me.Width
            pnlBorder.Height = Me.Height
            ' ipadd has to be set here, before LoadBusyObj, because CloseDb_Sub reads it.
            ipadd = txtIpAdd.Text
            ' Apostrophes are doubled for the DataTable filter, so an ID like O'Neil becomes
            ' 'O''Neil'. Each matching row goes to the list view, through BeginInvoke when called
            ' off the UI thread, and to the roster tree.
            For Each dRow As DataRow In ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "'")
                If LvFriendListMessage.InvokeRequired Then
                    Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                    LvFriendListMessage.BeginInvoke(d, New Object() {dRow("LedgerID"), dRow("LedgerName"), ""})
                Else
                    LvFriendListLoad(dRow("LedgerID"), dRow("LedgerName"), "")
                End If
                ObjConMod.AdRoasterTreeView(dRow("LedgerID"), dRow("LedgerName"), txtUserID.Text)
            Next
            ObjConMod.LoadBusyObj(FIObj, ipadd)

            LoadVoucher()
            LoadNotifications()
            StartConnectAndLoadCompany()
            ' The prefix test ignores case, so "trust1" and "Zenbenor2" both match.
            If txtUserID.Text.ToUpper.StartsWith("TRUST") Or txtUserID.Text.ToUpper.StartsWith("ZENBENOR") Then
                ChkBatchIMEI.Visible = True
                ApiAccess()
            Else
                ChkBatchIMEI.Visible = False
            End If

            Me.BringToFront()
        Catch ex As Exception
            ' Any failure stops the remaining load steps and shows only the exception message.
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Three cached values (ZedLoginID, AuthPWD, ZedSaleFromCode) allow a direct login. Otherwise
    ''' the corporate table is searched for this user and disk serial. A hit caches the columns,
    ''' logs in and tags the logo "Registered", while no hit leaves it "Register". User IDs with
    ''' other prefixes hide the registration controls.
    ''' </summary>
    Private Sub ApiAccess()
        Dim UserName As String = txtUserID.Text
        Dim sqlReader As SQLiteDataReader

        Try
            If UserName.ToUpper.StartsWith("TRUST") Or UserName.ToUpper.StartsWith("ZENBENOR") Then
                PicLogoZenbenor.Visible = True
                PicLogoZenbenor.Enabled = True
                PicLogoZenbenor.Image = My.Resources.registerzedsales
                PicLogoZenbenor.Tag = "Register"
                ' And evaluates all three comparisons, and any empty value sends control to the
                ' database lookup.
                If ZedLoginID <> "" And AuthPWD <> "" And ZedSaleFromCode <> "" Then
                    ZedSalesLogin(ZedLoginID, AuthPWD, ZedSaleFromCode)
                Else


                    btConfigVouchersZedSales.Visible = True
                    btZedViewReport.Visible = True
                    ' Parameters keep the user ID out of the SQL text, and only the first matching
                    ' row is read.
                    sqlComm = New SQLiteCommand("SELECT * FROM corporate WHERE AccID=@AccID and HDDSerial=@HDDSerial", ObjConMod.SqlConn)
                    sqlComm.Parameters.AddWithValue("@AccID", UserName)
                    sqlComm.Parameters.AddWithValue("@HDDSerial", ObjConMod.GetHDSno)
                    sqlReader = sqlComm.ExecuteReader
                    If Not sqlReader.Read Then
                        Try
                            PicLogoZenbenor.Visible = True
                            PicLogoZenbenor.Image = My.Resources.registerzedsales
                            PicLogoZenbenor.Tag = "Register"
                        Catch ex As Exception

                        End Try
                        sqlReader.Close()
                    Else
                        Try
                            ' If reading a column or logging in throws, the logo stays "Register".
                            ' Any fields assigned before the failure remain cached and are reused
                            ' on the next call.
                            ZedLoginID = sqlReader("LoginID")
                            AuthPWD = sqlReader("Pwd")
                            ZedApiUrl = sqlReader("APIUrl")
                            ZedSaleFromCode = sqlReader("SaleFromCode")
                            ZedSalesLogin(ZedLoginID, AuthPWD, ZedSaleFromCode)
                            PicLogoZenbenor.Image = My.Resources.registeredzedsales
                            PicLogoZenbenor.Tag = "Registered"
                        Catch ex As Exception

                        End Try
                        sqlReader.Close()
                    End If
                End If

            ElseIf UserName.ToUpper.StartsWith("ZEDSALE") Then
                ' The panel's Tag gets a fixed API address, set only in this branch.
                PnlZedSalesLogin.Tag = "http://qa.sales-api.example/DemoAPI/api/user/"
                PicLogoZenbenor.Visible = True
                PicLogoZenbenor.Enabled = True
                PicLogoZenbenor.Image = My.Resources.registerzedaxizsales
                PictureBox1.Image = My.Resources.registerzedaxizsales
                PicLogoZenbenor.Tag = "Register"

                ' Same cache rule as the TRUST/ZENBENOR branch, with different logo resources.
                If ZedLoginID <> "" And AuthPWD <> "" And ZedSaleFromCode <> "" Then
                    ZedSalesLogin(ZedLoginID, AuthPWD, ZedSaleFromCode)
                Else


                    btConfigVouchersZedSales.Visible = True
                    btZedViewReport.Visible = True

                    sqlComm = New SQLiteCommand("SELECT * FROM corporate WHERE AccID=@AccID and HDDSerial=@HDDSerial", ObjConMod.SqlConn)
                    sqlComm.Parameters.AddWithValue("@AccID", UserName)
                    sqlComm.Parameters.AddWithValue("@HDDSerial", ObjConMod.GetHDSno)
                    sqlReader = sqlComm.ExecuteReader
                    If Not sqlReader.Read Then
                        Try
                            PicLogoZenbenor.Visible = True
                            PicLogoZenbenor.Image = My.Resources.registerzedaxizsales
                            PicLogoZenbenor.Tag = "Register"
                        Catch ex As Exception

                        End Try
                        sqlReader.Close()
                    Else
                        Try
                            ZedLoginID = sqlReader("LoginID")
                            AuthPWD = sqlReader("Pwd")
                            ZedApiUrl = sqlReader("APIUrl")
                            ZedSaleFromCode = sqlReader("SaleFromCode")
                            ZedSalesLogin(ZedLoginID, AuthPWD, ZedSaleFromCode)
                            PicLogoZenbenor.Image = My.Resources.registeredzedaxissales
                            PicLogoZenbenor.Tag = "Registered"
                        Catch ex As Exception

                        End Try
                        sqlReader.Close()
                    End If
                End If
            Else
                ' Users with other prefixes lose the config button and logo, but btZedViewReport
                ' is left as it was.
                btConfigVouchersZedSales.Visible = False
                PicLogoZenbenor.Visible = False
                PicLogoZenbenor.Enabled = False

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The file name comes from FileNameEncode of the user ID joined with the receiver ID, plus
    ''' "Message.txt" in LocalFolder. If no such file exists, the inbox text is left unchanged.
    ''' </summary>
    Private Sub LoadMessage(ByVal RcvrID As String)
        Dim Path As String
        Path = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text + RcvrID) + "Message.txt"
        If System.IO.File.Exists(Path) Then
            Dim Str As String
            Dim str1 As String()
            Dim MsgStr As String
            Dim rd As System.IO.StreamReader
            rd = New System.IO.StreamReader(Path)
            MsgStr = ""


            ' Peek returns -1 at end of stream, so every line is read, including an empty last
            ' one.
            Do While rd.Peek <> -1
                Str = rd.ReadLine()
                str1 = Str.Split("ø"c)
                ' Lines are split on 'ø' and only the second part is shown, so "xøHello" displays
                ' "Hello". A line with no 'ø' is shown whole.
                If str1.Length > 1 Then
                    MsgStr = MsgStr & str1(1) & vbCrLf
                Else
                    MsgStr = MsgStr + str1(0).ToString + vbCrLf
                End If
            Loop
            rd.Close()

            txtInboxMessage.Text = MsgStr
            ' Moving the caret to the end and scrolling keeps the newest message in view.
            txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
            txtInboxMessage.ScrollToCaret()

        End If
    End Sub

End Class
