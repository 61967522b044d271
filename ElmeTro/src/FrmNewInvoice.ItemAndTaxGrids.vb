' Sets up and drives three FlexCell grids on the invoice form: item lines, duties and taxes, and
' batch allocation, plus a free-text description grid for the current item. The SetGrid methods
' size the columns as percentages of grid width and lock every column in Edit mode, and the Resize
' handler reruns them. Key and cell events move the user through item rows, then tax rows, then
' the narration box. They look up typed names by prefix in DtItems and DtTaxes, compute line and
' tax amounts, and call UpdateTotal. UpdateTotal reads the numbers back out of lblTotalAmount and
' lblTaxes to refresh lblNetAmount, so those labels must keep their "prefix : number" form.
Partial Public Class FrmNewInvoice
    Inherits System.Windows.Forms.Form

    Private Sub SetGridTaxDetail()
        Try
            Dim GridSize As Integer
            Dim Cnt As Integer
            GridSize = Me.Width
            With gvTaxDetail

                ' Row 0 is the header, so a grid with one row is given a single empty data row to
                ' type into.
                If .Rows = 1 Then .Rows = 2
                .DefaultRowHeight = 25

                GridSize = .Width

                ' Column 0 is hidden with zero width; the visible columns take 50 + 24 + 24 = 98%
                ' of the grid, e.g. a 600-pixel grid gives 300, 144 and 144.
                .Column(0).Width = 0
                .Cell(0, 1).Text = "Duties & Taxes,Charges,Expences etc."
                .Column(1).Width = 50 * GridSize / 100
                .Column(1).CellType = FlexCell.CellTypeEnum.ComboBox

                .Column(2).Width = 24 * GridSize / 100
                .Cell(0, 2).Text = "Rate (%)"
                .Column(2).Alignment = 14

                .Column(3).Width = 24 * GridSize / 100
                .Cell(0, 3).Text = "Amount"
                .Column(3).Alignment = 14


                .Cell(0, 1).Alignment = 10
                .Cell(0, 2).Alignment = 10
                .Cell(0, 3).Alignment = 10

                .Cell(0, 1).FontBold = True
                .Cell(0, 2).FontBold = True
                .Cell(0, 3).FontBold = True

                ' In Edit mode every column, including the hidden one, is locked, so existing tax
                ' rows cannot be changed.
                If lblInvoiceTypeAddEdit.Text = "Edit" Then
                    For Cnt = 0 To .Cols - 1
                        .Column(Cnt).Locked = True
                    Next
                End If

            End With
        Catch ex As Exception
        End Try
    End Sub
    Private Sub SetGridBatchDetail()
        Try
            Dim GridSize As Integer
            Dim Cnt As Integer
            GridSize = Me.Width
            With gvBatchDetail

                If .Rows = 1 Then .Rows = 2
                .DefaultRowHeight = 25
                ' The grid is sized to 80% of the form before its columns are measured, e.g. a
                ' 1000-pixel form gives an 800-pixel grid, 240 for godown, 160 for batch and 80
                ' for each of the four narrow columns.
                .Width = Me.Width * 80 / 100
                .Left = 10
                GridSize = .Width

                .Column(0).Width = 0
                .Cell(0, 1).Text = "Godown Name"
                .Column(1).Width = 30 * GridSize / 100
                .Column(1).CellType = FlexCell.CellTypeEnum.ComboBox

                .Column(2).Width = 20 * GridSize / 100
                .Cell(0, 2).Text = "Batch / Lot No."
                .Column(2).Alignment = 14


                .Column(3).Width = 10 * GridSize / 100
                .Cell(0, 3).Text = "Quantity"
                .Column(3).Alignment = 14

                .Column(4).Width = 10 * GridSize / 100
                .Cell(0, 4).Text = "Rate"
                ' Rate, Per and Amount are locked even in Add mode, so only godown, batch and
                ' quantity are typed.
                .Column(4).Locked = True
                .Column(4).Alignment = 14


                .Column(5).Width = 10 * GridSize / 100
                .Cell(0, 5).Text = "Per"
                .Column(5).Locked = True
                .Column(5).Alignment = 6

                .Column(6).Width = 10 * GridSize / 100
                .Cell(0, 6).Text = "Amount"
                .Column(6).Locked = True
                .Column(6).Alignment = 14

                .Cell(0, 1).Alignment = 10
                .Cell(0, 2).Alignment = 10
                .Cell(0, 3).Alignment = 10
                .Cell(0, 4).Alignment = 10
                .Cell(0, 5).Alignment = 10
                .Cell(0, 6).Alignment = 10

                .Cell(0, 1).FontBold = True
                .Cell(0, 2).FontBold = True
                .Cell(0, 3).FontBold = True
                .Cell(0, 4).FontBold = True
                .Cell(0, 5).FontBold = True
                .Cell(0, 6).FontBold = True

                If lblInvoiceTypeAddEdit.Text = "Edit" Then
                    For Cnt = 0 To .Cols - 1
                        .Column(Cnt).Locked = True
                    Next
                End If

            End With
        Catch ex As Exception
        End Try
    End Sub

    Private Sub FrmNewInvoice_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' Column widths are stored as absolute pixels, so all three grids are recomputed from
            ' the new form width on every resize.
            SetGridItemDetail()
            SetGridTaxDetail()
            SetGridBatchDetail()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub GvItemDetail_DoubleClick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles GvItemDetail.DoubleClick
        gvItemNameEnterEvent()
    End Sub
    Private Sub GvItemDetail_KeyDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GvItemDetail.KeyDown
        ' Key codes 13 and 9 are Enter and Tab; both commit the item cell the same way a
        ' double-click does.
        If e.KeyCode = 13 Or e.KeyCode = 9 Then
            gvItemNameEnterEvent()
        End If
    End Sub
    ''' <summary>
    ''' Sums column ColNo over the data rows whose column 1 (the name) is not blank. It writes the
    ''' sum to lblTotal with the prefix, then rebuilds the net amount from the text after the colon
    ''' in lblTotalAmount and lblTaxes. Example: "Total : 150.50" plus "Total Taxes &amp;&amp;
    ''' Charges : 27.09" gives "Net Amount : 177.59". If either label has no colon, Split(":")(1)
    ''' throws and the net amount is left unchanged, although lblTotal has already been written.
    ''' </summary>
    Private Sub UpdateTotal(ByRef lblTotal As Object, ByRef Gv As FlexCell.Grid, ByVal ColNo As Integer, Optional ByVal PrefixTxt As String = "")
        Try

            Dim Total As Double = 0
            Dim RowCounter As Integer
            With Gv

                For RowCounter = 1 To .Rows - 1
                    ' Rows with an amount but no name are skipped, so a cleared line no longer
                    ' counts.
                    If .Cell(RowCounter, 1).Text.Trim <> "" Then
                        Total = Total + Val(.Cell(RowCounter, ColNo).Text)
                    End If
                Next
                ' The doubled ampersand in the prefixes shows as a single "&" in a label that uses
                ' mnemonics.
                lblTotal.Text = PrefixTxt & Format(Val(Total), "0.00")

                lblNetAmount.Text = "Net Amount : " & Format(Val(lblTotalAmount.Text.Split(":")(1).Trim) + Val(lblTaxes.Text.Split(":")(1).Trim), "0.00")
            End With
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Makes a value safe as a literal inside a DataTable.Select Like pattern. The wildcard and
    ''' bracket characters are wrapped in brackets, and single quotes are doubled so they cannot end
    ''' the quoted string. Example: "50% O'Neil" becomes "50[%] O''Neil", and callers add a trailing
    ''' % for a prefix match.
    ''' </summary>
    Private Function EscapeLikeValue(ByVal Value As String) As String
        Dim Result As New System.Text.StringBuilder
        For Each Ch As Char In Value
            Select Case Ch
                Case "["c, "]"c, "*"c, "%"c
                    Result.Append("[").Append(Ch).Append("]")
                Case "'"c
                    Result.Append("''")
                Case Else
                    Result.Append(Ch)
            End Select
        Next
        Return Result.ToString
    End Function
    Private Sub cmbVoucherType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbVoucherType.SelectedIndexChanged
        Try
            LoadVoucherNumber(cmbVoucherType.Text)

        Catch ex As Exception

        End Try
    End Sub
    Private Sub CmbPartyName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbPartyName.Leave
        Try
            Dim Index As Integer
            ' FindString matches the first item that starts with the typed text, ignoring case.
            ' Partial text is completed to that item when the box is left, and text with no match
            ' is left as typed.
            Index = CmbPartyName.FindString(CmbPartyName.Text)
            If Index > -1 Then CmbPartyName.SelectedIndex = Index
        Catch ex As Exception
        End Try
    End Sub
    Private Sub CmbPartyName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbPartyName.SelectedIndexChanged

    End Sub

    Private Sub CmbLedgerName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CmbLedgerName.KeyDown
        Try
            ' Enter in the ledger box jumps to the first item row and queues F2 and F4. SendKeys
            ' posts them asynchronously, so they reach the grid after focus has moved.
            If e.KeyCode = 13 Then
                GvItemDetail.Focus()
                GvItemDetail.Cell(1, 0).SetFocus()
                SendKeys.Send("{F2}")

                SendKeys.Send("{F4}")

            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub gvTaxDetail_CellChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.CellChangeEventArgs) Handles gvTaxDetail.CellChange
        Try
            ' Blanking a ledger name also clears that row's rate and amount, so the row drops out
            ' of the tax total.
            If gvTaxDetail.ActiveCell.Col = 1 Then
                If gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 1).Text.Trim = "" Then
                    gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 2).Text = ""
                    gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 3).Text = ""
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub gvTaxDetail_KeyDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gvTaxDetail.KeyDown
        Try
            If e.KeyCode = 13 Or e.KeyCode = 9 Then
                ' Enter or Tab on an empty ledger cell in the last row ends tax entry and moves to
                ' the narration box.
                If gvTaxDetail.ActiveCell.Col = 1 And gvTaxDetail.ActiveCell.Row = gvTaxDetail.Rows - 1 And gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 1).Text.Trim = "" Then
                    txtNarration.Focus()
                    Exit Sub
                End If
                If gvTaxDetail.ActiveCell.Col = 1 Then SendKeys.Send("{F4}")
                Dim DtRows() As DataRow

                If gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 1).Text <> "" Then
                    ' A numeric amount in column 3 commits the row. A new row is added only when
                    ' the user is on the last row, and focus moves to the next row's ledger cell
                    ' before the total is refreshed.
                    If gvTaxDetail.ActiveCell.Col = 3 Then
                        If IsNumeric(gvTaxDetail.ActiveCell.Text) Then
                            If gvTaxDetail.ActiveCell.Row = gvTaxDetail.Rows - 1 Then
                                gvTaxDetail.Rows += 1
                            End If
                            gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row + 1, 1).SetFocus()
                            SendKeys.Send("{F4}")
                            UpdateTotal(lblTaxes, gvTaxDetail, 3, "Total Taxes && Charges : ")
                        End If
                    Else
                        ' Ledger lookup runs only in Add mode. The first DtTaxes row whose name
                        ' starts with the typed text wins, e.g. typing "CG" picks the first ledger
                        ' beginning with "CG". Its full name replaces the text and its rate fills
                        ' column 2.
                        If lblInvoiceTypeAddEdit.Text = "Add" Then
                            If gvTaxDetail.ActiveCell.Col = 1 And gvTaxDetail.ActiveCell.Text.Trim <> "" Then
                                DtRows = DtTaxes.Select("$Name  Like '" & EscapeLikeValue(gvTaxDetail.ActiveCell.Text) & "%'")
                                If DtRows.Length > 0 Then
                                    Dim IdxMatchItm As Integer
                                    IdxMatchItm = gvTaxDetail.ComboBox(1).FindItem(DtRows(0)("$Name").ToString, 0, False)
                                    If IdxMatchItm > -1 Then gvTaxDetail.ComboBox(1).SelectedIndex = IdxMatchItm
                                    gvTaxDetail.ActiveCell.Text = DtRows(0)("$Name").ToString
                                    gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 2).Text = DtRows(0)("$RateofTaxCalculation").ToString
                                Else
                                    MsgBox("Invalid ledger, please select another.")
                                    gvTaxDetail.ActiveCell.Text = ""
                                    gvTaxDetail.ActiveCell.SetFocus()
                                    SendKeys.Send("{F2}")
                                    SendKeys.Send("{F4}")
                                End If
                            End If
                        End If

                        ' The amount is not recomputed here; RowColChange derives it from the rate
                        ' when the user moves into column 2 or 3.
                        UpdateTotal(lblTaxes, gvTaxDetail, 3, "Total Taxes && Charges : ")
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub gvItemNameEnterEvent()
        Try
            ' An empty name in the last item row, once at least one item row exists above it (Rows
            ' > 2), hands focus to the first tax row.
            If GvItemDetail.ActiveCell.Col = 1 And GvItemDetail.ActiveCell.Text.Trim = "" Then
                If GvItemDetail.ActiveCell.Row = GvItemDetail.Rows - 1 And GvItemDetail.Rows > 2 Then
                    gvTaxDetail.Focus()
                    gvTaxDetail.Cell(1, 1).SetFocus()
                    Exit Sub
                End If
            End If
            Dim DtRows() As DataRow
            If GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 1).Text <> "" Then
                ' Column 5 is the price. Column 7 becomes quantity (column 4) times price only
                ' when the quantity is non-zero, e.g. 3 × 120.5 gives "361.50". The price itself
                ' is reformatted to two decimals.
                If GvItemDetail.ActiveCell.Col = 5 Then
                    If IsNumeric(GvItemDetail.ActiveCell.Text) Then
                        If Val(GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 4).Text) <> 0 Then
                            GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 7).Text = Format(Val(GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 4).Text) * Val(GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 5).Text), "0.00")
                        End If
                        GvItemDetail.ActiveCell.Text = Format(Val(GvItemDetail.ActiveCell.Text), "0.00")
                    End If
                    ' As with taxes, a row is appended only from the last row, then focus goes to
                    ' column 0 of the next row.
                    If GvItemDetail.ActiveCell.Row = GvItemDetail.Rows - 1 Then
                        GvItemDetail.Rows += 1
                    End If
                    GvItemDetail.Cell(GvItemDetail.ActiveCell.Row + 1, 0).SetFocus()
                    SendKeys.Send("{F4}")

                    UpdateTotal(lblTotalAmount, GvItemDetail, 7, "Total : ")
                    Exit Sub
                End If
                ' Quantity uses the same product as price but keeps focus on the current row.
                If GvItemDetail.ActiveCell.Col = 4 Then
                    If IsNumeric(GvItemDetail.ActiveCell.Text) Then
                        If Val(GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 4).Text) <> 0 Then
                            GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 7).Text = Format(Val(GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 4).Text) * Val(GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 5).Text), "0.00")
                        End If

                        GvItemDetail.ActiveCell.Text = Format(Val(GvItemDetail.ActiveCell.Text), "0.00")
                    End If
                    UpdateTotal(lblTotalAmount, GvItemDetail, 7, "Total : ")
                    Exit Sub
                End If

                ' Item lookup takes the first DtItems row whose name starts with the typed text.
                ' Column 6 gets its base units, and column 5 gets the part of the last sale price
                ' before any "/", e.g. "120.5/Nos" gives "120.50".
                If GvItemDetail.ActiveCell.Col = 1 And GvItemDetail.ActiveCell.Text.Trim <> "" Then
                    DtRows = DtItems.Select("$Name  Like '" & EscapeLikeValue(GvItemDetail.ActiveCell.Text) & "%'")
                    If DtRows.Length > 0 Then
                        GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 6).Text = DtRows(0)("$BaseUnits").ToString
                        GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 5).Text = Format(Val(DtRows(0)("$_LastSalePrice").ToString.Split("/")(0)), "0.00")


                        ' After a match, the description panel opens with focus on its last row,
                        ' ready for new description lines.
                        LoadDesc(GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 2).Text)
                        PnlDescription.Visible = True
                        gvItemDesc.Cell(0, 1).Text = "Item Description"
                        gvItemDesc.Focus()
                        gvItemDesc.Cell(gvItemDesc.Rows() - 1, 1).SetFocus()
                    Else
                        MsgBox("Invalid item, please select another.")
                        GvItemDetail.ActiveCell.Text = ""
                        GvItemDetail.ActiveCell.SetFocus()
                        SendKeys.Send("{F2}")
                        SendKeys.Send("{F4}")
                    End If
                    UpdateTotal(lblTotalAmount, GvItemDetail, 7, "Total : ")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub gvTaxDetail_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles gvTaxDetail.KeyPress
        Try
            ' Rate and amount cells accept only digits, the decimal point and backspace (character
            ' 8).
            If gvTaxDetail.ActiveCell.Col = 2 Or gvTaxDetail.ActiveCell.Col = 3 Then
                If IsNumeric(e.KeyChar) Or e.KeyChar = "." Or e.KeyChar = ChrW(8) Then
                Else
                    e.Handled = True
                End If
                ' A second point is refused: text that already holds a point splits into at least
                ' two parts, e.g. "12.5" gives "12" and "5".
                If e.KeyChar = "." Then
                    Dim Array() As String
                    Array = gvTaxDetail.ActiveCell.Text.Split(".")
                    If Array.Length >= 2 Then e.Handled = True
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub gvTaxDetail_LeaveCell(ByVal Sender As Object, ByVal e As FlexCell.Grid.LeaveCellEventArgs) Handles gvTaxDetail.LeaveCell
        ' Undoes the green bold highlight that RowColChange puts on the active cell.
        gvTaxDetail.Cell(e.Row, e.Col).BackColor = Color.White
        gvTaxDetail.Cell(e.Row, e.Col).FontBold = False
    End Sub
    Private Sub gvTaxDetail_RowColChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.RowColChangeEventArgs) Handles gvTaxDetail.RowColChange
        Try
            ' Comparing names means the automatic keystrokes and recalculation run only while the
            ' tax grid itself has focus, not when code moves its cursor from elsewhere.
            If Me.ActiveControl.Name = gvTaxDetail.Name Then
                If gvTaxDetail.ActiveCell.Col = 1 Then
                    SendKeys.Send("{F2}")
                    SendKeys.Send("{F4}")
                ElseIf gvTaxDetail.ActiveCell.Col = 2 Or gvTaxDetail.ActiveCell.Col = 3 Then
                    ' Rate or amount cannot be entered before a ledger: focus goes back to column
                    ' 1 and Exit Sub also skips the highlight below.
                    If gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 1).Text = "" Then
                        gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 1).SetFocus()
                        SendKeys.Send("{F2}")
                        SendKeys.Send("{F4}")
                        Exit Sub
                    End If
                    gvTaxDetail.ActiveCell.SetFocus()
                    gvTaxDetail.SelectionStart = 0
                    gvTaxDetail.SelectionLength = gvTaxDetail.ActiveCell.Text.Length
                    ' A positive rate sets the amount to that percentage of the item total, e.g.
                    ' 18% of "Total : 150.50" gives "27.09". With a zero rate, a typed amount is
                    ' kept.
                    If Val(gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 2).Text) > 0 Then
                        gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 3).Text = Format(Val(gvTaxDetail.Cell(gvTaxDetail.ActiveCell.Row, 2).Text) * Val(lblTotalAmount.Text.Split(":")(1).Trim) / 100, "0.00")
                    End If
                    UpdateTotal(lblTaxes, gvTaxDetail, 3, "Taxes && Charges : ")
                End If
            End If

            ' Paired with LeaveCell, which resets these, so only the current cell stays
            ' highlighted.
            gvTaxDetail.ActiveCell.BackColor = Color.LightGreen
            gvTaxDetail.ActiveCell.FontBold = True
        Catch ex As Exception
        End Try
    End Sub
    Private Sub gvItemDesc_CellChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.CellChangeEventArgs) Handles gvItemDesc.CellChange
        Try
            ' Typing in the last description row appends a fresh row. lblDescCount shows the row
            ' count before the append, which is the number of data rows filled so far.
            If gvItemDesc.ActiveCell.Text.Trim <> "" Then
                If gvItemDesc.ActiveCell.Row = gvItemDesc.Rows - 1 Then
                    lblDescCount.Text = gvItemDesc.Rows - 1
                    gvItemDesc.Rows += 1
                    gvItemDesc.Cell(gvItemDesc.ActiveCell.Row, 1).SetFocus()
                End If
            Else
                ' Clearing a line, with at least two rows besides the header, rebuilds the
                ' description. Non-blank rows whose fore colour name is LightGreen or "0" are
                ' joined, each followed by "|", e.g. "Red|Large|".
                If gvItemDesc.Rows > 2 Then

                    Dim DescriptionX As String = ""
                    Dim RowCnt As Integer
                    For RowCnt = 1 To gvItemDesc.Rows - 1
                        If gvItemDesc.Cell(RowCnt, 1).Text.Trim <> "" Then
                            If gvItemDesc.Cell(RowCnt, 1).ForeColor.Name = Color.LightGreen.Name Or gvItemDesc.Cell(RowCnt, 1).ForeColor.Name = "0" Then
                                DescriptionX = DescriptionX & gvItemDesc.Cell(RowCnt, 1).Text & "|"
                            End If
                        End If
                    Next
                    ' The joined text is stored in column 2 of the item grid's active row.
                    GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 2).Text = DescriptionX
                End If


            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
