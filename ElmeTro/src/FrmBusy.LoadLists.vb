' Fills and maintains several ListViews on the form: sales vouchers fetched from the accounting
' backend through ObjConMod, a presence list, notifications and a voucher outbox. It also loads
' one selected voucher into the posting panel. LoadInvoice calls LoadInvoiceThread, which is
' guarded by the LoadInvoiceInPorgress flag. That method optionally logs in, works out a date
' range, fetches the voucher table and the sales ledger table, and adds each row to LvSalesOutBox,
' marshalling through BeginInvoke when called off the UI thread. Each list helper creates its
' columns the first time it runs (when Columns.Count is 0), so that first call fixes the layout.
' ShowVoucher reads the selected row by fixed sub-item positions and then either posts the voucher
' at once or shows pnlVoucher.
Imports System.Data
Imports System.Net.Mail
Imports agsXMPP
Imports System.Threading
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Drawing.Printing
Imports Newtonsoft
Imports Newtonsoft.Json
Imports FlexCell.Grid
Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fetches sales vouchers for LedgerName between vDate and vToDate (yyyyMMdd strings) and
    ''' refills LvSalesOutBox. Empty dates fall back to defaults worked out below. Errors are
    ''' swallowed: the method never throws, and it clears the in-progress flag on every path.
    ''' </summary>
    Private Sub LoadInvoiceThread(ByVal LedgerName As String, Optional ByVal vDate As String = "", Optional ByVal vToDate As String = "")
        Dim result As Boolean = False
        Dim counter As Integer
        Dim dtDate As DataTable
        Dim I As Integer = 0
        Dim LimitDate As String
        Dim cellContents As String
        Dim iterator As Integer
        Dim vDt As DataTable
        Dim LvDateParams As FrmBusy.ListViewAddSalesItem_Delegate
        Try

            ' Re-entry guard. A second call while a load is running returns at once and leaves the
            ' flag set for the first call to clear.
            If LoadInvoiceInPorgress = True Then Exit Sub
            LoadInvoiceInPorgress = True
            result = False
            ' Loading is skipped while the sales panel is open, and the flag is reset so that a
            ' later call can run.
            If pnlSales.Visible = True Then
                LoadInvoiceInPorgress = False
                Exit Sub
            End If
            pnlLoading.Visible = True
            UpdateLabelText("Loading Vouchers")
            ' Logs in only when both the login ID and the password are non-empty.
            If Not ZedLoginID.Trim() = "" And Not AuthPWD = "" Then
                ZedSalesLogin(ZedLoginID, AuthPWD, ZedSaleFromCode)
            End If
            Try

                dtDate = New DataTable
                counter = 0
                I = 0
                Dim UserName As String = ""
                Dim UserID As String = ""
                LvSalesOutBox.Items.Clear()
                LvSalesOutBox.Columns.Clear()
                LimitDate = ""

                ' The default lower bound is today minus the number in txtSalesVoucherDays. For
                ' example, 30 gives the date 30 days before today as yyyyMMdd. Non-numeric text
                ' gives Val 0, which means today.
                If vDate = "" Then
                    LimitDate = Format(Date.Today.AddDays(-Val(txtSalesVoucherDays.Text)), "yyyyMMdd")
                Else
                    LimitDate = vDate
                End If

                ' A manual fetch overrides both ends with the two date boxes. Text that CDate
                ' cannot parse throws, and the inner Catch sets result to False before anything is
                ' fetched.
                If IsManualFetch = True Then
                    vDate = Format(CDate(txtVoucherDate.Text), "yyyyMMdd")
                    vToDate = Format(CDate(txtToVoucherDate.Text), "yyyyMMdd")
                    LimitDate = vDate
                End If
                ' VB's Or does not short-circuit, so both fetches always run. If either returns
                ' False, the text returned in UserName is shown and no rows are added. When
                ' vToDate is empty, the upper bound is the next calendar year followed by 0331.
                ' ipadd is split on the þ character, and parts 1 and 0 are passed separately. The
                ' ledger pull keeps the Master1 rows whose ParentGrp is 102 or 112 and stores them
                ' in dtSalesLedger.
                If ObjConMod.GetPartySalesVchForBusy(ObjConMod.ConverToEncodeBusy(CmbCompany.Text), "LEDGERNAME,Date,AMOUNT,NARRATION,GUID,VOUCHERNUMBER,PARENT", "Sales", ipadd, LedgerName, dtDate, UserName, LimitDate, IIf(vToDate = "", (CInt(Val(Format(Now, "yyyy"))) + 1) & "0331", vToDate), txtUserID.Text, dtBank, lblLoading, IIf(Not AuthKey = "", True, False), "", FIObj) = False Or ObjConMod.PullDataFromBusy(ipadd, "Master1", ipadd, "Name as [$Name],ParentGrp as [$Parent]", " where ParentGrp=102 or ParentGrp=112", dtSalesLedger, UserName, "", "", ipadd.Split("þ")(1), ipadd.Split("þ")(0), "", FIObj) = False Then
                    Label2.Text = UserName
                Else
                    cellContents = ""

                    Dim lvDataDate As ListView = LvSalesOutBox
                    ' One pass per fetched row. The label text is updated before each row is
                    ' added.
                    For iterator = 0 To dtDate.Rows.Count - 1
                        Try
                            ' For 5 rows, rows 1 to 4 show "Loading Items (n of 5)" and row 5
                            ' shows "Load Completed. Total Items (5 of 5)".
                            If iterator + 1 <> dtDate.Rows.Count Then
                                UpdateLabelText("Loading Items (" & iterator + 1 & " of " & dtDate.Rows.Count & ")")
                            Else
                                UpdateLabelText("Load Completed. Total Items (" & iterator + 1 & " of " & dtDate.Rows.Count & ")")
                            End If
                            ' Rows whose first column is empty are skipped. Otherwise columns 0 to
                            ' 20 are passed, plus an empty string, so a table with fewer than 21
                            ' columns throws into the per-row Catch.
                            If dtDate.Rows(iterator).Item(0).ToString <> "" Then
                                ' Off the UI thread, the add is queued with BeginInvoke and does
                                ' not wait. On the UI thread, it is added directly.
                                If LvSalesOutBox.InvokeRequired Then
                                    LvDateParams = AddressOf ListViewAddSalesItem
                                    LvSalesOutBox.BeginInvoke(LvDateParams, dtDate.Rows(iterator).Item(0).ToString, dtDate.Rows(iterator).Item(1).ToString, dtDate.Rows(iterator).Item(2).ToString, dtDate.Rows(iterator).Item(3).ToString, dtDate.Rows(iterator).Item(4).ToString, dtDate.Rows(iterator).Item(5).ToString, dtDate.Rows(iterator).Item(6).ToString, dtDate.Rows(iterator).Item(7).ToString, dtDate.Rows(iterator).Item(8).ToString, dtDate.Rows(iterator).Item(9).ToString, dtDate.Rows(iterator).Item(10).ToString, dtDate.Rows(iterator).Item(11).ToString, dtDate.Rows(iterator).Item(12).ToString, dtDate.Rows(iterator).Item(13).ToString, dtDate.Rows(iterator).Item(14).ToString, dtDate.Rows(iterator).Item(15).ToString, dtDate.Rows(iterator).Item(16).ToString, dtDate.Rows(iterator).Item(17).ToString, dtDate.Rows(iterator).Item(18).ToString, dtDate.Rows(iterator).Item(19).ToString, dtDate.Rows(iterator).Item(20).ToString, "")
                                Else
                                    ListViewAddSalesItem(dtDate.Rows(iterator).Item(0).ToString, dtDate.Rows(iterator).Item(1).ToString, dtDate.Rows(iterator).Item(2).ToString, dtDate.Rows(iterator).Item(3).ToString, dtDate.Rows(iterator).Item(4).ToString, dtDate.Rows(iterator).Item(5).ToString, dtDate.Rows(iterator).Item(6).ToString, dtDate.Rows(iterator).Item(7).ToString, dtDate.Rows(iterator).Item(8).ToString, dtDate.Rows(iterator).Item(9).ToString, dtDate.Rows(iterator).Item(10).ToString, dtDate.Rows(iterator).Item(11).ToString, dtDate.Rows(iterator).Item(12).ToString, dtDate.Rows(iterator).Item(13).ToString, dtDate.Rows(iterator).Item(14).ToString, dtDate.Rows(iterator).Item(15).ToString, dtDate.Rows(iterator).Item(16).ToString, dtDate.Rows(iterator).Item(17).ToString, dtDate.Rows(iterator).Item(18).ToString, dtDate.Rows(iterator).Item(19).ToString, dtDate.Rows(iterator).Item(20).ToString, "")
                                End If
                            Else
                                Continue For
                            End If
                            vDt = New DataTable
                            vDt.Clear()
                            ' Deselects the list item at the row's index. Any exception in this
                            ' row's block falls to the Catch, which tries to remove the item at
                            ' that index and ignores a failure there.
                            LvSalesOutBox.Items(iterator).Selected = False
                        Catch ex As Exception
                            Try
                                lvDataDate.Items(iterator).Remove()
                            Catch ex2 As Exception
                            End Try
                        End Try
                    Next
                End If

                result = True
            Catch ex As Exception
                result = False
            End Try
            ' The flag is cleared and the fetch button re-enabled whether the inner block
            ' succeeded or failed.
            LoadInvoiceInPorgress = False
            btFetchVoucher.Enabled = True
        Catch ex As Exception
            btFetchVoucher.Enabled = True
        End Try
        LoadInvoiceInPorgress = False
    End Sub

    ''' <summary>
    ''' Invoking the delegate runs LoadInvoiceThread synchronously on the calling thread. The
    ''' function returns True once that call returns. If the call throws, it keeps its default of
    ''' False.
    ''' </summary>
    Private Function LoadInvoice(ByVal LedgerName As String, Optional ByVal vDate As String = "", Optional ByVal vToDate As String = "") As Boolean
        Try
            Dim LoadInvoice_Delegate As New LoadInvoiceThread_Delegate(AddressOf LoadInvoiceThread)
            LoadInvoice_Delegate.Invoke(LedgerName, vDate, vToDate)
            LoadInvoice = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sets the result to True and returns. Neither parameter is read.
    ''' </summary>
    Private Function LoadLedger(ByVal LedgerName As String, Optional ByVal vDate As String = "") As Boolean
        Try
            LoadLedger = True

        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Only the change to visible is handled. The panel refresh is marshalled to the UI thread when
    ''' this event is raised from another thread.
    ''' </summary>
    Private Sub pnlLoading_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlLoading.VisibleChanged
        If pnlLoading.Visible = True Then
            If pnlLoading.InvokeRequired Then
                Dim VisibleChanged_Delegate As New pnlLoading_Delegate(AddressOf UpdateLoadPanel)
                pnlLoading.BeginInvoke(VisibleChanged_Delegate)
            Else
                UpdateLoadPanel()
            End If
        End If
    End Sub
    ''' <summary>
    ''' DoEvents pumps pending messages so the loading panel can paint. The label is then queued to
    ''' re-apply its own current text through UpdateLabelText, and messages are pumped again.
    ''' </summary>
    Private Sub UpdateLoadPanel()
        Application.DoEvents()
        Dim LabelTextUpdate_Delegate As New UpdateLabelText_Delegate(AddressOf UpdateLabelText)
        lblLoading.BeginInvoke(LabelTextUpdate_Delegate, lblLoading.Text)
        Application.DoEvents()
    End Sub

    Private Function PartyVoucher() As Boolean

    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
    End Sub

    ''' <summary>
    ''' Adds a presence row for LedgerID, or updates the existing one. On the first call, the
    ''' columns are built from the list width: 0% LedgerID (hidden), 70% Party, 30% Status. For a
    ''' width of 300, that gives 0, 210 and 90. It returns True only when a new row is added.
    ''' </summary>
    Private Function LvFriendListLoad(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String) As Boolean
        LvFriendListLoad = False
        Try
            Dim lvItem As ListViewItem()
            Dim pt As String = LedgerName
            With LvFriendListMessage
                If .Columns.Count = 0 Then
                    Dim LvWidth As Integer = .Width
                    .Columns.Clear()
                    .Items.Clear()
                    .Columns.Add("LedgerID", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("Party", LvWidth * 70 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("Status", LvWidth * 30 \ 100, HorizontalAlignment.Left)
                    .LabelWrap = True
                ElseIf .Items.Count > 0 Then
                    ' Searches for LedgerID in the first column only, without prefix matching.
                    ' When a match is found, only its status and font change, and the function
                    ' exits still returning False.
                    Dim tmpLvItem As ListViewItem = .FindItemWithText(LedgerID, False, 0, False)
                    If Not tmpLvItem Is Nothing Then
                        If tmpLvItem.SubItems(2).Text <> Presence Then
                            .Items(tmpLvItem.Index).SubItems(2).Text = Presence
                            ' Only the exact text "Online" makes the row bold. Any other presence
                            ' value resets it to regular.
                            If Presence = "Online" Then
                                .Items(tmpLvItem.Index).Font = New Font(.Font, FontStyle.Bold)
                            Else
                                .Items(tmpLvItem.Index).Font = New Font(.Font, FontStyle.Regular)
                            End If
                        End If
                        Exit Function
                    End If
                End If
                ' The new row's sub-items follow the column order: party name, then presence.
                ' Invalidate and Update repaint just that row at once.
                ReDim lvItem(1)
                lvItem(0) = .Items.Add(LedgerID)
                lvItem(0).SubItems.Add(pt)
                lvItem(0).SubItems.Add(Presence)
                lvItem(0).ListView.Invalidate(lvItem(0).Bounds)
                lvItem(0).ListView.Update()
                .View = View.Details
            End With
            LvFriendListLoad = True
        Catch ex As Exception
            LvFriendListLoad = False
        End Try
    End Function

    ''' <summary>
    ''' Appends a notification row. It returns True when a row is added and False when it is skipped
    ''' or fails.
    ''' </summary>
    Private Function ListViewNotification(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String) As Boolean
        ListViewNotification = False
        Try
            Dim lvItem As ListViewItem()
            With LvNotification
                If .Columns.Count = 0 Then
                    ' Column widths come from a fixed base of 1000, not the control width. From
                    ' gets 200, Date 150, Type 350 and Detail 300. TransactionID and touserid are
                    ' hidden at zero width.
                    Dim LvWidth As Integer = 1000
                    .Columns.Add("TransactionID", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("From", LvWidth * 20 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("Date", LvWidth * 15 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("Type", LvWidth * 35 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("Detail", LvWidth * 30 \ 100, HorizontalAlignment.Left)
                    .Columns.Add("touserid", LvWidth * 0, HorizontalAlignment.Left)
                    .LabelWrap = True
                ElseIf .Items.Count > 0 Then
                    ' This search includes sub-items. If any existing cell matches the sender
                    ' text, no new row is added, so later notifications from the same sender are
                    ' dropped.
                    Dim tmpLvItem As ListViewItem = .FindItemWithText(from, True, 0, False)
                    If Not tmpLvItem Is Nothing Then
                        Exit Function
                    End If
                End If
                ReDim lvItem(1)
                lvItem(0) = .Items.Add(TransactionID)
                lvItem(0).SubItems.Add(from)
                lvItem(0).SubItems.Add(vDATE)
                ' SUBJECT is placed under the "Type" column and DETAIL under "Detail".
                lvItem(0).SubItems.Add(SUBJECT)
                lvItem(0).SubItems.Add(DETAIL)
                lvItem(0).SubItems.Add(UserID)
                lvItem(0).ListView.Invalidate(lvItem(0).Bounds)
                lvItem(0).ListView.Update()
                .View = View.Details
            End With
            ListViewNotification = True
        Catch ex As Exception
            ListViewNotification = False
        End Try
    End Function

    ''' <summary>
    ''' Loads the first selected item of lvShowVoucher into the voucher form. With no selection,
    ''' SelectedItems(0) throws and the function returns False. Sub-items are read by position: 10
    ''' party, 1 date, 4 GUID, 16 master id, 2 amount, 6 to 9 detail fields, 3 narration.
    ''' </summary>
    Private Function ShowVoucher(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean) As Boolean
        ShowVoucher = False
        Try
            Dim vDate As String
            BtPostVoucher.Focus()
            lblPostType.Text = "Remote"
            ' The ampersand is doubled so the label shows it as text instead of treating it as a
            ' mnemonic prefix.
            lblPartyName.Text = lvShowVoucher.SelectedItems(0).SubItems(10).Text.Replace("&", "&&")
            lblVoucherType.Text = "Payment"
            lblVDate.Text = "Date :"

            txtVdate.ValidatingType = GetType(DateTime)
            vDate = lvShowVoucher.SelectedItems(0).SubItems(1).Text
            ' The date sub-item must be yyyyMMdd. It is rearranged into day digits, then the month
            ' name, then the four-digit year, and parsed with CDate. Shorter text throws on
            ' Substring.
            txtVdate.Text = CDate(vDate.Substring(6, 2).ToString & MonthName(vDate.Substring(4, 2)) & vDate.Substring(0, 4))

            GUID.Visible = False
            GUID.Text = lvShowVoucher.SelectedItems(0).SubItems(4).Text
            lblmasterid.Text = lvShowVoucher.SelectedItems(0).SubItems(16).Text
            lblmasterid.Visible = False

            BtPostVoucher.Enabled = True
            ' Both branches pass the same six fields. The direct call converts the amount with
            ' Val, while the queued call passes the raw text.
            If LvVoucherDetail.InvokeRequired Then
                Dim LvParams As New ListViewAddItem_Delegate(AddressOf ListViewAddItem)
                LvVoucherDetail.BeginInvoke(LvParams, lvShowVoucher.SelectedItems(0).Text, lvShowVoucher.SelectedItems(0).SubItems(2).Text, lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text)
            Else
                ListViewAddItem(lvShowVoucher.SelectedItems(0).Text, Val(lvShowVoucher.SelectedItems(0).SubItems(2).Text), lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text)
            End If
            txtNarration.Text = lvShowVoucher.SelectedItems(0).SubItems(3).Text

            lblBank.Visible = False
            cmbBank.Visible = False

            ' A direct post goes through PostVoucher as "Remote" and then blocks the calling
            ' thread for one second. Otherwise the panel is shown for the user to review.
            If DirectPost = True Then
                PostVoucher("Remote", "")
                Threading.Thread.Sleep(1000)
            Else
                pnlVoucher.Visible = True
            End If
            ShowVoucher = True
        Catch ex As Exception
            ShowVoucher = False
        End Try
    End Function

    ''' <summary>
    ''' Appends one outbox row with fld1 to fld13 in column order, and colours it by fld14. On the
    ''' first call, the columns are sized from 90% of ListViewWidth. Name, voucher type, amount and
    ''' voucher date each get 25% of that, and the rest are hidden. For a ListViewWidth of 1000, the
    ''' base is 900 and each visible column is 225.
    ''' </summary>
    Private Sub ListViewVoucherOutboxAddItem(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
        With LvVoucherOutbox
            If .Columns.Count = 0 Then
                Dim LvWidth As Integer = (ListViewWidth * 90) / 100
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", LvWidth * 25 \ 100, HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", LvWidth * 25 \ 100, HorizontalAlignment.Left)
                .Columns.Add("Date", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", LvWidth * 25 \ 100, HorizontalAlignment.Right)
                .Columns.Add("CURRENCY", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("TYPE OF PAYMENT", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("NARRATION", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("Parent", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO.", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", LvWidth * 0 \ 100, HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", LvWidth * 25 \ 100, HorizontalAlignment.Left)
            End If
            Dim lvcmItem(1) As ListViewItem
            lvcmItem(0) = .Items.Add(fld1)
            lvcmItem(0).SubItems.Add(fld2)
            lvcmItem(0).SubItems.Add(fld3)
            lvcmItem(0).SubItems.Add(fld4)
            lvcmItem(0).SubItems.Add(fld5)
            lvcmItem(0).SubItems.Add(fld6)
            lvcmItem(0).SubItems.Add(fld7)
            lvcmItem(0).SubItems.Add(fld8)
            lvcmItem(0).SubItems.Add(fld9)
            lvcmItem(0).SubItems.Add(fld10)
            lvcmItem(0).SubItems.Add(fld11)
            lvcmItem(0).SubItems.Add(fld12)
            lvcmItem(0).SubItems.Add(fld13)
            lvcmItem(0).ListView.Invalidate(lvcmItem(0).Bounds)
            lvcmItem(0).ListView.Update()
            .View = View.Details
            ' The row just added is the last item. A status of 2 shows orange with black text, and
            ' any other value shows red with white text.
            If fld14 = 2 Then
                LvVoucherOutbox.Items(.Items.Count - 1).BackColor = Color.Orange
                LvVoucherOutbox.Items(.Items.Count - 1).ForeColor = Color.Black
            Else
                LvVoucherOutbox.Items(.Items.Count - 1).BackColor = Color.Red
                LvVoucherOutbox.Items(.Items.Count - 1).ForeColor = Color.White
            End If
        End With
    End Sub

End Class
