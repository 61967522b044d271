' Reads unimported rows from the Purchase, Payment and Receipt sheets of a chosen Excel workbook
' over OLE DB and posts each voucher through ObjConMod's Post methods, using the address built
' from txtIpAdd and txtPort. Each voucher whose post returns True gets Imported='Y' written back
' to the sheet, so a later run skips it. Purchase rows are grouped by VchNo into one multi-item
' voucher, while payment and receipt rows are posted one per row. The rest of the partial class
' stores voucher look-back days in the registry per user ID, shows and saves a proof image for a
' selected inbox voucher, and opens one invoice-edit window per user ID.
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.Win32

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form


#Region "Import"
    ''' <summary>
    ''' Rows arrive sorted by VchNo, so all lines of one voucher are adjacent. A voucher is posted
    ''' only when the first row of the next voucher arrives, and the last one after the loop.
    ''' Example: for rows V1, V1, V2, row 1 starts V1 and row 2 is appended to it. Row 3 posts V1,
    ''' marks it imported and starts V2, and V2 is posted after the loop.
    ''' </summary>
    Private Sub BtnPurchaseExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPurchaseExcel.Click

        Try
            Dim icount As Integer = 0
            Dim ExcelConstring As String = ""
            Dim ExcelConnection As OleDb.OleDbConnection
            Dim ExcelFullPath As String = ""
            Dim dt As New DataTable
            Dim ofdFileOpen As New OpenFileDialog
            ' The form-level OpenFileDialog1 is used here, whereas the payment and receipt imports
            ' each create their own dialog.
            With OpenFileDialog1
                .Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
                .Title = "Choose Excel File"
                If (.ShowDialog <> Windows.Forms.DialogResult.Cancel) Then
                    ExcelFullPath = .FileName
                    ' .xls files take the Excel03ConString format and any other extension,
                    ' including .xlsx, the Excel07ConString one. The queries below address columns
                    ' by header name, so the sheet's first row must hold names such as VchNo and
                    ' IMPORTED.
                    If Path.GetExtension(.FileName) = ".xls" Then
                        ExcelConstring = String.Format(Excel03ConString, OpenFileDialog1.FileName, "YES")
                    Else
                        ExcelConstring = String.Format(Excel07ConString, OpenFileDialog1.FileName, "YES")
                    End If
                    ExcelConnection = New OleDbConnection(ExcelConstring)
                    ExcelConnection.Open()
                    ' UCASE makes the filter accept 'n' as well as 'N', so rows already marked 'Y'
                    ' are skipped. Ordering by VchNo keeps each voucher's rows together, which the
                    ' grouping below depends on.
                    Dim selectQry As String = "Select * FROM [Purchase$] where UCASE([IMPORTED])='N' ORDER By VchNo,[TaxType]"

                    Dim objOleDb As OleDbDataAdapter = New OleDbDataAdapter(selectQry, ExcelConnection)
                    objOleDb.Fill(dt)

                    If dt.Rows.Count > 0 Then
                        Dim str As String = ""
                        Dim Vchno As String = ""
                        Dim party As String = ""
                        Dim BUSYEntryName As String
                        Dim BusyEntryQty As String
                        Dim BusyEntryunit As String
                        Dim BusyEntryRate As String
                        Dim BusyEntrytaxname As String
                        Dim BusyEntryTaxRate As String
                        Dim BusyEntryTaxAmount As String
                        Dim BusyEntryNetAmount As String
                        Dim BusyEntryTotalAmount As String
                        Dim BusyEntrygodown As String
                        Dim VchType As String
                        Dim strquery As String
                        Dim TaxValue As Double
                        Dim Address As String = ""
                        Dim Date1 As String = ""
                        ' vbAmtByTax collects each voucher number already started, and Contains on
                        ' it decides whether a row continues the current voucher.
                        Dim vbAmtByTax As New ArrayList
                        Dim FirstVoucher As Boolean = False
                        Dim Taxtyp As New ArrayList
                        Dim StrEntry As String
                        Dim State As String = ""
                        Dim Codepin As String = ""
                        Dim TINNO As String = ""
                        For Each row As DataRow In dt.Rows
                            ' A row whose VchNo is already in the list is another item of the open
                            ' voucher. Its item fields are appended comma-separated, tax and net
                            ' amounts are summed, and the address fields take this row's values.
                            If vbAmtByTax.Contains(row("VchNo").ToString()) Then
                                BUSYEntryName = BUSYEntryName & "," & row("ItemName").ToString()
                                BusyEntryQty = BusyEntryQty & "," & row("Qty").ToString()
                                BusyEntryunit = BusyEntryunit & "," & row("Unit").ToString()
                                BusyEntryRate = BusyEntryRate & "," & row("Rate").ToString()
                                VchType = VchType & "," & row("VchType").ToString()

                                ' A String plus a number performs numeric addition here, so tax
                                ' accumulates: TAX 18 and then 9 gives 27.
                                BusyEntryTaxAmount = BusyEntryTaxAmount + Val(row("TAX").ToString())
                                BusyEntryTotalAmount = BusyEntryTotalAmount & "," & row("Amt").ToString()
                                ' The net amount is the running sum of Amt plus TAX over the
                                ' voucher's rows: Amt 100/TAX 18 followed by Amt 50/TAX 9 gives
                                ' 118, then 177.
                                BusyEntryNetAmount = Val(BusyEntryNetAmount.ToString()) + Val(row("Amt") + row("TAX"))
                                BusyEntrygodown = BusyEntrygodown & "," & row("GodownName").ToString()
                                Address = Trim(row("Address1").ToString()) & " " & Trim(row("Address2").ToString())
                                State = Trim(row("State").ToString())
                                Codepin = Trim(row("PinCode").ToString())
                                TINNO = Trim(row("TinNo").ToString())
                                Dim batch As String = ""
                                Dim bat As String = row("B1").ToString() & ""
                                Dim bat1 As String = row("B2").ToString() & ""
                                Dim ex As String = row("B3").ToString() & ""
                                ' B1, B2 and B3 hold comma-separated batch values for one item. B2
                                ' and B3 need at least as many entries as B1, or the indexing
                                ' below throws and the outer handler reports the import as failed.
                                Dim arrbat() As String = bat.Split(Chr(44))
                                Dim arrbat1() As String = bat1.Split(Chr(44))
                                Dim arrbat2() As String = ex.Split(Chr(44))
                                Dim Batc As String = ""
                                For i As Integer = 0 To arrbat.Length - 1 Step +1
                                    ' Each batch becomes the B1 value, the B2 value with the unit
                                    ' (twice), B2*B3 to two decimals, and the godown name, each
                                    ' followed by ChrW(255), plus a trailing comma. Example: B1
                                    ' "A", B2 "2", B3 "10", unit "Pcs" and godown "Main" give A, 2
                                    ' Pcs, 2 Pcs, 20.00, Main.
                                    batch = batch & arrbat(i) & ChrW(255) & arrbat1(i) & " " & row("Unit").ToString() & ChrW(255) & arrbat1(i) & " " & row("Unit").ToString() & ChrW(255) & Format(Val(arrbat1(i)) * Val(arrbat2(i)), "0.00") & ChrW(255) & row("GodownName") & ChrW(255) & ","
                                    Batc = Batc & arrbat(i) & ","
                                Next
                                ' ChrW(&HFE) closes one item's batch group, so StrEntry holds one
                                ' group per item in row order.
                                StrEntry = StrEntry & batch & ChrW(&HFE)


                            Else
                                ' A new voucher number has arrived, so the voucher collected so
                                ' far is posted first, while the variables still hold its values;
                                ' they are overwritten just below.
                                If vbAmtByTax.Count > 0 Then

                                    ' The unique reference is a 17-digit timestamp followed by the
                                    ' voucher number, and the full comma-joined VchType list is
                                    ' passed. If the post returns False nothing is marked, so
                                    ' those rows stay 'N' and are offered again on the next
                                    ' import.
                                    If ObjConMod.PostPurchaseVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(party), ObjConMod.ConverToEncode(BUSYEntryName), BusyEntryQty, BusyEntryunit, BusyEntryRate, ObjConMod.ConverToEncode(BusyEntrytaxname), BusyEntryTaxRate, BusyEntryTaxAmount.ToString(), BusyEntryNetAmount, txtIpAdd.Text & ":" & txtPort.Text, txtPort.Text, ObjConMod.ConverToEncode(Vchno), Date1, Format(Now, "yyyyMMddHHmmssfff") & str, ObjConMod.ConverToEncode(strquery), BusyEntryTotalAmount, StrEntry, BusyEntrygodown, Address, "", State, Codepin, TINNO, "", VchType, "", "", False, "", False) Then

                                        ' str still holds the posted voucher's number at this
                                        ' point. Appending '' to VchNo makes the comparison
                                        ' textual, so numeric and text cells both match the string
                                        ' parameter, and every row with that number is marked.
                                        Dim objaccesscmd1 As OleDbCommand = New OleDbCommand("UPDATE [Purchase$]  SET Imported='Y' WHERE (VchNo & '')=?", ExcelConnection)
                                        objaccesscmd1.Parameters.AddWithValue("@VchNo", str)
                                        objaccesscmd1.ExecuteNonQuery()
                                        FirstVoucher = True
                                        icount = icount + 1

                                    End If
                                End If
                                Taxtyp.Clear()
                                Taxtyp.Add(row("TaxType").ToString())
                                ' The first row of each voucher resets every accumulator from
                                ' scratch.
                                vbAmtByTax.Add(row("VchNo").ToString())

                                party = Trim(row("Name").ToString())
                                Date1 = Trim(row("Date").ToString())
                                Address = Trim(row("Address1").ToString()) & " " & Trim(row("Address2").ToString())
                                State = Trim(row("State").ToString())
                                Codepin = Trim(row("PinCode").ToString())
                                TINNO = Trim(row("TinNo").ToString())
                                str = row("VchNo").ToString()
                                BusyEntrygodown = row("GodownName").ToString()
                                ' Vchno carries a fixed text prefix followed by the sheet's
                                ' VchRefNo, not the voucher number; the number itself is kept in
                                ' str.
                                Vchno = "This is text voucherŸReference No:" & row("VchRefNo").ToString()
                                ' A blank VchNo stops the whole import without the count message.
                                ' Vouchers already posted and marked in this run stay marked, and
                                ' the remaining rows are left 'N'.
                                If str = "" Then
                                    ExcelConnection.Close()
                                    MsgBox("Please check voucher No.")
                                    Exit Sub
                                End If
                                BUSYEntryName = row("ItemName").ToString()
                                BusyEntryQty = row("Qty").ToString()
                                BusyEntryRate = row("Rate").ToString()
                                BusyEntryunit = row("Unit").ToString()
                                BusyEntrytaxname = row("TaxType").ToString()
                                BusyEntryTaxRate = row("TaxRate").ToString()
                                VchType = row("VchType").ToString()
                                strquery = row("TaxParent").ToString()
                                BusyEntryTaxAmount = Val(row("TAX").ToString())
                                TaxValue = Val(row("TAX").ToString())
                                BusyEntryTotalAmount = row("Amt").ToString()

                                ' The net amount restarts as this row's Amt plus TAX, for example
                                ' 100 + 18 = 118.
                                BusyEntryNetAmount = Val(row("Amt")) + Val(row("TAX"))
                                Dim bat As String = row("B1").ToString() & ""
                                Dim bat1 As String = row("B2").ToString() & ""
                                Dim ex As String = row("B3").ToString() & ""
                                Dim arrbat() As String = bat.Split(Chr(44))
                                Dim arrbat1() As String = bat1.Split(Chr(44))
                                Dim arrbat2() As String = ex.Split(Chr(44))
                                Dim batch As String = ""
                                Dim Batc As String = ""
                                For i As Integer = 0 To arrbat.Length - 1 Step +1
                                    batch = batch & arrbat(i) & ChrW(255) & arrbat1(i) & " " & row("Unit").ToString() & ChrW(255) & arrbat1(i) & " " & row("Unit").ToString() & ChrW(255) & Format(Val(arrbat1(i)) * Val(arrbat2(i)), "0.00") & ChrW(255) & row("GodownName") & ChrW(255) & ","
                                    Batc = Batc & arrbat(i) & ","
                                Next
                                ' StrEntry restarts with this first item's batch group.
                                StrEntry = batch & ChrW(&HFE)


                            End If

                        Next
                        ' After the loop the last collected voucher still needs posting. It is
                        ' skipped when its party Name is blank or no voucher was started.
                        If Trim(party) <> "" And str <> "" Then
                            ' Unlike the in-loop post, only the first comma-separated VchType
                            ' entry is passed for this last voucher.
                            If ObjConMod.PostPurchaseVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(party), ObjConMod.ConverToEncode(BUSYEntryName), BusyEntryQty, BusyEntryunit, BusyEntryRate, ObjConMod.ConverToEncode(BusyEntrytaxname), BusyEntryTaxRate, BusyEntryTaxAmount.ToString(), BusyEntryNetAmount, txtIpAdd.Text & ":" & txtPort.Text, txtPort.Text, ObjConMod.ConverToEncode(Vchno), Date1, Format(Now, "yyyyMMddHHmmssfff") & str, ObjConMod.ConverToEncode(strquery), BusyEntryTotalAmount, StrEntry, BusyEntrygodown, Address, "", State, Codepin, TINNO, "", VchType.Split(","c)(0), "", "", False, "", False) Then
                                Dim objaccesscmd As New OleDbCommand
                                objaccesscmd.CommandText = "UPDATE [Purchase$]  SET Imported='Y' WHERE (VchNo & '')=?"
                                objaccesscmd.Parameters.AddWithValue("@VchNo", str)
                                objaccesscmd.Connection = ExcelConnection
                                objaccesscmd.ExecuteNonQuery()
                                objaccesscmd.Cancel()
                                FirstVoucher = True
                                icount = icount + 1

                            End If
                        End If
                    End If
                End If
            End With

            ' When the dialog is cancelled, ExcelConnection was never assigned, so Close throws
            ' and the exception is ignored here; the message below then reports 0.
            Try
                ExcelConnection.Close()
            Catch ex As Exception
            End Try

            ' icount counts only the vouchers whose post returned True.
            MsgBox(icount & " Vouchers Imported Successfully.")

        Catch EX1 As Exception
            ' Any exception, such as a missing sheet or column, lands here. Vouchers posted before
            ' it remain marked as imported.
            MsgBox("Not Imported.Please Check Busy or Excel file.")
        End Try
    End Sub

    ''' <summary>
    ''' Each unimported Payment row is posted as its own voucher, with no grouping by VchNo. Most
    ''' fields are read by column position (0, 3, 5, 6, 12, 13, 15-19), so the sheet's column order
    ''' must match; address, state, pin, TIN and VchType are read by name.
    ''' </summary>
    Private Sub BtnPaymentExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPaymentExcel.Click
        Try
            Dim filepath As String = ""
            Dim Query As String = ""
            Dim dt As New DataTable
            Dim ofdFileOpen As New OpenFileDialog
            Dim i2 As Integer = 0

            Dim ExcelConstring As String
            Dim ExcelConnection As OleDb.OleDbConnection
            Dim Address As String = ""
            Dim State As String = ""
            Dim Codepin As String = ""
            Dim TINNO As String = ""
            With ofdFileOpen

                .Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
                .Title = "Choose Excel File"
                If (.ShowDialog <> Windows.Forms.DialogResult.Cancel) Then
                    filepath = .FileName

                    If Path.GetExtension(.FileName) = ".xls" Then
                        ExcelConstring = String.Format(Excel03ConString, .FileName, "YES")
                    Else
                        ExcelConstring = String.Format(Excel07ConString, .FileName, "YES")
                    End If
                    ExcelConnection = New OleDbConnection(ExcelConstring)
                    ExcelConnection.Open()

                    ' There is no ORDER BY, so rows are posted in whatever order the provider
                    ' returns them.
                    Query = "Select * FROM [Payment$] where UCASE([IMPORTED])='N'"

                    Dim objOleDb As OleDbDataAdapter = New OleDbDataAdapter(Query, ExcelConnection)
                    objOleDb.Fill(dt)
                    If dt.Rows.Count > 0 Then
                        Dim Rv_No As String = ""
                        Dim ledger_Name As String = ""
                        Dim Amount As String = ""
                        Dim BankName As String = ""
                        Dim NARRATION As String = ""
                        Dim Bank_date As String = ""
                        Dim Bank_Transaction_Code As String = ""
                        Dim BankTransaction As String
                        Dim ChequeName As String = ""
                        Dim ChequeNo As String = ""
                        Dim Party_Bank_Name As String = ""
                        Dim vchtype As String = ""
                        Dim tdsflag As String = "0"

                        ' dt was filled before the loop, so marking rows as imported does not
                        ' change the rows being walked. Two rows sharing a VchNo are both posted,
                        ' and each successful post marks both.
                        For Each row As DataRow In dt.Rows
                            ' Rv_No comes from the first column, but the mark below matches on the
                            ' VchNo column, so the first column must be VchNo for the right row to
                            ' be flagged.
                            Rv_No = row(0).ToString()
                            ledger_Name = row(3).ToString()
                            BankName = row(5).ToString()
                            Bank_Transaction_Code = row(6).ToString()
                            NARRATION = row(12).ToString()
                            tdsflag = row(13).ToString()
                            Amount = row(15).ToString()
                            Bank_date = row(16).ToString()
                            ChequeNo = row(17).ToString()
                            ChequeName = row(18).ToString()
                            Party_Bank_Name = row(19).ToString()
                            Address = Trim(row("Address1").ToString()) & " " & Trim(row("Address2").ToString())
                            State = Trim(row("State").ToString())
                            Codepin = Trim(row("PinCode").ToString())
                            TINNO = Trim(row("TinNo").ToString())
                            vchtype = Trim(row("VchType").ToString())
                            ' The reference is a 17-digit timestamp plus the row's voucher number.
                            ' The trailing arguments pass "New Ref", "N" and "0" for every row.
                            If ObjConMod.PostCashPaymentVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(BankName), ObjConMod.ConverToEncode(Bank_Transaction_Code), vchtype, _
                                                  txtIpAdd.Text & ":" & txtPort.Text, tdsflag, ChequeName, Party_Bank_Name, BankTransaction, ledger_Name, Format(Now, "yyyyMMddHHmmssfff") & Rv_No, _
                                                  ObjConMod.ConverToEncode(NARRATION), Amount, Bank_date, ChequeNo, Address, "", State, Codepin, TINNO, "New Ref", "", "N", "0", "") Then

                                Dim objaccesscmd As New OleDbCommand
                                objaccesscmd.CommandText = "UPDATE [Payment$]  SET Imported='Y' WHERE (VchNo & '')=?"
                                objaccesscmd.Parameters.AddWithValue("@VchNo", Rv_No)
                                objaccesscmd.Connection = ExcelConnection
                                objaccesscmd.ExecuteNonQuery()
                                objaccesscmd.Cancel()

                                i2 = i2 + 1
                            End If
                        Next
                        ' The close and the count message are reached only when at least one row
                        ' was read. Errors anywhere are swallowed by the empty Catch, and no
                        ' message is shown.
                        ExcelConnection.Close()
                        MsgBox(i2 & " Records Imported Successfully.")

                    End If

                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as the payment import, against the Receipt sheet and
    ''' PostCashReceiptVch. Each row is its own voucher, columns are read at the same positions, and
    ''' a row is marked 'Y' only after its post returns True.
    ''' </summary>
    Private Sub BtnReceiptExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReceiptExcel.Click
        Try
            Dim filepath As String = ""
            Dim Query As String = ""
            Dim dt As New DataTable
            Dim ofdFileOpen As New OpenFileDialog


            Dim ExcelConstring As String
            Dim ExcelConnection As OleDb.OleDbConnection
            Dim Address As String = ""
            Dim State As String = ""
            Dim Codepin As String = ""
            Dim TINNO As String = ""
            With ofdFileOpen

                .Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
                .Title = "Choose Excel File"
                If (.ShowDialog <> Windows.Forms.DialogResult.Cancel) Then
                    filepath = .FileName

                    If Path.GetExtension(.FileName) = ".xls" Then
                        ExcelConstring = String.Format(Excel03ConString, .FileName, "YES")
                    Else
                        ExcelConstring = String.Format(Excel07ConString, .FileName, "YES")
                    End If
                    ExcelConnection = New OleDbConnection(ExcelConstring)
                    ExcelConnection.Open()
                    ' Only rows whose IMPORTED reads 'N' in either case are loaded, so rows marked
                    ' by an earlier run are skipped.
                    Query = "Select * FROM [Receipt$] where UCASE([IMPORTED])='N'"

                    Dim objOleDb As OleDbDataAdapter = New OleDbDataAdapter(Query, ExcelConnection)
                    objOleDb.Fill(dt)
                    Dim i1 As Integer = 0
                    If dt.Rows.Count > 0 Then
                        Dim Rv_No As String = ""
                        Dim ledger_Name As String = ""
                        Dim Amount As String = ""
                        Dim BankName As String = ""
                        Dim NARRATION As String = ""
                        Dim Bank_date As String = ""
                        Dim Bank_Transaction_Code As String = ""
                        Dim BankTransaction As String
                        Dim ChequeName As String = ""
                        Dim ChequeNo As String = ""
                        Dim Party_Bank_Name As String = ""
                        Dim vchtype As String = ""
                        Dim tdsflag As String = "0"


                        For Each row As DataRow In dt.Rows
                            Rv_No = row(0).ToString()
                            ledger_Name = row(3).ToString()
                            BankName = row(5).ToString()
                            Bank_Transaction_Code = row(6).ToString()
                            NARRATION = row(12).ToString()
                            tdsflag = row(13).ToString()
                            Amount = row(15).ToString()
                            Bank_date = row(16).ToString()
                            ChequeNo = row(17).ToString()
                            Address = Trim(row("Address1").ToString()) & " " & Trim(row("Address2").ToString())
                            State = Trim(row("State").ToString())
                            Codepin = Trim(row("PinCode").ToString())
                            TINNO = Trim(row("TinNo").ToString())
                            vchtype = Trim(row("VchType").ToString())
                            ChequeName = row(18).ToString()
                            Party_Bank_Name = row(19).ToString()

                            ' A False result leaves the row 'N', so it is retried on the next
                            ' import.
                            If ObjConMod.PostCashReceiptVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(BankName), ObjConMod.ConverToEncode(Bank_Transaction_Code), vchtype, txtIpAdd.Text & ":" & txtPort.Text, tdsflag, ChequeName, Party_Bank_Name, BankTransaction, ledger_Name, Format(Now, "yyyyMMddHHmmssfff") & Rv_No, ObjConMod.ConverToEncode(NARRATION), Amount, Bank_date, ChequeNo, Address, "", State, Codepin, TINNO, "New Ref", "", "N", "0", "") Then

                                Dim objaccesscmd As New OleDbCommand
                                ' Matches VchNo as text, the same way as the payment and purchase
                                ' marks.
                                objaccesscmd.CommandText = "UPDATE [Receipt$]  SET Imported='Y' WHERE (VchNo & '')=?"
                                objaccesscmd.Parameters.AddWithValue("@VchNo", Rv_No)
                                objaccesscmd.Connection = ExcelConnection
                                objaccesscmd.ExecuteNonQuery()
                                objaccesscmd.Cancel()

                                i1 = i1 + 1
                            End If
                        Next
                        ' Any exception ends the loop silently. Rows marked before it keep 'Y',
                        ' and no count is shown.
                        ExcelConnection.Close()
                        MsgBox(i1 & " Records Imported Successfully.")

                    End If

                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' The look-back days of sales (svdays) and payment (pvdays) vouchers are kept in the registry
    ''' under the user ID: Enter moves on and saves, leaving the field saves, only digits and
    ''' backspace can be typed.
    ''' </summary>
    Private Sub txtVoucherDays_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSalesVoucherDays.KeyDown, txtPaymentVoucherDays.KeyDown
        ' The Tab keystroke moves focus to the next control, and the direct call saves at once.
        ' Leaving the box then raises LostFocus as well, which writes the same value again.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send(vbTab)
            txtVoucherDays_LostFocus(sender, e)
        End If
    End Sub

    Private Sub txtVoucherDays_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSalesVoucherDays.KeyPress, txtPaymentVoucherDays.KeyPress
        ' Setting Handled to True discards the character; Asc 8 is backspace and 48 to 57 are the
        ' digits '0' to '9'.
        e.Handled = Not (Asc(e.KeyChar) = 8 OrElse (Asc(e.KeyChar) >= 48 And Asc(e.KeyChar) <= 57))
    End Sub

    ''' <summary>
    ''' OpenSubKey returns Nothing when the key does not exist, and SetValue then throws. Val gives 0
    ''' for an empty box, so clearing the field saves 0.
    ''' </summary>
    Private Sub txtVoucherDays_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSalesVoucherDays.LostFocus, txtPaymentVoucherDays.LostFocus
        ' regKey is a form-level field, reopened writable on every save.
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        ' The value name joins the user ID and a suffix chosen by which box raised the event; for
        ' example, user "U7" in the sales box writes "U7svdays". Val returns a Double, which
        ' SetValue stores as a string value such as "30".
        regKey.SetValue(txtUserID.Text + If(sender Is txtSalesVoucherDays, "svdays", "pvdays"), Val(CType(sender, TextBox).Text))
    End Sub

    Private Sub LvVoucherDetailInbox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvVoucherDetailInbox.DoubleClick
        Try

            ' Only rows whose subitem 7 reads "Yes" have an image to show, and subitem 8 holds its
            ' location. With nothing selected, Item(0) throws and the empty Catch ignores the
            ' click.
            If LvVoucherDetailInbox.SelectedItems.Item(0).SubItems(7).Text = "Yes" Then
                picProof.Image = Nothing
                lblLoadImg.Visible = True
                pnlImg.BringToFront()
                pnlImg.Visible = True
                ' PictureBox.Load reads the image synchronously. If it fails, the exception skips
                ' the rest, leaving the panel shown with the loading label visible.
                picProof.Load(LvVoucherDetailInbox.SelectedItems.Item(0).SubItems(8).Text)
                Dim intfixwdth As Integer = 400
                Dim intfixhgt As Integer = 400
                ' The panel is scaled to 400 pixels wide, keeping the image's aspect ratio: an
                ' 800x600 image gives 600*400/800 = 300 pixels high. The Double result is rounded
                ' when stored in Height.
                pnlImg.Height = (picProof.Image.Height * intfixhgt / picProof.Image.Width)
                pnlImg.Width = (intfixhgt)
                picProof.Width = pnlImg.Width
                picProof.Height = pnlImg.Height
                pnlImg.Top = Me.Top
                lblLoadImg.Visible = False
                ' The same location is also opened in wbPicProof.
                wbPicProof.Navigate(LvVoucherDetailInbox.SelectedItems.Item(0).SubItems(8).Text)
            End If


        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvVoucherDetailInbox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvVoucherDetailInbox.SelectedIndexChanged

    End Sub

    Private Sub Button21_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button21.Click
        ' Hides the proof panel that the inbox double-click shows.
        pnlImg.Visible = False
    End Sub

    Private Sub Button22_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click
        ' Saving is delegated to ObjConMod.SaveFile, and the confirmation appears only when it
        ' returns True.
        If ObjConMod.SaveFile(picProof) = True Then
            MsgBox("Saved Successfully.")
        End If
    End Sub

    ''' <summary>
    ''' Invoice-edit windows are keyed by a Name set to the user ID: an open one with that name is
    ''' brought forward, otherwise a new one is created. The creation code appears in both branches,
    ''' so setup changes must be made in both places.
    ''' </summary>
    Private Sub btAlterInvoice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAlterInvoice.Click
        Dim frms As FormCollection = Application.OpenForms
        If frms.OfType(Of FrmNewInvoice).Any Then
            ' The lookup is by name across all open forms, not only FrmNewInvoice instances, so
            ' any open form named after the user ID is the one reactivated.
            If frms.Item(txtUserID.Text) IsNot Nothing Then

                frms.Item(txtUserID.Text).Activate()
                frms.Item(txtUserID.Text).BringToFront()

            Else
                Dim frmNewOrder As New FrmNewInvoice
                frmNewOrder.Name = txtUserID.Text
                frmNewOrder.Text = lblCmpName.Text
                ' Tag carries the txtIpAdd:txtPort address used by the imports, and lblServerUrl
                ' gets the button's own Tag. Both are set before Show.
                frmNewOrder.Tag = txtIpAdd.Text & ":" & txtPort.Text
                frmNewOrder.lblServerUrl.Text = btAlterInvoice.Tag
                frmNewOrder.lblInvoiceTypeAddEdit.Text = "Edit"
                frmNewOrder.lblAccID.Text = txtUserID.Text
                frmNewOrder.WindowState = FormWindowState.Maximized
                frmNewOrder.TopLevel = True
                frmNewOrder.Show()
                frmNewOrder.cmbVoucherType.Focus()
                ' Application.OpenForms is a live collection, so once Show has run, the new form
                ' is found under the user ID name and brought to the front.
                frms.Item(txtUserID.Text).BringToFront()
            End If
        Else


            Dim frmNewOrder As New FrmNewInvoice
            frmNewOrder.Name = txtUserID.Text
            frmNewOrder.Text = lblCmpName.Text
            frmNewOrder.Tag = txtIpAdd.Text & ":" & txtPort.Text
            frmNewOrder.lblServerUrl.Text = btAlterInvoice.Tag
            frmNewOrder.lblInvoiceTypeAddEdit.Text = "Edit"
            frmNewOrder.lblAccID.Text = txtUserID.Text
            frmNewOrder.WindowState = FormWindowState.Maximized
            frmNewOrder.TopLevel = True
            frmNewOrder.Show()
            frmNewOrder.cmbVoucherType.Focus()
            frms.Item(txtUserID.Text).BringToFront()
        End If
    End Sub
End Class
