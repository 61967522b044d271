' Fills the form's voucher grids and outbox list views from comma-separated voucher fields and
' DataTables. The sales inbox detail method rebuilds dtSalesVoucherDetailInbox with item rows, tax
' rows, spacer rows and a total, binds it to LvVoucherDetailSalesInbox and returns the total
' through a label. The sales outbox method appends one row per call to LvSalesOutBox, and the
' payment method fills an outbox from dt1 and then reads each ledger's narration to decide whether
' to open or drop the row. The post method lists payment ledgers and amounts in
' LvVoucherDetailInbox. The PullData calls share ObjConMod, CmbCompany.Text, ipadd and
' txtPort.Text, and every method ends in an empty Catch, so any failure stops the work partway
' without a message.
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the raw fields in the inbox labels, then builds one table row per party item, two
    ''' blank rows, one row per tax, a blank row and a "Total Amount" row. The same Netamt sum of
    ''' items and taxes goes into the total row and into lblNetAmountParam. Amounts and descriptions
    ''' come from the Text of the lblItemAmount and lblItemDesc labels, not from parameters, so the
    ''' caller must fill those labels first.
    ''' </summary>
    Private Sub ListViewSalesDetailInboxAddItem(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmountParam As Label, ByRef lblItemAmount As Label, ByRef lblItemDesc As Label, Optional ByVal ItemNo As Integer = 0)
        Try
            Dim k As Integer = 0
            Dim Netamt As Double
            Dim p As Integer = LvVoucherDetailSalesInbox.Width
            lblItemInbox.Text = Item
            lblQtyInbox.Text = Qty
            lblUnitInbox.Text = Unit
            lblRateInbox.Text = Rate
            lblTaxNameInbox.Text = TaxName
            lblTaxRateInbox.Text = TaxRate
            lblTaxAmountInbox.Text = TaxAmount

            ' The schema is rebuilt on every call, so the rows and columns are cleared first. R(0)
            ' to R(7) below fill these eight columns by position, so their order must stay as
            ' written.
            If dtSalesVoucherDetailInbox.Columns.Count > 0 Then
                dtSalesVoucherDetailInbox.Rows.Clear()
                dtSalesVoucherDetailInbox.Columns.Clear()
            End If
            With dtSalesVoucherDetailInbox
                .Columns.Add("Itemname of Party")
                .Columns.Add("Mapped Item")
                .Columns.Add("Qty")
                .Columns.Add("Unit")
                .Columns.Add("Rate")
                .Columns.Add("Amount")
                .Columns.Add("Description")
                .Columns.Add("Purchase Ledger")
            End With
            Dim Errmsg As String = ""

            ' dtItems must be filled before the loop, because the base-unit lookup below reads it.
            ' The company name has its dots removed before it is encoded.
            ObjConMod.PullData(ObjConMod.ConverToEncode(Replace(CmbCompany.Text, ".", "")), "StockItem", ipadd, "$Name,$Parent,$BaseUnits", "", dtItems, Errmsg, "", "", txtPort.Text, "")

            LvVoucherDetailSalesInbox.Column(2).CellType = 1

            ObjConMod.PullData(ObjConMod.ConverToEncode(Replace(CmbCompany.Text, ".", "")), "Unit", ipadd, "$Name,$Parent", "", dtUnits, Errmsg, "", "", txtPort.Text, "")

            LvVoucherDetailSalesInbox.Column(4).CellType = 1
            LvVoucherDetailSalesInbox.Column(6).CellType = 1
            ' The lists are matched by position: entry i of each list belongs to item i.
            ' Descriptions are split on "þ", not on a comma.
            Dim items() As String = Item.Split(",")
            Dim Qtys() As String = Qty.Split(",")
            Dim Units() As String = Unit.Split(",")
            Dim Rates() As String = Rate.Split(",")
            Dim Amt() As String = lblItemAmount.Text.Split(",")
            Dim Descs() As String = lblItemDesc.Text.Split("þ")

            Dim TaxNames() As String = TaxName.Split(",")
            Dim TaxRates() As String = TaxRate.Split(",")
            Dim TaxAmounts() As String = TaxAmount.Split(",")
            Netamt = 0
            Dim R As DataRow

            With dtSalesVoucherDetailInbox
                ' The loop stops at the first blank item name, so a trailing comma adds no row,
                ' and any items after a blank entry are dropped.
                For i As Integer = 0 To items.Length - 1
                    If Trim(items(i)).ToString() = "" Then
                        Exit For
                    End If
                    R = .NewRow()
                    R(0) = items(i).ToString()

                    Dim s As String = ""
                    Dim s1 As String = ""
                    ' s is the mapped stock item and s1 is the mapped ledger, looked up with a
                    ' "*Ledger*" prefix. Both are keyed on sub-item 1 of the ItemNo-th selected
                    ' inbox entry, with "&&" collapsed to "&". If no entry is selected at that
                    ' index, the exception ends the method before the grid is bound.
                    s = ObjConMod.GetItemName(items(i).ToString(), txtUserID.Text, LvVoucherInbox.SelectedItems(ItemNo).SubItems(1).Text.Replace("&&", "&"))
                    Dim s2 As String = ""
                    s1 = ObjConMod.GetItemName("*Ledger*" & items(i).ToString(), txtUserID.Text, LvVoucherInbox.SelectedItems(ItemNo).SubItems(1).Text.Replace("&&", "&"))
                    ' The mapped name, or the party's own name when there is no mapping, is
                    ' looked up in the stock items; a name missing there gives no base unit.
                    ' Column 2 of dtItems is $BaseUnits.
                    Dim itemName As String = If(s = "", items(i).ToString(), s)
                    Dim drr() As Data.DataRow = dtItems.Select("$Name='" & EscapeFilterValue(itemName) & "'")
                    If drr.Length > 0 Then s2 = drr(0)(2).ToString()
                    R(1) = itemName
                    ' Qty, Rate and Description are each guarded, so when one of those lists is
                    ' shorter than the item list the cell is left empty.
                    Try
                        R(2) = Qtys(i)
                    Catch ex As Exception
                        R(2) = ""
                    End Try

                    ' A base unit found in dtItems takes priority over the party's own unit.
                    ' Units(i) is read without a guard, so a short unit list throws to the outer
                    ' handler.
                    If s2 = "" Then
                        R(3) = Units(i)
                    Else
                        R(3) = s2

                    End If
                    Try
                        R(4) = Rates(i)
                    Catch ex As Exception
                        R(4) = ""
                    End Try

                    ' Val reads the leading number and Format rounds it to two decimals, so "12.5"
                    ' gives "12.50" and "abc" gives "0.00". Amt(i) is read without a guard, so
                    ' there must be at least as many amounts as items.
                    R(5) = Format(Val(Amt(i)), "0.00")
                    Try
                        R(6) = IIf(IsDBNull(Descs(i)), "", Descs(i))
                    Catch ex As Exception
                        R(6) = ""
                    End Try
                    ' The purchase ledger column is filled only when multiple ledgers are enabled.
                    ' Without a mapping it falls back to the ledger chosen in CmbPurchaseLedger.
                    ' When the option is unchecked, column 7 stays DBNull.
                    If ChkMultiplePurchaseLedger.Checked = True Then
                        If s1 = "" Then
                            s1 = CmbPurchaseLedger.Text
                        End If
                        Try
                            R(7) = s1
                        Catch ex As Exception
                            R(7) = ""
                        End Try
                    End If
                    ' The formatted string is converted back to Double, so each amount is rounded
                    ' to two decimals before it is added. For example, amounts 100 and 50.5 give
                    ' Netamt 150.5.
                    Netamt = Netamt + Format(Val(Amt(i)), "0.00")
                    .Rows.Add(R)
                Next

                ' Two empty rows separate the item rows from the tax rows.
                R = .NewRow()
                R(0) = ""
                R(1) = ""
                R(2) = ""
                R(3) = ""
                R(4) = ""
                R(5) = ""
                R(6) = ""
                R(7) = ""
                .Rows.Add(R)
                R = .NewRow()
                R(0) = ""
                R(1) = ""
                R(2) = ""
                R(3) = ""
                R(4) = ""
                R(5) = ""
                R(6) = ""
                R(7) = ""
                .Rows.Add(R)
                'add Taxes and Expenses
                For i As Integer = 0 To TaxNames.Length - 1
                    If Trim(TaxNames(i)).ToString() = "" Then
                        Exit For
                    End If

                    R = .NewRow()
                    R(0) = TaxNames(i)
                    Dim s1 As String = ""
                    ' The mapped ledger comes from GetMappedItems with the "Ledger" kind; when
                    ' there is no mapping, the tax name itself is used.
                    s1 = ObjConMod.GetMappedItems(TaxNames(i).ToString(), txtUserID.Text, "Ledger")
                    If s1 = "" Then
                        s1 = TaxNames(i)
                    End If
                    R(1) = s1
                    ' Tax rows carry the text "Taxes and Expenses" in the Qty column, and the Rate
                    ' column holds the rate with a percent sign, so "18" shows as "18%".
                    R(2) = "Taxes and Expenses"
                    R(3) = ""
                    R(4) = TaxRates(i) & "%"
                    R(5) = Format(Val(TaxAmounts(i)), "0.00")
                    R(6) = ""
                    R(7) = ""
                    .Rows.Add(R)
                    ' Tax amounts are added into the same Netamt as the items. Items totalling
                    ' 150.5 plus a tax of 27.09 give 177.59.
                    Netamt = Netamt + Format(Val(TaxAmounts(i)), "0.00")
                Next

                ' A blank row and then the total row close the table; the total goes in the Amount
                ' column.
                R = .NewRow()
                R(0) = ""
                R(1) = ""
                R(2) = ""
                R(3) = ""
                R(4) = ""
                R(5) = ""
                R(6) = ""
                R(7) = ""
                .Rows.Add(R)

                R = .NewRow()
                R(0) = "Total Amount"
                R(1) = ""
                R(2) = ""
                R(3) = ""
                R(4) = ""
                R(5) = Format(Netamt, "0.00")
                R(6) = ""
                R(7) = ""
                .Rows.Add(R)


                ' The caller receives the same two-decimal total through the ByRef label.
                lblNetAmountParam.Text = Format(Netamt, "0.00")

                ' Locks and cell types are set again after binding: columns 1, 3, 5 and 6 are
                ' locked, and columns 4 and 8 are unlocked with cell type 1.
                LvVoucherDetailSalesInbox.DataSource = dtSalesVoucherDetailInbox
                With LvVoucherDetailSalesInbox
                    .Column(1).Locked = True
                    .Column(2).CellType = 1
                    .Column(3).Locked = True
                    .Column(4).Locked = False
                    .Column(4).CellType = 1
                    .Column(5).Locked = True
                    .Column(6).Locked = True
                    .Column(8).Locked = False
                    .Column(8).CellType = 1
                End With
                ' The table's row count is used as the grid row number for bolding; the last table
                ' row added is the "Total Amount" row.
                LvVoucherDetailSalesInbox.Cell(.Rows.Count, 1).FontBold = True
                LvVoucherDetailSalesInbox.Cell(.Rows.Count, 2).FontBold = True
                LvVoucherDetailSalesInbox.Cell(.Rows.Count, 6).FontBold = True
                LvVoucherDetailSalesInbox.Column(3).Alignment = 14
                LvVoucherDetailSalesInbox.Column(5).Alignment = 14
                LvVoucherDetailSalesInbox.Column(6).Alignment = 14
                LvVoucherDetailSalesInbox.Column(8).Alignment = 14

            End With
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Writes the remark into the given sub-item of the first selected sales outbox row. When
    ''' nothing is selected or the column index is out of range, the exception is swallowed and
    ''' nothing changes.
    ''' </summary>
    Private Sub ListViewAddSalesRemark(ByVal ColumnNo As Integer, ByVal REMARK As String)
        Try
            LvSalesOutBox.SelectedItems(0).SubItems(ColumnNo).Text = REMARK
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Appends one sales voucher row to LvSalesOutBox. The columns are created only on the first
    ''' call, so every sub-item added below must follow the same 23-column order.
    ''' </summary>
    Private Sub ListViewAddSalesItem(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal BATCHNAME As String, ByVal GODOWNNAME As String, ByVal VOUCHERTYPE As String, ByVal ITEMDESC As String, ByVal REMARK As String)
        Try

            Dim listwidth As Integer = 0
            With Me.LvSalesOutBox
                ' listwidth is 90% of ListViewWidth. The six visible columns take 20% of it each,
                ' and the others get zero width, so their values stay hidden but can still be read
                ' by index. With ListViewWidth 1000, each visible column is 180 wide.
                listwidth = ListViewWidth * 90 / 100
                .View = View.Details
                If .Columns.Count = 0 Then
                    'When a column is added to a ListView control, it is inserted in the display order after the last column
                    .Columns.Add("LEDGERNAME", CInt(listwidth * 0.2), HorizontalAlignment.Left)
                    .Columns.Add("DATE", CInt(listwidth * 0.2), HorizontalAlignment.Left)
                    .Columns.Add("AMOUNT", CInt(listwidth * 0.2), HorizontalAlignment.Right)
                    .Columns.Add("NARRATION", CInt(listwidth * 0.2), HorizontalAlignment.Left)
                    .Columns.Add("GUID", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("VOUCHERNUMBER", CInt(listwidth * 0.2), HorizontalAlignment.Left)
                    .Columns.Add("PARENT", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("TAXNAME", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("TAXRATE", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("TAXAMOUNT", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("ITEM", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("UNIT", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("QTY", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("RATE", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("TAX", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("vDATE", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("TAXPARENT", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("ITEMAMOUNT", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("BATCHNAME", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("GODOWNNAME", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("VCHTYPE", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("ITEMDESC", listwidth * 0, HorizontalAlignment.Left)
                    .Columns.Add("REMARK", CInt(listwidth * 0.2), HorizontalAlignment.Left)

                End If
                Dim lstItems(1) As ListViewItem
                Dim j = 0
                lstItems(j) = .Items.Add(LEDGERNAME)
                Dim dt As String = vDATE
                ' vDATE is read as yyyyMMdd: characters 6–7 are the day, 4–5 the month and 0–3 the
                ' year. The month becomes the first three letters of its MonthName. A non-empty
                ' string shorter than eight characters throws after the ledger item has been
                ' added, leaving a row that holds only the ledger name. The raw value is also kept
                ' in the hidden vDATE column.
                If Not vDATE = "" Then
                    dt = dt.Substring(6, 2) & "-" & MonthName(Val(dt.Substring(4, 2))).Substring(0, 3) & "-" & dt.Substring(0, 4)
                Else
                    dt = ""
                End If
                lstItems(j).SubItems.Add(dt)
                lstItems(j).SubItems.Add(Format(Val(AMOUNT), "0.00"))
                lstItems(j).SubItems.Add(NARRATION)
                lstItems(j).SubItems.Add(GUID)
                lstItems(j).SubItems.Add(VOUCHERNUMBER)
                lstItems(j).SubItems.Add(PARENT)
                lstItems(j).SubItems.Add(TAXNAME)
                lstItems(j).SubItems.Add(TAXRATE)
                lstItems(j).SubItems.Add(TAXAMOUNT)
                lstItems(j).SubItems.Add(ITEM)
                lstItems(j).SubItems.Add(UNIT)
                lstItems(j).SubItems.Add(QTY)
                lstItems(j).SubItems.Add(RATE)
                lstItems(j).SubItems.Add(TAX)
                lstItems(j).SubItems.Add(vDATE)
                lstItems(j).SubItems.Add(TAXPARENT)
                lstItems(j).SubItems.Add(ITEMAMOUNT)
                lstItems(j).SubItems.Add(BATCHNAME)
                lstItems(j).SubItems.Add(GODOWNNAME)
                lstItems(j).SubItems.Add(VOUCHERTYPE)
                lstItems(j).SubItems.Add(ITEMDESC)
                ' A narration containing "$$" marks the voucher as already posted: the remark
                ' column says so and the row turns light green.
                If NARRATION.Contains("$$") = True Then
                    lstItems(j).SubItems.Add("Already Posted")
                    lstItems(j).BackColor = Color.LightGreen
                Else
                    lstItems(j).SubItems.Add("")

                End If
                ' The new row is repainted at once and then selected.
                lstItems(j).ListView.Invalidate(lstItems(j).Bounds)
                lstItems(j).ListView.Update()
                LvSalesOutBox.Items(lstItems(j).Index).Selected = True
            End With
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fills LvOutbox from dt1, one row per kept row of dt1. After each row is added, the narration
    ''' of the ledger in dt1 column 10 decides whether that row is opened at once, removed or simply
    ''' left in the list.
    ''' </summary>
    Private Sub ListViewAddPaymentItem(ByRef LvOutbox As ListView, ByRef dt1 As DataTable, ByRef dtBank As DataTable, ByRef dtPayLedger As DataTable)

        Try

            Dim k As Integer = 0
            Dim m As String = ""
            With LvOutbox
                Dim p As Integer = ListViewWidth * 90 / 100
                Me.ListView2.View = View.Details

                ' The first call builds 17 headers: dt1 columns 0–13, two fixed headers, then dt1
                ' column 14. Later calls keep these columns and only clear the items.
                If .Columns.Count = 0 Then
                    .Columns.Add(dt1.Columns(0).ColumnName, CInt(p * 0.1), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(1).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(2).ColumnName, CInt(p * 0.1), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(3).ColumnName, CInt(p * 0.2), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(4).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(5).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(6).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(7).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(8).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(9).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(10).ColumnName, CInt(p * 0.2), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(11).ColumnName, p * 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(12).ColumnName, p * 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(13).ColumnName, p * 0, HorizontalAlignment.Left)
                    .Columns.Add("DATE OF VOUCHER", CInt(p * 0.2), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER TYPE", CInt(p * 0.2), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(14).ColumnName, CInt(p * 0.0), HorizontalAlignment.Left)
                Else
                    .Items.Clear()
                End If

                ' The array has one slot more than dt1 has rows and is indexed by the dt1 row, so
                ' skipped rows leave empty slots.
                Dim LSTITEMS(dt1.Rows.Count) As ListViewItem
                Dim dt As String = ""
                For i = 0 To dt1.Rows.Count - 1
                    'Imported payment voucher from tally having Ledger 'Cash' also is fetching in bank grid
                    Dim R() As Data.DataRow = dtPayLedger.Select("$Name='" & Replace(dt1.Rows(i)(0).ToString(), "'", "''") & "'")
                    If dt1.Rows(i)(0).ToString() <> Label1.Text And R.Length = 0 Then
                        ' Cells are mapped by position. Cell 0 takes dt1 column 13, cell 14 the
                        ' formatted date from column 1, cell 15 column 11 and cell 16 column 14;
                        ' every other cell j takes column j. With 15 dt1 columns, j runs from 0 to
                        ' 16, giving one cell for each of the 17 headers.
                        For j = 0 To dt1.Columns.Count - 1 + 2
                            If j = 0 Then
                                LSTITEMS(i) = .Items.Add(dt1.Rows(i)(13).ToString())
                            ElseIf j = 15 Then
                                LSTITEMS(i).SubItems.Add(dt1.Rows(i)(11).ToString())
                            ElseIf j = 14 Then
                                dt = dt1.Rows(i)(1).ToString()
                                ' Only dates of at least eight characters are reformatted, and
                                ' here MonthName is not shortened, so the month is written in
                                ' full. Shorter values are shown as they are.
                                If dt.Length >= 8 Then dt = dt.Substring(6, 2) & "-" & MonthName(Val(dt.Substring(4, 2))) & "-" & dt.Substring(0, 4)
                                LSTITEMS(i).SubItems.Add(dt)
                            ElseIf j = 16 Then
                                LSTITEMS(i).SubItems.Add(dt1.Rows(i)(14).ToString())
                            Else
                                LSTITEMS(i).SubItems.Add(dt1.Rows(i)(j).ToString())
                            End If

                            ' The item is repainted after every cell is added.
                            LSTITEMS(i).ListView.Invalidate(LSTITEMS(i).Bounds)
                            LSTITEMS(i).ListView.Update()
                        Next

                        'Post on Tally after inserting in the outbox Gdatareader is died here, so pulling the ledger narration here for paymnet
                        Dim dtTemp As New DataTable
                        ' The ledger named in dt1 column 10 is fetched with its narration. On
                        ' failure, the error text returned in m is shown in Label2.
                        If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Narration", "$Name=""" & ObjConMod.ConverToEncode(dt1.Rows(i)(10).ToString()) & """", dtTemp, m, "", "", txtPort.Text, "") Then
                            ' The narration is split on commas and is acted on only when it has
                            ' more than 10 parts. A first part of "always" selects and focuses the
                            ' row just added and opens it with ShowVoucher; "never" removes it;
                            ' any other value leaves it in place.
                            Dim vtype() As String = If(dtTemp.Rows.Count > 0, dtTemp.Rows(0)(1).ToString(), "").Split(",")
                            If vtype.Length > 10 Then
                                If vtype(0) = "always" Then
                                    .Items.Item(.Items.Count - 1).Selected = True
                                    .Items.Item(.Items.Count - 1).Focused = True

                                    ShowVoucher(LvOutbox, True)
                                ElseIf vtype(0) = "never" Then
                                    LvOutbox.Items.Remove(LSTITEMS(i))
                                End If
                            End If
                        Else
                            Label2.Text = m
                        End If
                        dtTemp.Clear()
                    End If
                Next

            End With
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds LvVoucherDetailInbox from scratch on each call. It adds one row per comma-separated
    ''' amount; Parent, Transby, Chno and ChDate are repeated on every row.
    ''' </summary>
    Private Sub ListViewPostItem(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String, ByVal ImgUrl As String)
        Try

            Dim Width As Integer = LvVoucherDetailInbox.Width
            LvVoucherDetailInbox.Columns.Clear()
            LvVoucherDetailInbox.Items.Clear()
            LvVoucherDetailInbox.Columns.Add("Name of Account", CInt(Width * 35 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Amount", CInt(Width * 15 / 100), HorizontalAlignment.Right)
            LvVoucherDetailInbox.Columns.Add("Credit", CInt(Width * 0 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Voucher Group", CInt(Width * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Payment Mode", CInt(Width * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Chq No.", CInt(Width * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Chq. Date", CInt(Width * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Image", CInt(Width * 20 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("ImageUrl", CInt(Width * 0 / 100), HorizontalAlignment.Left)

            Dim k As Integer = 0
            ' PayLedger(k) is read for every amount without a guard, so a ledger list shorter than
            ' the amount list throws to the outer handler, leaving only the rows added before it.
            Dim PayAmount() As String = Amount.Split(",")
            Dim PayLedger() As String = Ledger.Split(",")
            Dim ImgUrls() As String = ImgUrl.Split(",")


            Dim lvitems(PayAmount.Length) As ListViewItem
            For k = 0 To PayAmount.Length - 1
                With LvVoucherDetailInbox
                    lvitems(k) = .Items.Add(PayLedger(k).Trim())
                    ' Each amount is trimmed and shown with two decimals, so " 250 " becomes
                    ' "250.00".
                    lvitems(k).SubItems.Add(Format(Val(PayAmount(k).Trim()), "0.00"))
                    lvitems(k).SubItems.Add("")
                    lvitems(k).SubItems.Add(Parent)
                    lvitems(k).SubItems.Add(Transby)
                    lvitems(k).SubItems.Add(Chno)
                    lvitems(k).SubItems.Add(ChDate)
                    ' When ImgUrl is blank, every row gets "No" and an empty URL. Otherwise each
                    ' row gets "Yes" or "No" by its own entry plus that URL, so "a,,b" gives Yes,
                    ' No, Yes. A URL list shorter than the amounts falls into the Catch, which
                    ' adds "No" and an empty URL.
                    Try
                        If ImgUrl.Trim() <> "" Then
                            If ImgUrls(k).Trim() = "" Then
                                lvitems(k).SubItems.Add("No")
                            Else
                                lvitems(k).SubItems.Add("Yes")
                            End If
                            lvitems(k).SubItems.Add(ImgUrls(k))
                        Else
                            lvitems(k).SubItems.Add("No")
                            lvitems(k).SubItems.Add("")
                        End If
                    Catch ex As Exception
                        lvitems(k).SubItems.Add("No")
                        lvitems(k).SubItems.Add("")
                    End Try
                    lvitems(k).ListView.Invalidate(lvitems(k).Bounds)
                    lvitems(k).ListView.Update()
                    .View = Windows.Forms.View.Details
                End With
            Next
        Catch ex As Exception

        End Try
    End Sub

End Class
