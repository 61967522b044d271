' Event handlers and helpers for the FrmTally form. Activation brings the window to the front, and
' closing the form closes the xmpp connection. The KeyDown handler maps shortcuts to tabs. Load
' restyles fonts, sets panel backgrounds, and fills the friend list and roster tree from roster
' rows matching the user ID. It then calls LoadVoucher, LoadNotifications and
' PhraseBuilder_Thread_LoadFrom in that order. LoadMessage reads a stored message file into the
' inbox text box.
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports agsXMPP

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

#Region "MDI Related"
    ''' <summary>
    ''' Win32 call from user32; its integer result is ignored by the Activated handler.
    ''' </summary>
    Private Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As IntPtr) As Integer

    Private Sub FrmTally_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        BringWindowToTop(Me.Handle)
    End Sub


    Private Sub FrmTally_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Splash.Visible = False
    End Sub
#End Region

#Region "Close This form"
    ''' <summary>
    ''' Holding Ctrl cancels the close, but CloseCurrentForm still runs whether or not the close is
    ''' cancelled.
    ''' </summary>
    Private Sub FrmQuery_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If My.Computer.Keyboard.CtrlKeyDown Then
            e.Cancel = True
        End If
        CloseCurrentForm()
    End Sub
    Public Sub CloseCurrentForm()
        xmpp.Close()
    End Sub
#End Region

#Region "Key Confiuration"
    ''' <summary>
    ''' Any exception raised while handling a key is caught and discarded.
    ''' </summary>
    Private Sub FrmQuery_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then
                If TabControl1.SelectedTab.Name = "tbMessage" Then
                    ' The inbox width is read before it is zeroed, so the friend list takes over
                    ' the space the inbox panel occupied.
                    pnlFriendList.Width = pnlInboxMessage.Width
                    pnlInboxMessage.Width = 0
                    pnlSendMessage.Width = 0
                End If
            ElseIf e.KeyCode = Keys.F1 AndAlso e.Modifiers = Keys.Control Then
                MsgBox("Ctrl+F1")
                TabControl1.SelectTab(tbLedgerDetail)
            ElseIf e.KeyCode = Keys.F2 AndAlso e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbPending)
            ElseIf e.KeyCode = Keys.F3 AndAlso e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbSalesOutbox)
            ElseIf e.KeyCode = Keys.F4 AndAlso e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbSent)
            ElseIf e.KeyCode = Keys.F5 AndAlso e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbMessage)
            ElseIf e.KeyCode = Keys.Enter Then
                ' Enter is converted into a Tab keystroke, which moves focus to the next control.
                SendKeys.Send(vbTab)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

    Private Sub FrmQuery_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Control.CheckForIllegalCrossThreadCalls = False

            ' Only direct children, and controls one level inside a Panel, are restyled; deeper
            ' nesting keeps its font. Family and size come from Label4, while each control keeps
            ' its own style.
            For Each ctrl As Control In Me.Controls
                If TypeOf ctrl Is Label Or TypeOf ctrl Is ListView Or TypeOf ctrl Is TextBox Or TypeOf ctrl Is CheckBox Then
                    ctrl.Font = New Font(Label4.Font, ctrl.Font.Style)
                ElseIf TypeOf ctrl Is Panel Then
                    For Each PnlCtrl As Control In ctrl.Controls
                        If TypeOf PnlCtrl Is Label Or TypeOf PnlCtrl Is ListView Or TypeOf PnlCtrl Is TextBox Or TypeOf PnlCtrl Is CheckBox Then
                            PnlCtrl.Font = New Font(Label4.Font, PnlCtrl.Font.Style)
                        End If
                    Next
                End If
            Next

            ' Doubling each ampersand makes the label show a literal & instead of treating it as a
            ' mnemonic marker.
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


            ipadd = txtIpAdd.Text

            ' Single quotes are doubled so the user ID can sit inside the quoted literal of the
            ' DataTable.Select filter.
            For Each row As DataRow In ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "'")

                ' The list is filled on the UI thread through BeginInvoke when needed, otherwise
                ' directly. Each row is also added to the roster tree.
                If LvFriendListMessage.InvokeRequired Then
                    Dim d As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                    LvFriendListMessage.BeginInvoke(d, New Object() {row("LedgerID"), row("LedgerName"), ""})
                Else
                    LvFriendListLoad(row("LedgerID"), row("LedgerName"), "")
                End If
                ObjConMod.AdRoasterTreeView(row("LedgerID"), row("LedgerName"), txtUserID.Text)
            Next

            ' If any earlier step throws, the remaining load steps are skipped and the message is
            ' shown in a box.
            LoadVoucher()

            LoadNotifications()
            PhraseBuilder_Thread_LoadFrom()

            Me.BringToFront()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Shared Function ApiAccess(ByVal jsonString As String) As String
        Dim Result As String = ""
        Try

        Catch ex As Exception

        End Try
        Return Result
    End Function


    Private Sub LoadMessage(ByVal RcvrID As String)
        ' The file name joins the user ID, the receiver ID and "Message.txt" with no separator.
        ' When the file does not exist, the text box is left unchanged.
        Dim Path As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & RcvrID & "Message.txt"
        If File.Exists(Path) Then
            Dim FS As StreamReader = New StreamReader(Path)
            Dim FileContent As String = ""

            While Not FS.Peek = -1
                Dim strline As String = FS.ReadLine()
                ' Each line is split on ø and only the second field is kept, so "12øHi" gives
                ' "Hi". A line without the separator is kept whole.
                Dim arrCol As String() = strline.Split("ø"c)
                If arrCol.Length > 1 Then
                    FileContent &= arrCol(1) & vbNewLine
                Else
                    FileContent &= arrCol(0).ToString & vbNewLine
                End If

            End While
            FS.Close()
            txtInboxMessage.Text = FileContent
            ' The caret moves to the end and the box scrolls so the newest line is visible.
            txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
            txtInboxMessage.ScrollToCaret()
        End If
    End Sub

End Class
