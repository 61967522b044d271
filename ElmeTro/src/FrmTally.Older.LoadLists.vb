' These methods fill Windows Forms ListView controls with notification and voucher rows, and copy
' the selected voucher row into the posting panels' labels and text boxes. Each row adder builds
' its column headers on the first call, when the list has no columns, and then appends one item
' whose subitems follow header order. The Show functions read the selected row by fixed subitem
' index, so they depend on the column order of the list passed in. When called off the UI thread
' they queue the detail row with BeginInvoke and carry on without waiting; then they either post
' at once or show the panel.
Imports agsXMPP
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Xml.XPath
Imports System.Linq
Imports Newtonsoft.Json
Imports System.Drawing

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends one notification row to LvNotification unless a row with the same TransactionID is
    ''' already listed. Returns True only when a row was added, so a skipped duplicate returns
    ''' False, the same as a failure.
    ''' </summary>
    Private Function ListViewNotification(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String) As Boolean
        ListViewNotification = False
        Try
            Dim item(1) As ListViewItem
            With LvNotification
                Dim scw As Integer
                ' Headers are built only when the list has no columns. The widths come from a
                ' fixed notional total of 1000 pixels, giving 0, 200, 150, 350, 300 and 0, so
                ' TransactionID and touserid are present but hidden.
                If .Columns.Count = 0 Then
                    scw = 1000
                    .Columns.Add("TransactionID", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("From", CType(scw * 20 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("Date", CType(scw * 15 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("Type", CType(scw * 35 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("Detail", CType(scw * 30 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("touserid", CType(scw * 0, Integer), HorizontalAlignment.Left)
                    .LabelWrap = True
                Else
                    ' The duplicate check runs only when the columns already exist. On the first
                    ' call the list has no items, so there is nothing to find.
                    If .Items.Count > 0 Then
                        Dim lfind As ListViewItem
                        ' Exact, non-prefix search on the item text only (includeSubItems is
                        ' False), so it compares only the TransactionID column.
                        lfind = .FindItemWithText(TransactionID, False, 0, False)
                        If Not lfind Is Nothing Then
                            Exit Function
                        End If
                    End If
                End If
                ' Subitems are added in header order: TransactionID, From, Date, Type (the SUBJECT
                ' argument), Detail, then the recipient UserID.
                item(0) = .Items.Add(TransactionID)
                item(0).SubItems.Add(from)
                item(0).SubItems.Add(vDATE)
                item(0).SubItems.Add(SUBJECT)
                item(0).SubItems.Add(DETAIL)
                item(0).SubItems.Add(UserID)
                ' Forces an immediate repaint of the new row's area instead of waiting for the
                ' next paint message.
                item(0).ListView.Invalidate(item(0).Bounds)
                item(0).ListView.Update()
                .View = View.Details
            End With
            ListViewNotification = True
        Catch ex As Exception
            ListViewNotification = False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads the selected row of lvShowVoucher into the payment voucher panel. Column 10 becomes
    ''' the party name, 1 the date, 4 the GUID, 5 the master id and 3 the narration, and the item
    ''' text plus columns 2 and 6 to 9 become the detail row. Returns False if anything throws, for
    ''' example when no row is selected and SelectedItems(0) fails.
    ''' </summary>
    Private Function ShowVoucher(ByRef lvShowVoucher As ListView, Optional ByVal DirectPost As Boolean = False) As Boolean
        ShowVoucher = False
        Try
            BtPostVoucher.Focus()
            lblPostType.Text = "Remote"
            ' A single & in a Label's text marks a mnemonic key and is not shown, so doubling it
            ' displays the ampersand literally.
            lblPartyName.Text = lvShowVoucher.SelectedItems(0).SubItems(10).Text.Replace("&", "&&")
            lblVoucherType.Text = "Payment"
            lblVDate.Text = "Date :"
            txtVdate.ValidatingType = GetType(System.DateTime)
            Dim lvDate As String
            lvDate = lvShowVoucher.SelectedItems(0).SubItems(1).Text
            ' Expects the date column as yyyyMMdd digits. Characters 7–8 give the day, 5–6 the
            ' month number turned into its full name by MonthName, and 1–4 the year. The
            ' concatenation is converted to Date, and that Date's string form is written into the
            ' masked box. A shorter or non-numeric value throws and makes the function return
            ' False.
            txtVdate.Text = CType(lvDate.Substring(6, 2).ToString & MonthName(CType(lvDate.Substring(4, 2), Integer), False) & lvDate.Substring(0, 4), Date)
            GUID.Visible = False
            GUID.Text = lvShowVoucher.SelectedItems(0).SubItems(4).Text
            lblmasterid.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text
            lblmasterid.Visible = False
            BtPostVoucher.Enabled = True
            ' When off the UI thread, BeginInvoke queues ListViewAddItem on the control's thread
            ' and returns at once, so the detail row may not exist yet when the following lines
            ' run.
            If LvVoucherDetail.InvokeRequired Then
                Dim d As New ListViewAddItem_Delegate(AddressOf ListViewAddItem)
                LvVoucherDetail.BeginInvoke(d, New Object() {lvShowVoucher.SelectedItems(0).Text, lvShowVoucher.SelectedItems(0).SubItems(2).Text, lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text})
            Else
                ' The argument order matches ListViewAddItem: ledger from the item text, amount
                ' from column 2, then parent, payment mode, cheque number and cheque date from
                ' columns 6 to 9.
                ListViewAddItem(lvShowVoucher.SelectedItems(0).Text, Val(lvShowVoucher.SelectedItems(0).SubItems(2).Text), lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text)
            End If
            txtNarration.Text = lvShowVoucher.SelectedItems(0).SubItems(3).Text
            lblBank.Visible = False
            cmbBank.Visible = False
            ' A direct post sends the voucher at once and blocks the calling thread for one
            ' second. Otherwise the panel is shown for the user to review and post.
            If DirectPost = True Then
                PostVoucher("Remote", "")
                Threading.Thread.Sleep(1000)
            Else
                pnlVoucher.Visible = True
            End If

            ShowVoucher = True
        Catch ex As Exception
            ShowVoucher = False
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Appends one row to LvVoucherOutbox, with fld1 to fld13 in header order and fld14 as a status
    ''' code that picks the row colours. There is no duplicate check and no Try block, so exceptions
    ''' reach the caller.
    ''' </summary>
    Private Sub LvVoucherOutbox_Load(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
        Dim item(1) As ListViewItem
        With LvVoucherOutbox
            If .Columns.Count = 0 Then

                Dim scw As Integer
                ' The total width is 90% of ListViewWidth, rounded on assignment to Integer. For
                ' example, 1000 gives 900, so NAME OF ACCOUNT is 180 wide. TransactionID and Date
                ' get width 0 and stay hidden.
                scw = ListViewWidth * 90 / 100
                ' These clears run only on the first build, while no columns exist, so rows
                ' already in the list are dropped only at that point.
                .Columns.Clear()
                .Items.Clear()
                .Columns.Add("TransactionID", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("NAME OF ACCOUNT", CType(scw * 20 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER TYPE", CType(scw * 10 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("Date", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("AMOUNT", CType(scw * 10 / 100, Integer), HorizontalAlignment.Right)
                .Columns.Add("CURRENCY", CType(scw * 10 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("TYPE OF PAYMENT", CType(scw * 10 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("NARRATION", CType(scw * 10 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("Parent", CType(scw * 10 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("PAYMENT MODE", CType(scw * 5 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("CHQ. NO.", CType(scw * 5 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("CHQ. DATE", CType(scw * 5 / 100, Integer), HorizontalAlignment.Left)
                .Columns.Add("VOUCHER DATE", CType(scw * 10 / 100, Integer), HorizontalAlignment.Left)

            End If

            item(0) = .Items.Add(fld1)
            item(0).SubItems.Add(fld2)
            item(0).SubItems.Add(fld3)
            item(0).SubItems.Add(fld4)
            item(0).SubItems.Add(fld5)
            item(0).SubItems.Add(fld6)
            item(0).SubItems.Add(fld7)
            item(0).SubItems.Add(fld8)
            item(0).SubItems.Add(fld9)
            item(0).SubItems.Add(fld10)
            item(0).SubItems.Add(fld11)
            item(0).SubItems.Add(fld12)
            item(0).SubItems.Add(fld13)
            item(0).ListView.Invalidate(item(0).Bounds)
            item(0).ListView.Update()

            .View = View.Details
            ' A status of 2 paints the new last row orange with black text. Any other value,
            ' including 0, paints it red with white text.
            If fld14 = 2 Then
                .Items(.Items.Count - 1).BackColor = Color.Orange
                .Items(.Items.Count - 1).ForeColor = Color.Black
            Else
                .Items(.Items.Count - 1).BackColor = Color.Red
                .Items(.Items.Count - 1).ForeColor = Color.White
            End If
        End With
    End Sub
    ''' <summary>
    ''' Appends one row to LvVoucherInbox from nineteen field values and drops it when its
    ''' TransactionID is already listed. Every value has its double quotes stripped, and any
    ''' exception is swallowed, so a failed add leaves no trace.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, ByVal vDATE As String,
                ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String,
                ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String,
                ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, ByVal TAXRATE As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal FROMUSER As String, ByVal BATCHNAME As String, ByVal GODOWNNAME As String)
        Try
            Dim item(1) As ListViewItem
            Dim strTransID As String
            Dim lfind As ListViewItem

            With LvVoucherInbox
                ' The first call builds nineteen headers. Only account name, voucher type, amount,
                ' narration and voucher date are visible. The rest have width 0 but still hold
                ' data that later code reads by index.
                If LvVoucherInbox.Columns.Count = 0 Then
                    Dim scw As Integer
                    scw = ListViewWidth * 90 / 100
                    .Columns.Clear()
                    .Items.Clear()
                    .Columns.Add("TransactionID", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("NAME OF ACCOUNT", CType(scw * 23 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER TYPE", CType(scw * 15 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("DATE", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("AMOUNT", CType(scw * 25 / 100, Integer), HorizontalAlignment.Right)
                    .Columns.Add("CURRENCY", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("PAYMENT TYPE", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("NARRATION", CType(scw * 20 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER GROUP", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("PAYMENT MODE", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("CHQ. NO", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("CHQ. DATE", CType(scw * 0 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER DATE", CType(scw * 15 / 100, Integer), HorizontalAlignment.Left)
                    .Columns.Add("TAXRATE", CType(scw * 0, Integer), HorizontalAlignment.Left)
                    .Columns.Add("TAXPARENT", CType(scw * 0, Integer), HorizontalAlignment.Left)
                    .Columns.Add("ITEMAMOUNT", CType(scw * 0, Integer), HorizontalAlignment.Left)
                    .Columns.Add("FROMUSER", CType(scw * 0, Integer), HorizontalAlignment.Left)
                    .Columns.Add("BATCHNAME", CType(scw * 0, Integer), HorizontalAlignment.Left)
                    .Columns.Add("GODOWNNAME", CType(scw * 0, Integer), HorizontalAlignment.Left)

                End If
                strTransID = ""
                If .Items.Count > 0 Then
                    strTransID = TransactionID
                    ' The search key removes double quotes (Chr 34) and turns commas (Chr 44) into
                    ' $. The stored text below only removes quotes, so an ID that contains a comma
                    ' is searched in its $ form.
                    strTransID = Replace(Replace(strTransID, Chr(34), ""), Chr(44), "$")
                    ' Exact search on the first column. An existing row with the same ID counts as
                    ' a match, and the new row is dropped.
                    lfind = LvVoucherInbox.FindItemWithText(strTransID, False, 0, False)
                    If Not lfind Is Nothing Then Exit Sub
                    lfind = Nothing
                End If
                ' Concatenating with "" turns a Nothing argument into an empty string, so the
                ' Replace call that follows cannot fail on a missing value.
                item(0) = .Items.Add(String.Concat(TransactionID, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(NAMEOFACCOUNT, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(VOUCHERTYPE, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(vDATE, "").Replace(Chr(34), ""))
                ' Val reads the leading number and ignores the rest, and the result is formatted
                ' with two decimals. For example, "1234.5" becomes 1234.50, "12abc" becomes 12.00
                ' and an empty or non-numeric value becomes 0.00.
                item(0).SubItems.Add(Format(Val(String.Concat(AMOUNT, "").Replace(Chr(34), "")), "0.00"))
                item(0).SubItems.Add(String.Concat(CURRENCY, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(PAYMENTTYPE, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(NARRATION, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(VOUCHERGROUP, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(PAYMENTMODE, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(CHQNO, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(CHQDATE, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(VOUCHERDATE, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(TAXRATE, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(TAXPARENT, "").Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(ITEMAMOUNT, "").ToString.Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(FROMUSER, "").ToString.Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(BATCHNAME, "").ToString.Replace(Chr(34), ""))
                item(0).SubItems.Add(String.Concat(GODOWNNAME, "").ToString.Replace(Chr(34), ""))
                item(0).ListView.Invalidate(item(0).Bounds)
                item(0).ListView.Update()
                .View = View.Details
            End With
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads the selected row of lvShowVoucher into the sales panel. The item text becomes the
    ''' party name, column 20 the voucher type, 1 the date, 4 the GUID, 5 the master id, 3 the
    ''' narration, and 16 to 19 the tax parent, item amount, batch and godown labels. Returns False
    ''' if any of this throws.
    ''' </summary>
    Private Function ShowInvoice(ByRef lvShowVoucher As ListView, Optional ByVal DirectPost As Boolean = False) As Boolean
        ShowInvoice = False
        Try
            BtPostVoucherSales.Focus()
            lblPostTypeSales.Text = "Remote"
            lblPartyNameSales.Text = lvShowVoucher.SelectedItems(0).SubItems(0).Text.Replace("&", "&&")
            lblVoucherTypeSales.Text = lvShowVoucher.SelectedItems(0).SubItems(20).Text
            lblVDateSales.Text = "Date :"
            txtVDateSales.ValidatingType = GetType(System.DateTime)
            Dim lvDate As String
            ' Unlike ShowVoucher, the date column is parsed as a Date under the current culture,
            ' reformatted to yyyyMMdd, and rebuilt as day, month name and year text without
            ' converting it back to Date.
            lvDate = Format(CType(lvShowVoucher.SelectedItems(0).SubItems(1).Text, Date), "yyyyMMdd")
            txtVDateSales.Text = lvDate.Substring(6, 2).ToString & MonthName(CType(lvDate.Substring(4, 2), Integer), False) & lvDate.Substring(0, 4)
            GUIDSales.Visible = False
            GUIDSales.Text = lvShowVoucher.SelectedItems(0).SubItems(4).Text
            lblmasteridsales.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text
            lblTaxParentOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(16).Text
            lblItemAmountSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(17).Text
            lblBatchNameSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(18).Text
            lblGodownNameSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(19).Text

            lblmasteridsales.Visible = False
            Dim mARP As String

            mARP = lvShowVoucher.SelectedItems(0).SubItems(16).Text

            BtPostVoucherSales.Enabled = True
            ' The arguments pass columns 10, 12, 11 and 13 in that order, then 7, 8 and 9, then
            ' the lblNetAmount control itself and the item amount text loaded just above.
            ' lblItemAmountSalesOutbox must therefore be set before this call.
            If LvVoucherDetail.InvokeRequired Then
                Dim d As New ListViewSalesDetailAddItem_Delegate(AddressOf ListViewSalesDetailAddItem)
                LvVoucherDetailSales.BeginInvoke(d, New Object() {lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(12).Text, lvShowVoucher.SelectedItems(0).SubItems(11).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lblNetAmount, lblItemAmountSalesOutbox.Text})
            Else
                ListViewSalesDetailAddItem(lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(12).Text, lvShowVoucher.SelectedItems(0).SubItems(11).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lblNetAmount, lblItemAmountSalesOutbox.Text)
            End If

            txtNarrationSales.Text = lvShowVoucher.SelectedItems(0).SubItems(3).Text
            ' A direct post sends the sales voucher at once and blocks the calling thread for two
            ' seconds. Otherwise the sales panel is shown.
            If DirectPost = True Then
                PostSales("Remote")
                Threading.Thread.Sleep(2000)
            Else
                pnlSales.Visible = True
            End If

            ShowInvoice = True
        Catch ex As Exception
            ShowInvoice = False
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Loads the selected inbox row into the inbox sales panel, with the voucher type fixed to
    ''' Purchase. The date is handled the same way as in ShowInvoice. The narration goes into
    ''' txtNarrationSales, and the panel shown is pnlSales, both shared with ShowInvoice.
    ''' </summary>
    Private Function ShowInboxInvoice(ByRef lvShowVoucher As ListView, Optional ByVal DirectPost As Boolean = False) As Boolean
        ShowInboxInvoice = False
        Try
            BtPostVoucherSalesInbox.Focus()
            lblPostTypeSalesInbox.Text = "Remote"
            lblPartyNameSalesInbox.Text = lvShowVoucher.SelectedItems(0).SubItems(0).Text.Replace("&", "&&")
            lblVoucherTypeSalesInbox.Text = "Purchase"
            lblVDateSalesInbox.Text = "Date :"
            txtVDateSalesInbox.ValidatingType = GetType(System.DateTime)
            Dim lvDate As String
            lvDate = Format(CType(lvShowVoucher.SelectedItems(0).SubItems(1).Text, Date), "yyyyMMdd")
            txtVDateSalesInbox.Text = lvDate.Substring(6, 2).ToString & MonthName(CType(lvDate.Substring(4, 2), Integer), False) & lvDate.Substring(0, 4)
            GUIDSalesInbox.Visible = False
            GUIDSalesInbox.Text = lvShowVoucher.SelectedItems(0).SubItems(4).Text
            lblmasteridsalesInbox.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text

            lblmasteridsalesInbox.Visible = False
            BtPostVoucherSalesInbox.Enabled = True
            If LvVoucherDetailInbox.InvokeRequired Then
                Dim d As New ListViewSalesDetailInboxAddItem_Delegate(AddressOf ListViewSalesDetailInboxAddItem)
                ' The detail arguments are columns 5, 6, 8, 9, 10, 13 and 11, followed by the two
                ' label controls lblNetAmountInbox and lblItemAmountSalesInbox, passed as objects
                ' rather than their text.
                LvVoucherDetailSalesInbox.BeginInvoke(d, New Object() {lvShowVoucher.SelectedItems(0).SubItems(5).Text, lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox})
            Else
                ListViewSalesDetailInboxAddItem(lvShowVoucher.SelectedItems(0).SubItems(5).Text, lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox)
            End If

            txtNarrationSales.Text = lvShowVoucher.SelectedItems(0).SubItems(3).Text
            If DirectPost = True Then

            Else
                pnlSales.Visible = True
            End If
            ShowInboxInvoice = True
        Catch ex As Exception
            ShowInboxInvoice = False
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Shows a single ledger line in LvVoucherDetail. Any existing rows are cleared first, so the
    ''' list always holds only the latest line. The headers are sized from the control's current
    ''' width on the first call only.
    ''' </summary>
    Private Sub ListViewAddItem(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
        Try
            Dim lvWidth As Integer
            lvWidth = LvVoucherDetail.Width
            ' Clearing items keeps the columns, so the header build below runs only once per
            ' control.
            If LvVoucherDetail.Items.Count > 0 Then
                LvVoucherDetail.Items.Clear()
            End If
            If LvVoucherDetail.Columns.Count = 0 Then
                LvVoucherDetail.Columns.Clear()
                LvVoucherDetail.Columns.Add("Name of Account", CType(lvWidth * 20 / 100, Integer), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Amount", CType(lvWidth * 10 / 100, Integer), HorizontalAlignment.Right)
                LvVoucherDetail.Columns.Add("Credit", CType(lvWidth * 0 / 100, Integer), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Voucher Group", CType(lvWidth * 20 / 100, Integer), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Payment Mode", CType(lvWidth * 20 / 100, Integer), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Chq No.", CType(lvWidth * 15 / 100, Integer), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Chq. Date", CType(lvWidth * 15 / 100, Integer), HorizontalAlignment.Left)

            End If

            Dim item(1) As ListViewItem

            With LvVoucherDetail
                item(0) = .Items.Add(Ledger)

                ' A positive amount goes in the Amount column. Zero or a negative amount goes, as
                ' its absolute value, in the Credit column, which has width 0. For example, "-250"
                ' leaves Amount empty and puts 250 under Credit, and "0" puts 0 under Credit.
                If Val(Amount) > 0 Then
                    item(0).SubItems.Add(CType(Math.Abs(Val(Amount)), String))
                    item(0).SubItems.Add("")
                Else
                    item(0).SubItems.Add("")
                    item(0).SubItems.Add(CType(Math.Abs(Val(Amount)), String))

                End If
                ' The remaining subitems follow the header order: voucher group, payment mode,
                ' cheque number, cheque date.
                item(0).SubItems.Add(Parent)
                item(0).SubItems.Add(Transby)
                item(0).SubItems.Add(Chno)
                item(0).SubItems.Add(ChDate)
                item(0).ListView.Invalidate(item(0).Bounds)
                item(0).ListView.Update()
                .View = View.Details
            End With
        Catch ex As Exception

        End Try
    End Sub
End Class
