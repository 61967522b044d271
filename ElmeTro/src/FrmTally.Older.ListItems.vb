' Builds the on-screen views of sales and payment vouchers for FrmTally, turning comma-joined
' field strings or DataTable rows into ListView rows or a FlexCell grid. Both sales-detail methods
' split parallel comma lists for items and taxes. Each lays them out as item rows, two blank
' spacers, tax rows, one spacer and a bold Total Amount row, and writes the same total into the
' label passed in. The list-adding methods append or rebuild voucher rows and keep many zero-width
' columns that carry data without showing it. Every method wraps its body in a Try whose Catch
' discards the exception, so a failure leaves the control filled only up to the step that threw.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Data
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports RTSlinkClass
Imports System.Runtime.InteropServices
Imports RTSlink
Imports Microsoft.Office.Interop
Imports FlexCell
Imports System.IO.Path
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the Outbox sales detail list from parallel comma-separated strings, where the Nth
    ''' entry of each string belongs to the Nth item or tax. Each raw string is also copied into its
    ''' Outbox label before the list is built.
    ''' </summary>
    Private Sub ListViewSalesDetailAddItem(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmountParam As Label, ByVal ItemAmount As String)
        Try

            Dim lvItem() As ListViewItem
            Dim strtmp, strtmpQty, strtmpRate, totalAmount, strTmpTaxName, strtmpTaxRate, strTmpTaxAmount, strTmpUnitItem As String()
            Dim count As Integer
            Dim accTotalAmount As Double
            count = 0
            ' Column widths are percentages of this width: a width of 500 gives 175, 75, 75, 75
            ' and 90 pixels, 98 percent in all.
            Dim lshalf As Integer = LvVoucherDetailSales.Width

            lblItemOutbox.Text = Item
            lblQtyOutbox.Text = Qty
            lblUnitOutbox.Text = Unit
            lblRateOutbox.Text = Rate
            lblTaxNameOutBox.Text = TaxName
            lblTaxRateOutbox.Text = TaxRate
            lblTaxAmountOutbox.Text = TaxAmount
            lblItemAmountSalesOutbox.Text = ItemAmount

            ' Rows are rebuilt from scratch on every call, while columns are created only on the
            ' first call and then kept.
            If LvVoucherDetailSales.Items.Count > 0 Then
                LvVoucherDetailSales.Items.Clear()
            End If
            If LvVoucherDetailSales.Columns.Count = 0 Then
                LvVoucherDetailSales.Columns.Clear()
                LvVoucherDetailSales.Columns.Add("Particular", CInt(lshalf * 35 / 100), HorizontalAlignment.Left)
                LvVoucherDetailSales.Columns.Add("Qty", CInt(lshalf * 15 / 100), HorizontalAlignment.Right)
                LvVoucherDetailSales.Columns.Add("Unit", CInt(lshalf * 15 / 100), HorizontalAlignment.Left)
                LvVoucherDetailSales.Columns.Add("Rate", CInt(lshalf * 15 / 100), HorizontalAlignment.Right)
                LvVoucherDetailSales.Columns.Add("Amount", CInt(lshalf * 18 / 100), HorizontalAlignment.Right)
            End If
            ' Split keeps empty entries, so a trailing comma yields a final empty element; the
            ' loops below stop at the first blank item or tax name, which is how such entries are
            ' dropped.
            strtmp = Item.Split(",")
            strtmpQty = Qty.Split(",")
            strTmpUnitItem = Unit.Split(",")
            strtmpRate = Rate.Split(",")
            strTmpTaxName = TaxName.Split(",")
            strtmpTaxRate = TaxRate.Split(",")
            strTmpTaxAmount = TaxAmount.Split(",")
            totalAmount = ItemAmount.Split(",")
            ' The array only holds scratch references for the redraw calls; the ListView owns the
            ' rows, so reusing a slot later does not remove rows already added.
            ReDim lvItem(strtmp.Length + strTmpTaxName.Length + 3)
            accTotalAmount = 0
            With LvVoucherDetailSales
                For count = 0 To strtmp.Length - 1
                    If Trim(strtmp(count)).ToString = "" Then
                        Exit For
                    End If
                    lvItem(count) = .Items.Add(strtmp(count))
                    ' Qty, unit and rate lists may be shorter than the item list; an index past
                    ' their end is caught and an empty cell is written instead, keeping the row at
                    ' five columns.
                    Try
                        lvItem(count).SubItems.Add(strtmpQty(count))
                    Catch ex As Exception
                        lvItem(count).SubItems.Add("")
                    End Try
                    Try
                        lvItem(count).SubItems.Add(strTmpUnitItem(count))
                    Catch ex As Exception
                        lvItem(count).SubItems.Add("")
                    End Try

                    Try
                        lvItem(count).SubItems.Add(strtmpRate(count))
                    Catch ex As Exception
                        lvItem(count).SubItems.Add("")
                    End Try

                    ' The amount list has no such guard: with fewer entries than items the index
                    ' throws, the outer Catch ends the method and the net label keeps its old
                    ' text. Each amount is rounded to two decimals before being added, so the
                    ' total is the sum of the shown values; item amounts 100 and 50.5 plus a tax
                    ' of 15 give 165.50.
                    lvItem(count).SubItems.Add(Format(Val(totalAmount(count)), "0.00"))
                    accTotalAmount = accTotalAmount + Format(Val(totalAmount(count)), "0.00")
                    lvItem(count).ListView.Invalidate(lvItem(count).Bounds)
                    lvItem(count).ListView.Update()
                Next
                ' Two blank rows separate the item block from the tax block.
                lvItem(count) = .Items.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).ListView.Invalidate(lvItem(count).Bounds)
                lvItem(count).ListView.Update()

                lvItem(count) = .Items.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).ListView.Invalidate(lvItem(count).Bounds)
                lvItem(count).ListView.Update()
                ' count restarts at 0, so tax rows reuse the early array slots while the item rows
                ' stay in the list.
                For count = 0 To strTmpTaxName.Length - 1
                    If Trim(strTmpTaxName(count)).ToString = "" Then
                        Exit For
                    End If
                    lvItem(count) = .Items.Add(strTmpTaxName(count))
                    lvItem(count).SubItems.Add("")
                    lvItem(count).SubItems.Add("")
                    ' A tax name without a matching rate or amount entry throws here, and the list
                    ' stops before the Total Amount row.
                    lvItem(count).SubItems.Add(strtmpTaxRate(count) & "%")
                    lvItem(count).SubItems.Add(Format(Val(strTmpTaxAmount(count)), "0.00"))
                    accTotalAmount = accTotalAmount + Format(Val(strTmpTaxAmount(count)), "0.00")
                    lvItem(count).ListView.Invalidate(lvItem(count).Bounds)
                    lvItem(count).ListView.Update()
                Next


                lvItem(count) = .Items.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).ListView.Invalidate(lvItem(count).Bounds)
                lvItem(count).ListView.Update()

                ' The closing row holds the accumulated total in the Amount column and is bolded
                ' with a font derived from the row's current one.
                lvItem(count) = .Items.Add("Total Amount")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add("")
                lvItem(count).SubItems.Add(Format(accTotalAmount, "0.00"))
                lvItem(count).Font = New Font(lvItem(count).Font, FontStyle.Bold)
                lvItem(count).ListView.Invalidate(lvItem(count).Bounds)
                lvItem(count).ListView.Update()
                .View = View.Details
                ' The caller's label receives the same two-decimal total as the last row.
                lblNetAmountParam.Text = Format(accTotalAmount, "0.00")
            End With


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Inbox counterpart of the Outbox detail builder: it fills dtSalesVoucherDetailInbox with the
    ''' same row layout and binds it to the LvVoucherDetailSalesInbox grid. Item amounts are read
    ''' from the text of lblItemAmount rather than from a string argument.
    ''' </summary>
    Private Sub ListViewSalesDetailInboxAddItem(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmountParam As Label, ByRef lblItemAmount As Label)

        Try
            Dim strtmp, strtmpQty, strtmpRate, totalAmount, strTmpTaxName, strtmpTaxRate, strTmpTaxAmount, strTmpUnitItem As String()
            Dim count As Integer
            Dim WorkRow As DataRow
            Dim accTotalAmount As Double
            count = 0
            Dim voucherNumber As String
            Dim lshalf As Integer = LvVoucherDetailSalesInbox.Width
            lblItemInbox.Text = Item
            lblQtyInbox.Text = Qty
            lblUnitInbox.Text = Unit
            lblRateInbox.Text = Rate
            lblTaxNameInbox.Text = TaxName
            lblTaxRateInbox.Text = TaxRate
            lblTaxAmountInbox.Text = TaxAmount
            ' Whenever the table has columns, its rows and columns are dropped and the five
            ' columns added again, so it ends with exactly Particular, Qty, Unit, Rate and Amount
            ' whatever an earlier call left.
            If dtSalesVoucherDetailInbox.Columns.Count > 0 Then
                dtSalesVoucherDetailInbox.Rows.Clear()
                dtSalesVoucherDetailInbox.Columns.Clear()
            End If
            With dtSalesVoucherDetailInbox

                .Columns.Add("Particular")
                .Columns.Add("Qty")
                .Columns.Add("Unit")
                .Columns.Add("Rate")
                .Columns.Add("Amount")
                ' ReadOnly only blocks edits once a row belongs to the table, which is why each
                ' row below is filled while still detached and added afterwards.
                .Columns(0).ReadOnly = True
                .Columns(1).ReadOnly = True
                .Columns(2).ReadOnly = True
                .Columns(3).ReadOnly = True
                .Columns(4).ReadOnly = True

            End With

            strtmp = Item.Split(",")
            strtmpQty = Qty.Split(",")
            strTmpUnitItem = Unit.Split(",")
            strtmpRate = Rate.Split(",")
            totalAmount = lblItemAmount.Text.Split(",")
            strTmpTaxName = TaxName.Split(",")
            strtmpTaxRate = TaxRate.Split(",")
            strTmpTaxAmount = TaxAmount.Split(",")
            accTotalAmount = 0
            With dtSalesVoucherDetailInbox
                ' Same stopping rule as the Outbox list: the first blank item name ends the item
                ' block.
                For count = 0 To strtmp.Length - 1

                    If Trim(strtmp(count)).ToString = "" Then

                        Exit For
                    End If
                    WorkRow = .NewRow()
                    WorkRow(0) = strtmp(count).ToString
                    Try
                        WorkRow(1) = strtmpQty(count)
                    Catch ex As Exception
                        WorkRow(1) = ""
                    End Try
                    Try
                        WorkRow(2) = strTmpUnitItem(count)
                    Catch ex As Exception
                        WorkRow(2) = ""
                    End Try
                    Try
                        WorkRow(3) = strtmpRate(count)
                    Catch ex As Exception
                        WorkRow(3) = ""
                    End Try

                    ' Unguarded as in the Outbox version: too few entries in lblItemAmount's text
                    ' throws here, so the table gets no total and the grid is not rebound on this
                    ' call.
                    WorkRow(4) = Format(Val(totalAmount(count)), "0.00")
                    accTotalAmount = accTotalAmount + Format(Val(totalAmount(count)), "0.00")
                    .Rows.Add(WorkRow)
                Next

                ' Two empty rows separate items from taxes, matching the Outbox layout.
                WorkRow = .NewRow()
                WorkRow(0) = ""
                WorkRow(1) = ""
                WorkRow(2) = ""
                WorkRow(3) = ""
                WorkRow(4) = ""
                .Rows.Add(WorkRow)

                WorkRow = .NewRow()
                WorkRow(0) = ""
                WorkRow(1) = ""
                WorkRow(2) = ""
                WorkRow(3) = ""
                WorkRow(4) = ""
                .Rows.Add(WorkRow)

                ' Each tax row leaves Qty and Unit empty, shows the rate with a percent sign under
                ' Rate and adds its two-decimal amount to the total.
                For count = 0 To strTmpTaxName.Length - 1
                    If Trim(strTmpTaxName(count)).ToString = "" Then
                        Exit For
                    End If
                    WorkRow = .NewRow()
                    WorkRow(0) = strTmpTaxName(count)
                    WorkRow(1) = ""
                    WorkRow(2) = ""
                    WorkRow(3) = strtmpTaxRate(count) & "%"
                    WorkRow(4) = Format(Val(strTmpTaxAmount(count)), "0.00")
                    .Rows.Add(WorkRow)
                    accTotalAmount = accTotalAmount + Format(Val(strTmpTaxAmount(count)), "0.00")
                Next

                WorkRow = .NewRow()
                WorkRow(0) = ""
                WorkRow(1) = ""
                WorkRow(2) = ""
                WorkRow(3) = ""
                WorkRow(4) = ""
                .Rows.Add(WorkRow)

                ' The Total Amount row is added last, which the bolding below relies on.
                WorkRow = .NewRow()
                WorkRow(0) = "Total Amount"
                WorkRow(1) = ""
                WorkRow(2) = ""
                WorkRow(3) = ""
                WorkRow(4) = Format(accTotalAmount, "0.00")
                .Rows.Add(WorkRow)

                lblNetAmountParam.Text = Format(accTotalAmount, "0.00")


                ' Binding happens only after every row is in the table, so the grid shows the
                ' finished layout.
                LvVoucherDetailSalesInbox.DataSource = dtSalesVoucherDetailInbox
                ' Grid row Rows.Count with columns 1 and 5 targets the Particular and Amount cells
                ' of the Total Amount row, the last row added.
                LvVoucherDetailSalesInbox.Cell(dtSalesVoucherDetailInbox.Rows.Count, 1).FontBold = True
                LvVoucherDetailSalesInbox.Cell(dtSalesVoucherDetailInbox.Rows.Count, 5).FontBold = True
                voucherNumber = ""


                ' With the same 1-based numbering, columns 2, 4 and 5 are Qty, Rate and Amount,
                ' right-aligned as in the Outbox list.
                LvVoucherDetailSalesInbox.Column(2).Alignment = AlignmentEnum.RightCenter
                LvVoucherDetailSalesInbox.Column(4).Alignment = AlignmentEnum.RightCenter
                LvVoucherDetailSalesInbox.Column(5).Alignment = AlignmentEnum.RightCenter
            End With

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Appends one row per call to LvSalesOutBox for a single sales voucher; rows are never cleared
    ''' here, so each call adds to what is already listed.
    ''' </summary>
    Private Sub ListViewAddSalesItem(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal BATCHNAME As String, ByVal GODOWNNAME As String, ByVal VOUCHERTYPE As String)
        Try
            Dim lshalf As Integer = 0
            Dim lvitem() As ListViewItem
            With LvSalesOutBox
                ' Only LEDGERNAME, DATE, AMOUNT, NARRATION and PARENT get width, 98 percent of 90
                ' percent of ListViewWidth; every other column has width 0 and just carries the
                ' voucher's data on the row.
                lshalf = ListViewWidth * 90 / 100
                .View = View.Details
                ' Headers are built only while the list has no columns, so later calls reuse them.
                If .Columns.Count = 0 Then
                    .Columns.Add("LEDGERNAME", CInt(lshalf * 0.2), HorizontalAlignment.Left)
                    .Columns.Add("DATE", CInt(lshalf * 0.2), HorizontalAlignment.Left)
                    .Columns.Add("AMOUNT", CInt(lshalf * 0.2), HorizontalAlignment.Right)
                    .Columns.Add("NARRATION", CInt(lshalf * 0.2), HorizontalAlignment.Left)
                    .Columns.Add("GUID", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHERNUMBER", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("PARENT", CInt(lshalf * 0.18), HorizontalAlignment.Left)
                    .Columns.Add("TAXNAME", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("TAXRATE", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("TAXAMOUNT", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("ITEM", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("UNIT", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("QTY", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("RATE", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("TAX", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("vDATE", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("TAXPARENT", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("ITEMAMOUNT", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("BATCHNAME", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("GODOWNNAME", CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("VCHTYPE", CInt(lshalf * 0), HorizontalAlignment.Left)
                End If
                ' Only slot 0 is used; it holds the reference for the redraw calls.
                ReDim lvitem(1)
                Dim i As Integer = 0
                lvitem(i) = .Items.Add(LEDGERNAME)
                Dim FrmtDate As String = vDATE
                ' vDATE is read as year, month, day digits: characters 6-7 give the day, 4-5 pick
                ' the month name cut to three letters and 0-3 the year, producing day-Mon-year. A
                ' string shorter than eight characters throws after the row was added, leaving it
                ' with only its ledger name.
                FrmtDate = FrmtDate.Substring(6, 2) & "-" & MonthName(Val(FrmtDate.Substring(4, 2)), False).Substring(0, 3) & "-" & FrmtDate.Substring(0, 4)
                lvitem(i).SubItems.Add(FrmtDate)
                lvitem(i).SubItems.Add(Format(Val(AMOUNT), "0.00"))
                lvitem(i).SubItems.Add(NARRATION)
                ' Subitems follow the header order exactly, so each hidden value sits under its
                ' own column; the raw vDATE is stored again under the hidden vDATE column.
                lvitem(i).SubItems.Add(GUID)
                lvitem(i).SubItems.Add(VOUCHERNUMBER)
                lvitem(i).SubItems.Add(PARENT)
                lvitem(i).SubItems.Add(TAXNAME)
                lvitem(i).SubItems.Add(TAXRATE)
                lvitem(i).SubItems.Add(TAXAMOUNT)
                lvitem(i).SubItems.Add(ITEM)
                lvitem(i).SubItems.Add(UNIT)
                lvitem(i).SubItems.Add(QTY)
                lvitem(i).SubItems.Add(RATE)
                lvitem(i).SubItems.Add(TAX)
                lvitem(i).SubItems.Add(vDATE)
                lvitem(i).SubItems.Add(TAXPARENT)
                lvitem(i).SubItems.Add(ITEMAMOUNT)
                lvitem(i).SubItems.Add(BATCHNAME)
                lvitem(i).SubItems.Add(GODOWNNAME)
                lvitem(i).SubItems.Add(VOUCHERTYPE)
                lvitem(i).ListView.Invalidate(lvitem(i).Bounds)
                lvitem(i).ListView.Update()
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds LvOutbox from dt1, one row per data row, skipping rows whose first column equals
    ''' Label1.Text or names a ledger found in dtPayLedger. After each added row it looks up the
    ''' ledger named in column 10, and the first comma field of its $Narration decides whether the
    ''' voucher is shown at once or the row is dropped. dt1 needs at least 14 columns.
    ''' </summary>
    Private Sub ListViewAddPaymentItem(ByRef LvOutbox As ListView, ByRef dt1 As DataTable, ByRef dtBank As DataTable, ByRef dtPayLedger As DataTable)
        Try
            Dim lshalf As Integer = 0
            Dim lvitem() As ListViewItem
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim strMsgError As String = ""
            With LvOutbox
                lshalf = ListViewWidth * 90 / 100
                ListView2.View = View.Details
                ' Headers are dt1's first 14 column names plus two extra columns for the formatted
                ' date and the voucher type; only six get width.
                If .Columns.Count = 0 Then
                    .Columns.Add(dt1.Columns(0).ColumnName, CInt(lshalf * 0.1), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(1).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(2).ColumnName, CInt(lshalf * 0.1), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(3).ColumnName, CInt(lshalf * 0.2), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(4).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(5).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(6).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(7).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(8).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(9).ColumnName, 0, HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(10).ColumnName, CInt(lshalf * 0.2), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(11).ColumnName, CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(12).ColumnName, CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add(dt1.Columns(13).ColumnName, CInt(lshalf * 0), HorizontalAlignment.Left)
                    .Columns.Add("DATE OF VOUCHER", CInt(lshalf * 0.2), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER TYPE", CInt(lshalf * 0.2), HorizontalAlignment.Left)
                Else
                    ' Once headers exist, a later call clears the rows and refills them from the
                    ' current dt1.
                    .Items.Clear()
                End If
                ' Slot i matches row i of dt1; a skipped row leaves its slot Nothing, and that
                ' slot is not read.
                ReDim lvitem(dt1.Rows.Count)
                Dim FrmtDate As String = ""
                For i = 0 To dt1.Rows.Count - 1
                    ' Single quotes in the name are doubled so the Select filter stays valid for
                    ' names containing an apostrophe.
                    Dim ledgername As DataRow() = dtPayLedger.Select("$Name='" & Replace(dt1.Rows(i).Item(0).ToString, "'", "''") & "'")
                    If dt1.Rows(i).Item(0).ToString = Label1.Text Then


                    ElseIf ledgername.Length = 0 Then
                        ' The bound Columns.Count - 1 + 2 gives 0 to 15 for 14 columns, so j 14
                        ' and 15 land on the two extra headers; a dt1 with more columns would
                        ' index past its last column and throw.
                        For j = 0 To dt1.Columns.Count - 1 + 2
                            ' Cell order: the row text takes column 13, positions 1 to 13 copy the
                            ' same-numbered columns, 14 is the formatted date from column 1 and 15
                            ' comes from column 11.
                            If j = 0 Then
                                lvitem(i) = .Items.Add(dt1.Rows(i).Item(13).ToString)
                            ElseIf j = 15 Then
                                lvitem(i).SubItems.Add(dt1.Rows(i).Item(11).ToString)
                            ElseIf j = 14 Then
                                ' Same year-month-day split as the sales list, but with the full
                                ' month name.
                                FrmtDate = dt1.Rows(i).Item(1).ToString
                                FrmtDate = FrmtDate.Substring(6, 2) & "-" & MonthName(Val(FrmtDate.Substring(4, 2)), False) & "-" & FrmtDate.Substring(0, 4)
                                lvitem(i).SubItems.Add(FrmtDate)
                            Else
                                lvitem(i).SubItems.Add(dt1.Rows(i).Item(j).ToString)
                            End If
                            lvitem(i).ListView.Invalidate(lvitem(i).Bounds)
                            lvitem(i).ListView.Update()
                        Next
                        Dim dtBankList As New DataTable
                        ' The ledger named in column 10 is fetched with its $Name and $Narration
                        ' fields, with company and name passed through ConverToEncode. On a False
                        ' result the error text goes to Label2 and the row stays.
                        If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Narration", "$Name=""" & ObjConMod.ConverToEncode(dt1.Rows(i).Item(10).ToString) & """", dtBankList, strMsgError, "", "", txtPort.Text) Then
                            ' Only a narration with more than 10 comma fields is acted on, and its
                            ' first field decides the row's fate; other values leave the row
                            ' alone. A True result with no rows makes Rows(0) throw, and the outer
                            ' Catch ends the loop, leaving later dt1 rows unlisted.
                            Dim strCuSplit As String() = dtBankList.Rows(0).Item(1).ToString.Split(",")
                            If strCuSplit.Length > 10 Then
                                ' The just-added row is the last item; it is selected and focused
                                ' before ShowVoucher is called with this list.
                                If strCuSplit(0) = "always" Then
                                    .Items(.Items.Count - 1).Selected = True
                                    .Items(.Items.Count - 1).Focused = True
                                    ShowVoucher(LvOutbox, True)
                                ElseIf strCuSplit(0) = "never" Then
                                    ' Removes the row just added, so that voucher is left out of
                                    ' the list.
                                    LvOutbox.Items.Remove(lvitem(i))
                                End If
                            End If
                        Else
                            Label2.Text = strMsgError
                        End If
                        dtBankList.Clear()

                    End If

                Next
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds LvVoucherDetailInbox with one row per entry of the comma list Amount, naming each
    ''' row from the Ledger entry at the same index. Voucher group, payment mode, cheque number and
    ''' cheque date repeat on every row.
    ''' </summary>
    Private Sub ListViewPostItem(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
        Try
            Dim lvitem() As ListViewItem
            Dim strtmp, strtmpparam As String()
            Dim count As Integer
            Dim lshalf As Integer = LvVoucherDetailInbox.Width
            ' Columns and rows are both cleared on every call, so headers and widths always match
            ' this layout; Credit has width 0 and gets empty text.
            LvVoucherDetailInbox.Columns.Clear()
            LvVoucherDetailInbox.Items.Clear()
            LvVoucherDetailInbox.Columns.Add("Name of Account", CInt(lshalf * 35 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Amount", CInt(lshalf * 15 / 100), HorizontalAlignment.Right)
            LvVoucherDetailInbox.Columns.Add("Credit", CInt(lshalf * 0 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Voucher Group", CInt(lshalf * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Payment Mode", CInt(lshalf * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Chq No.", CInt(lshalf * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Chq. Date", CInt(lshalf * 10 / 100), HorizontalAlignment.Left)
            count = 0
            ' Amount drives the row count: Ledger "Cash,Bank" with Amount "100,250.5" gives rows
            ' 100.00 and 250.50. An empty Amount still yields one row of 0.00, since Split returns
            ' one empty element and Val of it is 0.
            strtmp = Amount.Split(",")
            strtmpparam = Ledger.Split(",")
            ReDim lvitem(strtmp.Length)
            For count = 0 To strtmp.Length - 1
                With LvVoucherDetailInbox
                    ' A Ledger list shorter than Amount throws here, and the outer Catch keeps
                    ' only the rows added so far.
                    lvitem(count) = .Items.Add(strtmpparam(count).Trim)
                    lvitem(count).SubItems.Add(Format(Val(strtmp(count).Trim), "0.00"))
                    lvitem(count).SubItems.Add("")
                    lvitem(count).SubItems.Add(Parent)
                    lvitem(count).SubItems.Add(Transby)
                    lvitem(count).SubItems.Add(Chno)
                    lvitem(count).SubItems.Add(ChDate)
                    lvitem(count).ListView.Invalidate(lvitem(count).Bounds)
                    lvitem(count).ListView.Update()
                    .View = View.Details

                End With
            Next
        Catch ex As Exception
        End Try
    End Sub

End Class
