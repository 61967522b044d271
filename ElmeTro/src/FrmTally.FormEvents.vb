' Sets up and handles events for the main window: on load it restyles fonts, fills the friend list
' and roster tree from the roster table, loads vouchers and notifications, starts the connection,
' and shows a batch option for some user IDs. While it is open, keyboard shortcuts switch tabs and
' collapse panels, and Enter moves focus like Tab. Closing the form shuts the chat connection
' through CloseCurrentForm.
Imports agsXMPP

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts a background load of the url into a new PictureBox that is not placed on any form;
    ''' with WaitOnLoad False the call returns at once.
    ''' </summary>
    Public Sub LoadAsync(ByVal url As String)
        Dim ob As New PictureBox
        ob.WaitOnLoad = False
        ob.LoadAsync(url)
    End Sub

    Private Sub FrmTally_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Passes the native window handle to BringWindowToTop every time the form is activated.
        BringWindowToTop(Me.Handle)

    End Sub

    Private Sub FrmTally_Click(sender As Object, e As EventArgs) Handles Me.Click
        Splash.Visible = False
    End Sub


    ''' <summary>
    ''' Holding Ctrl cancels the close, and CloseCurrentForm then does not run, so the chat
    ''' connection stays open while the window stays open.
    ''' </summary>
    Private Sub FrmTally_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If My.Computer.Keyboard.CtrlKeyDown Then
            e.Cancel = True
        Else
            CloseCurrentForm()
        End If
    End Sub

    Public Sub CloseCurrentForm()
        ' Shuts the chat connection; FormClosing calls this unless Ctrl is held.
        xmpp.Close()
    End Sub

    Private Sub FrmTally_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Any exception in a key handler, such as ActiveControl or SelectedTab being Nothing, is
        ' caught and ignored.
        Try
            If e.KeyCode = Keys.Escape Then
                If TabControl1.SelectedTab.Name = "tbMessage" Then
                    ' The inbox width must be read before it is set to zero, so the friend list
                    ' takes over the space the message panels held.
                    pnlFriendList.Width = pnlInboxMessage.Width
                    pnlInboxMessage.Width = 0
                    pnlSendMessage.Width = 0

                Else
                    If pnlImg.Visible = True Then
                        pnlImg.Visible = False
                    End If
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
                ' Only a control whose type is named exactly TextBox counts, so a subclass or
                ' RichTextBox gets Tab behaviour; a multiline TextBox keeps Enter for new lines.
                If Me.ActiveControl.GetType.Name = "TextBox" Then
                    Dim tb As TextBox = DirectCast(Me.ActiveControl, TextBox)

                    If tb.Multiline = False Then
                        SendKeys.Send(vbTab)

                    End If
                Else
                    SendKeys.Send(vbTab)
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub FrmTally_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any exception ends the load at that point, and the steps after it, such as loading
        ' vouchers and BringToFront, are skipped; the error message is shown to the user.
        Try
            Label15.Text = "ElmeTro Version " & AccVersion & " - For Tally Users"
            ' Turns off the cross-thread check so code on other threads can touch controls without
            ' an InvalidOperationException.
            CheckForIllegalCrossThreadCalls = False

            ' Reaches only top-level controls and the direct children of Panels; each gets
            ' Label4's font family and size but keeps its own style, such as bold.
            For Each ctl As Control In Me.Controls
                If TypeOf ctl Is Label Or TypeOf ctl Is ListView Or TypeOf ctl Is TextBox Or TypeOf ctl Is CheckBox Then
                    ctl.Font = New Font(Label4.Font, ctl.Font.Style)

                ElseIf TypeOf ctl Is Panel Then
                    For Each ctlIn As Control In ctl.Controls
                        If TypeOf ctlIn Is Label Or TypeOf ctlIn Is ListView Or TypeOf ctlIn Is TextBox Or TypeOf ctlIn Is CheckBox Then
                            ctlIn.Font = New Font(Label4.Font, ctlIn.Font.Style)
                        End If
                    Next
                End If


            Next
            ' Doubling "&" makes "A & B" show a literal ampersand instead of an underlined
            ' mnemonic.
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
            ' Single quotes are doubled for the filter expression, so an ID like O'Neil becomes
            ' O''Neil. Each matching roster row goes to the list view, through BeginInvoke when
            ' off the UI thread, and to the tree view.
            For Each dr As DataRow In dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "'")
                If LvFriendListMessage.InvokeRequired Then
                    Dim x As New LvFriendListLoad_Delegate(AddressOf LvFriendListLoad)
                    LvFriendListMessage.BeginInvoke(x, dr("LedgerID"), dr("LedgerName"), "")
                Else
                    LvFriendListLoad(dr("LedgerID"), dr("LedgerName"), "")
                End If
                AdRoasterTreeView(dr.Item("LedgerID"), dr.Item("LedgerName"), txtUserID.Text)
            Next
            LoadVoucher()
            LoadNotifications()
            StartConnectAndLoadCompany()

            ' ToUpper makes the three prefix checks case-insensitive; only matching IDs see
            ' ChkBatchIMEI and call ApiAccess.
            If txtUserID.Text.ToUpper.StartsWith("TRUST") Or txtUserID.Text.ToUpper.StartsWith("ZENBENOR") Or txtUserID.Text.ToUpper.StartsWith("JALRORIA") Then

                ChkBatchIMEI.Visible = True
                ApiAccess()
            Else
                ChkBatchIMEI.Visible = False
            End If
            BringToFront()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
End Class
