' Fills the invoice form's pickers and grids from the remote server and routes form-wide keys. On
' load the form opens sqlCon and lays out the item, tax and batch grids. It then fills the party,
' voucher type, sales ledger, stock item, tax/charge ledger and godown lists, each through
' ObjConMod.PullData with the form's Tag split at ':' into two arguments. A failed pull shows a
' message and disables PnlItemMain and PnlSalesFooter; the party loader also closes the form.
' ResetForm empties the grids and rebuilds the layouts that the SetGrid routines create.
Imports System.Data.Odbc
Imports Newtonsoft.Json
Imports System.Data.SQLite
Imports FlexCell

Partial Public Class FrmNewInvoice
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Routes keys by state. While PnlSave is shown, Enter or Y saves and N or Escape dismisses it.
    ''' Otherwise Enter acts as Tab, and Escape closes an open sub-grid panel before asking to exit.
    ''' Branches that leave through Exit Sub skip the Ctrl+S check at the end; branches that leave
    ''' through Exit Try still reach it.
    ''' </summary>
    Private Sub FrmNewInvoice_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If PnlSave.Visible = True Then
                If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Y Then
                    If PnlSave.Visible = True Then
                        SAveInvoiceSub()
                        Exit Sub
                    End If
                ElseIf e.KeyCode = Keys.N Or e.KeyCode = Keys.Escape Then
                    PnlSave.Visible = False
                    cmbVoucherType.Focus()
                    Exit Try
                End If
            ElseIf e.KeyCode = Keys.Enter And PnlSave.Visible = False Then
                ' The prefix test ignores case, so both GvItemDetail and gvItemDesc keep their
                ' Enter key while header fields get a Tab that moves focus onward.
                Dim ControlName As String = Me.ActiveControl.Name
                If Not ControlName.ToUpper.StartsWith("GV") Then
                    SendKeys.Send(vbTab)
                End If
            ElseIf e.KeyCode = Keys.Escape Then
                If PnlSave.Visible Then
                    PnlSave.Visible = False
                    cmbVoucherType.Focus()
                    Exit Sub
                ElseIf Me.ActiveControl.Name = gvItemDesc.Name Then
                    PnlDescription.Visible = False
                    GvItemDetail.Focus()
                    GvItemDetail.ActiveCell.SetFocus()
                    Exit Sub
                ElseIf Me.ActiveControl.Name = gvBatchDetail.Name Then
                    PnlBatchDetail.Visible = False
                    GvItemDetail.Focus()
                    GvItemDetail.ActiveCell.SetFocus()
                ElseIf MsgBox("Are you sure want to exit?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Me.Close()
                    Exit Sub
                End If
                Exit Try
            ElseIf e.KeyCode = Keys.Y Then
                If PnlSave.Visible = True Then
                    PnlSave.Visible = False
                    Call ResetForm()
                End If
            ElseIf e.KeyCode = Keys.N Then
                If PnlSave.Visible = True Then
                    PnlSave.Visible = False
                    cmbVoucherType.Focus()
                End If
            End If
        Catch ex As Exception
        End Try
        ' Ctrl+S sits outside the Try, so it runs even if a branch above threw. It asks for
        ' confirmation only when PnlSave is Enabled.
        If e.Control = True Then
            If e.KeyCode = Keys.S Then
                If PnlSave.Enabled = True Then
                    If MsgBox("Are you sure want to save?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        SAveInvoiceSub()
                    End If
                Else
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The SetGrid routines run before the loaders, so column 1 of each grid is already set up when
    ''' LoadItems, LoadTaxesAndCharges and LoadGodown bind their combo boxes. If sqlCon.Open throws,
    ''' every loader is skipped and only the message is shown.
    ''' </summary>
    Private Sub FrmNewInvoice_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            sqlCon.Open()
            pnlLoading.Visible = True
            ' The server URL label and the form size are copied into shared variables for use
            ' outside this form.
            TrustUrl = lblServerUrl.Text
            glbWidth = Me.Width
            glbHeight = Me.Height
            txtVoucherDate.Value = Date.Now

            Call LoadParty()
            Call SetGridItemDetail()
            Call SetGridTaxDetail()
            Call SetGridBatchDetail()
            Call LoadVoucherType()
            Call LoadLedger()
            Call LoadItems()
            Call LoadTaxesAndCharges()
            Call LoadGodown()

            ' In Add mode the voucher number is typed or suggested as free text. In Edit mode it
            ' becomes a fixed list, which LoadAllVoucherNumber fills with existing numbers.
            If lblInvoiceTypeAddEdit.Text = "Add" Then
                txtVoucherNo.DropDownStyle = ComboBoxStyle.Simple
            Else
                txtVoucherNo.DropDownStyle = ComboBoxStyle.DropDownList
            End If
            ' LoadVoucherType and LoadVoucherNumber decide whether the number box is enabled, so
            ' focus falls back to the reference field when it is not.
            If txtVoucherNo.Enabled = True Then txtVoucherNo.Focus() Else txtRefNo.Focus()
            pnlLoading.Visible = False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' After the grids are cleared only header rows remain, so the SetGrid calls restore the column
    ''' layout and SetGridItemDetail adds back one blank entry row.
    ''' </summary>
    Private Sub ResetForm()
        Try
            txtRefNo.Text = ""
            Call ClearGrid(GvItemDetail)
            Call ClearGrid(gvTaxDetail)
            Call ClearGrid(gvItemDesc)
            Call ClearGrid(gvBatchDetail)
            lblTotalAmount.Text = "Total : 0.00"
            ' The doubled ampersand shows as a single & in a label that treats & as a mnemonic
            ' marker.
            lblTaxes.Text = "Total Taxes && Charges : 0.00"
            lblNetAmount.Text = "Net Amount : 0.00"
            txtNarration.Text = ""
            Call SetGridItemDetail()
            Call SetGridTaxDetail()
            Call SetGridBatchDetail()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The loop bound is read once and row 1 is deleted on each pass. With 5 rows it removes row 1
    ''' four times and leaves only the header row 0.
    ''' </summary>
    Private Sub ClearGrid(ByRef Gv As Grid)
        Try
            For i As Integer = 1 To Gv.Rows - 1
                Gv.RemoveItem(1)
            Next
        Catch ex As Exception

        End Try
    End Sub


    Private Sub LoadVoucherType()
        Try
            Dim VchType As New DataTable
            ' Only voucher types under the Sales parent are pulled. The name becomes the combo's
            ' display text and the numbering method becomes its value.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(Me.Text), "VoucherType", Me.Tag.ToString.Split(":")(0), "$Name,$NumberingMethod,$Parent", "$Parent='Sales'", VchType, StrOut, "", "", CInt(Me.Tag.ToString.Split(":")(1)), "") = False Then
                MsgBox("Please Check Tally Server")
                PnlItemMain.Enabled = False
                PnlSalesFooter.Enabled = False
                Exit Sub
            End If
            cmbVoucherType.DataSource = VchType
            cmbVoucherType.DisplayMember = "$Name"
            cmbVoucherType.ValueMember = "$NumberingMethod"

            Try
                ' The last used sales voucher type is read from a registry value named after
                ' lblAccID's text. If the key or value is missing, the exception is ignored and
                ' the combo keeps its current selection.
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(_RegPath, True)
                cmbVoucherType.Text = regKey.GetValue(lblAccID.Text & "salesvouchertype")
                regKey.Close()
            Catch ex As Exception

            End Try

            ' The numbering method is read from the selected voucher type row, falling back to the
            ' first row. An empty list throws here, and the exception
            ' is swallowed.
            Dim SelRow As DataRow = VchType.Rows(Math.Max(cmbVoucherType.SelectedIndex, 0))
            ' With automatic numbering, Add mode proposes the next number and Edit mode leaves the
            ' box open. Any other numbering method lets the user type the number.
            If SelRow.Item("$NumberingMethod").ToString.ToUpper = "AUTOMATIC" Then
                If lblInvoiceTypeAddEdit.Text = "Edit" Then
                    txtVoucherNo.Enabled = True
                Else
                    Call LoadVoucherNumber(SelRow.Item("$Name").ToString)
                End If
            Else
                txtVoucherNo.Enabled = True
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub LoadItems()
        Try
            DtItems.Clear()
            ' DtItems is form-level and reused, unlike the local tables in LoadParty and
            ' LoadLedger, so it is cleared before the pull. Each row carries price, VAT, closing
            ' balance and batch-flag fields along with the name.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(Me.Text), "StockItem", Me.Tag.ToString.Split(":")(0), "$Name,$BaseUnits,$VatBaseUnit,$RateofVAT,$_LastSalePrice,$VATApplicable,$ClosingBalance,$IsBatchWiseOn", "", DtItems, StrOut, "", "", CInt(Me.Tag.ToString.Split(":")(1)), "") = False Then
                MsgBox("Please Check Tally Server")
                PnlItemMain.Enabled = False
                PnlSalesFooter.Enabled = False
                Exit Sub
            End If
            GvItemDetail.ComboBox(1).DataSource = DtItems
            GvItemDetail.ComboBox(1).DisplayMember = "$Name"
            GvItemDetail.ComboBox(1).ValueMember = "$Name"
        Catch ex As Exception

        End Try
    End Sub
    Private Sub LoadTaxesAndCharges()
        Try
            DtTaxes.Clear()
            ' The group name in the filter is written with &amp; for its ampersand. Expense groups
            ' are matched by substring, and the list is ordered by name.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(Me.Text), "Ledger", Me.Tag.ToString.Split(":")(0), "$Name,$Parent,$RateofTaxCalculation", "($Parent='Duties &amp; Taxes' or $Parent like '%Expense%') order by $Name", DtTaxes, StrOut, "", "", CInt(Me.Tag.ToString.Split(":")(1)), "") = False Then
                MsgBox("Please Check Tally Server")
                PnlItemMain.Enabled = False
                PnlSalesFooter.Enabled = False
                Exit Sub
            End If
            gvTaxDetail.ComboBox(1).DataSource = DtTaxes
            gvTaxDetail.ComboBox(1).DisplayMember = "$Name"
            gvTaxDetail.ComboBox(1).ValueMember = "$Name"
        Catch ex As Exception

        End Try
    End Sub
    Private Sub LoadParty()
        Try
            Dim DtCreditor As New DataTable
            ' Creditors and debtors are both offered as parties. This is the only loader that also
            ' closes the form when its pull fails.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(Me.Text), "Ledger", Me.Tag.ToString.Split(":")(0), "$Name,$Parent", "($Parent='Sundry Creditors' or $Parent='Sundry Debtors')", DtCreditor, StrOut, "", "", CInt(Me.Tag.ToString.Split(":")(1)), "") = False Then
                MsgBox("Please Check Tally Server")
                PnlItemMain.Enabled = False
                PnlSalesFooter.Enabled = False
                Me.Close()
                Exit Sub
            End If
            CmbPartyName.DataSource = DtCreditor
            CmbPartyName.DisplayMember = "$Name"
            CmbPartyName.ValueMember = "$Name"

        Catch ex As Exception

        End Try
    End Sub
    Private Sub LoadLedger()
        Try
            Dim DtLedger As New DataTable
            ' Only ledgers under Sales Accounts are listed.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(Me.Text), "Ledger", Me.Tag.ToString.Split(":")(0), "$Name,$Parent", "($Parent='Sales Accounts')", DtLedger, StrOut, "", "", CInt(Me.Tag.ToString.Split(":")(1)), "") = False Then
                MsgBox("Please Check Tally Server")
                PnlItemMain.Enabled = False
                PnlSalesFooter.Enabled = False
                Exit Sub
            End If
            CmbLedgerName.DataSource = DtLedger
            CmbLedgerName.DisplayMember = "$Name"
            CmbLedgerName.ValueMember = "$Name"
        Catch ex As Exception

        End Try
    End Sub
    Private Sub LoadGodown()
        Try
            DtGodown.Clear()
            ' Godown names feed the combo in column 1 of the batch grid.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(Me.Text), "Godown", Me.Tag.ToString.Split(":")(0), "$Name", "", DtGodown, StrOut, "", "", CInt(Me.Tag.ToString.Split(":")(1)), "") = False Then
                MsgBox("Please Check Tally Server")
                PnlItemMain.Enabled = False
                PnlSalesFooter.Enabled = False
                Exit Sub
            End If
            gvBatchDetail.ComboBox(1).DataSource = DtGodown
            gvBatchDetail.ComboBox(1).DisplayMember = "$Name"
            gvBatchDetail.ComboBox(1).ValueMember = "$Name"
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' With empty text, the description panel opens with one blank row and its Tag records the item
    ''' grid column that opened it. Otherwise the text is split on '|', one piece per row:
    ''' 'red|large' gives two rows and the label '2 Items'. The panel is made visible only in the
    ''' empty case.
    ''' </summary>
    Private Sub LoadDesc(ByVal ItemDesc As String)
        Try
            If ItemDesc.Trim = "" Then
                PnlDescription.Visible = True
                PnlDescription.Tag = GvItemDetail.ActiveCell.Col
                gvItemDesc.Rows = 2
                gvItemDesc.Cols = 2
                gvItemDesc.Cell(1, 1).Text = ""
                gvItemDesc.Cell(1, 2).Text = ""
                gvItemDesc.Cell(1, 3).Text = ""
                gvItemDesc.Cell(1, 4).Text = ""
                gvItemDesc.Cell(1, 5).Text = ""
            Else
                Dim ewq As String() = ItemDesc.Split("|")
                Dim Count As Integer = 0
                With gvItemDesc
                    .Rows = ewq.Length + 1
                    .Cols = 2
                    For i As Integer = 0 To ewq.Length - 1
                        .Cell(i + 1, 1).Text = ewq(i).ToString
                        Count = Count + 1
                    Next
                    lblDescCount.Text = Count & " Items"
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' With empty text, the batch panel opens with one row that holds the given rate and unit and
    ''' an amount of 0.00, and its Tag records the active item column. Otherwise each '|'-separated
    ''' record is split on ',' into six fields for columns 1 to 6. For example,
    ''' 'a,b,c,d,e,f|g,h,i,j,k,l' fills two rows. A record with fewer than six fields throws, and
    ''' the records after it are not written.
    ''' </summary>
    Private Sub LoadBatch(ByVal ItemDesc As String, ByVal Rate As String, ByVal Unit As String)
        Try
            If ItemDesc.Trim = "" Then
                PnlBatchDetail.Visible = True
                PnlBatchDetail.Tag = GvItemDetail.ActiveCell.Col
                gvBatchDetail.Rows = 2
                gvBatchDetail.Cell(1, 1).Text = ""
                gvBatchDetail.Cell(1, 2).Text = ""
                gvBatchDetail.Cell(1, 3).Text = ""
                gvBatchDetail.Cell(1, 4).Text = Rate
                gvBatchDetail.Cell(1, 5).Text = Unit
                gvBatchDetail.Cell(1, 6).Text = "0.00"
            Else
                Dim ewq As String() = ItemDesc.Split("|")
                Dim Count As Integer = 0
                With gvBatchDetail
                    .Rows = ewq.Length + 1
                    For i As Integer = 0 To ewq.Length - 1
                        Dim wqe As String = ewq(i).ToString
                        Dim wqw As String() = wqe.Split(",")
                        .Cell(i + 1, 1).Text = wqw(0).ToString
                        .Cell(i + 1, 2).Text = wqw(1).ToString
                        .Cell(i + 1, 3).Text = wqw(2).ToString
                        .Cell(i + 1, 4).Text = wqw(3).ToString
                        .Cell(i + 1, 5).Text = wqw(4).ToString
                        .Cell(i + 1, 6).Text = wqw(5).ToString
                    Next
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fetches only the newest voucher of the type (Top 1 by MasterID descending) and proposes the
    ''' next number. If no voucher exists, Rows(0) throws and the box is left as it was.
    ''' </summary>
    Private Sub LoadVoucherNumber(ByVal VoucherType As String)
        Try
            Dim VchNo As New DataTable
            If ObjConMod.PullData(ObjConMod.ConverToEncode(Me.Text), "RTSAllVouchers", Me.Tag.ToString.Split(":")(0), "$VoucherNumber", "$VoucherTypeName='" & VoucherType & "' order by $MasterID desc", VchNo, StrOut, "", "", CInt(Me.Tag.ToString.Split(":")(1)), "Top 1") = False Then
                MsgBox("Please Check Tally Server")
                PnlItemMain.Enabled = False
                PnlSalesFooter.Enabled = False
                Exit Sub
            End If
            If lblInvoiceTypeAddEdit.Text = "Add" Then
                If IsNumeric(VchNo.Rows(0).Item("$VoucherNumber").ToString) = True Then
                    ' A purely numeric last number such as 41 becomes 42.
                    txtVoucherNo.Text = CInt(VchNo.Rows(0).Item("$VoucherNumber").ToString) + 1
                Else
                    ' A number like INV/23/41 splits into three parts, keeps everything before the
                    ' last part and increments the last, giving INV/23/42. A number with a single
                    ' slash, such as A/5, leaves the text unchanged but enables the box for manual
                    ' entry.
                    Dim Wds() As String = VchNo.Rows(0).Item("$VoucherNumber").ToString.Split("/")
                    txtVoucherNo.Enabled = True
                    If Wds.Length > 2 Then

                        Dim p As Integer = 0
                        txtVoucherNo.Text = ""
                        For p = 0 To Wds.Length - 2
                            txtVoucherNo.Text = txtVoucherNo.Text & Wds(p) & "/"
                        Next
                        ' After the For loop, p equals Wds.Length - 1, so it indexes the last
                        ' part. The addition binds tighter than &, so the incremented number is
                        ' appended.
                        txtVoucherNo.Text = txtVoucherNo.Text & CInt(Wds(p)) + 1
                    End If
                End If
            End If
            txtVoucherNo.Focus()
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Lists every number of the given type on the given date, newest MasterID first, as
    ''' txtVoucherNo's choices, then sends F4 to open the drop-down. The label update is queued
    ''' through BeginInvoke. The Finally block hides the loading panel even when Exit Sub leaves
    ''' early.
    ''' </summary>
    Private Sub LoadAllVoucherNumber(ByVal VoucherDate As String, ByVal VoucherType As String)
        pnlLoading.Visible = True
        lblLoading.BeginInvoke(New UpdateLabelText_Delegate(AddressOf UpdateLabelText), "Please Wait. Loading Voucher Nos...")
        Try
            Dim VchNo As New DataTable

            If ObjConMod.PullData(ObjConMod.ConverToEncode(MyBase.Text), "RTSAllVouchers", Me.Tag.ToString.Split(":")(0), "$VoucherNumber,$Date", "$VoucherTypeName='" & VoucherType & "' and $Date=$$date:'" & VoucherDate & "' order by $MasterID desc", VchNo, StrOut, "", "", CInt(Me.Tag.ToString.Split(":")(1)), "") = False Then
                MsgBox("Please Check Tally Server")
                PnlItemMain.Enabled = False
                PnlSalesFooter.Enabled = False
                Exit Sub
            End If
            txtVoucherNo.DataSource = VchNo
            txtVoucherNo.DisplayMember = "$VoucherNumber"
            txtVoucherNo.ValueMember = "$VoucherNumber"
            txtVoucherNo.Focus()
            SendKeys.Send("{F4}")
        Catch ex As Exception
        Finally
            pnlLoading.Visible = False
        End Try
    End Sub
    ''' <summary>
    ''' Column widths are percentages of the grid width. For a width of 1000, item gets 480,
    ''' quantity 140, rate 120, per 100 and amount 140, while columns 0, 2 and 3 are hidden at width
    ''' 0.
    ''' </summary>
    Private Sub SetGridItemDetail()
        Try
            Dim InitialWidth As Integer = Me.Width
            'GvItemDetail
            With GvItemDetail
                ' A grid left with only its header gets one blank row, so there is always an entry
                ' line.
                If .Rows = 1 Then
                    .Rows = 2
                End If
                .DefaultRowHeight = 25
                InitialWidth = .Width
                'Hide Index Column(Column 0)
                .Column(0).Width = 0
                .Cell(0, 1).Text = "Item Name"
                .Column(1).Width = 48 * InitialWidth / 100
                .Column(1).CellType = CellTypeEnum.ComboBox
                .Column(2).Width = 0
                .Column(3).Width = 0
                .Column(4).Width = 14 * InitialWidth / 100
                .Cell(0, 4).Text = "Quantity"
                .Column(4).Alignment = AlignmentEnum.CenterRight
                .Column(5).Width = 12 * InitialWidth / 100
                .Cell(0, 5).Text = "Rate"
                .Column(5).Alignment = AlignmentEnum.CenterRight
                .Column(6).Width = 10 * InitialWidth / 100
                ' Per and Amount are locked, so the user edits only item, quantity and rate.
                .Column(6).Locked = True
                .Cell(0, 6).Text = "Per"
                .Column(7).Width = 14 * InitialWidth / 100
                .Cell(0, 7).Text = "Amount"
                .Column(7).Locked = True
                .Column(7).Alignment = AlignmentEnum.CenterRight

                .Cell(0, 1).Alignment = AlignmentEnum.CenterLeft
                .Cell(0, 4).Alignment = AlignmentEnum.CenterLeft
                .Cell(0, 5).Alignment = AlignmentEnum.CenterLeft
                .Cell(0, 6).Alignment = AlignmentEnum.CenterLeft
                .Cell(0, 7).Alignment = AlignmentEnum.CenterLeft

                .Cell(0, 1).FontBold = True
                .Cell(0, 4).FontBold = True
                .Cell(0, 5).FontBold = True
                .Cell(0, 6).FontBold = True
                .Cell(0, 7).FontBold = True
                ' In Edit mode every column is locked, so existing lines can be viewed but not
                ' typed over.
                If lblInvoiceTypeAddEdit.Text = "Edit" Then
                    For i As Integer = 0 To .Cols - 1
                        .Column(i).Locked = True
                    Next
                End If
            End With

            With gvItemDesc
                InitialWidth = .Width
                .Column(0).Width = 0
                .Cell(0, 1).Text = "Item Description"
                ' The description grid gives nearly its full width to the single text column,
                ' since column 0 is hidden.
                .Column(1).Width = 98 * InitialWidth / 100
                .Cell(0, 1).Alignment = AlignmentEnum.CenterLeft
            End With
        Catch ex As Exception

        End Try
    End Sub

End Class
