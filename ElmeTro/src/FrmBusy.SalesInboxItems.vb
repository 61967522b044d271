' Fills the form's voucher views: a FlexCell detail grid for one inbox voucher, and list views for
' outgoing sales and payment vouchers. ListViewSalesDetailInboxAddItem splits parallel comma lists
' into rows of dtSalesVoucherDetailInbox, maps party names to local names through ObjConMod,
' appends tax rows and a total, then binds the table to LvVoucherDetailSalesInbox.
' ListViewAddSalesItem appends one row per call to LvSalesOutBox and selects it, and
' ListViewAddSalesRemark writes to the first selected row. ListViewAddPaymentItem lists the rows
' of a DataTable, skipping some, and may open or drop each row depending on settings read from its
' ledger's narration.
#Region "Import Namespace"
Imports ReportManagerAutomation
Imports bzlib.Business
Imports System.Web.HttpServerUtility
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.ServiceProcess
Imports agsXMPP
Imports Newtonsoft.Json
Imports bzlib
Imports FlexCell
Imports System.Data.SQLite
Imports BaseLib

#End Region


Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the voucher detail grid from parallel lists: items, quantities, units, rates and
    ''' amounts are comma separated, and entry i of each list belongs to item i. Any exception is
    ''' shown to the user; the table may be left part-filled and the grid on its previous binding.
    ''' </summary>
    Private Sub ListViewSalesDetailInboxAddItem(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmountParam As Label, ByRef lblItemAmount As Label, ByRef lblItemDesc As Label)
        Try
            Dim i, x, y, ct As Integer
            ct = 0
            x = LvVoucherDetailSalesInbox.Width
            lblItemInbox.Text = Item
            lblQtyInbox.Text = Qty
            lblUnitInbox.Text = Unit
            lblRateInbox.Text = Rate
            lblTaxNameInbox.Text = TaxName
            lblTaxRateInbox.Text = TaxRate
            lblTaxAmountInbox.Text = TaxAmount

            ' The column set is rebuilt on every call, so the old one must go first; adding a name
            ' that already exists in a DataTable raises an exception.
            If dtSalesVoucherDetailInbox.Columns.Count > 0 Then
                dtSalesVoucherDetailInbox.Rows.Clear()
                dtSalesVoucherDetailInbox.Columns.Clear()
            End If

            ' row1(n) below writes by position, so the order of these eight columns fixes what
            ' each index means. Reordering them shifts every row.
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

            Dim lastTagNo As String = ""
            ' Fills dtItems with $Name values from Master1 for one master type. ipadd is split on
            ' "þ", and its second and first parts are passed as separate arguments. dtItems is
            ' then searched by name for each item.
            ObjConMod.PullDataFromBusy(ipadd, "Master1", ipadd, "Name as [$Name]", " where MasterType=6", dtItems, lastTagNo, "", "", ipadd.Split("þ")(1), ipadd.Split("þ")(0), "", FIObj)
            Me.LvVoucherDetailSalesInbox.Column(2).CellType = CellTypeEnum.ComboBox

            ' Fills dtUnits the same way from a different master type.
            ObjConMod.PullDataFromBusy(ipadd, "Master1", ipadd, "Name as [$Name]", " where MasterType=8", dtUnits, lastTagNo, "", "", ipadd.Split("þ")(1), ipadd.Split("þ")(0), "", FIObj)
            Me.LvVoucherDetailSalesInbox.Column(4).CellType = CellTypeEnum.ComboBox

            Me.LvVoucherDetailSalesInbox.Column(6).CellType = CellTypeEnum.ComboBox

            ' The lists are parallel: entry i of each describes item i, so their order must match
            ' the order of Item.
            Dim arr As String() = Item.Split(",")
            Dim arr2 As String() = Qty.Split(",")
            Dim arr2A As String() = Unit.Split(",")
            Dim arr3 As String() = Rate.Split(",")
            ' Amounts come from lblItemAmount, not from a parameter. Descriptions are split on "þ"
            ' instead of a comma, so a description may itself contain commas.
            Dim arr4 As String() = lblItemAmount.Text.Split(",")
            Dim arr4b As String() = lblItemDesc.Text.Split("þ")

            Dim arrTaxName As String() = TaxName.Split(",")
            Dim arrTaxRate As String() = TaxRate.Split(",")
            Dim arrTaxAmount As String() = TaxAmount.Split(",")

            Dim ssum As Double
            ssum = 0.0
            With dtSalesVoucherDetailInbox
                ' Looping stops at the first blank item name. A trailing comma ends the list
                ' cleanly, but any entries after a blank one are dropped.
                For i = 0 To arr.Length - 1
                    If Trim(arr(i)).ToString = "" Then
                        Exit For
                    End If
                    Dim row1 As DataRow
                    row1 = .NewRow
                    row1(0) = arr(i).ToString
                    Dim MappedItemName As String = ""
                    Dim MappedItemGroup As String = ""
                    ' Looks up the local name mapped to the party's item for the current user and
                    ' for the party in column 1 of the selected inbox row. If no inbox row is
                    ' selected, SelectedItems(0) throws and the whole build ends at the message
                    ' box.
                    MappedItemName = objConMod.GetItemName(arr(i).ToString, txtUserID.Text, LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&"))
                    Dim MappedItemGroup1 As String = ""
                    ' The same lookup with "*Ledger*" put before the item name gives the purchase
                    ' ledger mapped to that item. It is used only in the Purchase Ledger column.
                    MappedItemGroup = objConMod.GetItemName("*Ledger*" + arr(i).ToString, txtUserID.Text, LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&"))
                    ' An unmapped item keeps the party's name. Single quotes are doubled so the
                    ' name cannot break the filter expression. The unit is read from column 2 of
                    ' the matching local item; with no match (or no such column) it stays "", and
                    ' the party's unit is used below.
                    Dim ItemName As String = If(MappedItemName = "", arr(i).ToString, MappedItemName)
                    Dim dr() As DataRow = dtItems.Select("$Name='" + Replace(ItemName, "'", "''") + "'")
                    Try
                        MappedItemGroup1 = dr(0).Item(2).ToString
                    Catch ex As Exception
                        MappedItemGroup1 = ""
                    End Try
                    row1(1) = ItemName

                    ' A Qty list shorter than the item list raises an index error here, which is
                    ' caught so the cell stays blank instead of stopping the build.
                    Try
                        row1(2) = arr2(i)
                    Catch ex As Exception
                        row1(2) = ""
                    End Try

                    ' The local item's unit wins over the party's unit. This index is not wrapped,
                    ' so the Unit list must have at least as many entries as the item list;
                    ' otherwise the outer handler reports the error.
                    If MappedItemGroup1 = "" Then
                        row1(3) = arr2A(i)
                    Else
                        row1(3) = MappedItemGroup1
                    End If
                    Try
                        row1(4) = arr3(i)
                    Catch ex As Exception
                        row1(4) = ""
                    End Try
                    ' Val reads the leading number and gives 0 for text that is not numeric. For
                    ' example, "20.456" becomes "20.46" and "abc" becomes "0.00".
                    row1(5) = Format(Val(arr4(i)), "0.00")
                    Try
                        row1(6) = IIf(IsDBNull(arr4b(i)), "", arr4b(i))
                    Catch ex As Exception
                        row1(6) = ""
                    End Try
                    ' The Purchase Ledger column is filled only in multiple-ledger mode. An item
                    ' with no mapped ledger falls back to the ledger chosen in CmbPurchaseLedger.
                    ' Otherwise the cell is left unset.
                    If ChkMultiplePurchaseLedger.Checked = True Then
                        If MappedItemGroup = "" Then
                            MappedItemGroup = CmbPurchaseLedger.Text
                        End If
                        Try
                            row1(7) = MappedItemGroup
                        Catch ex As Exception
                            row1(7) = ""
                        End Try
                    End If

                    ' The formatted string is turned back into a Double, so the total adds the
                    ' rounded values. For example, amounts "100" and "20.456" add to 100.00 +
                    ' 20.46 = 120.46.
                    ssum += Format(Val(arr4(i)), "0.00")
                    .Rows.Add(row1)
                Next
                ' Two empty rows separate the item lines from the tax lines that follow.
                Dim row11 As DataRow
                row11 = .NewRow
                row11(0) = ""
                row11(1) = ""
                row11(2) = ""
                row11(3) = ""
                row11(4) = ""
                row11(5) = ""
                row11(6) = ""
                row11(7) = ""
                .Rows.Add(row11)

                row11 = .NewRow
                row11(0) = ""
                row11(1) = ""
                row11(2) = ""
                row11(3) = ""
                row11(4) = ""
                row11(5) = ""
                row11(6) = ""
                row11(7) = ""
                .Rows.Add(row11)

                ' Tax lines follow the same rule as items: the first blank tax name ends the loop.
                ' TaxRate and TaxAmount must have at least as many entries as TaxName, or the
                ' outer handler reports the error.
                For i = 0 To arrTaxName.Length - 1
                    If Trim(arrTaxName(i)).ToString = "" Then
                        Exit For
                    End If
                    Dim row1 As DataRow
                    row1 = .NewRow
                    row1(0) = arrTaxName(i)

                    Dim MappedItemName As String = ""

                    ' Tax names are mapped to local ledgers through GetMappedItems with the
                    ' "Ledger" kind. If there is no mapping, the party's tax name is kept.
                    MappedItemName = objConMod.GetMappedItems(arrTaxName(i).ToString, txtUserID.Text, "Ledger")
                    If MappedItemName = "" Then
                        MappedItemName = arrTaxName(i)
                    End If

                    row1(1) = MappedItemName
                    ' The Qty column of a tax row holds the label "Taxes and Expenses", not a
                    ' quantity.
                    row1(2) = "Taxes and Expenses"
                    row1(3) = ""
                    ' The rate is shown as a percentage, so "18" is displayed as "18%".
                    row1(4) = arrTaxRate(i) & "%"
                    row1(5) = Format(Val(arrTaxAmount(i)), "0.00")
                    row1(6) = ""
                    row1(7) = ""
                    .Rows.Add(row1)
                    ' Tax amounts are added to the same running total as item amounts, rounded to
                    ' two places each.
                    ssum += Format(Val(arrTaxAmount(i)), "0.00")
                Next

                row11 = .NewRow
                row11(0) = ""
                row11(1) = ""
                row11(2) = ""
                row11(3) = ""
                row11(4) = ""
                row11(5) = ""
                row11(6) = ""
                row11(7) = ""
                .Rows.Add(row11)

                Dim row12 As DataRow
                row12 = .NewRow
                ' The total row is always the last row of the table. The bold formatting below
                ' finds it through Rows.Count.
                row12(0) = "Total Amount"
                row12(1) = ""
                row12(2) = ""
                row12(3) = ""
                row12(4) = ""
                row12(5) = Format(ssum, "0.00")
                row12(6) = ""
                row12(7) = ""
                .Rows.Add(row12)
                ' The caller's label gets the same figure as the Total Amount row.
                lblNetAmountParam.Text = Format(ssum, "0.00")
            End With
            ' The grid is bound only after the table is complete, then locks and cell types are
            ' applied. Columns 2, 4 and 8 become combo cells, 4 and 8 stay editable, and 1, 3, 5
            ' and 6 are locked.
            Me.LvVoucherDetailSalesInbox.DataSource = dtSalesVoucherDetailInbox
            Me.LvVoucherDetailSalesInbox.Column(1).Locked = True
            Me.LvVoucherDetailSalesInbox.Column(2).CellType = CellTypeEnum.ComboBox
            Me.LvVoucherDetailSalesInbox.Column(3).Locked = True
            Me.LvVoucherDetailSalesInbox.Column(4).Locked = False
            Me.LvVoucherDetailSalesInbox.Column(4).CellType = CellTypeEnum.ComboBox
            Me.LvVoucherDetailSalesInbox.Column(5).Locked = True
            Me.LvVoucherDetailSalesInbox.Column(6).Locked = True
            Me.LvVoucherDetailSalesInbox.Column(8).Locked = False
            Me.LvVoucherDetailSalesInbox.Column(8).CellType = CellTypeEnum.ComboBox

            With LvVoucherDetailSalesInbox
                ' The grid row index equals the table's row count. With the grid's header at row
                ' 0, this bolds cells of the Total Amount row.
                .Cell(dtSalesVoucherDetailInbox.Rows.Count, 1).FontBold = True
                .Cell(dtSalesVoucherDetailInbox.Rows.Count, 2).FontBold = True
                .Cell(dtSalesVoucherDetailInbox.Rows.Count, 6).FontBold = True
                .Column(3).Alignment = AlignmentEnum.RightCenter
                .Column(5).Alignment = AlignmentEnum.RightCenter
                .Column(6).Alignment = AlignmentEnum.RightCenter
                .Column(8).Alignment = AlignmentEnum.RightCenter
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes REMARK into one column of the first selected outbox row. Any error, such as no
    ''' selected row or a column past the end, is swallowed, and nothing changes.
    ''' </summary>
    Private Sub ListViewAddSalesRemark(ByVal ColumnNo As Integer, ByVal REMARK As String)
        Try
            LvSalesOutBox.SelectedItems(0).SubItems(ColumnNo).Text = REMARK
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds one voucher per call to LvSalesOutBox. Columns are created only on the first call and
    ''' must stay in the same order as the SubItems added below, 23 in all.
    ''' </summary>
    Private Sub ListViewAddSalesItem(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal BATCHNAME As String, ByVal GODOWNNAME As String, ByVal VOUCHERTYPE As String, ByVal ITEMDESC As String, ByVal REMARK As String)
        Try
            Dim lv As ListView
            Dim x, i As Integer
            Dim lvi(1) As ListViewItem

            x = 0
            lv = LvSalesOutBox
            ' x is 90% of ListViewWidth. For example, a width of 1000 gives x = 900 and 180 for
            ' each visible column. Six columns are visible at 20% each; the rest have width 0 and
            ' only carry data for later reads.
            x = ListViewWidth * 90 / 100

            lv.View = View.Details
            If lv.Columns.Count = 0 Then
                lv.Columns.Add("LEDGERNAME", CInt(x * 0.2), HorizontalAlignment.Left)
                lv.Columns.Add("DATE", CInt(x * 0.2), HorizontalAlignment.Left)
                lv.Columns.Add("AMOUNT", CInt(x * 0.2), HorizontalAlignment.Right)
                lv.Columns.Add("NARRATION", CInt(x * 0.2), HorizontalAlignment.Left)
                lv.Columns.Add("GUID", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("VOUCHERNUMBER", CInt(x * 0.2), HorizontalAlignment.Left)
                lv.Columns.Add("PARENT", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("TAXNAME", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("TAXRATE", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("TAXAMOUNT", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("ITEM", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("UNIT", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("QTY", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("RATE", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("TAX", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("vDATE", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("TAXPARENT", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("ITEMAMOUNT", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("BATCHNAME", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("GODOWNNAME", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("VCHTYPE", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("ITEMDESC", x * 0, HorizontalAlignment.Left)
                lv.Columns.Add("REMARK", CInt(x * 0.2), HorizontalAlignment.Left)


            End If

            i = 0

            lvi(i) = lv.Items.Add(LEDGERNAME)
            Dim strdate As String = vDATE
            ' vDATE is read as year, month and day digits: characters 7–8, 5–6 and 1–4. The result
            ' is day-Mon-year, with a three-letter month. A value shorter than 8 characters, or a
            ' month that is not numeric, throws after the row has been added with only its ledger
            ' name. The error is swallowed.
            If vDATE <> "" Then
                strdate = strdate.Substring(6, 2) + "-" + MonthName(Val(strdate.Substring(4, 2))).Substring(0, 3) + "-" + strdate.Substring(0, 4)
            Else
                strdate = ""
            End If
            lvi(i).SubItems.Add(strdate)
            lvi(i).SubItems.Add(Format(Val(AMOUNT), "0.00"))
            lvi(i).SubItems.Add(NARRATION)
            lvi(i).SubItems.Add(GUID)
            lvi(i).SubItems.Add(VOUCHERNUMBER)
            lvi(i).SubItems.Add(PARENT)
            lvi(i).SubItems.Add(TAXNAME)
            lvi(i).SubItems.Add(TAXRATE)
            lvi(i).SubItems.Add(TAXAMOUNT)
            lvi(i).SubItems.Add(ITEM)
            lvi(i).SubItems.Add(UNIT)
            lvi(i).SubItems.Add(QTY)
            lvi(i).SubItems.Add(RATE)
            lvi(i).SubItems.Add(TAX)
            lvi(i).SubItems.Add(vDATE)
            lvi(i).SubItems.Add(TAXPARENT)
            lvi(i).SubItems.Add(ITEMAMOUNT)
            lvi(i).SubItems.Add(BATCHNAME)
            lvi(i).SubItems.Add(GODOWNNAME)
            lvi(i).SubItems.Add(VOUCHERTYPE)
            lvi(i).SubItems.Add(ITEMDESC)
            ' A narration containing "$$" marks the voucher as already posted. Its remark column
            ' says so and the row is shown in green.
            If NARRATION.Contains("$$") Then
                lvi(i).SubItems.Add("Already Posted")
                lvi(i).BackColor = Color.LightGreen
            Else
                lvi(i).SubItems.Add("")
            End If
            lvi(i).ListView.Invalidate(lvi(i).Bounds)
            lvi(i).ListView.Update()
            ' Selecting the new row makes it reachable through SelectedItems, which
            ' ListViewAddSalesRemark writes to.
            LvSalesOutBox.Items(lvi(i).Index).Selected = True

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Lists the rows of dt1 in LvOutbox. Column 0 is the ledger name, column 1 the date digits,
    ''' column 10 the ledger whose narration is read, and columns 11, 13 and 14 are shown in their
    ''' own places. Any exception ends the whole run, leaves later rows unlisted and shows the
    ''' message in Label2.
    ''' </summary>
    Private Sub ListViewAddPaymentItem(ByRef LvOutbox As ListView, ByRef dt1 As DataTable, ByRef dtBank As DataTable, ByRef dtPayLedger As DataTable)
        Try
            Dim x, i, x1 As Integer
            Dim DCode As String = ""
            Dim lv As ListView
            lv = LvOutbox
            x1 = ListViewWidth * 90 / 100
            ListView2.View = View.Details
            ' Columns are built from dt1's own names only when the list is empty. Later calls keep
            ' the existing columns and only clear the old rows.
            If lv.Columns.Count = 0 Then
                lv.Columns.Add(dt1.Columns(0).ColumnName, CInt(x1 * 0.1), HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(1).ColumnName, 0, HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(2).ColumnName, CInt(x1 * 0.1), HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(3).ColumnName, CInt(x1 * 0.2), HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(4).ColumnName, 0, HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(5).ColumnName, 0, HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(6).ColumnName, 0, HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(7).ColumnName, 0, HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(8).ColumnName, 0, HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(9).ColumnName, 0, HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(10).ColumnName, CInt(x1 * 0.2), HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(11).ColumnName, x1 * 0, HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(12).ColumnName, x1 * 0, HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(13).ColumnName, x1 * 0, HorizontalAlignment.Left)
                lv.Columns.Add("DATE OF VOUCHER", CInt(x1 * 0.2), HorizontalAlignment.Left)
                lv.Columns.Add("VOUCHER TYPE", CInt(x1 * 0.2), HorizontalAlignment.Left)
                lv.Columns.Add(dt1.Columns(14).ColumnName, CInt(x1 * 0.0), HorizontalAlignment.Left)
            Else
                lv.Items().Clear()
            End If
            ' The array has one slot per dt1 row, indexed by x. Slots for skipped rows stay
            ' Nothing.
            Dim lvi(dt1.Rows.Count) As ListViewItem
            Dim VchDateText As String
            VchDateText = ""
            For x = 0 To dt1.Rows.Count - 1
                ' A row is skipped when its ledger name equals Label1.Text or appears in
                ' dtPayLedger. Single quotes are doubled so the name cannot break the filter.
                Dim dr() As DataRow = dtPayLedger.Select("$Name='" + Replace(dt1.Rows(x)(0).ToString(), "'", "''") + "'")
                If dt1.Rows(x)(0).ToString() <> Label1.Text And (dr.Length = 0) Then
                    ' With dt1 holding 15 columns, i runs 0 to 16. Index 0 is the item text from
                    ' column 13, indexes 1–13 copy dt1 columns 1–13, 14 is the formatted date, 15
                    ' is column 11 and 16 is column 14, matching the 17 list columns.
                    For i = 0 To dt1.Columns.Count - 1 + 2
                        If i = 0 Then
                            lvi(x) = lv.Items.Add(dt1.Rows(x)(13).ToString())
                        Else
                            If i = 15 Then
                                lvi(x).SubItems.Add(dt1.Rows(x)(11).ToString())
                            ElseIf i = 14 Then
                                VchDateText = dt1.Rows(x)(1).ToString
                                ' Unlike the sales list, this date uses the full month name, so
                                ' the result is day-MonthName-year.
                                VchDateText = VchDateText.Substring(6, 2) + "-" + MonthName(Val(VchDateText.Substring(4, 2))) + "-" + VchDateText.Substring(0, 4)
                                lvi(x).SubItems.Add(VchDateText)
                            ElseIf i = 16 Then
                                lvi(x).SubItems.Add(dt1.Rows(x)(14).ToString())
                            Else
                                lvi(x).SubItems.Add(dt1.Rows(x)(i).ToString())
                            End If
                        End If
                        lvi(x).ListView.Invalidate(lvi(x).Bounds)
                        lvi(x).ListView.Update()
                    Next
                    Dim dtx As New DataTable
                    ' Reads the narration of the ledger named in column 10, with the company and
                    ' ledger names encoded by ConverToEncode. A non-numeric txtPort raises an
                    ' error and ends the run.
                    Dim Detail As Boolean = ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Name,$Narration", "$Name=" & Chr(34) & ObjConMod.ConverToEncode(dt1.Rows(x)(10).ToString()) & Chr(34), dtx, DCode, "", "", CInt(txtPort.Text), "")
                    If Detail = True Then
                        Dim arrl() As String = dtx.Rows(0).Item(1).ToString.Split(",")
                        ' The narration is read as a comma list. Only a list of more than 10
                        ' entries is acted on, and its first entry decides what happens: "always"
                        ' selects and opens the new row, and "never" removes it. If the ledger
                        ' returns no rows, Rows(0) throws and ends the run.
                        If arrl.Length > 10 Then
                            If arrl(0) = "always" Then
                                lv.Items(lv.Items.Count - 1).Selected = True
                                lv.Items(lv.Items.Count - 1).Focused = True
                                ShowVoucher(LvOutbox, True)
                            ElseIf arrl(0) = "never" Then
                                LvOutbox.Items.Remove(lvi(x))
                            End If
                        End If
                    Else
                        Label2.Text = DCode
                    End If
                    dtx.Clear()
                End If
            Next x
        Catch ex As Exception
            ' Errors go to Label2, not to a message box, so processing stops without interrupting
            ' the user.
            Label2.Text = ex.Message
        End Try
    End Sub
End Class
