' Imports purchase vouchers from a chosen Excel workbook into the accounting system, one posting
' per voucher number. Rows come from the Purchase sheet where Imported is N, sorted by VchNo and
' TaxType, so the lines of one voucher arrive together. While consecutive rows share a VchNo,
' their item, quantity, rate, tax and stock-entry values are collected into delimited strings and
' per-tax-type totals. When a new VchNo appears, and once more after the last row, the collected
' voucher goes to ObjConMod.PostPurchaseVchImportUtility. Each accepted voucher gets Imported set
' to Y in the sheet, so a later run skips it.
Imports System.IO
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient


Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

#Region "Purchase"
    ''' <summary>
    ''' Runs the whole import on the UI thread: pick the file, read the pending rows, group and post
    ''' them, then report how many vouchers were posted.
    ''' </summary>
    Sub PurchaseImportSub()
        Dim Conn As OleDbConnection
        ' Despite its name, this holds the Amt column of each row of the current voucher, joined
        ' with commas.
        Dim TaxRegNO As String
        Dim ItemDetails As String
        Dim Country As String
        Dim Godown As String
        Dim ItemGSTNO As String
        Dim HSNCODE As String
        Dim BillNo As String
        Dim ItemDiscountSlab As String
        Dim ItemName As String
        Dim ItemMasterIGST As String
        Dim NetAmount As String
        Dim Qty As String
        Dim Rate As String
        ' Holds a running tax total while rows are collected, then the comma-joined per-type
        ' amounts built from dicTax just before posting.
        Dim TaxAmtCombine As String
        Dim ItemMasterID As String
        Dim Unit As String
        Dim PurchaseType As String
        Dim VchType As String
        Dim dtRow As DataRow
        Dim cmd As OleDbCommand
        Dim iCount As Integer
        Dim oledbAdapter As OleDbDataAdapter
        Dim VatAmt As Double
        Try

            ' iCount counts only the vouchers the utility accepted; it drives the progress label
            ' and the final message.
            iCount = 0
            Dim ExcelPath As String = ""
            Dim ExcelConString As String = ""
            Dim SelectStr As String = ""
            Dim talDataTable As New DataTable()
            Dim ofd As New OpenFileDialog
            Dim ofdMaster As New OpenFileDialog
            pnlLoading.Visible = True
            ofdMaster.Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
            ofdMaster.Title = "Choose Excel File"

            ' Cancelling leaves Conn unassigned and skips all reading; the method still goes on to
            ' the final Close and the message.
            If ofdMaster.ShowDialog() = DialogResult.Cancel Then
            Else
                ExcelPath = ofdMaster.FileName
                If Path.GetExtension(ofdMaster.FileName) = ".xls" Then
                    ' The .xls and .xlsx paths use different connection templates; both take the
                    ' file name, "YES" and a third argument that is 1 here.
                    ExcelConString = String.Format(Excel03ConString, ofdMaster.FileName, "YES", "1")
                Else
                    ExcelConString = String.Format(Excel07ConString, ofdMaster.FileName, "YES", "1")
                End If

                Conn = New OleDbConnection(ExcelConString)

                Conn.Open()
                ' The sort keeps rows with the same VchNo adjacent, which the grouping loop below
                ' depends on, and the filter leaves out rows marked by earlier runs.
                SelectStr = "Select * FROM [Purchase$] where UCASE([IMPORTED])='N' ORDER By VchNo,[TaxType]"

                oledbAdapter = New System.Data.OleDb.OleDbDataAdapter(SelectStr, Conn)
                oledbAdapter.Fill(talDataTable)

                ' Nothing is posted when no row is pending, and the method reports "No Vouchers
                ' Imported."
                If talDataTable.Rows.Count > 0 Then


                    ' The workbook is reopened with the third template argument set to 0, and this
                    ' second connection runs the UPDATE statements that mark posted vouchers.
                    Conn.Close()
                    If Path.GetExtension(ofdMaster.FileName) = ".xls" Then
                        ExcelConString = String.Format(Excel03ConString, ofdMaster.FileName, "YES", "0")
                    Else
                        ExcelConString = String.Format(Excel07ConString, ofdMaster.FileName, "YES", "0")
                    End If

                    Conn = New OleDbConnection(ExcelConString)

                    Conn.Open()
                    Dim VchNo As String = ""
                    Dim Party As String = ""
                    Dim MultipleLedger As String = ""
                    Dim Naration As String = ""
                    Dim VCHDATE As String = ""
                    Dim RoundOFF As Double = 0
                    Dim OpeningStock As String = ""
                    Dim OpeningRate As String = ""
                    Dim OpeningValue As String = ""
                    Dim GSTReg As String = "Regular"
                    Dim BillRefType As String = ""
                    Dim BillRefNo As String = ""
                    Dim BillRefAmount As String = ""
                    Dim PartyAddress As String = ""
                    Dim Pincode As String = ""
                    Dim State As String = ""
                    Dim GSTNO As String = ""
                    ' Lists every VchNo seen so far. A row whose VchNo is already listed continues
                    ' the open voucher; any other row first posts the open voucher and then starts
                    ' a new one.
                    Dim DuplicateVchNo As New ArrayList
                    Dim imported2 As Boolean = False
                    Dim dictTax As New ArrayList
                    ' dicTax maps each tax type of the open voucher to its summed amount, and
                    ' TaxRATE maps the same keys to the rate from the first row that brought that
                    ' type. Both get the same keys in the same order, so reading them by position
                    ' keeps type, amount and rate aligned.
                    Dim dicTax As New Hashtable
                    Dim reverseCharge As String = ""
                    Dim TaxRATE As New Hashtable
                    Dim TaxTypeCombine As String
                    Dim TaxRateCombine As String

                    For Each dtRow In talDataTable.Rows
                        ' Continuation row: its values are added to the open voucher, and Party
                        ' and VCHDATE keep the values from the voucher's first row.
                        If DuplicateVchNo.Contains(dtRow("VchNo").ToString()) Then
                            Dim DicTaxArr() As String
                            Dim DicTaxArr2() As String
                            Dim B1DicArray() As String
                            Dim B2DicArray() As String
                            Dim B3DicArray() As String
                            Dim BGStockItem As String
                            Dim BGStockItemCombine As String

                            ItemName = ItemName + "," + dtRow("ItemName").ToString()
                            Try
                                ' If the column is missing, the indexer throws and "0" is appended
                                ' instead, so the list keeps one entry per row.
                                OpeningStock = OpeningStock + "," + dtRow("OpeningStock").ToString()
                            Catch ex As Exception
                                OpeningStock = OpeningStock + "," + "0"
                            End Try
                            Try
                                OpeningRate = OpeningRate + "," + dtRow("OpeningRate").ToString()
                            Catch ex As Exception
                                OpeningRate = OpeningRate + "," + "0"
                            End Try
                            Try
                                OpeningValue = OpeningValue + "," + dtRow("OpeningValue").ToString()
                            Catch ex As Exception
                                OpeningValue = OpeningValue + "," + "0"
                            End Try
                            Try
                                ' These bill reference fields, like the address, state, GST and
                                ' narration below, are overwritten here, so the last row of the
                                ' voucher supplies them.
                                BillRefType = Trim(dtRow("BillRefType").ToString())
                                BillRefNo = Trim(dtRow("BillRefNo").ToString())
                                BillRefAmount = Trim(dtRow("BillRefAmount").ToString())
                            Catch ex As Exception

                            End Try
                            Qty = Qty + "," + dtRow("Qty").ToString()
                            Unit = Unit + "," + dtRow("Unit").ToString()

                            Rate = Rate + "," + dtRow("Rate").ToString()

                            VchType = VchType + "," + dtRow("VchType").ToString()
                            HSNCODE = HSNCODE + "," + dtRow("HSNCODE").ToString()
                            ItemDiscountSlab = ItemDiscountSlab + "," + dtRow("ItemDiscountSlab").ToString()
                            ItemGSTNO = dtRow("GSTNNO").ToString()
                            ItemMasterIGST = ItemMasterIGST + "," + dtRow("ITEMMASTERIGST").ToString()
                            PurchaseType = Trim(dtRow("PurchaseType").ToString())
                            ' Each row's RoundOff is rounded to two decimals before it is added;
                            ' for example 0.004 and 0.126 become 0.00 and 0.13, for a total of
                            ' 0.13.
                            RoundOFF += CDbl(Format(Val(dtRow("RoundOff").ToString()), "0.00"))

                            TaxAmtCombine = CDbl(TaxAmtCombine) + Val(dtRow("TAX").ToString())
                            TaxRegNO = TaxRegNO + "," + dtRow("Amt").ToString()
                            ' The net amount grows by each row's Amt plus whatever
                            ' ObjConMod.GetTotalAmount returns for its TAX cell.
                            NetAmount = Val(NetAmount.ToString()) + Val(dtRow("Amt") + ObjConMod.GetTotalAmount(dtRow("TAX")))
                            Godown = Godown + "," + dtRow("GodownName").ToString()

                            PartyAddress = Trim(dtRow("Address1").ToString()) + " " + Trim(dtRow("Address2").ToString())
                            State = Trim(dtRow("State").ToString())
                            Country = Trim(dtRow("Country").ToString())
                            Pincode = Trim(dtRow("PinCode").ToString())
                            GSTNO = Trim(dtRow("GSTNNO").ToString())
                            GSTReg = Trim(dtRow("GstRegistrationType").ToString())

                            Naration = dtRow("NARRATION").ToString()

                            ' The narration and VchRefNo are joined with a ÿ separator inside a
                            ' single string.
                            Naration = Naration + "ÿ" + dtRow("VchRefNo").ToString()

                            ' Purchase ledgers are collected only from rows whose MultipleLedger
                            ' flag is Y, whatever its case.
                            If dtRow("MultipleLedger").ToString().ToUpper() = "Y" Then
                                MultipleLedger = MultipleLedger + "," + dtRow("PurchaseLedger").ToString()
                            End If

                            ' TaxType and Tax are parallel comma lists: the nth amount belongs to
                            ' the nth type. TaxType needs at least as many entries as Tax.
                            DicTaxArr = dtRow("Taxtype").ToString().Split(",")


                            Dim TaxTotal As Double = 0.0

                            DicTaxArr2 = dtRow("Tax").ToString().Split(",")
                            For itmindex As Integer = 0 To DicTaxArr2.Length - 1

                                ' Amounts for a type that is already known are added together. For
                                ' example, CGST,SGST with 9,9 followed by 4.5,4.5 gives CGST=13.5
                                ' and SGST=13.5.
                                If dicTax.ContainsKey(DicTaxArr(itmindex)) Then
                                    TaxTotal = Val(dicTax(DicTaxArr(itmindex))) + Val(DicTaxArr2(itmindex))
                                    dicTax(DicTaxArr(itmindex)) = TaxTotal
                                Else
                                    dicTax.Add(DicTaxArr(itmindex), Val(DicTaxArr2(itmindex)))
                                    ' A new type takes this row's whole TaxRate cell as its rate,
                                    ' and later rows never change it.
                                    TaxRATE.Add(DicTaxArr(itmindex), Val(dtRow("TaxRate").ToString()))
                                End If

                            Next

                            ' B1, B2 and B3 are parallel comma lists. B2 and B3 need at least as
                            ' many entries as B1, or indexing them throws.
                            B1DicArray = (dtRow("B1").ToString() + "").Split(",")

                            B2DicArray = (dtRow("B2").ToString() + "").Split(",")

                            B3DicArray = (dtRow("B3").ToString() + "").Split(",")
                            BGStockItem = ""
                            BGStockItemCombine = ""

                            For itmindex As Integer = 0 To B1DicArray.Length - 1
                                ' Each B1 entry becomes B1ÿB2 UnitÿB2 UnitÿB2×B3ÿGodownÿ, so B1
                                ' "L1", B2 "5", B3 "20", Unit "Nos", Godown "Main" gives "L1ÿ5
                                ' Nosÿ5 Nosÿ100.00ÿMainÿ,".
                                BGStockItem = BGStockItem + B1DicArray(itmindex) + "ÿ" + B2DicArray(itmindex) + " " + dtRow("Unit").ToString() + "ÿ" + B2DicArray(itmindex) + " " + dtRow("Unit").ToString() + "ÿ" + Format(Val(B2DicArray(itmindex)) * Val(B3DicArray(itmindex)), "0.00") + "ÿ" & dtRow("GodownName") & "ÿ,"

                            Next

                            ' Columns 35 to 37 are read by position, so this code depends on the
                            ' sheet's column order. Bill numbers are kept one per row, each ending
                            ' in þ.
                            BillNo = BillNo & dtRow(35) & "þ"
                            ' The value in column 36 is taken only when column 37 holds Y.
                            If dtRow(37).ToString().ToUpper() = "Y" Then

                                reverseCharge = dtRow(36).ToString()

                            End If

                            ' ItemDetails gets one þ-terminated segment per row, which keeps each
                            ' row's stock entries apart.
                            ItemDetails = ItemDetails + BGStockItem + "þ"

                        Else
                            Dim DicTaxArr() As String
                            Dim DicTaxArr2() As String
                            Dim B1DicArray() As String
                            Dim B2DicArray() As String
                            Dim B3DicArray() As String
                            Dim BGStockItem As String
                            Dim BGStockItemCombine As String

                            ' A new VchNo arrived. If a voucher is already open, it is finished
                            ' and posted before this row starts the next one. On the first row
                            ' nothing is open yet.
                            If DuplicateVchNo.Count > 0 Then


                                TaxTypeCombine = ""
                                TaxAmtCombine = ""
                                TaxRateCombine = ""

                                ' Turns the two hashtables into three aligned comma lists of tax
                                ' types, summed amounts and rates, in the order the hashtable
                                ' enumerates them.
                                For itmindex As Integer = 0 To dicTax.Count - 1

                                    If TaxTypeCombine <> "" Then
                                        TaxTypeCombine = TaxTypeCombine & "," & dicTax.Keys(itmindex)
                                        TaxAmtCombine = TaxAmtCombine & "," & dicTax.Values(itmindex)
                                        TaxRateCombine = TaxRateCombine & "," & TaxRATE.Values(itmindex)
                                    Else
                                        TaxTypeCombine = dicTax.Keys(itmindex)
                                        TaxAmtCombine = dicTax.Values(itmindex)
                                        TaxRateCombine = TaxRATE.Values(itmindex)
                                    End If
                                Next

                                ' The utility receives the collected voucher. Name, party, item,
                                ' tax type, narration, tax parent and address are passed through
                                ' ConverToEncode. The voucher identifier is a millisecond
                                ' timestamp followed by VchNo, and only the first VchType is used.
                                If ObjConMod.PostPurchaseVchImportUtility(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(Party), ObjConMod.ConverToEncode(ItemName), Qty, Unit, Rate, ObjConMod.ConverToEncode(TaxTypeCombine), TaxRateCombine, TaxAmtCombine.ToString(), NetAmount, txtIpAdd.Text + ":" + txtPort.Text, txtPort.Text, ObjConMod.ConverToEncode(Naration), VCHDATE, Format(Now, "yyyyMMddHHmmssfff") + VchNo, ObjConMod.ConverToEncode(ItemMasterID), TaxRegNO, ItemDetails, Godown, ObjConMod.ConverToEncode(PartyAddress), "", State, Pincode, GSTNO, BillNo, VchType.Split(",")(0), PurchaseType, "", False, MultipleLedger, False, ItemGSTNO, State, Country, HSNCODE, ItemMasterIGST, reverseCharge, RoundOFF, PurchaseType, OpeningStock, OpeningRate, OpeningValue, GSTReg, BillRefType, BillRefNo, BillRefAmount, ItemDiscountSlab) Then

                                    ' Concatenating VchNo with '' turns the cell into text, so
                                    ' numeric voucher numbers match the string parameter. OleDb
                                    ' binds the ? by position, so the parameter name has no
                                    ' effect.
                                    cmd = New OleDbCommand("UPDATE [Purchase$]  SET Imported='Y' WHERE (VchNo & '')=?", Conn)
                                    cmd.Parameters.AddWithValue("@VchNo", VchNo)
                                    cmd.ExecuteNonQuery()

                                    imported2 = True
                                    iCount += 1
                                    UpdateLabelText(iCount & " Vouchers Posted.")

                                End If

                            End If

                            ' New hashtables are created so the tax totals of the posted voucher
                            ' cannot leak into the next one.
                            dicTax = New Hashtable
                            TaxRATE = New Hashtable

                            DicTaxArr = dtRow("Taxtype").ToString().Split(",")
                            DicTaxArr2 = dtRow("Tax").ToString().Split(",")
                            For itmindex As Integer = 0 To DicTaxArr2.Length - 1

                                dicTax.Add(DicTaxArr(itmindex), Val(DicTaxArr2(itmindex)))
                                TaxRATE.Add(DicTaxArr(itmindex), Val(dtRow("TaxRate").ToString()))

                            Next

                            dictTax.Clear()
                            dictTax.Add(dtRow("TaxType").ToString())
                            ' This VchNo is recorded so that the rows after it are treated as
                            ' continuation rows.
                            DuplicateVchNo.Add(dtRow("VchNo").ToString())


                            ' Party and date are taken once, from the first row of the voucher.
                            Party = Trim(dtRow("Name").ToString())
                            VCHDATE = Trim(dtRow("Date").ToString())

                            PartyAddress = Trim(dtRow("Address1").ToString()) + " " + Trim(dtRow("Address2").ToString())
                            State = Trim(dtRow("State").ToString())
                            Country = Trim(dtRow("Country").ToString())
                            Pincode = Trim(dtRow("PinCode").ToString())
                            GSTNO = Trim(dtRow("GSTNNO").ToString())
                            GSTReg = Trim(dtRow("GstRegistrationType").ToString())
                            PurchaseType = Trim(dtRow("PurchaseType").ToString())

                            Naration = dtRow("NARRATION").ToString()
                            VchNo = dtRow("VchNo").ToString()

                            Godown = dtRow("GodownName").ToString()
                            Naration = Naration + "ÿ" + dtRow("VchRefNo").ToString()

                            MultipleLedger = ""
                            BillNo = dtRow(35).ToString() + "þ"

                            If dtRow(37).ToString().ToUpper() = "Y" Then

                                reverseCharge = dtRow(36).ToString()

                            End If


                            If dtRow("MultipleLedger").ToString().ToUpper() = "Y" Then
                                MultipleLedger = dtRow("PurchaseLedger").ToString()
                            End If


                            ' A blank VchNo stops the whole import at once. Vouchers posted before
                            ' this point stay posted and marked, and no count message is shown.
                            If VchNo = "" Then
                                Conn.Close()
                                MsgBox("Please check voucher No.")
                                Exit Sub
                            End If
                            ' The collected strings restart from this row's values with no leading
                            ' comma, and continuation rows then add ",value" to them.
                            ItemName = dtRow("ItemName").ToString()
                            Qty = dtRow("Qty").ToString()

                            Rate = dtRow("Rate").ToString()
                            Unit = dtRow("Unit").ToString()
                            'always provide default value for openning stock
                            Try

                                OpeningStock = dtRow("OpeningStock").ToString()
                            Catch ex As Exception
                                OpeningStock = "0"
                            End Try
                            Try

                                OpeningRate = dtRow("OpeningRate").ToString()
                            Catch ex As Exception
                                OpeningRate = "0"
                            End Try
                            Try

                                OpeningValue = dtRow("OpeningValue").ToString()
                            Catch ex As Exception
                                OpeningValue = "0"
                            End Try
                            Try
                                BillRefType = Trim(dtRow("BillRefType").ToString())
                                BillRefNo = Trim(dtRow("BillRefNo").ToString())
                                BillRefAmount = Trim(dtRow("BillRefAmount").ToString())
                            Catch ex As Exception

                            End Try


                            ' These single-row tax strings are replaced by the hashtable-built
                            ' lists whenever the voucher is posted.
                            TaxTypeCombine = dtRow("TaxType").ToString()
                            TaxRateCombine = dtRow("TaxRate").ToString()

                            ItemGSTNO = dtRow("GSTNNO").ToString()
                            HSNCODE = dtRow("HSNCODE").ToString()
                            ItemDiscountSlab = dtRow("ItemDiscountSlab").ToString()

                            ItemMasterIGST = dtRow("ITEMMASTERIGST").ToString()

                            ' Unlike continuation rows, this assignment restarts the rounding
                            ' total rather than adding to it.
                            RoundOFF = CDbl(Format(Val(dtRow("RoundOff").ToString()), "0.00"))

                            VchType = dtRow("VchType").ToString()
                            ItemMasterID = dtRow("TaxParent").ToString()
                            ' The first row's net amount is its Amt plus the value GetTotalAmount
                            ' returns for the TAX cell.
                            TaxAmtCombine = ObjConMod.GetTotalAmount(dtRow("TAX"))
                            VatAmt = Val(dtRow("TAX").ToString())
                            TaxRegNO = dtRow("Amt").ToString()
                            NetAmount = Val(dtRow("Amt")) + CDbl(TaxAmtCombine)
                            B1DicArray = (dtRow("B1").ToString() + "").Split(",")
                            B2DicArray = (dtRow("B2").ToString() + "").Split(",")
                            B3DicArray = (dtRow("B3").ToString() + "").Split(",")
                            BGStockItem = ""
                            BGStockItemCombine = ""


                            For i As Integer = 0 To B1DicArray.Length - 1

                                BGStockItem = BGStockItem + B1DicArray(i) + "ÿ" + B2DicArray(i) + " " + dtRow("Unit").ToString() + "ÿ" + B2DicArray(i) + " " + dtRow("Unit").ToString() + "ÿ" + Format(Val(B2DicArray(i)) * Val(B3DicArray(i)), "0.00") + "ÿ" & dtRow("GodownName") & "ÿ,"

                            Next

                            ' ItemDetails is replaced, not appended, and the first segment of the
                            ' new voucher begins here.
                            ItemDetails = BGStockItem + "þ"
                        End If

                    Next

                    ' After the loop the last voucher is still open, because only the arrival of a
                    ' new VchNo triggers a post, so it is posted here if it has a party and a
                    ' voucher number.
                    If Trim(Party) <> "" And VchNo <> "" Then
                        TaxTypeCombine = ""
                        TaxAmtCombine = ""
                        TaxRateCombine = ""
                        ' The combined tax lists are built the same way as in the in-loop post, so
                        ' both postings send the same format.
                        For itmindex As Integer = 0 To dicTax.Count - 1

                            If TaxTypeCombine <> "" Then
                                TaxTypeCombine = TaxTypeCombine & "," & dicTax.Keys(itmindex)
                                TaxAmtCombine = TaxAmtCombine & "," & dicTax.Values(itmindex)
                                TaxRateCombine = TaxRateCombine & "," & TaxRATE.Values(itmindex)
                            Else
                                TaxTypeCombine = dicTax.Keys(itmindex)
                                TaxAmtCombine = dicTax.Values(itmindex)
                                TaxRateCombine = TaxRATE.Values(itmindex)
                            End If
                        Next

                        ' The arguments are the same as for the in-loop post, so both paths must
                        ' be changed together.
                        If ObjConMod.PostPurchaseVchImportUtility(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(Party), ObjConMod.ConverToEncode(ItemName), Qty, Unit, Rate, ObjConMod.ConverToEncode(TaxTypeCombine), TaxRateCombine, TaxAmtCombine.ToString(), NetAmount, txtIpAdd.Text + ":" + txtPort.Text, txtPort.Text, ObjConMod.ConverToEncode(Naration), VCHDATE, Format(Now, "yyyyMMddHHmmssfff") + VchNo, ObjConMod.ConverToEncode(ItemMasterID), TaxRegNO, ItemDetails, Godown, ObjConMod.ConverToEncode(PartyAddress), "", State, Pincode, GSTNO, BillNo, VchType.Split(",")(0), PurchaseType, "", False, MultipleLedger, False, ItemGSTNO, State, Country, HSNCODE, ItemMasterIGST, reverseCharge, RoundOFF, PurchaseType, OpeningStock, OpeningRate, OpeningValue, GSTReg, BillRefType, BillRefNo, BillRefAmount, ItemDiscountSlab) Then

                            ' The marking UPDATE is the same as the in-loop one; the command is
                            ' only assembled property by property.
                            cmd = New OleDbCommand()
                            cmd.CommandText = "UPDATE [Purchase$]  SET Imported='Y' WHERE (VchNo & '')=?"
                            cmd.Parameters.AddWithValue("@VchNo", VchNo)
                            cmd.Connection = Conn
                            cmd.ExecuteNonQuery()
                            cmd.Cancel()
                            imported2 = True
                            iCount += 1
                            UpdateLabelText(iCount & " Vouchers Posted.")

                        End If

                    End If

                End If

            End If
            ' When the dialog was cancelled, Conn was never assigned, and the empty Catch absorbs
            ' the failed Close.
            Try
                Conn.Close()

            Catch ex As Exception
            End Try

            ' The message counts only vouchers the utility accepted. Rows of rejected vouchers
            ' stay N and will be offered again on the next run.
            If iCount > 0 Then
                MsgBox(iCount & " Vouchers Imported Successfully.")
            Else
                MsgBox("No Vouchers Imported.")
            End If

        Catch ex As Exception
            ' Any exception, such as a missing column outside the guarded reads or a non-numeric
            ' value in CDbl, ends the import with this message. Vouchers already posted stay
            ' marked Y.
            If Conn IsNot Nothing Then Conn.Close()
            MsgBox("Not Imported.Please Check Tally or Excel file.")

        End Try

    End Sub
#End Region
    ''' <summary>
    ''' This handler runs PaymentImportSub, not the purchase import above.
    ''' </summary>
    Private Sub BtnPaymentExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPaymentExcel.Click
        PaymentImportSub()
    End Sub

End Class
