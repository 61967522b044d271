' Imports voucher rows from an Excel workbook that the user picks, and posts them through
' ObjConMod, with one routine per sheet: Payment or Receipt, Journal, and JournalAdvance. Each
' routine opens the workbook over OleDb and loads only the rows whose Imported column is N into a
' DataTable. It posts vouchers from that in-memory copy, and after each successful post it writes
' Imported='Y' back to the sheet for that VchNo. Reads use a connection string formatted with "1"
' as its third argument and write-backs use one formatted with "0", so the connection is closed
' and reopened between them. The company comes from lblCmpName, the target from txtIpAdd and
' txtPort, and progress goes to UpdateLabelText.
Imports System.IO
Imports System.Data.OleDb

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

#Region "Declaration"

#End Region

#Region "Import Purchase Master data"

#Region "Declaration"

#End Region

#Region "Payment Import"

    ''' <summary>
    ''' Posts each row of the Payment (or Receipt) sheet whose Imported value is N as one voucher, then flags that row Y.
    ''' Several columns are read by position (0, 3 to 6, 12, 13, 15 to 19). Inserting or reordering
    ''' sheet columns changes what is posted, while the named columns still resolve.
    ''' </summary>
    Sub PaymentImportSub(Optional ByVal SheetName As String = "Payment")

        'Declarations 

        Dim ImpConn As OleDbConnection
        ' Not assigned anywhere in these routines; it is handed to each post call as it stands.
        Dim TempVchNo As String
        Dim ConStr, Str As String
        Dim TrnDs As DataTable
        Dim PostCount As Integer
        Dim FileOpen As String
        Dim Address As String
        Dim Pincode As String
        Dim State As String
        Dim GstinNo As String

        Try

            FileOpen = "" : Str = "" : TrnDs = New DataTable
            PostCount = 0 : Address = "" : Pincode = "" : State = "" : GstinNo = ""
            pnlLoading.Visible = True

            Dim OFdlg As New OpenFileDialog

            pnlLoading.Visible = True

            OFdlg.Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
            OFdlg.Title = "Choose Excel File"

            ' On Cancel nothing is read, no message is shown and the routine simply ends.
            If OFdlg.ShowDialog <> Windows.Forms.DialogResult.Cancel Then

                FileOpen = OFdlg.FileName

                ' Only an exact .xls extension selects Excel03ConString; .xlsx and any other
                ' extension use Excel07ConString.
                If Path.GetExtension(OFdlg.FileName) = ".xls" Then
                    ConStr = String.Format(Excel03ConString, OFdlg.FileName, "YES", "1")
                Else
                    ConStr = String.Format(Excel07ConString, OFdlg.FileName, "YES", "1")
                End If

                ImpConn = New OleDbConnection(ConStr)
                ImpConn.Open()

                ' UCASE lets the filter match n as well as N, so rows marked Y or left empty are
                ' skipped. SheetName is inserted into the bracketed table name, so passing Receipt
                ' reads [Receipt$] and the name must match the tab.
                Str = "Select * FROM [" & SheetName & "$] where UCASE([IMPORTED])='N'"
                Dim da As New OleDbDataAdapter(Str, ImpConn)

                ' The whole pending set is loaded before any posting, so later UPDATEs to the
                ' sheet do not change which rows this run processes.
                da.Fill(TrnDs)

                If TrnDs.Rows.Count > 0 Then

                    ' The read connection is replaced once here by a "0" connection because the
                    ' UPDATEs below run on ImpConn; with no pending rows this block is skipped and
                    ' the read connection is closed after it.
                    ImpConn.Close()

                    If Path.GetExtension(OFdlg.FileName) = ".xls" Then
                        ConStr = String.Format(Excel03ConString, OFdlg.FileName, "YES", "0")
                    Else
                        ConStr = String.Format(Excel07ConString, OFdlg.FileName, "YES", "0")
                    End If
                    ImpConn = New OleDbConnection(ConStr)
                    ImpConn.Open()

                    ' These hold the current row's values and are overwritten on every iteration,
                    ' so nothing carries over from one row to the next.
                    Dim VchNumber As String = ""
                    Dim CashLedger As String = ""
                    Dim PartyName As String = ""
                    Dim VchRefNumber As String = ""
                    Dim BillRefName As String = ""
                    Dim Narration As String = ""
                    Dim vchtype As String = ""
                    Dim Amount As String = "0"
                    Dim ChequeNo As String = ""
                    Dim ChequeDate As String = ""
                    Dim PartyLedgerParent As String = ""
                    Dim VchDate As String = ""
                    Dim BillRefType As String = ""
                    Dim BillRefNo As String = ""
                    Dim BillAmt As String = ""
                    Dim VoucherNumber As String = "0"
                    Dim IsManual As String = "N"

                    For Each TmpRow As DataRow In TrnDs.Rows()

                        VchNumber = TmpRow.Item(0).ToString()
                        ' Column 3 is the date unless its text is empty, in which case column 4 is
                        ' used; IIf reads both cells either way.
                        VchDate = IIf(TmpRow.Item(3).ToString() = "", TmpRow.Item(4).ToString(), TmpRow.Item(3).ToString())
                        ' VoucherNumber reaches the post call only when IsManual is exactly Y; any
                        ' other value sends "0" instead.
                        VoucherNumber = TmpRow.Item("VoucherNumber").ToString
                        IsManual = TmpRow.Item("IsManualVoucherNo").ToString
                        CashLedger = TmpRow.Item(5).ToString()
                        PartyName = TmpRow.Item(6).ToString()
                        Narration = TmpRow.Item(12).ToString()
                        Amount = TmpRow.Item(13).ToString()
                        ChequeNo = TmpRow.Item(15).ToString()
                        ChequeDate = TmpRow.Item(16).ToString()
                        PartyLedgerParent = TmpRow.Item(17).ToString()
                        VchRefNumber = TmpRow.Item(18).ToString()
                        BillRefName = TmpRow.Item(19).ToString()

                        ' Address1 and Address2 are trimmed and joined with one space, so two
                        ' empty cells give a single space rather than an empty string.
                        Address = Trim(TmpRow.Item("Address1").ToString()) + " " + Trim(TmpRow.Item("Address2").ToString())
                        State = Trim(TmpRow.Item("State").ToString())
                        Pincode = Trim(TmpRow.Item("PinCode").ToString())
                        GstinNo = Trim(TmpRow.Item("TinNo").ToString())
                        vchtype = Trim(TmpRow.Item("VchType").ToString())
                        BillRefType = Trim(TmpRow.Item("BillRefType").ToString())
                        BillRefNo = Trim(TmpRow.Item("BillRefNo").ToString())
                        BillAmt = Trim(TmpRow.Item("BillRefAmount").ToString())

                        Dim Posted As Boolean
                        ' Only the exact sheet name Receipt routes to PostCashReceiptVch; Payment
                        ' and any other name use PostCashPaymentVch with the same argument list.
                        If SheetName = "Receipt" Then
                            ' Company, ledgers, narration and address go through ConverToEncode,
                            ' while amounts, dates, cheque and GST fields pass as read. The key is
                            ' a 17-digit yyyyMMddHHmmssfff timestamp followed by the sheet VchNo,
                            ' so rows sharing a VchNo still get distinct keys unless posted within
                            ' the same millisecond.
                            Posted = ObjConMod.PostCashReceiptVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(CashLedger), ObjConMod.ConverToEncode(PartyName), vchtype, txtIpAdd.Text + ":" + txtPort.Text, Amount, VchRefNumber, BillRefName, TempVchNo, VchDate, Format(Now, "yyyyMMddHHmmssfff") + VchNumber, ObjConMod.ConverToEncode(Narration), ChequeNo, ChequeDate, PartyLedgerParent, ObjConMod.ConverToEncode(Address), "", State, Pincode, GstinNo, BillRefType, BillRefNo, IsManual, IIf(IsManual = "Y", VoucherNumber, "0"), BillAmt)
                        Else
                            Posted = ObjConMod.PostCashPaymentVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(CashLedger), ObjConMod.ConverToEncode(PartyName), vchtype, txtIpAdd.Text + ":" + txtPort.Text, Amount, VchRefNumber, BillRefName, TempVchNo, VchDate, Format(Now, "yyyyMMddHHmmssfff") + VchNumber, ObjConMod.ConverToEncode(Narration), ChequeNo, ChequeDate, PartyLedgerParent, ObjConMod.ConverToEncode(Address), "", State, Pincode, GstinNo, BillRefType, BillRefNo, IsManual, IIf(IsManual = "Y", VoucherNumber, "0"), BillAmt)
                        End If
                        ' A False result leaves the row at N, so it is read again on the next
                        ' import of this sheet. A thrown exception stops the loop and goes to the
                        ' Catch.
                        If Posted Then

                            Dim ExcelCmd As New OleDbCommand

                            ' The ? placeholder is bound by position, so the @VchNo name is only a
                            ' label. Cstr lets a numeric VchNo cell match the string parameter.
                            ' Every sheet row with that VchNo is flagged, including rows still
                            ' waiting in TrnDs, which are still posted in this run because they
                            ' are already loaded.
                            ExcelCmd.CommandText = "UPDATE [" & SheetName & "$]  SET Imported='Y' WHERE Cstr(VchNo)=?"
                            ExcelCmd.Parameters.AddWithValue("@VchNo", VchNumber.ToString)
                            ExcelCmd.Connection = ImpConn
                            ExcelCmd.ExecuteNonQuery()
                            ExcelCmd.Cancel()

                            ' Counts successful posts only, so the final message can show fewer
                            ' than the number of pending rows.
                            PostCount += 1

                            UpdateLabelText(CStr(PostCount) + " Vouchers Posted.")

                        End If

                    Next

                    ' Shown only when at least one pending row was found; an empty selection ends
                    ' without a message.
                    MsgBox(CStr(PostCount) + " Records Imported Successfully.")

                End If
                ImpConn.Close()
            End If


        Catch ex As Exception
            ' ImpConn is still Nothing if the failure came before it was created, hence the check
            ' before Close.
            If ImpConn IsNot Nothing AndAlso ImpConn.State = ConnectionState.Open Then ImpConn.Close()
            UpdateLabelText("Error Raised : '" + ex.Message + "'")
        End Try

    End Sub

#End Region

#Region "Journal Import"

    ''' <summary>
    ''' Posts one journal voucher per pending row of the Journal sheet. Columns are read by name
    ''' except column 2, which is appended to the narration, and column 11, which supplies the
    ''' GSTIN.
    ''' </summary>
    Sub JournalImportSub()

        'Declarations 

        Dim ImpConn As OleDbConnection
        Dim TempVchNo As String
        Dim ConStr, Str As String
        Dim TrnDs As DataTable
        Dim PostCount As Integer
        Dim FileOpen As String
        Dim Address As String
        Dim Pincode As String
        Dim State As String
        Dim GstinNo As String

        Try

            FileOpen = "" : Str = "" : TrnDs = New DataTable
            PostCount = 0 : Address = "" : Pincode = "" : State = "" : GstinNo = ""
            pnlLoading.Visible = True

            Dim OFdlg As New OpenFileDialog

            pnlLoading.Visible = True

            OFdlg.Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
            OFdlg.Title = "Choose Excel File"

            If OFdlg.ShowDialog <> Windows.Forms.DialogResult.Cancel Then

                FileOpen = OFdlg.FileName

                If Path.GetExtension(OFdlg.FileName) = ".xls" Then
                    ConStr = String.Format(Excel03ConString, OFdlg.FileName, "YES", "1")
                Else
                    ConStr = String.Format(Excel07ConString, OFdlg.FileName, "YES", "1")
                End If

                ImpConn = New OleDbConnection(ConStr)
                ImpConn.Open()

                Str = "Select * FROM [Journal$] where UCASE([IMPORTED])='N'"
                Dim da As New OleDbDataAdapter(Str, ImpConn)

                da.Fill(TrnDs)

                ' Unlike the payment import, the connection stays in read mode here and is swapped
                ' only after each successful post.
                If TrnDs.Rows.Count > 0 Then

                    Dim LedgerGstin As String = ""
                    Dim currRegType As String = ""
                    Dim VchNo As String = ""
                    Dim CashLedger As String = ""
                    Dim BankLedger As String = ""
                    Dim BillRefName As String = ""
                    Dim CashLedgerParent As String = ""
                    Dim VchNarration As String = ""
                    Dim vchtype As String = ""
                    Dim Amount As String = "0"
                    Dim BankAmount As String = "0"
                    Dim VchRefNo As String = ""
                    Dim ChequeNo As String = ""
                    Dim ChequeDate As String = ""
                    Dim VchDate As String = ""
                    Dim BillRefType As String = ""
                    Dim BillRefNo As String = ""
                    Dim BillAmt As String = ""
                    Dim VoucherNumber As String = ""
                    Dim IsManual As String = "N"
                    Dim LedgerGstType As String = "INDIA"

                    For Each TmpRow As DataRow In TrnDs.Rows()

                        VchNo = TmpRow.Item("VchNo").ToString()
                        VchDate = TmpRow.Item("Date").ToString()
                        VoucherNumber = TmpRow.Item("VoucherNumber").ToString
                        IsManual = TmpRow.Item("IsManualVoucherNo").ToString

                        ' The first row with an empty Date ends the loop, so every pending row
                        ' after it stays at N and is left for a later run.
                        If VchDate = "" Then Exit For

                        CashLedger = TmpRow.Item("Name").ToString()
                        ' Sheet columns map to differently named arguments: Name becomes
                        ' CashLedger, PartyParent becomes BankLedger, LedgerName becomes
                        ' BillRefName and Paymode becomes VchRefNo.
                        BankLedger = TmpRow.Item("PartyParent").ToString()
                        ' The Narration cell and column 2 are joined by the character ÿ, so "Rent"
                        ' and "Q1" give "RentÿQ1"; the combined string is encoded in the post
                        ' call.
                        VchNarration = TmpRow.Item("Narration").ToString & "ÿ" & TmpRow.Item(2).ToString
                        Amount = TmpRow.Item("LedgerAmount").ToString()
                        ' LedgerAmount is passed as the main amount, and this Amount column goes
                        ' later in the argument list as BankAmount.
                        BankAmount = TmpRow.Item("Amount").ToString()
                        VchRefNo = TmpRow.Item("Paymode").ToString()
                        ChequeNo = TmpRow.Item("ChqNo").ToString()
                        ChequeDate = TmpRow.Item("ChqDate").ToString()
                        BillRefName = TmpRow.Item("LedgerName").ToString()
                        CashLedgerParent = ObjConMod.ConverToEncode(TmpRow.Item("LedgerParent").ToString())

                        Address = Trim(TmpRow.Item("Address1").ToString()) + " " + Trim(TmpRow.Item("Address2").ToString())
                        State = Trim(TmpRow.Item("State").ToString())
                        Pincode = Trim(TmpRow.Item("PinCode").ToString())
                        GstinNo = Trim(TmpRow.Item(11).ToString())
                        vchtype = Trim(TmpRow.Item("VchType").ToString())
                        ' Code replaces the INDIA default on every row, even when the cell is
                        ' empty.
                        LedgerGstType = Trim(TmpRow.Item("Code").ToString())
                        LedgerGstin = Trim(TmpRow.Item(11).ToString())
                        currRegType = TmpRow.Item("GstRegistrationType").ToString
                        BillRefType = Trim(TmpRow.Item("BillRefType").ToString())
                        BillRefNo = Trim(TmpRow.Item("BillRefNo").ToString())
                        BillAmt = Trim(TmpRow.Item("BillRefAmount").ToString())

                        ' Unlike the payment call, this one also passes the bill reference fields,
                        ' the GST registration type and LedgerGstType from the row, and vchtype
                        ' appears both in the voucher type position and again after GstinNo.
                        If ObjConMod.PostJournalVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(CashLedger), ObjConMod.ConverToEncode(BankLedger), vchtype, txtIpAdd.Text + ":" + txtPort.Text, Amount, ObjConMod.ConverToEncode(BillRefName), ObjConMod.ConverToEncode(CashLedgerParent), TempVchNo, VchDate, Format(Now, "yyyyMMddHHmmssfff") + VchNo, ObjConMod.ConverToEncode(VchNarration), VchRefNo, ChequeNo, ChequeDate, ObjConMod.ConverToEncode(Address), "", ObjConMod.ConverToEncode(State), Pincode, GstinNo, vchtype, BankAmount, IsManual, IIf(IsManual = "Y", VoucherNumber, "0"), BillRefType, BillRefNo, BillAmt, currRegType, LedgerGstType) Then

                            ' After each successful post the connection is reopened with "0"
                            ' before the UPDATE and stays that way for the rest of the loop; later
                            ' rows are read from TrnDs, so the switch does not affect them.
                            ImpConn.Close()

                            If Path.GetExtension(OFdlg.FileName) = ".xls" Then
                                ConStr = String.Format(Excel03ConString, OFdlg.FileName, "YES", "0")
                            Else
                                ConStr = String.Format(Excel07ConString, OFdlg.FileName, "YES", "0")
                            End If

                            ImpConn = New OleDbConnection(ConStr)
                            ImpConn.Open()

                            Dim ExcelCmd As New OleDbCommand

                            ' Flags every Journal row sharing this VchNo, but because each row
                            ' posts on its own, a VchNo used on several rows is still posted once
                            ' per row in this run.
                            ExcelCmd.CommandText = "UPDATE [Journal$]  SET Imported='Y' WHERE Cstr(VchNo)=?"
                            ExcelCmd.Parameters.AddWithValue("@VchNo", VchNo.ToString)
                            ExcelCmd.Connection = ImpConn
                            ExcelCmd.ExecuteNonQuery()
                            ExcelCmd.Cancel()

                            PostCount += 1

                            UpdateLabelText(CStr(PostCount) + " Vouchers Posted.")

                        End If

                    Next

                    MsgBox(CStr(PostCount) + " Records Imported Successfully.")

                End If
                ' Closes whichever connection is current: the read connection, or the last one
                ' opened for a write-back.
                ImpConn.Close()
            End If


        Catch ex As Exception
            If ImpConn IsNot Nothing AndAlso ImpConn.State = ConnectionState.Open Then ImpConn.Close()
            UpdateLabelText("Error Raised : '" + ex.Message + "'")
        End Try

    End Sub

#End Region

#Region "JournalAdvance Import"

    ''' <summary>
    ''' Groups JournalAdvance rows by VchNo into one journal voucher per group, collecting debit and
    ''' credit ledgers as comma-separated lists. Each group is posted when the next VchNo begins,
    ''' and the last group after the loop.
    ''' </summary>
    Sub JournalAdvanceImportSub()

        'Declarations 

        Dim ImpConn As OleDbConnection
        Dim TempVchNo As String
        Dim ConStr, Str As String
        Dim TrnDs As DataTable
        Dim PostCount As Integer
        Dim FileOpen As String
        Dim Address As String
        Dim Pincode As String
        Dim State As String
        Dim GstinNo As String

        Try

            FileOpen = "" : Str = "" : TrnDs = New DataTable
            PostCount = 0 : Address = "" : Pincode = "" : State = "" : GstinNo = ""
            pnlLoading.Visible = True

            Dim OFdlg As New OpenFileDialog

            ' Records every VchNo that has started a group; a row whose VchNo is already here
            ' extends the open group instead of starting a new one.
            Dim VchDebit As New ArrayList
            pnlLoading.Visible = True

            OFdlg.Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
            OFdlg.Title = "Choose Excel File"

            If OFdlg.ShowDialog <> Windows.Forms.DialogResult.Cancel Then

                FileOpen = OFdlg.FileName

                If Path.GetExtension(OFdlg.FileName) = ".xls" Then
                    ConStr = String.Format(Excel03ConString, OFdlg.FileName, "YES", "1")
                Else
                    ConStr = String.Format(Excel07ConString, OFdlg.FileName, "YES", "1")
                End If

                ImpConn = New OleDbConnection(ConStr)
                ImpConn.Open()

                ' Ordering by VchNo keeps each voucher's rows adjacent, which the grouping depends
                ' on. CrDr Desc puts Dr rows before Cr rows, and Amount Desc lists larger amounts
                ' first on each side.
                Str = "Select * FROM [JournalAdvance$] where UCASE([IMPORTED])='N' ORDER BY VchNo,CrDr Desc,Amount Desc"
                Dim da As New OleDbDataAdapter(Str, ImpConn)

                da.Fill(TrnDs)

                If TrnDs.Rows.Count > 0 Then

                    ' These accumulators hold the open group and are reset only when a new VchNo
                    ' starts; the "" checks below decide whether a comma is needed before the next
                    ' entry.
                    Dim VchNo As String = ""
                    Dim CashLedger As String = ""
                    Dim CashLedgerParent As String = ""
                    Dim CashAmount As String = ""
                    Dim BankLedger As String = ""
                    Dim BankLedgerParent As String = ""
                    Dim BankAmount As String = "0"
                    Dim TmpVchRefNo As String = "0"
                    Dim VchRefNo As String = ""
                    Dim ChequeDate As String = ""
                    Dim ChequeNo As String = ""
                    Dim VchNarration As String = ""
                    Dim VchDate As String = ""
                    Dim BillRefName As String = ""
                    Dim BillAmt As String = ""
                    Dim vchtype As String = ""
                    Dim IsManual As String = "N"
                    Dim VoucherNumber As String = ""

                    For Each TmpRow As DataRow In TrnDs.Rows()
                        VchDate = TmpRow.Item("Date").ToString()
                        ' An empty Date ends collection, but the group already open is still
                        ' posted after the loop.
                        If VchDate = "" Then Exit For
                        If VchDebit.Contains(TmpRow.Item("VchNo").ToString()) Then
                            ' A comma and the GSTIN are appended on every continuation row, even
                            ' when the cell is empty, so GstinNo keeps one entry per row of the
                            ' group.
                            GstinNo &= "," & Trim(TmpRow.Item("GSTN_No").ToString())
                            ' Dr rows extend the debit lists, encoded per entry, and other rows
                            ' extend the credit lists unencoded. A group Dr A 100, Cr B 60, Cr C
                            ' 40 ends with CashLedger as encoded A, CashAmount 100, BankLedger B,C
                            ' and BankAmount 60,40.
                            If Trim(TmpRow.Item("CrDr").ToString()).ToUpper = "DR" Then
                                If CashLedger = "" Then
                                    CashLedger = ObjConMod.ConverToEncode(TmpRow.Item("Name").ToString())
                                Else
                                    CashLedger &= "," & ObjConMod.ConverToEncode(TmpRow.Item("Name").ToString())
                                End If
                                If CashLedgerParent = "" Then
                                    CashLedgerParent = ObjConMod.ConverToEncode(TmpRow.Item("PartyParent").ToString())
                                Else
                                    CashLedgerParent &= "," & ObjConMod.ConverToEncode(TmpRow.Item("PartyParent").ToString())
                                End If
                                If CashAmount = "" Then
                                    CashAmount = TmpRow.Item("Amount").ToString()
                                Else
                                    CashAmount &= "," & TmpRow.Item("Amount").ToString()
                                End If
                            Else
                                If BankLedgerParent = "" Then
                                    BankLedgerParent = TmpRow.Item("PartyParent").ToString()
                                Else
                                    BankLedgerParent &= "," & TmpRow.Item("PartyParent").ToString()
                                End If
                                If BankLedger = "" Then
                                    BankLedger = TmpRow.Item("Name").ToString()
                                Else
                                    BankLedger &= "," & TmpRow.Item("Name").ToString()
                                End If
                                If BankAmount = "" Then
                                    BankAmount = TmpRow.Item("Amount").ToString()
                                Else
                                    BankAmount &= "," & TmpRow.Item("Amount").ToString()
                                End If
                            End If
                        Else
                            ' A new VchNo closes the previous group. If one has started, it is
                            ' posted now with the values gathered from its rows, before the state
                            ' below is replaced.
                            If VchDebit.Count > 0 Then
                                ' The debit amount list goes in the argument position that the
                                ' Journal import fills with LedgerAmount, while BankAmount carries
                                ' the credit list.
                                TmpVchRefNo = CashAmount
                                ' Credit ledgers go in the primary ledger positions and debit
                                ' ledgers in the positions the Journal import uses for LedgerName
                                ' and LedgerParent. Bill reference type, number and amount are
                                ' empty, and the registration and GST types are fixed to Regular
                                ' and INDIA.
                                If ObjConMod.PostJournalVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(BankLedger), ObjConMod.ConverToEncode(BankLedgerParent), vchtype, txtIpAdd.Text + ":" + txtPort.Text, TmpVchRefNo, ObjConMod.ConverToEncode(CashLedger), ObjConMod.ConverToEncode(CashLedgerParent), TempVchNo, VchDate, Format(Now, "yyyyMMddHHmmssfff") + VchNo, ObjConMod.ConverToEncode(VchNarration), VchRefNo, ChequeNo, ChequeDate, ObjConMod.ConverToEncode(Address), "", ObjConMod.ConverToEncode(State), Pincode, GstinNo, vchtype, BankAmount, IsManual, IIf(IsManual = "Y", VoucherNumber, "0"), "", "", "", "Regular", "INDIA") Then

                                    ' As in the Journal import, the connection switches to "0"
                                    ' only after a successful post, just before the sheet is
                                    ' flagged.
                                    ImpConn.Close()

                                    If Path.GetExtension(OFdlg.FileName) = ".xls" Then
                                        ConStr = String.Format(Excel03ConString, OFdlg.FileName, "YES", "0")
                                    Else
                                        ConStr = String.Format(Excel07ConString, OFdlg.FileName, "YES", "0")
                                    End If

                                    ImpConn = New OleDbConnection(ConStr)
                                    ImpConn.Open()
                                    Dim ExcelCmd As New OleDbCommand

                                    ' Marks every row of the finished group because they share the
                                    ' VchNo; a failed post leaves the whole group at N.
                                    ExcelCmd.CommandText = "UPDATE [JournalAdvance$]  SET Imported='Y' WHERE Cstr(VchNo)=?"
                                    ExcelCmd.Parameters.AddWithValue("@VchNo", VchNo.ToString)
                                    ExcelCmd.Connection = ImpConn
                                    ExcelCmd.ExecuteNonQuery()
                                    ExcelCmd.Cancel()

                                    PostCount += 1
                                    UpdateLabelText(CStr(PostCount) + " Vouchers Posted.")

                                End If
                            End If
                            ' Header values such as VchNo, VoucherNumber, IsManual, narration,
                            ' address, state, pincode and type come only from the group's first
                            ' row, which the ordering makes a Dr row when the group has one.
                            VchNo = TmpRow.Item("VchNo").ToString()
                            VoucherNumber = TmpRow.Item("VoucherNumber").ToString
                            IsManual = TmpRow.Item("IsManualVoucherNo").ToString
                            VchDebit.Add(TmpRow.Item("VchNo").ToString())
                            VchNarration = TmpRow.Item("Narration").ToString()
                            Address = Trim(TmpRow.Item("Address1").ToString()) + " " + Trim(TmpRow.Item("Address2").ToString())
                            State = Trim(TmpRow.Item("State").ToString())
                            Pincode = Trim(TmpRow.Item("PinCode").ToString())
                            vchtype = Trim(TmpRow.Item("VchType").ToString())
                            ' The first row seeds one side and clears the other, so no ledger or
                            ' amount from the previous group carries into this one.
                            If Trim(TmpRow.Item("CrDr").ToString).ToUpper() = "DR" Then
                                CashLedger = ObjConMod.ConverToEncode(TmpRow.Item("Name").ToString())
                                CashLedgerParent = ObjConMod.ConverToEncode(TmpRow.Item("PartyParent").ToString())
                                CashAmount = TmpRow.Item("Amount").ToString()
                                BankLedger = ""
                                BankLedgerParent = ""
                                BankAmount = ""
                            Else
                                BankLedgerParent = TmpRow.Item("PartyParent").ToString()
                                BankLedger = TmpRow.Item("Name").ToString()
                                BankAmount = TmpRow.Item("Amount").ToString()
                                CashLedger = ""
                                CashLedgerParent = ""
                                CashAmount = ""
                            End If
                            ' GstinNo restarts with the first row's value and no leading comma.
                            GstinNo = Trim(TmpRow.Item("GSTN_No").ToString())
                        End If
                    Next
                    ' The last group is posted here because the loop posts a group only when the
                    ' following VchNo appears.
                    TmpVchRefNo = CashAmount
                    If ObjConMod.PostJournalVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(BankLedger), ObjConMod.ConverToEncode(BankLedgerParent), vchtype, txtIpAdd.Text + ":" + txtPort.Text, TmpVchRefNo, CashLedger, CashLedgerParent, TempVchNo, VchDate, Format(Now, "yyyyMMddHHmmssfff") + VchNo, ObjConMod.ConverToEncode(VchNarration), VchRefNo, ChequeNo, ChequeDate, ObjConMod.ConverToEncode(Address), "", State, Pincode, GstinNo, vchtype, BankAmount, IsManual, IIf(IsManual = "Y", VoucherNumber, "0"), "", "", "", "Regular", "INDIA") Then

                        ImpConn.Close()

                        If Path.GetExtension(OFdlg.FileName) = ".xls" Then
                            ConStr = String.Format(Excel03ConString, OFdlg.FileName, "YES", "0")
                        Else
                            ConStr = String.Format(Excel07ConString, OFdlg.FileName, "YES", "0")
                        End If

                        ImpConn = New OleDbConnection(ConStr)
                        ImpConn.Open()
                        Dim ExcelCmd As New OleDbCommand

                        ExcelCmd.CommandText = "UPDATE [JournalAdvance$]  SET Imported='Y' WHERE Cstr(VchNo)=?"
                        ExcelCmd.Parameters.AddWithValue("@VchNo", VchNo.ToString)
                        ExcelCmd.Connection = ImpConn
                        ExcelCmd.ExecuteNonQuery()
                        ExcelCmd.Cancel()

                        PostCount += 1
                        UpdateLabelText(CStr(PostCount) + " Vouchers Posted.")

                    End If
                    ' Shown whenever pending rows were found, including when the final post
                    ' returned False.
                    MsgBox(CStr(PostCount) + " Records Imported Successfully.")

                End If
                ImpConn.Close()

            End If

        Catch ex As Exception
            ' Here an error only closes the connection; no message or label update is shown.
            If ImpConn IsNot Nothing AndAlso ImpConn.State = ConnectionState.Open Then ImpConn.Close()
        End Try

    End Sub

#End Region

#End Region

End Class
