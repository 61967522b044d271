' Builds two list views on the form from comma-separated text. The first checks each serial
' against a remote service, then colours, counts and sorts the rows. The second lists voucher item
' lines and tax lines with a running net total. Both read and write form labels as shared state,
' and the outbox routine temporarily replaces lblItemDescSalesOutbox.Text. Each routine clears its
' list view before refilling it and reports failures through a label or not at all.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Data.SQLite
Imports System.Web
Imports System.Windows.Forms
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

#Region "Other Function"
    ''' <summary>
    ''' Lists one row per serial held in lblItemDescSalesOutbox and asks the service which serials
    ''' are valid. Each row is coloured by its match, its party code, the mapped transaction type
    ''' and whether it repeats an earlier row; rows that need attention are also reported to
    ''' ListViewSalesOutboxCount. Item and the Qty argument are not used for the listing, since Qty
    ''' is overwritten before use.
    ''' </summary>
    Private Sub ListViewSalesOutBoxZedSales(ByVal Item As String, ByVal Qty As String, ByVal SaleFromCode As String, ByVal SalesToCode As String, ByVal ItemDesc As String, ByVal BatchDetail As String, ByVal VoucherNumber As String)
        ' The label is overwritten when batch mode is on and restored at 179 after the sort,
        ' or in the Catch if the listing fails.
        Dim tmpItemDesc As String = lblItemDescSalesOutbox.Text
        Try
            Dim idx As Integer
            ' Until the service answers, the list of valid serials is empty, so a failed call
            ' lists every serial as Unknown.
            Dim jsonResponse As New JObject(New JProperty("validIMEIList", New JArray()))
            ' Every listed serial counts as one unit, so the Qty cell is always "1".
            Qty = 1
            Dim TransactionType As String
            ' In batch mode the serial list is rebuilt from the batch label, keeping each comma
            ' entry's text before "ÿ"; for example "111ÿx,222ÿy" becomes "111,222,".
            If ChkBatchIMEI.Checked = True Then
                lblItemDescSalesOutbox.Text = ""
                Dim words As String() = lblBatchNameSalesOutbox.Text.Split(",")
                For idx = 0 To words.Length - 1
                    If words(idx).Replace("þ", "").Replace(",", "") <> "" Then
                        lblItemDescSalesOutbox.Text = lblItemDescSalesOutbox.Text + words(idx).Split("ÿ")(0).Replace("þ", "") + ","
                    End If

                Next
            End If

            ' Skips the service call when there is nothing to validate, leaving the empty list in
            ' place.
            If lblItemDescSalesOutbox.Text.Trim <> "þ" And lblItemDescSalesOutbox.Text.Trim <> "" Then
                Try
                    ' If the call or the parse fails, jsonResponse keeps its empty list.
                    jsonResponse = JObject.Parse(ObjConMod.GetZedValidIMEI(AuthKey, ZedAccountID, lblItemDescSalesOutbox.Text.Replace("þ", ",").Replace(",,", ","), PnlZedSalesLogin.Tag))
                Catch ex As Exception

                End Try
            End If
            ' Lower-cased so the later comparisons with "sale" and "salereturn" ignore the case of
            ' the mapped value.
            TransactionType = ObjConMod.GetMappedItems(lblVoucherTypeSales.Text, txtUserID.Text, "ZedSaleType").ToLower

            With LvZedSalesOutbox
                Dim w As Integer
                If .Items.Count > 0 Then .Items.Clear()
                UpdateLabelText("Validating IMEI")
                w = .Width
                ' Columns are rebuilt on every call, so each listing starts from the same
                ' nine-column layout whatever was shown before.
                .Columns.Clear()
                .Columns.Add("SKUCode", CInt(w * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("SaleToCode", CInt(w * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VoucherNumber", CInt(w * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("VoucherDate", CInt(w * 15 / 100), HorizontalAlignment.Right)
                .Columns.Add("IMEI", CInt(w * 15 / 100), HorizontalAlignment.Right)
                .Columns.Add("Qty", CInt(w * 5 / 100), HorizontalAlignment.Right)
                .Columns.Add("SKUCode", CInt(w * 10 / 100), HorizontalAlignment.Right)
                .Columns.Add("Current Location", CInt(w * 10 / 100), HorizontalAlignment.Right)
                .Columns.Add("S.No.", CInt(w * 10 / 100), HorizontalAlignment.Right)

                Dim i As Integer = 0
                ' Both "þ" and "," separate serials and one doubled comma is collapsed; for
                ' example "A1þB2," splits into "A1", "B2" and "", and the blank entry is skipped
                ' below.
                Dim WordArr As String() = (lblItemDescSalesOutbox.Text.Replace("þ", ",").Replace(",,", ",")).Split(",")
                ' Indexed by the serial's position in WordArr, so skipped blanks leave gaps; the
                ' array only holds references to rows already owned by the list view.
                Dim lviDetail(WordArr.Length) As ListViewItem
                Dim IsDuplicate As Boolean = False
                For i = 0 To WordArr.Length - 1
                    IsDuplicate = False
                    If Trim(WordArr(i)).ToString = "" Then
                        Continue For
                    End If
                    ' The row text starts as the sale-from code and is replaced by the service's
                    ' SKU code once the serial matches.
                    lviDetail(i) = .Items.Add(SaleFromCode)
                    lviDetail(i).SubItems.Add(SalesToCode)
                    lviDetail(i).SubItems.Add(VoucherNumber)
                    ' A voucher date that CDate cannot parse throws, so the outer Catch restores
                    ' the label and shows the message.
                    lviDetail(i).SubItems.Add(Format(CDate(txtVDateSales.Text), "yyyyMMdd"))

                    ' The search runs before this row's serial is added at 103, so it can only
                    ' match rows already listed. Only the IMEI column of each row is compared, and
                    ' the whole serial must match.
                    For Each prevItem As ListViewItem In LvZedSalesOutbox.Items
                        If prevItem.SubItems.Count > 4 AndAlso prevItem.SubItems(4).Text = WordArr(i) Then IsDuplicate = True : Exit For
                    Next
                    lviDetail(i).SubItems.Add(WordArr(i))
                    lviDetail(i).SubItems.Add(Qty)
                    Try
                        Dim IsIMEIValid As Boolean = False
                        Dim v As Integer = 0
                        ' Exit For leaves v on the matching entry, and 118, 132 and 159 read that
                        ' same entry. The serial must equal one entry of the validIMEI list to count as valid.
                        For v = 0 To jsonResponse.SelectToken("validIMEIList").Count - 1
                            ' ValidImeis turns one service entry into the serials it covers, and
                            ' the trimmed serial is looked up among them.
                            If Array.IndexOf(ValidImeis(jsonResponse.SelectToken("validIMEIList")(v)), WordArr(i).Trim) >= 0 Then
                                UpdateLabelText("Validating IMEI " + WordArr(i))
                                LvZedSalesOutbox.Items(lviDetail(i).Index).Text = jsonResponse.SelectToken("validIMEIList")(v).SelectToken("skuCode").ToString.Replace("""", "").Trim
                                lviDetail(i).SubItems.Add(jsonResponse.SelectToken("validIMEIList")(v).SelectToken("skuCode").ToString.Replace("""", "").Trim)
                                IsIMEIValid = True
                                Exit For
                            End If
                        Next
                        If IsIMEIValid = True Then
                            ' A valid, non-duplicate serial whose party code equals
                            ' ZedSaleFromCode (ignoring case) is green for a sale; for any other
                            ' type it is pink and counted.
                            If jsonResponse.SelectToken("validIMEIList")(v).SelectToken("partyCode").ToString.Replace("""", "").ToLower = ZedSaleFromCode.ToLower And IsDuplicate = False Then
                                If TransactionType = "sale" Then
                                    lviDetail(i).BackColor = Color.LightGreen
                                Else
                                    If LvVoucherDetailSales.InvokeRequired Then
                                        Dim d As New ListViewSalesOutboxCount_Delegate(AddressOf ListViewSalesOutboxCount)
                                        LvZedSalesOutbox.BeginInvoke(d, New Object() {i + 1, -1})
                                    Else
                                        ListViewSalesOutboxCount(i + 1, -1)
                                    End If
                                    lviDetail(i).BackColor = Color.LightPink
                                End If
                            ElseIf IsDuplicate = False Then
                                ' When the party differs, a sale return is green unless the party
                                ' code reads "sold out", which makes it orange-red and counted;
                                ' other types are orange-red without a count.
                                If TransactionType = "salereturn" Then
                                    If jsonResponse.SelectToken("validIMEIList")(v).SelectToken("partyCode").ToString.Replace("""", "").Trim.ToLower <> "sold out" Then
                                        lviDetail(i).BackColor = Color.LightGreen
                                    Else
                                        lviDetail(i).BackColor = Color.OrangeRed
                                        If LvVoucherDetailSales.InvokeRequired Then
                                            Dim d As New ListViewSalesOutboxCount_Delegate(AddressOf ListViewSalesOutboxCount)
                                            LvZedSalesOutbox.BeginInvoke(d, New Object() {i + 1, -1})
                                        Else
                                            ListViewSalesOutboxCount(i + 1, -1)
                                        End If
                                    End If

                                Else
                                    lviDetail(i).BackColor = Color.OrangeRed
                                End If
                            Else
                                ' LightBlue marks a duplicate, and the location cell below keys
                                ' its " - Duplicate" suffix on this colour.
                                lviDetail(i).BackColor = Color.LightBlue
                            End If
                        Else
                            ' An unmatched serial is counted with its 1-based position and -1, and
                            ' "Unknown" fills its SKU cell.
                            If LvVoucherDetailSales.InvokeRequired Then
                                Dim d As New ListViewSalesOutboxCount_Delegate(AddressOf ListViewSalesOutboxCount)
                                LvZedSalesOutbox.BeginInvoke(d, New Object() {i + 1, -1})
                            Else
                                ListViewSalesOutboxCount(i + 1, -1)
                            End If
                            lviDetail(i).SubItems.Add("Unknown")
                        End If
                        ' After an unmatched search, v has run past the end of the list, so this
                        ' lookup throws and the empty Catch lets the row go on without a location
                        ' cell.
                        lviDetail(i).SubItems.Add(jsonResponse.SelectToken("validIMEIList")(v).SelectToken("partyCode").ToString.Replace("""", "") & IIf(lviDetail(i).BackColor = Color.LightBlue, " - Duplicate", ""))
                    Catch ex As Exception

                    End Try
                    ' The serial number is the position in WordArr, blanks included, so it stays
                    ' the same after the sort below.
                    lviDetail(i).SubItems.Add(i + 1)
                    lviDetail(i).ListView.Invalidate(lviDetail(i).Bounds)
                    lviDetail(i).ListView.Update()

                    .View = View.Details
                Next

                .Visible = True

                .Columns(0).ListView.Sorting = System.Windows.Forms.SortOrder.Ascending
                ' The rows are sorted on column 0, which by now holds the SKU code for matched
                ' serials and the sale-from code for the rest.
                Dim itemComparer = New ListViewItemDateComparer(0, System.Windows.Forms.SortOrder.Ascending)
                .ListViewItemSorter = itemComparer

                .Sort()
                UpdateLabelText("Validation Completed.")
                ' Restores the label that batch mode may have replaced, so later readers of
                ' lblItemDescSalesOutbox see the caller's text.
                lblItemDescSalesOutbox.Text = tmpItemDesc
            End With
            ' Leaves before the Catch, which would otherwise restore the label a second time.
            Exit Sub
        Catch ex As Exception
            lblItemDescSalesOutbox.Text = tmpItemDesc
            UpdateLabelText(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the sales detail list from parallel comma-separated strings: one row per item, two
    ''' spacer rows, one row per tax, a spacer and a bold total. The total is also written into the
    ''' passed label. The raw strings are kept in hidden labels for later use.
    ''' </summary>
    Private Sub ListViewSalesDetailAddItem(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmountParam As Label, ByVal ItemAmount As String)
        Try
            Dim i As Integer = 0
            Dim w As Integer
            w = LvVoucherDetailSales.Width
            lblItemOutbox.Text = Item
            lblQtyOutbox.Text = Qty
            lblUnitOutbox.Text = Unit
            lblRateOutbox.Text = Rate
            lblTaxNameOutBox.Text = TaxName
            lblTaxRateOutbox.Text = TaxRate
            lblTaxAmountOutbox.Text = TaxAmount
            lblItemAmountSalesOutbox.Text = ItemAmount

            With LvVoucherDetailSales
                If .Items.Count > 0 Then .Items.Clear()
                ' Columns are built only when the list has none, so whether the "Description Qty"
                ' column exists depends on ZedLoginID at the first call only.
                If .Columns.Count = 0 Then
                    .Columns.Clear()
                    .Columns.Add("Particular", CInt(w * 35 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Qty", CInt(w * 15 / 100), HorizontalAlignment.Right)
                    .Columns.Add("Unit", CInt(w * 15 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Rate", CInt(w * 15 / 100), HorizontalAlignment.Right)
                    .Columns.Add("Amount", CInt(w * 18 / 100), HorizontalAlignment.Right)
                    If ZedLoginID <> "" Then
                        .Columns.Add("Description Qty", CInt(w * 18 / 100), HorizontalAlignment.Right)
                    End If
                End If

                ' Entries are paired by position across these arrays; for example Item "Pen,Ink"
                ' with Qty "2" gives Ink a blank quantity through the Catch below.
                Dim ItemArray As String() = Item.Split(",")
                Dim QtyArray As String() = Qty.Split(",")
                Dim UnitArray As String() = Unit.Split(",")
                Dim RateArray As String() = Rate.Split(",")
                Dim TaxNameArray As String() = TaxName.Split(",")
                Dim TaxRateArray As String() = TaxRate.Split(",")
                Dim TaxAmountArray As String() = TaxAmount.Split(",")
                Dim ItemAmountArray As String() = ItemAmount.Split(",")

                ' Holds only the most recently added row; rows are kept by the list view itself,
                ' and later sections reuse slots from index 0.
                Dim lviDetail(ItemArray.Length + TaxNameArray.Length + 3) As ListViewItem
                Dim NetAmount As Double = 0.0
                Dim descItems As String() = lblItemDescSalesOutbox.Text.Replace(",,", ",").Split("þ")

                With LvVoucherDetailSales
                    For i = 0 To ItemArray.Length - 1
                        ' The first blank item name ends the item section, so an empty Item string
                        ' produces no item rows and any later items are not shown.
                        If Trim(ItemArray(i)).ToString = "" Then
                            GoTo itemArrayExit
                        End If
                        lviDetail(i) = .Items.Add(ItemArray(i))
                        Try
                            lviDetail(i).SubItems.Add(QtyArray(i))
                        Catch ex As Exception
                            lviDetail(i).SubItems.Add("")
                        End Try
                        Try
                            lviDetail(i).SubItems.Add(UnitArray(i))
                        Catch ex As Exception
                            lviDetail(i).SubItems.Add("")
                        End Try

                        Try
                            lviDetail(i).SubItems.Add(RateArray(i))
                        Catch ex As Exception
                            lviDetail(i).SubItems.Add("")
                        End Try

                        ' Val reads the leading number, so "abc" becomes 0.00. An amount missing
                        ' for an item throws an IndexOutOfRange error that the outer Catch
                        ' swallows, leaving the list part-built and the net amount label
                        ' unchanged.
                        lviDetail(i).SubItems.Add(Format(Val(ItemAmountArray(i)), "0.00"))
                        ' Each amount is rounded to two decimals before it is added; for example
                        ' "100,50.5" shows 100.00 and 50.50 and makes NetAmount 150.5.
                        NetAmount = NetAmount + Format(Val(ItemAmountArray(i)), "0.00")
                        If ZedLoginID <> "" Then
                            Try
                                Dim lnData As Integer = 0
                                Dim lsDes As String = ""
                                ' Serial groups in the description label are split on "þ", one
                                ' group per item; the count RemoveDuplicateValues returns through
                                ' lnData is shown, and 0 is shown when there is no group for the
                                ' row.
                                descItems(i) = ObjConMod.RemoveDuplicateValues(descItems(i), ",", lnData, lsDes)
                                lviDetail(i).SubItems.Add(lnData)
                            Catch ex As Exception
                                lviDetail(i).SubItems.Add(0)
                            End Try
                        End If

                        lviDetail(i).ListView.Invalidate(lviDetail(i).Bounds)
                        lviDetail(i).ListView.Update()
                    Next
itemArrayExit:
                    ' These two empty rows separate the items from the taxes; they reuse slot i
                    ' only as a temporary handle.
                    lviDetail(i) = .Items.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).ListView.Invalidate(lviDetail(i).Bounds)
                    lviDetail(i).ListView.Update()
                    lviDetail(i) = .Items.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).ListView.Invalidate(lviDetail(i).Bounds)
                    lviDetail(i).ListView.Update()
                    ' Tax rows follow the same rule as items: the first blank tax name ends the
                    ' section, and a missing rate or amount ends the whole method through the
                    ' outer Catch.
                    For i = 0 To TaxNameArray.Length - 1
                        If Trim(TaxNameArray(i)).ToString = "" Then
                            GoTo taxNameArrayExit
                        End If
                        lviDetail(i) = .Items.Add(TaxNameArray(i))
                        lviDetail(i).SubItems.Add("")
                        lviDetail(i).SubItems.Add("")
                        ' The rate is shown as text with a percent sign; only the tax amount is
                        ' added to NetAmount.
                        lviDetail(i).SubItems.Add(TaxRateArray(i) + "%")
                        lviDetail(i).SubItems.Add(Format(Val(TaxAmountArray(i)), "0.00"))
                        NetAmount = NetAmount + Format(Val(TaxAmountArray(i)), "0.00")
                        lviDetail(i).ListView.Invalidate(lviDetail(i).Bounds)
                        lviDetail(i).ListView.Update()

                    Next
taxNameArrayExit:
                    lviDetail(i) = .Items.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).ListView.Invalidate(lviDetail(i).Bounds)
                    lviDetail(i).ListView.Update()
                    ' The bold total row repeats NetAmount, which is the sum of the rounded item
                    ' and tax amounts.
                    lviDetail(i) = .Items.Add("Total Amount")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add("")
                    lviDetail(i).SubItems.Add(Format(NetAmount, "0.00"))
                    lviDetail(i).Font = New Font(lviDetail(i).Font, FontStyle.Bold)
                    lviDetail(i).ListView.Invalidate(lviDetail(i).Bounds)
                    lviDetail(i).ListView.Update()
                    .View = View.Details
                    ' Written only on success, because any earlier exception jumps past this line
                    ' to the silent Catch.
                    lblNetAmountParam.Text = Format(NetAmount, "0.00")

                End With
            End With

            ' Leaves before the empty Catch; any error above leaves the list as far as it got with
            ' no message shown.
            Exit Sub
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
