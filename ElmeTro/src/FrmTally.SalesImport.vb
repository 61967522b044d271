' Imports sales vouchers from the Sales sheet of a chosen Excel workbook into Tally and marks each
' posted voucher back in the sheet. SalesImportSub reads every row whose IMPORTED column is N,
' ordered by VchNo, and walks them once. Rows that share a voucher number are folded into
' comma-joined item lists and per-tax-type totals. When a new voucher number arrives, the previous
' group is sent through ObjConMod.PostSalesVchImportUtility, and the last group is sent after the
' loop. A voucher that posts gets Imported set to Y over a second OleDb connection, so a rerun
' skips it and picks up only rows still marked N.
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports System.IO

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole import: choosing the file, reading, grouping, posting, marking and the
    ''' closing message box. The company comes from lblCmpName and the Tally address from txtIpAdd
    ''' and txtPort, and all three are read at the moment each voucher is posted.
    ''' </summary>
    Public Sub SalesImportSub()

        ' Declared outside the Try so the outer Catch can close whichever connection is open when
        ' an error occurs.
        Dim cn As OleDbConnection = Nothing
        Try
            Dim cnt As Integer = 0
            Dim FileName As String = ""
            Dim sql As String = ""
            Dim dt As New DataTable
            Dim constring As String
            Dim ofd As New OpenFileDialog
            Dim VchNo As String
            pnlLoading.Visible = True
            ofd.Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
            ofd.Title = "Choose Excel File"
            ' Cancelling the dialog skips all work: cn stays Nothing and cnt stays 0, so the
            ' method ends with the no-vouchers message.
            If ofd.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                FileName = ofd.FileName
                If Path.GetExtension(ofd.FileName) = ".xls" Then
                    ' Excel03ConString and Excel07ConString are format strings that take the file
                    ' path and two more arguments. The extension .xls picks the first; any other
                    ' extension, including .XLS in capitals, picks the second. This first
                    ' connection only reads rows, and its last argument is 1.
                    constring = String.Format(Excel03ConString, ofd.FileName, "YES", "1")
                Else
                    constring = String.Format(Excel07ConString, ofd.FileName, "YES", "1")
                End If
                cn = New OleDbConnection(constring)
                cn.Open()
                ' The grouping below depends on this VchNo order: a row whose VchNo has already
                ' been seen is appended to whatever voucher is currently being built, so one
                ' voucher's rows must arrive together.
                sql = "Select * FROM [Sales$] where UCASE([IMPORTED])='N' ORDER By VchNo,[TaxType]"
                Dim da As OleDbDataAdapter
                da = New OleDbDataAdapter(sql, cn)
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    ' When rows exist, the reading connection is replaced by one opened with the
                    ' last format argument set to 0, and every UPDATE that marks rows runs on this
                    ' second connection. With no rows, the first connection stays open until the
                    ' close after the If blocks.
                    cn.Close()
                    If Path.GetExtension(ofd.FileName) = ".xls" Then
                        constring = String.Format(Excel03ConString, ofd.FileName, "YES", "0")
                    Else
                        constring = String.Format(Excel07ConString, ofd.FileName, "YES", "0")
                    End If
                    cn = New OleDbConnection(constring)
                    cn.Open()
                    ' These are per-voucher accumulators. The list fields hold comma-joined values
                    ' with one entry per row of the voucher, in row order, so the n-th entry of
                    ' Item, Qty, Rate and Unit all belong to the same item line.
                    Dim Item, Qty, Rate, Unit, B, Bill As String
                    Dim TaxType As String
                    Dim VchType As String
                    Dim TotalTax, NetAmt, TotalTotalAmt As String
                    Dim TotalAmt As Double
                    Dim Godown As String
                    Dim Mailing_State As String
                    Dim GSTNNo As String
                    Dim TaxRate As String
                    Dim SlabDiscount As String
                    Dim HSNCODE As String
                    Dim ITEMMASTERIGST As String
                    Dim HSNDESC As String
                    Dim PARTNO As String
                    Dim SALESTYPE As String
                    Dim TAXPARENT As String
                    VchNo = ""
                    Dim VchRefNo As String = ""
                    Dim LedgName As String = ""
                    Dim MultiSalesLedger As String = ""
                    Dim nar As String = ""
                    Dim Date1 As String = ""
                    Dim RoundOff As Double = 0
                    Dim OpeningStock As String = ""
                    Dim OpeningRate As String = ""
                    Dim OpeningValue As String = ""
                    Dim GSTRegistrationType As String = "Regular"
                    Dim BillRefernceType As String = ""
                    Dim BillRefernceNo As String = ""
                    Dim BillRefernceAmount As String = ""
                    Dim PartyName As String = ""
                    Dim BuyerAddress As String = ""
                    Dim BuyerAddress1 As String = ""
                    Dim BuyerCountry As String = ""
                    Dim BuyerStateName As String = ""
                    Dim BuyerGstRegistrationType As String = ""
                    Dim BuyerGSTINNo As String = ""
                    Dim StateName As String = ""
                    Dim Mailing_addressLine As String = ""
                    Dim Mailing_Country As String = ""
                    Dim Mailing_addressline2 As String = ""
                    Dim LedgGST As String = ""
                    ' EndVCh records every voucher number already started. A row whose number is
                    ' in it continues the current voucher; any other row starts a new one.
                    Dim EndVCh As New ArrayList
                    Dim TaxIGST, TaxSGST As New ArrayList

                    ' AmtTax maps a tax type name to the summed tax amount of the current voucher.
                    ' TaxCompare maps the same names to the TaxRate of the row that first brought
                    ' that type. Both tables are replaced for each new voucher.
                    Dim AmtTax As New Hashtable
                    Dim SalesLedger As String = ""
                    Dim TaxCompare As New Hashtable
                    For Each row As DataRow In dt.Rows
                        If EndVCh.Contains(row("VchNo").ToString()) Then
                            Item &= "," & row("ItemName").ToString()
                            ' Indexing a DataRow by a column name the sheet lacks throws, so a
                            ' workbook without the opening columns still imports, with 0 appended
                            ' for each row.
                            Try
                                OpeningStock &= "," & row("OpeningStock").ToString()
                            Catch ex As Exception
                                OpeningStock &= ",0"
                            End Try
                            Try
                                OpeningRate &= "," & row("OpeningRate").ToString()
                            Catch ex As Exception
                                OpeningRate &= ",0"
                            End Try
                            Try
                                OpeningValue &= "," & row("OpeningValue").ToString()
                            Catch ex As Exception
                                OpeningValue &= ",0"
                            End Try
                            ' If a bill reference column is missing, the assignments before the
                            ' failing one stand and the rest keep their earlier values. Among the
                            ' rows that have these columns, the last row of the voucher wins.
                            Try
                                BillRefernceType = Trim(row("BillRefType").ToString())
                                BillRefernceNo = Trim(row("BillRefNo").ToString())
                                BillRefernceAmount = Trim(row("BillRefAmount").ToString())

                            Catch ex As Exception

                            End Try

                            ITEMMASTERIGST &= "," & row("ITEMMASTERIGST").ToString() 'this is for print IGST option on item master
                            HSNCODE &= "," & row("HSNCODE").ToString()
                            SlabDiscount &= "," & row("ItemDiscountSlab").ToString()
                            HSNDESC &= "," & row("HSNDESC").ToString()
                            PARTNO &= "," & row("PARTNO").ToString()
                            Qty &= "," & row("Qty").ToString()
                            Unit &= "," & row("Unit").ToString()
                            Rate &= "," & row("Rate").ToString()
                            ' Each row's round-off is rounded to two decimals before it is added.
                            ' For example, 0.254 and 0.304 become 0.25 and 0.30 and sum to 0.55.
                            RoundOff = RoundOff + Format(Val(row("RoundOff").ToString), "0.00")
                            GSTNNo = row("GSTNNO").ToString()
                            GSTRegistrationType = row("GstRegistrationType").ToString()
                            TaxRate &= "," & row("TaxRate").ToString()
                            ' Taxtype and Tax are parallel comma lists in one cell: element i of
                            ' Tax is the amount for element i of Taxtype.
                            Dim StatusSplit = row("Taxtype").ToString().Split(",")
                            Dim AmtSum As Double = 0
                            Dim TaxAmount = row("Tax").ToString().Split(",")

                            ' Amounts are summed per tax type across the voucher's rows. For
                            ' example, a first row with Taxtype CGST,SGST and Tax 90,90, followed
                            ' by a row with the same types and Tax 9,9, leaves CGST at 99 and SGST
                            ' at 99. A type seen for the first time also stores this row's TaxRate
                            ' in TaxCompare.
                            For i = 0 To TaxAmount.Length - 1
                                If AmtTax.ContainsKey(StatusSplit(i)) Then

                                    AmtSum = Val(AmtTax(StatusSplit(i))) + Val(TaxAmount(i))
                                    AmtTax(StatusSplit(i)) = AmtSum
                                Else

                                    AmtTax.Add(StatusSplit(i), Val(TaxAmount(i)))
                                    TaxCompare.Add(StatusSplit(i), Val(row("TaxRate").ToString()))

                                End If
                            Next

                            ' The TotalTax and TaxRate strings appended here are replaced when the
                            ' voucher is flushed, because both are rebuilt there from AmtTax and
                            ' TaxCompare.
                            TotalTax = TotalTax & "," & Val(row("TAX").ToString())
                            NetAmt = NetAmt + "," & row("Amt").ToString()
                            If row("NARRATION").ToString() <> "" Then
                                nar = row("NARRATION").ToString()
                            End If
                            VchRefNo = row("VchRefNo").ToString
                            ' Keeps a running voucher total: the current value is read back as a
                            ' number, and the Val of this row's Amt combined with
                            ' ObjConMod.GetTotalAmount of its TAX cell is added to it.
                            TotalTotalAmt = Val(TotalTotalAmt.ToString()) + Val(row("Amt") + ObjConMod.GetTotalAmount((row("TAX"))))
                            VchType = VchType & "," & row("VchType").ToString
                            Godown = Godown & "," & row("GodownName").ToString
                            ' B1, B2 and B3 are parallel comma lists, and element i of each
                            ' describes one batch entry for this item.
                            Dim bf1 = (row("B1").ToString() & "").Split(",")
                            Dim bf2 = (row("B2").ToString() & "").Split(",")
                            Dim bf3 = (row("B3").ToString() & "").Split(",")
                            Dim pd As String = ""
                            ' The address parts are read by column position 11 to 14, so those
                            ' columns must keep their place on the sheet.
                            Mailing_addressLine = Trim(row(11).ToString()) & " " & Trim(row(12).ToString())
                            Mailing_addressline2 = Trim(row(13).ToString())
                            Mailing_State = Trim(row(14).ToString())
                            Mailing_Country = Trim(row("PinCode").ToString())
                            LedgGST = Trim(row("GSTNNO").ToString())
                            SALESTYPE = Trim(row("SalesType").ToString())
                            PartyName = Trim(row("BuyerName").ToString)

                            BuyerAddress = Trim(row("Buyer_Address").ToString)
                            BuyerAddress1 = Trim(row("Buyer_Address1").ToString)

                            BuyerStateName = Trim(row("Buyer_StateName").ToString)
                            BuyerCountry = Trim(row("Buyer_Country").ToString)
                            StateName = Trim(row("Supply_State").ToString)
                            BuyerGstRegistrationType = Trim(row("Buyer_GstRegistrationType").ToString)
                            BuyerGSTINNo = Trim(row("Buyer_GSTINNO").ToString)
                            ' Builds one record per batch, with fields separated by ÿ and each
                            ' record ended by ÿ and a comma. The fields are bf1; bf2 with the
                            ' unit, written twice; bf2 times bf3 to two decimals; and the godown.
                            ' For example, B1 L1, B2 5, B3 10, Unit Nos and GodownName Main give
                            ' L1ÿ5 Nosÿ5 Nosÿ50.00ÿMainÿ,.
                            For i As Integer = 0 To bf1.Length - 1
                                pd = pd & bf1(i) & "ÿ" & bf2(i) & " " & row("Unit").ToString & "ÿ" & bf2(i) & " " & row("Unit").ToString & "ÿ" & Format(Val(bf2(i)) * Val(bf3(i)), "0.00") & "ÿ" & row("GodownName") & "ÿ,"


                            Next
                            ' Column 40 is collected per item, each value followed by þ. Column 41
                            ' becomes the sales ledger only when column 42 holds Y, and a later
                            ' row with Y overrides an earlier one.
                            B = B & row(40) & "þ"
                            If row(42).ToString().ToUpper = "Y" Then
                                SalesLedger = row(41).ToString
                            End If
                            ' When MultipleLedger is Y, each such row's SalesLedger is appended,
                            ' giving one comma entry per row.
                            If row("MultipleLedger").ToString().ToUpper = "Y" Then
                                MultiSalesLedger = MultiSalesLedger & "," & row("SalesLedger").ToString
                            End If
                            ' Bill keeps one batch block per item: þ separates items, and ÿ
                            ' separates fields within a block.
                            Bill = Bill & pd & "þ"
                        Else
                            ' A new voucher number has arrived, so the voucher built so far is
                            ' posted first. On the very first row EndVCh is empty and nothing is
                            ' posted.
                            If EndVCh.Count > 0 Then

                                TaxType = ""
                                TotalTax = ""

                                TaxRate = ""
                                ' Rebuilds TaxType, TotalTax and TaxRate as comma lists in the
                                ' hashtable's own enumeration order, not sheet order. TaxRate is
                                ' read from TaxCompare at the same index, which relies on both
                                ' tables holding the same keys. For example, CGST 99 and SGST 99
                                ' yield TaxType CGST,SGST and TotalTax 99,99, in whichever order
                                ' the table lists them.
                                For ii As Integer = 0 To AmtTax.Count - 1
                                    If TaxType <> "" Then
                                        TaxType = TaxType & "," & AmtTax.Keys(ii)
                                        TotalTax = TotalTax & "," & AmtTax.Values(ii)
                                        TaxRate = TaxRate & "," & TaxCompare.Values(ii)
                                    Else
                                        TaxType = AmtTax.Keys(ii)
                                        TotalTax = AmtTax.Values(ii)
                                        TaxRate = TaxCompare.Values(ii)

                                    End If
                                Next

                                ' Text fields are passed through ObjConMod.ConverToEncode before
                                ' posting. The tax type list is upper-cased, and OUTPUT or OUT PUT
                                ' is replaced with INPUT or IN PUT, so Output CGST is sent as
                                ' INPUT CGST. The voucher key is the current time to the
                                ' millisecond followed by VchNo: seventeen digits, then for
                                ' example S12.
                                Dim posted As Boolean = ObjConMod.PostSalesVchImportUtility(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(LedgName), ObjConMod.ConverToEncode(Item), Qty, Unit, Rate,
                                                                                             ObjConMod.ConverToEncode(Replace(Replace((TaxType).ToUpper(), "OUTPUT", "INPUT"), "OUT PUT", "IN PUT")), TaxRate, TotalTax.ToString, TotalTotalAmt,
                                                                                             txtIpAdd.Text & ":" & txtPort.Text, txtPort.Text, ObjConMod.ConverToEncode(nar) & "ÿ" & VchRefNo, Date1, Format(Now, "yyyyMMddHHmmssfff") & VchNo,
                                                                                             ObjConMod.ConverToEncode(TAXPARENT), NetAmt, Bill, Godown, ObjConMod.ConverToEncode(Mailing_addressLine), "", Mailing_addressline2, Mailing_Country, LedgGST, B, VchType,
                                                                                             GSTNNo, Mailing_addressline2, Mailing_State, HSNCODE, ITEMMASTERIGST, SalesLedger, RoundOff, SALESTYPE, MultiSalesLedger, OpeningStock, OpeningRate,
                                                                                             OpeningValue, GSTRegistrationType, BillRefernceType, BillRefernceNo, BillRefernceAmount, PartyName, BuyerAddress, BuyerAddress1, BuyerCountry, BuyerStateName,
                                                                                             BuyerGstRegistrationType, BuyerGSTINNo, StateName, HSNDESC, PARTNO, SlabDiscount)
                                ' Only a posted voucher is marked, so a failed post leaves its
                                ' rows at N and a later run retries them. VchNo still holds the
                                ' previous voucher's number here, because it is reassigned further
                                ' down in this branch.
                                If posted Then
                                    ' VchNo & '' compares the cell as text, so numeric voucher
                                    ' numbers in the sheet still match the string parameter. OleDb
                                    ' binds the ? placeholder by position and does not match on
                                    ' the parameter name, and every row of the voucher is updated
                                    ' at once.
                                    Dim cmd As OleDbCommand = New OleDbCommand("UPDATE [Sales$]  SET Imported='Y' WHERE (VchNo & '')=?", cn)
                                    cmd.Parameters.AddWithValue("@VchNo", VchNo)
                                    cmd.ExecuteNonQuery()
                                    cnt += 1
                                    UpdateLabelText(cnt & " Vouchers Posted.")
                                End If


                            End If

                            ' Resets the tax tables and seeds them from this first row. A tax type
                            ' repeated within one row's Taxtype list makes Add throw, and control
                            ' falls to the outer Catch.
                            TaxIGST.Clear()
                            AmtTax = New Hashtable
                            TaxCompare = New Hashtable
                            Dim TaxTypeSplit = row("Taxtype").ToString().Split(",")
                            Dim TaxSplit = row("Tax").ToString().Split(",")
                            For i = 0 To TaxSplit.Length - 1
                                AmtTax.Add(TaxTypeSplit(i), Val(TaxSplit(i)))
                                TaxCompare.Add(TaxTypeSplit(i), Val(row("TaxRate").ToString()))
                            Next
                            TaxIGST.Add(row("TaxType").ToString)
                            VchType = row("VchType").ToString

                            ' Registering the number here sends this voucher's following rows down
                            ' the continuation branch.
                            EndVCh.Add(row("VchNo").ToString())

                            ' Name and Date come from the first row only, giving the party ledger
                            ' and the voucher date. Later rows overwrite the address, buyer and
                            ' narration fields instead.
                            LedgName = Trim(row("Name").ToString())
                            Date1 = Trim(row("Date").ToString())
                            nar = ""



                            If row("NARRATION").ToString() <> "" Then
                                nar = row("NARRATION").ToString()
                            End If
                            VchRefNo = row("VchRefNo").ToString
                            Mailing_addressLine = Trim(row(11).ToString()) & " " & Trim(row(12).ToString())
                            Mailing_addressline2 = Trim(row(13).ToString())
                            Mailing_State = Trim(row(14).ToString())
                            Mailing_Country = Trim(row("PinCode").ToString())
                            LedgGST = Trim(row("GSTNNO").ToString())
                            GSTRegistrationType = row("GstRegistrationType").ToString()
                            SALESTYPE = Trim(row("SalesType").ToString())
                            PartyName = Trim(row("BuyerName").ToString)

                            BuyerAddress = Trim(row("Buyer_Address").ToString)
                            BuyerAddress1 = Trim(row("Buyer_Address1").ToString)

                            BuyerStateName = Trim(row("Buyer_StateName").ToString)
                            BuyerCountry = Trim(row("Buyer_Country").ToString)
                            StateName = Trim(row("Supply_State").ToString)
                            BuyerGstRegistrationType = Trim(row("Buyer_GstRegistrationType").ToString)
                            BuyerGSTINNo = Trim(row("Buyer_GSTINNO").ToString)
                            ' Clearing both ledgers stops a value from the previous voucher
                            ' carrying over. The first row's SalesLedger starts the list without a
                            ' leading comma.
                            MultiSalesLedger = ""
                            SalesLedger = ""

                            If row(42).ToString().ToUpper = "Y" Then
                                SalesLedger = row(41).ToString
                            End If
                            If row("MultipleLedger").ToString().ToUpper = "Y" Then
                                MultiSalesLedger = row("SalesLedger").ToString
                            End If
                            VchNo = row("VchNo").ToString
                            Godown = row("GodownName").ToString
                            ' A blank voucher number stops the whole import: the connection is
                            ' closed and the method returns before the summary message. Vouchers
                            ' already posted keep their Y mark.
                            If VchNo = "" Then
                                cn.Close()
                                MsgBox("Please check voucher No.")
                                Exit Sub
                            End If


                            ' Each list field restarts with this row's value and no leading comma,
                            ' so the continuation rows supply their own separator.
                            Item = row("ItemName").ToString()
                            Qty = row("Qty").ToString()
                            Rate = row("Rate").ToString()
                            Unit = row("Unit").ToString()
                            ' Same fallback as for continuation rows: a missing column gives 0.
                            Try
                                OpeningStock = row("OpeningStock").ToString()
                            Catch ex As Exception
                                OpeningStock = "0"
                            End Try
                            Try
                                OpeningRate = row("OpeningRate").ToString()
                            Catch ex As Exception
                                OpeningRate = "0"
                            End Try
                            Try
                                OpeningValue = row("OpeningValue").ToString()
                            Catch ex As Exception
                                OpeningValue = "0"
                            End Try
                            Try
                                BillRefernceType = Trim(row("BillRefType").ToString())
                                BillRefernceNo = Trim(row("BillRefNo").ToString())
                                BillRefernceAmount = Trim(row("BillRefAmount").ToString())

                            Catch ex As Exception

                            End Try
                            ' The round-off total restarts at this row's value, rounded to two
                            ' decimals.
                            RoundOff = Format(Val(row("RoundOff").ToString), "0.00")
                            B = row(40).ToString() & "þ"
                            ITEMMASTERIGST = row("ITEMMASTERIGST").ToString()
                            HSNCODE = row("HSNCODE").ToString()
                            SlabDiscount = row("ItemDiscountSlab").ToString()
                            HSNDESC = row("HSNDESC").ToString()
                            PARTNO = row("PARTNO").ToString()
                            GSTNNo = row("GSTNNO").ToString()

                            TaxType = row("TaxType").ToString
                            TaxRate = row("TaxRate").ToString
                            TAXPARENT = row("TaxParent").ToString()
                            ' TotalTax starts as GetTotalAmount of the TAX cell, and TotalTotalAmt
                            ' as Amt plus that value. The continuation branch keeps adding to
                            ' TotalTotalAmt.
                            TotalTax = ObjConMod.GetTotalAmount((row("TAX")))
                            TotalAmt = Val(row("TAX").ToString())
                            NetAmt = row("Amt").ToString()
                            TotalTotalAmt = Val(row("Amt")) + TotalTax
                            Dim bf1 = (row("B1").ToString() & "").Split(",")
                            Dim bf2 = (row("B2").ToString() & "").Split(",")
                            Dim bf3 = (row("B3").ToString() & "").Split(",")
                            Dim pd As String = ""
                            For i As Integer = 0 To bf1.Length - 1
                                pd = pd & bf1(i) & "ÿ" & bf2(i) & " " & row("Unit").ToString & "ÿ" & bf2(i) & " " & row("Unit").ToString & "ÿ" & Format(Val(bf2(i)) * Val(bf3(i)), "0.00") & "ÿ" & row("GodownName") & "ÿ,"
                            Next

                            Bill = pd & "þ"
                        End If
                    Next

                    ' After the loop the last voucher has not been posted yet, so it is posted
                    ' here when a party name and a voucher number were read. If no row started a
                    ' voucher, both are empty and nothing is posted.
                    If Trim(LedgName) <> "" And VchNo <> "" Then

                        TaxType = ""
                        TotalTax = ""

                        TaxRate = ""
                        ' Same rebuild of the tax lists as in the in-loop flush.
                        For ii As Integer = 0 To AmtTax.Count - 1
                            If TaxType <> "" Then
                                TaxType = TaxType & "," & AmtTax.Keys(ii).ToString()
                                TotalTax = TotalTax & "," & AmtTax.Values(ii).ToString()
                                TaxRate = TaxRate & "," & TaxCompare.Values(ii).ToString()
                            Else
                                TaxType = AmtTax.Keys(ii).ToString()
                                TotalTax = AmtTax.Values(ii).ToString()
                                TaxRate = TaxCompare.Values(ii).ToString()
                            End If
                        Next
                        ' Same call as the in-loop flush, except that only the first VchType entry
                        ' is passed and the narration and VchRefNo are encoded together as one
                        ' string.
                        Dim posted As Boolean = ObjConMod.PostSalesVchImportUtility(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(LedgName), ObjConMod.ConverToEncode(Item), Qty, Unit, Rate,
                                                                                   ObjConMod.ConverToEncode(Replace(Replace((TaxType).ToUpper(), "OUTPUT", "INPUT"), "OUT PUT", "IN PUT")), TaxRate, TotalTax.ToString, TotalTotalAmt,
                                                                                   txtIpAdd.Text & ":" & txtPort.Text, txtPort.Text, ObjConMod.ConverToEncode(nar & "ÿ" & VchRefNo), Date1, Format(Now, "yyyyMMddHHmmssfff") & VchNo,
                                                                                   ObjConMod.ConverToEncode(TAXPARENT), NetAmt, Bill, Godown, ObjConMod.ConverToEncode(Mailing_addressLine), "", Mailing_addressline2, Mailing_Country, LedgGST, B, VchType.Split(",")(0),
                                                                                   GSTNNo, Mailing_addressline2, Mailing_State, HSNCODE, ITEMMASTERIGST, SalesLedger, RoundOff, SALESTYPE, MultiSalesLedger, OpeningStock, OpeningRate,
                                                                                   OpeningValue, GSTRegistrationType, BillRefernceType, BillRefernceNo, BillRefernceAmount, PartyName, BuyerAddress, BuyerAddress1, BuyerCountry, BuyerStateName,
                                                                                   BuyerGstRegistrationType, BuyerGSTINNo, StateName, HSNDESC, PARTNO, SlabDiscount)
                        ' Marks the last voucher's rows as imported over the second connection.
                        If posted Then
                            Dim cmd As New OleDbCommand
                            cmd.CommandText = "UPDATE [Sales$]  SET Imported='Y' WHERE (VchNo & '')=?"
                            cmd.Parameters.AddWithValue("@VchNo", VchNo)
                            cmd.Connection = cn
                            cmd.ExecuteNonQuery()
                            cmd.Cancel()
                            cnt += 1
                            UpdateLabelText(cnt & " Vouchers Posted.")
                        End If


                    End If


                End If
            End If
            ' When the dialog was cancelled, cn is Nothing; the empty Catch absorbs the error from
            ' Close so the summary message still appears.
            Try
                cn.Close()
            Catch ex As Exception

            End Try
            ' cnt counts successful posts, not rows, so a voucher of five rows adds 1.
            If cnt > 0 Then
                MsgBox(cnt & " Vouchers Imported Successfully.")
            Else
                MsgBox("No Vouchers Imported.")
            End If
        Catch ex As Exception
            ' Any error from opening, reading, posting or updating lands here. Vouchers marked
            ' before the error stay at Y, so a rerun imports only the rows still marked N.
            If cn IsNot Nothing Then cn.Close()
            MsgBox("Not Imported.Please Check Tally or Excel file.")
        End Try

    End Sub

End Class
