Option Explicit On
Imports FlexCell.Grid
Imports System.Data.SQLite

Partial Public Class FrmNewInvoice
    Inherits System.Windows.Forms.Form

    Private Delegate Sub GvItemDescUpdate_Delegate(ByVal RowNo As Integer, ByVal Exist As String)
    Private Delegate Sub SaveInvoice_Delegate(ByVal CompanyName As String, ByVal MasterID As String, ByVal ItemDescCellValue As String, ByVal ServerIP As String, ByVal Guid As String, ByVal VoucherTypeName As String, ByVal VoucherDate As String, ByVal PartyName As String, ByVal VoucherNo As String)
    ''' <summary>
    ''' Enter or Tab in the batch grid does one of three things. On an empty cell it commits all
    ''' batch rows to the current item row. In column 6 it recomputes the amount and moves to a new
    ''' row. In column 3 it recomputes the amount. After these, a non-empty column 1 is matched
    ''' against the godown list.
    ''' </summary>
    Private Sub gvBatchDetail_KeyDown(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gvBatchDetail.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
            ' An empty active cell ends batch entry. Row 0 is the header, so Rows > 1 means at
            ' least one data row exists.
            If gvBatchDetail.ActiveCell.Text.Trim = "" Then
                Dim s As String
                Dim iii As Double
                If gvBatchDetail.Rows > 1 Then
                    s = ""
                    iii = 0
                    ' Each row with a non-empty column 1 is written as its six cells joined by
                    ' commas and ended with "|". Column 3 is summed as the quantity. For example,
                    ' two rows with quantities 2 and 3.5 give a total of 5.50.
                    For i As Integer = 1 To gvBatchDetail.Rows - 1
                        If Not gvBatchDetail.Cell(i, 1).Text.Trim = "" Then
                            s = s & gvBatchDetail.Cell(i, 1).Text & "," & gvBatchDetail.Cell(i, 2).Text & "," & gvBatchDetail.Cell(i, 3).Text & "," & gvBatchDetail.Cell(i, 4).Text & "," & gvBatchDetail.Cell(i, 5).Text & "," & gvBatchDetail.Cell(i, 6).Text & "|"
                            iii = iii + Val(gvBatchDetail.Cell(i, 3).Text)
                        End If
                    Next
                    ' The item grid's column 3 keeps the joined batch text in the same "fields by
                    ' comma, rows by |" shape that FillVoucher rebuilds from stored BATCHNO. The
                    ' summed quantity goes into column 4, the same column FillVoucher fills from
                    ' QTY.
                    GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 3).Text = s
                    PnlBatchDetail.Visible = False
                    GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 4).Text = Format(iii, "0.00")
                    GvItemDetail.Focus()
                    GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 4).SetFocus()
                    Exit Sub
                End If

            Else
                ' Column 6 holds the amount. When column 4 is non-zero, the amount is recomputed
                ' as column 4 times column 3; otherwise the typed value is kept. For example, 10
                ' times 2 gives "20.00".
                If gvBatchDetail.ActiveCell.Col = 6 Then
                    If IsNumeric(gvBatchDetail.ActiveCell.Text) = True Then
                        If Not Val(gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 4).Text) = 0 Then
                            gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 6).Text = Format(Val(gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 4).Text) * Val(gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 3).Text), "0.00")
                        End If
                        ' A row is added when the user leaves the last row. This makes the
                        ' next-row check below true, so entry always continues on a fresh row.
                        If gvBatchDetail.ActiveCell.Row = gvBatchDetail.Rows - 1 Then
                            gvBatchDetail.Rows += 1
                        End If
                        ' The active cell is still column 6, so this reformats either the computed
                        ' amount or the typed one to two decimals.
                        gvBatchDetail.ActiveCell.Text = Format(Val(gvBatchDetail.ActiveCell.Text), "0.00")
                    End If
                    If gvBatchDetail.ActiveCell.Row < gvBatchDetail.Rows - 1 Then
                        ' Columns 4, 5 and 3 are copied into the next row as defaults. The cursor
                        ' then moves to column 1, and F4 opens its drop-down list.
                        gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row + 1, 4).Text = gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 4).Text
                        gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row + 1, 5).Text = gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 5).Text
                        gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row + 1, 3).Text = gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 3).Text
                        gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row + 1, 1).SetFocus()
                        SendKeys.Send("{F4}")
                    End If
                    Exit Sub
                ElseIf gvBatchDetail.ActiveCell.Col = 3 Then
                    ' Changing the quantity in column 3 recomputes column 6 at once, but only for
                    ' a non-zero number. Zero or non-numeric text leaves the old amount.
                    If IsNumeric(gvBatchDetail.ActiveCell.Text) = True And Not Val(gvBatchDetail.ActiveCell.Text) = 0 Then
                        gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 6).Text = Format(Val(gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 4).Text) * Val(gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 3).Text), "0.00")
                    End If
                End If
            End If

            ' The godown name typed in column 1 is treated as a prefix for a LIKE filter on
            ' DtGodown, after passing through EscapeLikeValue. The first matching row wins, and
            ' the cell text is replaced with its full $Name.
            If gvBatchDetail.ActiveCell.Col = 1 And Not gvBatchDetail.ActiveCell.Text.Trim = "" Then
                Dim dr() As DataRow = DtGodown.Select("$Name  Like '" & EscapeLikeValue(gvBatchDetail.ActiveCell.Text) & "%'")
                If dr.Length > 0 Then
                    Dim xxx As Integer
                    ' FindItem returns -1 when the combo has no such entry. In that case the cell
                    ' text is still set, but the combo selection is left unchanged.
                    xxx = gvBatchDetail.ComboBox(1).FindItem(dr(0).Item("$Name").ToString, 0, False)
                    If xxx > -1 Then
                        gvBatchDetail.ComboBox(1).SelectedIndex = xxx
                    End If
                    gvBatchDetail.ActiveCell.Text = dr(0).Item("$Name").ToString
                Else
                    ' On no match the cell is cleared and refocused. F2 puts it back into edit
                    ' mode and F4 reopens the list, so the user must pick again before moving on.
                    MsgBox("Invalid item, please select another.")
                    gvBatchDetail.ActiveCell.Text = ""
                    gvBatchDetail.ActiveCell.SetFocus()
                    SendKeys.Send("{F2}")
                    SendKeys.Send("{F4}")
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' This handler pairs with RowColChange, which paints the new active cell light green and bold.
    ''' Here the cell being left is restored to white and normal weight.
    ''' </summary>
    Private Sub gvBatchDetail_LeaveCell(ByVal Sender As System.Object, ByVal e As FlexCell.Grid.LeaveCellEventArgs) Handles gvBatchDetail.LeaveCell
        gvBatchDetail.Cell(e.Row, e.Col).BackColor = System.Drawing.Color.White
        gvBatchDetail.Cell(e.Row, e.Col).FontBold = False
    End Sub

    Private Sub gvBatchDetail_RowColChange(ByVal Sender As System.Object, ByVal e As FlexCell.Grid.RowColChangeEventArgs) Handles gvBatchDetail.RowColChange
        ' The extra focus handling only runs in Add mode. If the grid has focus, the cell text is
        ' fully selected; otherwise F2 is sent to start editing.
        If lblInvoiceTypeAddEdit.Text = "Add" Then
            If Me.ActiveControl.Name = gvBatchDetail.Name Then
                gvBatchDetail.ActiveCell.SetFocus()
                gvBatchDetail.SelectionStart = 0
                gvBatchDetail.SelectionLength = gvBatchDetail.ActiveCell.Text.Length

            Else
                SendKeys.Send("{F2}")
            End If
            ' A row whose column 1 is still empty pulls the cursor back to column 1 and opens its
            ' list. This keeps a godown as the first value entered on each row.
            If Me.ActiveControl.Name = gvBatchDetail.Name And gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 1).Text = "" Then
                gvBatchDetail.Cell(gvBatchDetail.ActiveCell.Row, 1).SetFocus()
                SendKeys.Send("{F2}")
                SendKeys.Send("{F4}")
            End If
        End If
        gvBatchDetail.ActiveCell.BackColor = System.Drawing.Color.LightGreen
        gvBatchDetail.ActiveCell.FontBold = True
    End Sub

    Private Sub txtVoucherNo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoucherNo.GotFocus
        txtVoucherNo.SelectionStart = 0
        txtVoucherNo.SelectionLength = txtVoucherNo.Text.Length
    End Sub

    Private Sub txtVoucherNo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtVoucherNo.KeyDown
        ' Loading a voucher by number only happens in Edit mode. In Add mode the voucher number
        ' box is plain input.
        If (e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab) And lblInvoiceTypeAddEdit.Text = "Edit" Then
            If txtVoucherNo.Text.Trim <> "" Then
                LoadVoucher(txtVoucherNo.Text.Trim, cmbVoucherType.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This first looks in the local SQLite VoucherSync cache by user, number and type. On a cache
    ''' hit, the stored GUID and decrypted XML are passed to GetSingleSalesVchAll. On a miss, the
    ''' MasterID, number and GUID are pulled from the server, and the voucher is then fetched by
    ''' that GUID. Either way FillVoucher fills the grids, and the MasterID, GUID and number labels
    ''' are set.
    ''' </summary>
    Private Sub LoadVoucher(ByRef VoucherNumer As String, ByVal VoucherType As String)


        ' Showing the panel raises VisibleChanged, which runs UpdateLoadPanel. The Finally block
        ' hides it again on every exit path, including the early Exit Sub.
        pnlLoading.Visible = True
        Dim dtReader As SQLiteDataReader = Nothing

        Try

            ' The literal type name that a DataRowView gives when turned into text is rejected
            ' along with empty input.
            If Not VoucherNumer = "" And Not VoucherNumer = "System.Data.DataRowView" Then
                Dim cmd As SQLiteCommand = New SQLiteCommand("Select * from VoucherSync where UserID=@UserID and VoucherNumber=@VoucherNumber and VoucherType=@VoucherType", sqlCon)
                ' UserID is this form's name with any "TallySync" removed.
                cmd.Parameters.AddWithValue("@UserID", Me.Name.Replace("TallySync", ""))
                cmd.Parameters.AddWithValue("@VoucherNumber", VoucherNumer)
                cmd.Parameters.AddWithValue("@VoucherType", VoucherType)
                dtReader = cmd.ExecuteReader
                Dim WordWheel As New DataTable

                ' No cached row means the reader is closed at once. The server path below does not
                ' use it.
                If Not dtReader.Read Then
                    dtReader.Close()


                    WordWheel = New DataTable
                    ' The collection name depends on whether CheckTallyVersion reports "7.2". Tag
                    ' holds "address:port-like" parts split on ":", with index 0 and index 1 used
                    ' as separate arguments. The filter is built from txtVoucherNo and
                    ' cmbVoucherType; both callers pass those same values as the parameters.
                    If ObjConMod.PullData(ObjConMod.ConverToEncode(Text), IIf(ObjConMod.CheckTallyVersion(Me.Tag).Contains("7.2") = True, "CompanyVouchers", "RtsAllVouchers"), Tag.ToString.Split(":")(0), "$MasterID,$VoucherNumber,$GUID", "$VoucherNumber='" & txtVoucherNo.Text.Trim & "' and  $VoucherTypeName='" & cmbVoucherType.Text & "'", WordWheel, StrOut, "", "", Tag.ToString.Split(":")(1), "") = False Then
                        MsgBox("Please Check Tally Server")
                        ' When the server pull fails, item and footer entry are disabled before
                        ' leaving.
                        PnlItemMain.Enabled = False
                        PnlSalesFooter.Enabled = False
                        Exit Sub
                    End If
                    If WordWheel.Rows.Count > 0 Then
                        Dim dtVoucher As New DataTable
                        If Not ObjConMod.GetSingleSalesVchAll(ObjConMod.ConverToEncode(Text), "LEDGERNAME,DATE,AMOUNT,NARRATION,GUID,VOUCHERNUMBER,PARENT", cmbVoucherType.Text, Me.Tag.ToString, "", dtVoucher, StrOut, WordWheel.Rows(0).Item("$GUID").ToString(), "") Then
                            MsgBox("Invalid Voucher")
                        Else
                            FillVoucher(dtVoucher)
                            lblXmlOut.Text = StrOut
                            lblMasterID.Text = WordWheel.Rows(0).Item("$MasterID").ToString
                            lblGuid.Text = WordWheel.Rows(0).Item("$GUID").ToString
                            lblVoucherNumber.Text = WordWheel.Rows(0).Item("$VoucherNumber").ToString

                            GvItemDetail.Focus()
                            GvItemDetail.Cell(1, 0).SetFocus()
                        End If
                    Else
                        MsgBox("Invalid Voucher Number.")

                    End If
                Else
                    Dim WordWheel1 As New DataTable
                    Dim dtVoucher As New DataTable
                    ' The cached XML column is decrypted before it is passed on. The label below
                    ' stores the column as it is kept in the table.
                    If Not ObjConMod.GetSingleSalesVchAll(ObjConMod.ConverToEncode(Text), "LEDGERNAME,DATE,AMOUNT,NARRATION,GUID,VOUCHERNUMBER,PARENT", cmbVoucherType.Text, Me.Tag.ToString, "", dtVoucher, StrOut, dtReader.Item("GUID").ToString, ObjConMod.DecryptWithKey(dtReader.Item("XML"), "YOUR_ENCRYPTION_KEY")) Then
                        MsgBox("Invalid Voucher")
                    Else
                        FillVoucher(dtVoucher)
                        lblXmlOut.Text = dtReader.Item("XML")
                        lblMasterID.Text = dtReader.Item("MasterID")
                        lblGuid.Text = dtReader.Item("GUID")
                        lblVoucherNumber.Text = dtReader.Item("VoucherNumber")

                        GvItemDetail.Focus()
                        GvItemDetail.Cell(1, 0).SetFocus()
                    End If
                    dtReader.Close()
                End If
            End If
        Catch ex As Exception
            If dtReader IsNot Nothing AndAlso Not dtReader.IsClosed Then dtReader.Close()
            MsgBox(ex.Message)
        Finally
            pnlLoading.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Only the first row is read. Most list fields are comma-separated, while BATCHNO and ITEMDESC
    ''' use "þ" so their entries can contain commas. Any exception, such as a shorter list than
    ''' ITEM, ends the load with a message and leaves the grids partly filled.
    ''' </summary>
    Private Sub FillVoucher(ByRef dtVoucher As DataTable)
        Try

            Dim r As DataRow = dtVoucher.Rows(0)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim z As Integer = 0
            Dim NarrationArr As String
            Dim ItemArr() As String
            Dim UnitArr() As String
            Dim RateArr() As String
            Dim QtyArr() As String
            Dim ItemAmtArr() As String
            Dim BatchArr() As String
            Dim DescArr() As String
            Dim TaxArr() As String
            Dim TaxAmtArr() As String
            Dim TaxRateArr() As String
            Dim PrtDate As String


            NarrationArr = r("NARRATION").ToString
            ItemArr = r("ITEM").ToString.Split(",")
            UnitArr = r("UNIT").ToString.Split(",")
            RateArr = r("RATE").ToString.Split(",")
            QtyArr = r("QTY").ToString.Split(",")
            ItemAmtArr = r("ITEMAMOUNT").ToString.Split(",")
            BatchArr = r("BATCHNO").ToString.Split("þ")
            DescArr = r("ITEMDESC").ToString.Split("þ")
            TaxArr = r("TAXNAME").ToString.Split(",")
            TaxRateArr = r("TAXRATE").ToString.Split(",")
            TaxAmtArr = r("TAXAMOUNT").ToString.Split(",")
            CmbPartyName.Enabled = False
            CmbLedgerName.Enabled = False
            txtRefNo.Enabled = False
            CmbPartyName.Text = r.Item("LedgerName").ToString
            PrtDate = r.Item("Date").ToString
            ' The stored date has the shape yyyyMMdd. Characters 7–8 give the day, characters 5–6
            ' are turned into a month name by MonthName, and characters 1–4 give the year. These
            ' are joined with no separators before CDate parses them.
            txtVoucherDate.Text = CDate((PrtDate.Substring(6, 2)).ToString & MonthName(PrtDate.Substring(4, 2)) & PrtDate.Substring(0, 4))
            CmbLedgerName.Text = r.Item("SALESLEDGER").ToString
            Try
                ' The narration is split on "ÿ". Part 0 is the narration and part 1 is the
                ' reference with its "Reference No:" prefix removed. When part 1 is missing, the
                ' error is swallowed, so the narration is still set and txtRefNo keeps its old
                ' value.
                txtNarration.Text = NarrationArr.Split("ÿ")(0)
                txtRefNo.Text = NarrationArr.Split("ÿ")(1).Replace("Reference No:", "")
            Catch ex As Exception

            End Try
            ClearGrid(GvItemDetail)
            ClearGrid(gvItemDesc)
            ClearGrid(gvBatchDetail)
            ClearGrid(gvTaxDetail)

            With GvItemDetail

                ' One extra row is needed for the header. The loop stops at the first blank item,
                ' which handles the empty entry a trailing comma leaves.
                .Rows = ItemArr.Count + 1
                For i = 0 To ItemArr.Count - 1

                    If ItemArr(i).ToString.Trim = "" Then
                        Exit For
                    End If
                    .Cell(i + 1, 1).Text = ItemArr(i)
                    ' Commas in the description become "|", the line separator that Button4 turns
                    ' back into line breaks.
                    .Cell(i + 1, 2).Text = DescArr(i).Replace(",", "|")
                    ' Batch entries stored comma-separated become "|", and their "ÿ" field
                    ' separators become commas. For example, "aÿ2,bÿ3" turns into "a,2|b,3", the
                    ' format gvBatchDetail_KeyDown writes.
                    .Cell(i + 1, 3).Text = BatchArr(i).Replace(",", "|").Replace("ÿ", ",")
                    .Cell(i + 1, 4).Text = QtyArr(i)
                    .Cell(i + 1, 5).Text = RateArr(i)
                    .Cell(i + 1, 6).Text = UnitArr(i)
                    .Cell(i + 1, 7).Text = ItemAmtArr(i)

                Next

                With gvTaxDetail
                    .Rows = TaxArr.Count + 1
                    For i = 0 To TaxArr.Count - 1
                        If TaxArr(i).ToString.Trim = "" Then
                            Exit For
                        End If
                        .Cell(i + 1, 1).Text = TaxArr(i)
                        .Cell(i + 1, 2).Text = TaxRateArr(i)
                        .Cell(i + 1, 3).Text = TaxAmtArr(i)
                    Next
                End With
            End With

            UpdateTotal(lblTaxes, gvTaxDetail, 3, "Total Taxes && Charges : ")

            UpdateTotal(lblTotalAmount, GvItemDetail, 7, "Total : ")

            ' The net amount is the number after the colon in the total label plus the one in the
            ' taxes label. For example, "Total : 100.00" and taxes of 18.00 give "118.00". This
            ' relies on each label holding one colon before its number.
            lblNetAmount.Text = "Net Amount : " & Format(Val(lblTotalAmount.Text.Split(":")(1).Trim()) + Val(lblTaxes.Text.Split(":")(1).Trim()), "0.00")
        Catch ex As Exception
            MsgBox("Voucher could not be loaded completely: " & ex.Message)
        End Try
    End Sub

    Private Sub txtVoucherDate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoucherDate.GotFocus
        txtVoucherDate.BackColor = Color.LightGreen
    End Sub

    Private Delegate Sub UpdateLabelText_Delegate(ByRef lblStatus As String)
    ''' <summary>
    ''' DoEvents pumps pending messages, which includes any label text already queued. BeginInvoke
    ''' then queues the loading text to run on the label's thread.
    ''' </summary>
    Private Sub UpdateLoadPanel()
        Application.DoEvents()
        Dim del As UpdateLabelText_Delegate = AddressOf UpdateLabelText
        lblLoading.BeginInvoke(del, "Please Wait. Loading Data...")
    End Sub

    Private Delegate Sub pnlLoading_Delegate()
    Private Sub pnlLoading_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlLoading.VisibleChanged
        If pnlLoading.Visible = True Then
            ' A visibility change raised off the UI thread is marshaled back through BeginInvoke
            ' before the label is touched.
            If pnlLoading.InvokeRequired Then
                Dim del As pnlLoading_Delegate = AddressOf UpdateLoadPanel
                pnlLoading.BeginInvoke(del)
            Else
                UpdateLoadPanel()
            End If
        End If
    End Sub

    Private Sub txtVoucherDate_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoucherDate.LostFocus
        txtVoucherDate.BackColor = Color.White
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If IsDate(txtVoucherDate.Text) = True Then
                ' The picked date is passed as yyyyMMdd, the same shape FillVoucher reads back
                ' from the voucher DATE field. Any exception is swallowed.
                LoadAllVoucherNumber(Format(CDate(txtVoucherDate.Text.ToString), "yyyyMMdd"), cmbVoucherType.Text)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            ' Both a voucher number and a parseable date are required. The queued label text runs
            ' when messages are next pumped, for example by the DoEvents in UpdateLoadPanel once
            ' pnlLoading is shown.
            If Not txtVoucherNo.Text.Trim = "" And IsDate(txtVoucherDate.Text) = True Then
                Dim del As UpdateLabelText_Delegate = AddressOf UpdateLabelText
                lblLoading.BeginInvoke(del, "Please Wait. Loading Voucher No " & txtVoucherNo.Text)
                LoadVoucher(txtVoucherNo.Text.Trim, cmbVoucherType.Text)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtVoucherDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVoucherDate.ValueChanged

        ' Every date change resets the form. FillVoucher sets the date before it clears and fills
        ' the grids, so any reset raised then comes before the voucher rows are written.
        ResetForm()

    End Sub

    ''' <summary>
    ''' A single sync window is kept per invoice form, named this form's name plus "TallySync". If
    ''' one is open it is activated; otherwise a new one is created. Its Tag carries this form's
    ''' name and its server box takes this form's Tag.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim openedForms As FormCollection = Application.OpenForms
        Dim fName As String = Me.Name & "TallySync"
        If openedForms.OfType(Of frmTallyShrink).Any Then
            If openedForms(fName) IsNot Nothing Then
                openedForms(fName).Activate()
                openedForms(fName).BringToFront()
            Else
                Dim Sync As New frmTallyShrink
                Sync.Name = fName
                Sync.Tag = Me.Name
                Sync.Text = Text
                Sync.txtServerIp.Text = Tag
                Sync.TopLevel = True
                Sync.Show()
                ' Show adds the new window to OpenForms, so it can be found by name right after.
                openedForms(Sync.Name).BringToFront()
            End If
        Else
            Dim Sync As New frmTallyShrink
            Sync.Name = fName
            Sync.Text = Text
            Sync.Tag = Me.Name
            Sync.txtServerIp.Text = Tag
            Sync.TopLevel = True
            Sync.Show()
            openedForms(fName).BringToFront()
        End If
    End Sub


    ''' <summary>
    ''' Item rows with a non-empty name are copied into a seven-column table. The "|" separators in
    ''' descriptions become line breaks, and Discount is left blank.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If GvItemDetail.Rows < 2 Then
            Exit Sub
        End If
        Dim dtItem As New DataTable
        Dim dRow As DataRow
        Dim i As Integer
        dtItem.Columns.Add("ItemName", GetType(String))
        dtItem.Columns.Add("ItemDesc", GetType(String))
        dtItem.Columns.Add("Qty", GetType(String))
        dtItem.Columns.Add("Rate", GetType(String))
        dtItem.Columns.Add("Per", GetType(String))
        dtItem.Columns.Add("Discount", GetType(String))
        dtItem.Columns.Add("Amount", GetType(String))
        With GvItemDetail

            For i = 1 To .Rows - 1
                If Not .Cell(i, 1).Text.Trim = "" Then
                    dRow = dtItem.NewRow
                    dRow.Item(0) = .Cell(i, 1).Text
                    dRow.Item(1) = .Cell(i, 2).Text.Replace("|", vbCrLf)
                    ' Quantity and unit text are joined with no space. For example, "5" and "kg"
                    ' give "5kg".
                    dRow.Item(2) = .Cell(i, 4).Text & .Cell(i, 6).Text
                    dRow.Item(3) = .Cell(i, 5).Text
                    dRow.Item(4) = .Cell(i, 6).Text
                    dRow.Item(5) = ""
                    dRow.Item(6) = .Cell(i, 7).Text
                    dtItem.Rows.Add(dRow)
                End If
            Next
        End With

    End Sub


End Class
