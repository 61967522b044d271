' Partial code of the main form that fetches sales vouchers and fills the form's list views with
' vouchers, contacts, notifications and outbox entries. LoadInvoice runs LoadInvoiceThread, which
' fetches vouchers and bank or cash ledgers through GetPartySalesVch and PullData. It then adds
' one sales list row per voucher and may open ShowInvoice, depending on settings stored in the
' ledger's narration. LoadInvoiceInPorgress is a shared flag that blocks a second concurrent load,
' and pnlLoading with lblLoading shows progress while a load runs. Each list helper builds its
' columns on first use, so an empty column collection is what tells it to set up the layout.
Imports ElmeTro.ObjConMod
Imports RTS.command.tally
Imports System.Data.SQLite
Imports System.Data.DataTable
Imports System.Data.DataView
Imports System.Net.Sockets
Imports System.IO.StreamReader
Imports System.Text.Encoding
Imports System.Configuration.Install
Imports System.Threading
Imports System.Security
Imports System.Security.Cryptography
Imports XMPPCommander
Imports agsXMPP
Imports agsXMPP.Xml
Imports agsXMPP.Xml.Dom
Imports agsXMPP.Sasl
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.protocol.iq.agent
Imports agsXMPP.protocol.iq.vcard
Imports agsXMPP.protocol.Base
Imports Microsoft.VisualBasic
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Drawing
Imports System.Math
Imports System.Web
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports RTSlink.Lic
Imports RTSlink.Lic.Configuration
Imports System.Threading.Thread
Imports RTSConnection.ConnectionManager
Partial Public Class FrmTally
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Invoke on a delegate is a synchronous call, so LoadInvoiceThread runs on the caller's thread
    ''' before this returns. Errors are swallowed and no value is assigned, so the result is always
    ''' the Boolean default, False.
    ''' </summary>
    Private Function LoadInvoice(ByVal LedgerName As String, Optional ByVal vDate As String = "", Optional ByVal vToDate As String = "") As Boolean
        Try
            Dim tObjLoadInvoice As New LoadInvoiceThread_Delegate(AddressOf LoadInvoiceThread)
            tObjLoadInvoice.Invoke(LedgerName, vDate, vToDate)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Calls LoadLedgerThread directly on the current thread. vDate is accepted but not passed on,
    ''' and the result stays False because nothing assigns it.
    ''' </summary>
    Private Function LoadLedger(ByVal LedgerName As String, Optional ByVal vDate As String = "") As Boolean
        Try
            LoadLedgerThread(LedgerName)
        Catch ex As Exception

        End Try
    End Function
    Private Sub LoadInvoiceThread(ByVal LedgerName As String, Optional ByVal vDate As String = "", Optional ByVal vToDate As String = "")
        Try
            ' Re-entry guard: a call that arrives while another load holds the flag returns at
            ' once and leaves the flag set for the running load to clear.
            If LoadInvoiceInPorgress = True Then
                Exit Sub
            End If
            LoadInvoiceInPorgress = True
            LoadVoucherTypeString()

            Dim HasLoadInvoice As Boolean = False
            ' While the sales panel is open no reload happens, and the flag is released first so
            ' later calls are not blocked.
            If pnlSales.Visible = True Then
                LoadInvoiceInPorgress = False
                Exit Sub
            End If
            pnlLoading.Visible = True

            UpdateLabelText("Loading Vouchers")

            ' A sales login is made before fetching, but only when both the login ID and the
            ' stored password are non-empty.
            If ZedLoginID.Trim() <> "" And AuthPWD <> "" Then
                ZedSalesLogin(ZedLoginID, AuthPWD, ZedSaleFromCode)
            End If


            Try
                Dim dtSales As New DataTable
                Dim SalesVchCount As Integer = 0
                Dim IsImport As Integer = 0
                Dim CFormData As String = ""
                Dim strErr As String = ""
                LvSalesOutBox.Items.Clear()
                LvSalesOutBox.Columns.Clear()
                Dim VOUCHERDATE As String = ""
                ' The default start date is today minus the number of days in txtSalesVoucherDays,
                ' formatted as yyyyMMdd; Val returns 0 for non-numeric text, so such input means
                ' today.
                If vDate = "" Then
                    VOUCHERDATE = Format(Date.Today.AddDays(-Val(txtSalesVoucherDays.Text)), "yyyyMMdd")
                Else
                    VOUCHERDATE = vDate
                End If
                ' A manual fetch overrides both ends of the range with the two date boxes; CDate
                ' throws on unparsable text, and the outer Catch then abandons the load.
                If IsManualFetch Then
                    vDate = Format(CDate(txtVoucherDate.Text), "yyyyMMdd")
                    vToDate = Format(CDate(txtToVoucherDate.Text), "yyyyMMdd")
                    VOUCHERDATE = vDate
                End If


                'Get FORM DATA from TALLY
                If Not GetPartySalesVch(ConverToEncode(CmbCompany.Text), "LEDGERNAME,DATE,AMOUNT,NARRATION,GUID,VOUCHERNUMBER,PARENT", "Sales", ipadd & ":" & txtPort.Text, LedgerName, dtSales, CFormData, VOUCHERDATE, IIf(vToDate = "", CInt(Val(Format(Date.Now, "yyyy"))) + 1 & "0331", vToDate), txtUserID.Text, dtBank, lblLoading, IIf(AuthKey <> "", True, False), "", lblVoucherTypeString.Text) Or Not PullData(ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Parent", "$Parent='Bank Accounts' or $Parent='Cash-In-Hand'", dtSalesLedger, CFormData, "", "", txtPort.Text, "") Then
                    ' VB's Or does not short-circuit, so both fetches always run: vouchers into
                    ' dtSales (the end date defaults to the next year followed by 0331), and
                    ' ledgers under Bank Accounts or Cash-In-Hand into dtSalesLedger. If either
                    ' fails, Label2 shows whatever CFormData holds.
                    Label2.Text = CFormData
                Else
                    Dim VRnumber As String = ""
                    Dim SkipCount As Integer = 0
                    With LvSalesOutBox
                        ' List items exist only for rows with a non-empty first column, so list
                        ' index = row index − SkipCount. If row 0 is skipped, row 1 becomes item
                        ' 0.
                        For i = 0 To dtSales.Rows.Count - 1
                            Try
                                ' Progress text counts rows, not added items; the last row
                                ' switches the message to the completion text.
                                If (i + 1) <> dtSales.Rows.Count Then
                                    UpdateLabelText("Loading Items (" & i + 1 & " of " & dtSales.Rows.Count & ")")
                                Else
                                    UpdateLabelText("Load Completed. Total Items (" & i + 1 & " of " & dtSales.Rows.Count & ")")
                                End If

                                ' The row must have at least 21 columns (indexes 0 to 20); a
                                ' shorter row throws, and the per-row Catch handles it.
                                If dtSales.Rows(i)(0).ToString <> "" Then
                                    ' Off the UI thread the add is queued with BeginInvoke and
                                    ' runs later, so this loop does not wait for the item to
                                    ' appear.
                                    If LvSalesOutBox.InvokeRequired Then
                                        Dim tAddvoucher As New ListViewAddSalesItem_Delegate(AddressOf ListViewAddSalesItem)
                                        LvSalesOutBox.BeginInvoke(tAddvoucher, dtSales.Rows(i)(0).ToString(), dtSales.Rows(i)(1).ToString(), dtSales.Rows(i)(2).ToString(), dtSales.Rows(i)(3).ToString(), dtSales.Rows(i)(4).ToString(), dtSales.Rows(i)(5).ToString(), dtSales.Rows(i)(6).ToString(), dtSales.Rows(i)(7).ToString(), dtSales.Rows(i)(8).ToString(), dtSales.Rows(i)(9).ToString(), dtSales.Rows(i)(10).ToString(), dtSales.Rows(i)(11).ToString(), dtSales.Rows(i)(12).ToString(), dtSales.Rows(i)(13).ToString(), dtSales.Rows(i)(14).ToString(), dtSales.Rows(i)(15).ToString(), dtSales.Rows(i)(16).ToString(), dtSales.Rows(i)(17).ToString(), dtSales.Rows(i)(18).ToString(), dtSales.Rows(i)(19).ToString(), dtSales.Rows(i)(20).ToString(), "")
                                    Else
                                        ListViewAddSalesItem(dtSales.Rows(i)(0).ToString(), dtSales.Rows(i)(1).ToString(), dtSales.Rows(i)(2).ToString(), dtSales.Rows(i)(3).ToString(), dtSales.Rows(i)(4).ToString(), dtSales.Rows(i)(5).ToString(), dtSales.Rows(i)(6).ToString(), dtSales.Rows(i)(7).ToString(), dtSales.Rows(i)(8).ToString(), dtSales.Rows(i)(9).ToString(), dtSales.Rows(i)(10).ToString(), dtSales.Rows(i)(11).ToString(), dtSales.Rows(i)(12).ToString(), dtSales.Rows(i)(13).ToString(), dtSales.Rows(i)(14).ToString(), dtSales.Rows(i)(15).ToString(), dtSales.Rows(i)(16).ToString(), dtSales.Rows(i)(17).ToString(), dtSales.Rows(i)(18).ToString(), dtSales.Rows(i)(19).ToString(), dtSales.Rows(i)(20).ToString(), "")
                                    End If
                                Else
                                    SkipCount += 1
                                    Continue For
                                End If
                                ' Get Ledger
                                Dim dtLedger As New DataTable
                                ' Looks up the ledger named in the LedgerName column of the first
                                ' sales row and reads its narration, which holds comma-separated
                                ' posting settings.
                                If PullData(ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Narration", "$Name=""" & ConverToEncode(dtSales.Rows(0)("LedgerName").ToString) & """", dtLedger, CFormData, "", "", txtPort.Text, "") Then
                                    ' Settings are read only when the narration splits into more
                                    ' than 10 parts. For example, "a,b,c,always,x,…" with eleven
                                    ' parts matches on part 3, while a ten-part narration is
                                    ' ignored.
                                    Dim swInv() As String = dtLedger.Rows(0)(1).ToString().Split(",")
                                    If swInv.Length > 10 Then
                                        ' 4 = Manual or always  ' 3 = Manual or Always
                                        If swInv(4) = "always" Or swInv(3) = "always" Then
                                            ' The newest list item is selected and focused so that
                                            ' ShowInvoice, which receives the list, acts on it.
                                            .Items(.Items.Count - 1).Selected = True
                                            .Items(.Items.Count - 1).Focused = True
                                            Dim IsEnableAutoPostingVoucher As Boolean = False
                                            ' Part 4 being exactly "always" (case-sensitive) turns
                                            ' on auto posting; part 3 being "always" is passed
                                            ' separately as ShowInvoice's second argument.
                                            If swInv(4) = "always" Then
                                                IsEnableAutoPostingVoucher = True
                                            Else
                                                IsEnableAutoPostingVoucher = False
                                            End If
                                            ' The list is disabled while ShowInvoice runs so the
                                            ' selection cannot change under it; manual fetches
                                            ' only list vouchers and never open the invoice.
                                            .Enabled = False
                                            If Not IsManualFetch Then
                                                ShowInvoice(LvSalesOutBox, IIf(swInv(3) = "always", True, False), IsEnableAutoPostingVoucher)
                                            End If
                                            .Enabled = True
                                        End If
                                    End If
                                Else
                                    Label2.Text = CFormData
                                End If
                                dtLedger.Clear()
                                ' Clears the selection made above using the row-to-item offset, so
                                ' the next row's check starts with nothing selected.
                                LvSalesOutBox.Items(i - SkipCount).Selected = False
                            Catch ex As Exception
                                ' Any failure while handling a row removes that row's list item; a
                                ' removed item counts as skipped, and an error from the removal is
                                ' ignored.
                                Try
                                    .Items(i - SkipCount).Remove()
                                    SkipCount += 1
                                Catch ex1 As Exception

                                End Try
                            End Try
                        Next
                    End With
                End If

                HasLoadInvoice = True
            Catch ex As Exception
                HasLoadInvoice = False
            End Try
            ' The flag is cleared on both the success and the failure path, and the fetch button
            ' is re-enabled so the user can fetch again.
            LoadInvoiceInPorgress = False
            btFetchVoucher.Enabled = True
        Catch ex As Exception
            btFetchVoucher.Enabled = True
        End Try
        ' Repeats the release after the outer handler, so the flag ends False whichever path was
        ' taken.
        LoadInvoiceInPorgress = False
    End Sub

    Private Sub pnlLoading_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlLoading.VisibleChanged
        ' Reacts only when the panel becomes visible; from a worker thread the refresh is queued
        ' onto the panel's UI thread.
        If pnlLoading.Visible = True Then
            If pnlLoading.InvokeRequired Then
                Dim tObjpnlLoad As New pnlLoading_Delegate(AddressOf UpdateLoadPanel)
                pnlLoading.BeginInvoke(tObjpnlLoad)
            Else
                UpdateLoadPanel()
            End If
        End If
    End Sub
    Private Sub UpdateLoadPanel()
        ' DoEvents pumps pending window messages so the newly shown panel paints. The label's
        ' current text is then re-posted through UpdateLabelText to redraw it.
        Application.DoEvents()
        Dim tObjUpdtaetLabel As New UpdateLabelText_Delegate(AddressOf UpdateLabelText)
        lblLoading.BeginInvoke(tObjUpdtaetLabel, lblLoading.Text)
    End Sub
    Private Function PartyVoucher() As Boolean
        Try

        Catch ex As Exception

        End Try
    End Function
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

    End Sub

    ''' <summary>
    ''' Maintains the contact list keyed by LedgerID in a zero-width first column; the visible Party
    ''' and Status columns take 70% and 30% of the width (a 400-pixel list gives 280 and 120).
    ''' </summary>
    Private Function LvFriendListLoad(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String) As Boolean
        Try
            Dim Ledger As String
            Ledger = LedgerName
            Dim ListViewWidth As Integer

            With LvFriendListMessage
                If (.Columns.Count = 0) Then
                    ListViewWidth = .Width
                    .Columns.Clear()
                    .Items.Clear()
                    .Columns.Add("LedgerID", CInt(ListViewWidth * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Party", CInt(ListViewWidth * 70 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Status", CInt(ListViewWidth * 30 / 100), HorizontalAlignment.Left)
                    .LabelWrap = True
                Else
                    If (.Items.Count > 0) Then
                        ' The search matches item text only (not subitems) and exactly rather than
                        ' by prefix. An existing contact gets only a presence update and is never
                        ' added twice.
                        Dim foundItem As ListViewItem = .FindItemWithText(LedgerID, False, 0, False)
                        If Not foundItem Is Nothing Then
                            If foundItem.SubItems(2).Text <> Presence Then
                                .Items(foundItem.Index).SubItems(2).Text = Presence
                                ' "Online" shows the row in bold; any other presence value resets
                                ' it to regular.
                                If Presence = "Online" Then
                                    .Items(foundItem.Index).Font = New Font(.Font, FontStyle.Bold)
                                Else
                                    .Items(foundItem.Index).Font = New Font(.Font, FontStyle.Regular)
                                End If
                            End If
                            ' Leaving here skips the add and returns False, the Boolean default,
                            ' even though the update succeeded.
                            Exit Function
                        End If
                    End If
                End If

                Dim lvItem(1) As ListViewItem
                lvItem(0) = .Items.Add(LedgerID)
                lvItem(0).SubItems.Add(Ledger)
                lvItem(0).SubItems.Add(Presence)
                lvItem(0).ListView.Invalidate(lvItem(0).Bounds)
                lvItem(0).ListView.Update()
                .View = View.Details
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Adds a notification row. Column widths come from a fixed 1000-pixel basis, giving From 200,
    ''' Date 150, Type 350 and Detail 300; the TransactionID and touserid columns are hidden at
    ''' width 0.
    ''' </summary>
    Private Function ListViewNotification(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String) As Boolean
        Try
            Dim ListViewWidth As Integer
            With LvNotification
                If (.Columns.Count = 0) Then
                    ListViewWidth = 1000
                    .Columns.Add("TransactionID", CInt(ListViewWidth * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("From", CInt(ListViewWidth * 20 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Date", CInt(ListViewWidth * 15 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Type", CInt(ListViewWidth * 35 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Detail", CInt(ListViewWidth * 30 / 100), HorizontalAlignment.Left)
                    .Columns.Add("touserid", ListViewWidth * 0, HorizontalAlignment.Left)
                    .LabelWrap = True
                Else
                    If (.Items.Count > 0) Then
                        ' The search includes subitems, so any row whose text or any cell equals
                        ' the sender blocks the new notification, even one with a different
                        ' subject.
                        Dim foundItem As ListViewItem = .FindItemWithText(from, True, 0, False)
                        If Not foundItem Is Nothing Then
                            Exit Function
                        End If
                    End If
                End If
                Dim lvItem(1) As ListViewItem
                lvItem(0) = .Items.Add(TransactionID)
                lvItem(0).SubItems.Add(from)
                lvItem(0).SubItems.Add(vDATE)
                ' SUBJECT is placed under the "Type" column, and UserID goes into the hidden last
                ' column.
                lvItem(0).SubItems.Add(SUBJECT)
                lvItem(0).SubItems.Add(DETAIL)
                lvItem(0).SubItems.Add(UserID)
                lvItem(0).ListView.Invalidate(lvItem(0).Bounds)
                lvItem(0).ListView.Update()
                .View = View.Details
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the voucher panel from the first selected item of the given list. With no selection
    ''' the index access throws and the function returns False.
    ''' </summary>
    Private Function ShowVoucher(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean) As Boolean
        Try
            Dim VDATE As String
            BtPostVoucher.Focus()

            lblPostType.Text = "Remote"

            ' Doubling "&" stops the label from treating it as a mnemonic prefix, so party names
            ' with ampersands display literally.
            lblPartyName.Text = lvShowVoucher.SelectedItems(0).SubItems(10).Text.Replace("&", "&&")

            lblVoucherType.Text = "Payment"

            lblVDate.Text = "Date :"

            txtVdate.ValidatingType = GetType(DateTime)
            VDATE = lvShowVoucher.SelectedItems(0).SubItems(1).Text
            ' Subitem 1 holds yyyyMMdd. It is rebuilt as day digits, then the full month name
            ' (month "03" gives MonthName(3)), then the year; CDate parses that and CStr reformats
            ' it for the current culture.
            txtVdate.Text = CStr(CDate(VDATE.Substring(6, 2).ToString() + MonthName(VDATE.Substring(4, 2)) + VDATE.Substring(0, 4)))
            GUID.Visible = False

            GUID.Text = lvShowVoucher.SelectedItems(0).SubItems(4).Text
            ' The GUID (subitem 4) and master id (subitem 16) go into hidden controls, where
            ' posting code can read them without showing them.
            lblmasterid.Text = lvShowVoucher.SelectedItems(0).SubItems(16).Text
            lblmasterid.Visible = False


            BtPostVoucher.Enabled = True
            If LvVoucherDetail.InvokeRequired Then
                Dim tAddDetail As New ListViewAddItem_Delegate(AddressOf ListViewAddItem)
                ' The detail row takes the item text and subitems 2, 6, 7, 8 and 9. Only the
                ' direct path converts the amount with Val; the queued path passes the raw text.
                LvVoucherDetail.BeginInvoke(tAddDetail, lvShowVoucher.SelectedItems(0).Text, lvShowVoucher.SelectedItems(0).SubItems(2).Text, lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text)
            Else
                ListViewAddItem(lvShowVoucher.SelectedItems(0).Text, Val(lvShowVoucher.SelectedItems(0).SubItems(2).Text), lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text)
            End If
            txtNarration.Text = lvShowVoucher.SelectedItems(0).SubItems(3).Text
            lblBank.Visible = False
            cmbBank.Visible = False

            ' Direct posting sends the voucher as "Remote" at once and then blocks the calling
            ' thread for one second. Otherwise the panel is shown for the user to post.
            If DirectPost Then
                PostVoucher("Remote", "", 0)
                System.Threading.Thread.Sleep(1000)
            Else
                pnlVoucher.Visible = True

            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' fld1 to fld13 fill the 13 columns in order, and fld14 is a status code that only sets the
    ''' row colours.
    ''' </summary>
    Private Sub ListViewVoucherOutboxAddItem(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
        Dim ColumnWidth As Integer
        With LvVoucherOutbox
            If (.Columns.Count = 0) Then

                ' Uses the form-level ListViewWidth. Multiplying by 100 and dividing by 100 leaves
                ' it unchanged, so an 800-pixel width gives 200 to each visible column.
                ColumnWidth = ListViewWidth * 100 / 100

                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CInt(ColumnWidth * 25 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CInt(ColumnWidth * 25 / 100), HorizontalAlignment.Left)
                .Columns.Add("Date", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CInt(ColumnWidth * 25 / 100), HorizontalAlignment.Right)
                .Columns.Add("CURRENCY", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)

                ' Only NAME OF ACCOUNT, VOUCHER TYPE, AMOUNT and VOUCHER DATE are visible at 25%
                ' each; the zero-width columns still carry data for code that reads subitems.
                .Columns.Add("TYPE OF PAYMENT", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("Parent", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO.", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CInt(ColumnWidth * 0 / 100), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CInt(ColumnWidth * 25 / 100), HorizontalAlignment.Left)

            End If

            Dim lvItem(1) As ListViewItem
            lvItem(0) = .Items.Add(fld1)
            lvItem(0).SubItems.Add(fld2)
            lvItem(0).SubItems.Add(fld3)
            lvItem(0).SubItems.Add(fld4)
            lvItem(0).SubItems.Add(fld5)
            lvItem(0).SubItems.Add(fld6)
            lvItem(0).SubItems.Add(fld7)
            lvItem(0).SubItems.Add(fld8)
            lvItem(0).SubItems.Add(fld9)
            lvItem(0).SubItems.Add(fld10)
            lvItem(0).SubItems.Add(fld11)
            lvItem(0).SubItems.Add(fld12)
            lvItem(0).SubItems.Add(fld13)


            lvItem(0).ListView.Invalidate(lvItem(0).Bounds)
            lvItem(0).ListView.Update()
            .View = View.Details
            ' Status 2 shows orange with black text; every other value, including 0, shows red
            ' with white text.
            If fld14 = 2 Then
                .Items(.Items.Count - 1).BackColor = Color.Orange
                .Items(.Items.Count - 1).ForeColor = Color.Black
            Else
                .Items(.Items.Count - 1).BackColor = Color.Red
                .Items(.Items.Count - 1).ForeColor = Color.White
            End If
        End With
    End Sub

End Class
