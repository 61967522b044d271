' Fills two list views on the form for a sales voucher. The first lists each scanned serial,
' checks it against the valid-serial list returned by ObjConMod.GetZedValidIMEI, and colours each
' row by the result. The second shows the voucher's item lines, then its tax lines, then a bold
' grand total. Both read the serial text in lblItemDescSalesOutbox, where "þ" separates the serial
' groups and "," separates the serials within a group, so that label must be filled before either
' runs. The serial routine rewrites that label while it works and restores it at the end. Errors
' inside either routine are swallowed, leaving the list as far as it got.
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports System.ComponentModel
Imports System.Web
Imports Newtonsoft.Json.Linq
Imports Microsoft.Win32
Imports Newtonsoft.Json
Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds LvZedSalesOutbox with one row per serial. Each row carries the voucher fields, the
    ''' SKU and current location when the service knows the serial, and a 1-based S.No. The colour
    ''' encodes the result: green when the serial may go on this voucher, pink or orange-red when it
    ''' may not, and light blue for a repeat. Any exception ends the routine silently.
    ''' </summary>
    Private Sub ListViewSalesOutBoxZedSales(ByVal Item As String, ByVal Qty As String, ByVal SaleFromCode As String, ByVal SalesToCode As String, ByVal ItemDesc As String, ByVal BatchDetail As String, ByVal VoucherNumber As String)
        ' Until the service answers, the list of valid serials is empty, so a failed call lists
        ' every serial as Unknown.
        Dim jsonSON As New JObject(New JProperty("validIMEIList", New JArray()))
        Try
            ' Every listed serial counts as a single unit, whatever quantity the caller passes.
            Qty = 1
            ' Kept so the batch rebuild below does not outlast this call; it is put back once the
            ' list is built.
            Dim ItemDescTrim As String = lblItemDescSalesOutbox.Text
            ' In batch mode the serials come from the batch label instead. For "A1ÿx,B2ÿy," the
            ' pieces are "A1ÿx", "B2ÿy" and "". The empty piece is skipped, each other piece keeps
            ' only its text before "ÿ", and the label becomes "A1,B2,".
            If ChkBatchIMEI.Checked = True Then
                lblItemDescSalesOutbox.Text = ""
                Dim ArrChArrow() As Char = {CChar(",")}
                Dim BatchSplit() As String = lblBatchNameSalesOutbox.Text.Split(ArrChArrow)
                For X As Integer = 0 To BatchSplit.Length - 1
                    If BatchSplit(X).Replace("þ", "").Replace(",", "") <> "" Then
                        Dim ArrCh() As Char = {CChar("ÿ")}
                        lblItemDescSalesOutbox.Text = lblItemDescSalesOutbox.Text & BatchSplit(X).Split(ArrCh)(0).Replace("þ", "") & ","
                    End If
                Next
            End If
            ' No serials means no service call, and jsonSON keeps its empty list.
            If lblItemDescSalesOutbox.Text.Trim <> "þ" And lblItemDescSalesOutbox.Text.Trim <> "" Then
                Try
                    ' If the call or the parse fails, jsonSON keeps its empty list.
                    jsonSON = JObject.Parse(ObjConMod.GetZedValidIMEI(AuthKey, ZedAccountID, lblItemDescSalesOutbox.Text.Replace("þ", ",").Replace(",,", ","), PnlZedSalesLogin.Tag))
                Catch ex As Exception
                End Try
            End If
            ' The mapped voucher type picks the colouring rules below. Only "sale" and
            ' "salereturn" are tested by name.
            Dim VchType As String = ObjConMod.GetMappedItems(lblVoucherTypeSales.Text, txtUserID.Text, "ZedSaleType").ToLower()
            With LvZedSalesOutbox
                If .Items.Count > 0 Then .Items.Clear()
                Me.UpdateLabelText("Validating IMEI")
                Dim TotWidth As Integer = .Width
                ' Columns are rebuilt on every call, so a resized list gets fresh widths.
                .Columns.Clear()
                .Columns.Add("SKUCode", CInt(TotWidth * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("SaleToCode", CInt(TotWidth * 20 / 100), HorizontalAlignment.Left)
                .Columns.Add("VoucherNumber", CInt(TotWidth * 15 / 100), HorizontalAlignment.Left)
                .Columns.Add("VoucherDate", CInt(TotWidth * 15 / 100), HorizontalAlignment.Right)
                .Columns.Add("IMEI", CInt(TotWidth * 15 / 100), HorizontalAlignment.Right)
                .Columns.Add("Qty", CInt(TotWidth * 5 / 100), HorizontalAlignment.Right)
                .Columns.Add("SKUCode", CInt(TotWidth * 10 / 100), HorizontalAlignment.Right)
                .Columns.Add("Current Location", CInt(TotWidth * 10 / 100), HorizontalAlignment.Right)
                .Columns.Add("S.No.", CInt(TotWidth * 10 / 100), HorizontalAlignment.Right)
                Dim I As Integer = 0
                ' "þ" is turned into "," so all groups form one flat list. For "A1,B2," this gives
                ' "A1", "B2" and "".
                Dim strBSOItems() As String = lblItemDescSalesOutbox.Text.Replace("þ", ",").Replace(",,", ",").Split(",")
                ' One slot per split entry. A trailing empty entry stops the loop, so the last
                ' slot may stay unused.
                Dim DaySumm(strBSOItems.Length) As ListViewItem
                Dim SkipFlag As Boolean = False
                For I = 0 To strBSOItems.Length - 1
                    SkipFlag = False
                    ' The first blank entry ends the list, so anything after an empty pair of
                    ' separators is not shown.
                    If Trim(strBSOItems(I)).ToString = "" Then
                        Exit For
                    End If
                    ' The row starts under the seller's code. A match further down replaces this
                    ' text with the serial's SKU code.
                    DaySumm(I) = .Items.Add(SaleFromCode)
                    DaySumm(I).SubItems.Add(SalesToCode)
                    DaySumm(I).SubItems.Add(VoucherNumber)
                    DaySumm(I).SubItems.Add(Format(CDate(txtVDateSales.Text), "yyyyMMdd"))
                    ' The search runs before this row's serial column is added. It covers the rows
                    ' already listed, sub-items included, and uses a prefix match, so an earlier
                    ' text starting with this serial marks the row as a repeat.
                    Dim _FindItem As ListViewItem = .FindItemWithText(strBSOItems(I), True, 0, True)
                    If Not (_FindItem Is Nothing) Then SkipFlag = True
                    DaySumm(I).SubItems.Add(strBSOItems(I))
                    DaySumm(I).SubItems.Add(Qty)
                    Try
                        Dim intCount As Boolean = False
                        Dim intCount1 As Integer = 0
                        ' Each service entry may hold several serials, and ValidImeis gives them
                        ' as an array. intCount1 stays on the matching entry so the code below can
                        ' read that entry's partyCode.
                        For intCount1 = 0 To jsonSON.SelectToken("validIMEIList").Count - 1
                            ' The serial must equal one entry of the validIMEI list. The first such
                            ' entry wins.
                            If Array.IndexOf(ValidImeis(jsonSON.SelectToken("validIMEIList")(intCount1)), strBSOItems(I).Trim) >= 0 Then
                                Me.UpdateLabelText("Validating IMEI " & strBSOItems(I))
                                .Items(DaySumm(I).Index).Text = jsonSON.SelectToken("validIMEIList")(intCount1).SelectToken("skuCode").ToString().Replace("""", "").Trim()
                                DaySumm(I).SubItems.Add(jsonSON.SelectToken("validIMEIList")(intCount1).SelectToken("skuCode").ToString().Replace("""", "").Trim())
                                intCount = True
                                Exit For
                            End If
                        Next
                        ' A matched serial held by the seller's own party code is green on a sale.
                        ' On any other voucher type it is pink and reported to
                        ' ListViewSalesOutboxCount. A serial held by another party is green on a
                        ' sale return unless its party reads "sold out". Otherwise it is
                        ' orange-red.
                        If intCount = True Then
                            If jsonSON.SelectToken("validIMEIList")(intCount1).SelectToken("partyCode").ToString().Replace("""", "").ToLower() = ZedSaleFromCode.ToLower And SkipFlag = False Then
                                If VchType = "sale" Then
                                    DaySumm(I).BackColor = Color.LightGreen
                                Else
                                    ' The report is routed through BeginInvoke on this list
                                    ' whenever the detail list says it needs invoking. It then
                                    ' runs on the thread that owns the controls and does not block
                                    ' this loop.
                                    If LvVoucherDetailSales.InvokeRequired Then
                                        Dim d As New ListViewSalesOutboxCount_Delegate(AddressOf ListViewSalesOutboxCount)
                                        .BeginInvoke(d, I + 1, -1)
                                    Else
                                        ListViewSalesOutboxCount(I + 1, -1)
                                    End If
                                    DaySumm(I).BackColor = Color.LightPink
                                End If
                            ElseIf SkipFlag = False Then
                                If VchType = "salereturn" Then
                                    If jsonSON.SelectToken("validIMEIList")(intCount1).SelectToken("partyCode").ToString().Replace("""", "").Trim().ToLower() <> "sold out" Then
                                        DaySumm(I).BackColor = Color.LightGreen
                                    Else
                                        DaySumm(I).BackColor = Color.OrangeRed
                                        If LvVoucherDetailSales.InvokeRequired Then
                                            Dim d As New ListViewSalesOutboxCount_Delegate(AddressOf ListViewSalesOutboxCount)
                                            .BeginInvoke(d, I + 1, -1)
                                        Else
                                            ListViewSalesOutboxCount(I + 1, -1)
                                        End If
                                    End If
                                Else
                                    DaySumm(I).BackColor = Color.OrangeRed
                                End If
                            Else
                                ' Repeats are coloured blue whatever the service said. The
                                ' location column below gets a " - Duplicate" suffix to match.
                                DaySumm(I).BackColor = Color.LightBlue
                            End If
                        Else
                            ' A serial that no entry lists is reported with its 1-based position
                            ' and -1, and it is shown as Unknown.
                            If LvVoucherDetailSales.InvokeRequired Then
                                Dim d As New ListViewSalesOutboxCount_Delegate(AddressOf ListViewSalesOutboxCount)
                                .BeginInvoke(d, I + 1, -1)
                            Else
                                ListViewSalesOutboxCount(I + 1, -1)
                            End If
                            DaySumm(I).SubItems.Add("Unknown")
                        End If
                        ' Shows the matched entry's partyCode as the current location. The
                        ' duplicate suffix is chosen from the colour set just above.
                        DaySumm(I).SubItems.Add(jsonSON.SelectToken("validIMEIList")(intCount1).SelectToken("partyCode").ToString().Replace("""", "") & IIf(DaySumm(I).BackColor = Color.LightBlue, " - Duplicate", ""))
                    Catch ex As Exception
                    End Try
                    ' The serial's 1-based position in the split list, so numbering stays tied to
                    ' the scan order after sorting.
                    DaySumm(I).SubItems.Add(I + 1)
                    ' Repainting each row as it is added shows progress while the service results
                    ' are being checked.
                    DaySumm(I).ListView.Invalidate(DaySumm(I).Bounds)
                    DaySumm(I).ListView.Update()
                    .View = View.Details
                Next
                .Visible = True
                .Columns(0).ListView.Sorting = SortOrder.Ascending
                ' Orders the rows on the first column, which holds the SKU code for matched
                ' serials and the seller's code for the rest.
                Dim lvwColumnSorter As New ListViewItemDateComparer(0, SortOrder.Ascending)
                .ListViewItemSorter = lvwColumnSorter
                .Sort()
                Me.UpdateLabelText("Validation Completed.")
                lblItemDescSalesOutbox.Text = ItemDescTrim
            End With
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shows the voucher's item lines, then its tax lines, then a bold total. Each argument is a
    ''' comma-separated list in which position N belongs to item or tax N. The grand total goes into
    ''' lblNetAmountParam.
    ''' </summary>
    Private Sub ListViewSalesDetailAddItem(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmountParam As Label, ByVal ItemAmount As String)
        Try
            Dim I As Integer = 0
            Dim TotWidth As Integer = LvVoucherDetailSales.Width
            ' Copies of the raw lists are kept in labels so other code on the form can read the
            ' current voucher's lines.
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
                ' Columns are made only once, so whether the "Description Qty" column exists
                ' depends on ZedLoginID at the first call.
                If .Columns.Count = 0 Then
                    .Columns.Clear()
                    .Columns.Add("Particular", CInt(TotWidth * 35 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Qty", CInt(TotWidth * 15 / 100), HorizontalAlignment.Right)
                    .Columns.Add("Unit", CInt(TotWidth * 15 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Rate", CInt(TotWidth * 15 / 100), HorizontalAlignment.Right)
                    .Columns.Add("Amount", CInt(TotWidth * 18 / 100), HorizontalAlignment.Right)
                    If ZedLoginID <> "" Then
                        .Columns.Add("Description Qty", CInt(TotWidth * 18 / 100), HorizontalAlignment.Right)
                    End If
                End If
                Dim strLiveSrv() As String = Item.Split(",")
                Dim strLiveItms() As String = Qty.Split(",")
                Dim strLiveUnt() As String = Unit.Split(",")
                Dim strLiveRate() As String = Rate.Split(",")
                Dim strLiveName() As String = TaxName.Split(",")
                Dim strLiveTaxRate() As String = TaxRate.Split(",")
                Dim strLiveTaxAmount() As String = TaxAmount.Split(",")
                Dim strLiveAmount() As String = ItemAmount.Split(",")

                ' Sized for every item and tax row plus spacer rows. Only the current slot is
                ' used, so overwriting earlier slots does not remove their rows.
                Dim DaySumm(strLiveSrv.Length + strLiveName.Length + 3) As ListViewItem
                Dim TotAmount As Double = 0
                ' Group N of serials belongs to item line N. A doubled comma is first collapsed to
                ' one.
                Dim strJsonIMEI() As String = (lblItemDescSalesOutbox.Text.Replace(",,", ",")).Split("þ")
                For I = 0 To strLiveSrv.Length - 1
                    If Trim(strLiveSrv(I)).ToString = "" Then
                        Exit For
                    End If
                    DaySumm(I) = .Items.Add(strLiveSrv(I))
                    ' A quantity, unit or rate list shorter than the item list leaves that cell
                    ' blank instead of stopping the routine.
                    Try
                        DaySumm(I).SubItems.Add(strLiveItms(I))
                    Catch ex As Exception
                        DaySumm(I).SubItems.Add("")
                    End Try
                    Try
                        DaySumm(I).SubItems.Add(strLiveUnt(I))
                    Catch ex As Exception
                        DaySumm(I).SubItems.Add("")
                    End Try
                    Try
                        DaySumm(I).SubItems.Add(strLiveRate(I))
                    Catch ex As Exception
                        DaySumm(I).SubItems.Add("")
                    End Try
                    ' Val reads the leading number and gives 0 for text that is not numeric. The
                    ' total then adds the rounded figure, so it matches the shown cells. For
                    ' example, item amounts "100" and "50.5" plus tax "27.09" give 177.59.
                    DaySumm(I).SubItems.Add(Format(Val(strLiveAmount(I)), "0.00"))
                    TotAmount = TotAmount + CDbl(Format(Val(strLiveAmount(I)), "0.00"))
                    If ZedLoginID <> "" Then
                        Try
                            Dim _ItemCount As Integer = 0
                            Dim _ItemCodes As String = ""
                            ' Removes repeated serials in this line's group and returns their
                            ' distinct count through _ItemCount. The cleaned group is written back
                            ' to strJsonIMEI.
                            strJsonIMEI(I) = ObjConMod.RemoveDuplicateValues(strJsonIMEI(I), ",", _ItemCount, _ItemCodes)
                            DaySumm(I).SubItems.Add(_ItemCount)
                        Catch ex As Exception
                            ' A line with no serial group, or one that cannot be counted, shows 0.
                            DaySumm(I).SubItems.Add(CStr(0))
                        End Try
                    End If
                    DaySumm(I).ListView.Invalidate(DaySumm(I).Bounds)
                    DaySumm(I).ListView.Update()
                Next
                ' Two blank rows separate the items from the tax lines. They reuse slot I, which
                ' is still within the array.
                DaySumm(I) = .Items.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).ListView.Invalidate(DaySumm(I).Bounds)
                DaySumm(I).ListView.Update()
                DaySumm(I) = .Items.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).ListView.Invalidate(DaySumm(I).Bounds)
                DaySumm(I).ListView.Update()
                ' Tax rows stop at the first blank tax name. Each shows its rate with "%" and adds
                ' its rounded amount to the same running total.
                For I = 0 To strLiveName.Length - 1
                    If Trim(strLiveName(I)).ToString = "" Then
                        Exit For
                    End If
                    DaySumm(I) = .Items.Add(strLiveName(I))
                    DaySumm(I).SubItems.Add("")
                    DaySumm(I).SubItems.Add("")
                    DaySumm(I).SubItems.Add(strLiveTaxRate(I) & "%")
                    DaySumm(I).SubItems.Add(Format(Val(strLiveTaxAmount(I)), "0.00"))
                    TotAmount = TotAmount + CDbl(Format(Val(strLiveTaxAmount(I)), "0.00"))
                    DaySumm(I).ListView.Invalidate(DaySumm(I).Bounds)
                    DaySumm(I).ListView.Update()
                Next
                DaySumm(I) = .Items.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).ListView.Invalidate(DaySumm(I).Bounds)
                DaySumm(I).ListView.Update()

                ' The last row holds the sum of every item amount and tax amount added above.
                DaySumm(I) = .Items.Add("Total Amount")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add("")
                DaySumm(I).SubItems.Add(Format(TotAmount, "0.00"))
                DaySumm(I).Font = New Font(DaySumm(I).Font, FontStyle.Bold)
                DaySumm(I).ListView.Invalidate(DaySumm(I).Bounds)
                DaySumm(I).ListView.Update()

                .View = View.Details
                ' Passes the total back to the caller's label in the same two-decimal form as the
                ' list.
                lblNetAmountParam.Text = Format(TotAmount, "0.00")
            End With
        Catch ex As Exception
        End Try
    End Sub
End Class
