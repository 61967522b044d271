' Builds one Tally XML import request for a purchase invoice, sends it through RTSlink, and
' returns True only when the reply is non-empty and has no line error. Parallel comma-separated
' lists describe the item lines: Items, Unit, Rate, Qty and ItemAmount share one index, and
' BatchName holds one group per item. Before the voucher, the request gets create messages for any
' units, stock items, party ledger, Purchase ledger and tax ledgers that IsExist does not find in
' the company. The voucher then posts the party, each tax ledger, and each item with its batches
' and its Purchase allocation.
Imports System.Math
Partial Module ObjConMod
#Region "Purchase"
    Public Function PostPurchaseVch(ByVal CmpName As String, ByVal PartyName As String, ByVal Items As String, ByVal Qty As String, _
                                    ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, _
                                    ByVal TaxAmount As String, ByVal NetAmount As String, ByVal ServerIp As String, ByRef TallyPort As Integer, _
                                    ByVal Narration As String, ByVal vDate As String, ByVal GUID As String, ByVal TaxParent As String, _
                                    ByVal ItemAmount As String, ByVal BatchName As String, ByVal GodownName As String) As Boolean
        ' Stays False unless the send succeeds, so every failure path, including any exception,
        ' returns False.
        Dim RevStatus As Boolean = False
        Dim TallyErr As String = ""
        Try
            Dim jCtr As Integer = 0
            Dim Result As String = ""
            Dim BatchNo As String = ""
            Dim Response As String
            Dim Rtslink As New RTSlinkDLL.RTSlink
            Rtslink.Init("RTSLINK_SERIAL_PLACEHOLDER")

            ' The header opens an Import Data request for the company in CmpName. All masters and
            ' the voucher are appended inside REQUESTDATA, so the closing tags added at the end
            ' must match this nesting.
            Result = "<ENVELOPE>" + vbCrLf + vbCrLf + "<HEADER>" + vbCrLf + "<TALLYREQUEST>Import Data</TALLYREQUEST>" + vbCrLf + "</HEADER>" + vbCrLf + "<BODY>" + vbCrLf + "<IMPORTDATA>" + vbCrLf + "<REQUESTDESC>" + vbCrLf + "<REPORTNAME>All Masters</REPORTNAME>" + vbCrLf + "<STATICVARIABLES>" + vbCrLf + "     <SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>" + vbCrLf + "</STATICVARIABLES>" + vbCrLf + "</REQUESTDESC>" + vbCrLf + "<REQUESTDATA>" + vbCrLf + vbCrLf

            ' Position j in each of these lists describes the same line item, so callers must give
            ' them in the same order.
            Dim ResArr() As String = Rate.Split(CChar(","))
            Dim NodeArr() As String = Items.Split(CChar(","))
            Dim SubArr() As String = Unit.Split(CChar(","))
            Dim QtyArr() As String = Qty.Split(CChar(","))

            ' Batch groups are separated by þ, one group per item position, and the voucher loop
            ' reads this array with the item index.
            Dim BarArr() As String = BatchName.Split(CChar("þ"))

            For jCtr = 0 To SubArr.Length - 1
                ' Blank units and repeats are skipped. IndexOf returns the first position of a
                ' value, so for Unit "Nos,Kg,Nos" the third entry finds 0 < 2 and is not checked
                ' again.
                If SubArr(jCtr) = "" Then

                ElseIf Array.IndexOf(SubArr, SubArr(jCtr)) < jCtr Then

                ElseIf IsExist(CmpName, "Unit", "$Name", SubArr(jCtr), ServerIp.Split(CChar(":"))(0).ToString, TallyPort) = False Then
                    ' A unit is created only when neither its $Name nor its OriginalName matches.
                    ' IsExist gets the host part of ServerIp and the port separately, so
                    ' "localhost:9000" passes "localhost".
                    If IsExist(CmpName, "Unit", "OriginalName", SubArr(jCtr), ServerIp.Split(CChar(":"))(0).ToString, TallyPort) = False Then
                        Result = Result + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & " <UNIT NAME=""" & ConverToEncode(SubArr(jCtr)) & """ ACTION=""CREATE"">" & vbCrLf & "  <NAME>" & ConverToEncode(SubArr(jCtr)) & "</NAME>" & vbCrLf & "  <ISSIMPLEUNIT>Yes</ISSIMPLEUNIT>" & vbCrLf & "  <FORPAYROLL>No</FORPAYROLL>" & vbCrLf & " </UNIT>" & vbCrLf + "</TALLYMESSAGE>" + vbCrLf + vbCrLf
                    End If
                End If
            Next
            For jCtr = 0 To NodeArr.Length - 1
                If NodeArr(jCtr) = "" Then
                    ' The first empty item name ends the loop, so names after a gap get no stock
                    ' item.
                    Exit For
                ElseIf NodeArr(jCtr) <> "" Then
                    Dim ItemUnit As String = ""
                    Dim RateVal As String = ""
                    Dim QtyVal As String = ""
                    ' Indexing past the end of a shorter list throws, so each lookup falls back to
                    ' an empty string.
                    Try
                        ItemUnit = SubArr(jCtr)
                    Catch ex As Exception
                        ItemUnit = ""
                    End Try
                    Try
                        RateVal = ResArr(jCtr)
                    Catch ex As Exception
                        RateVal = ""
                    End Try
                    Try
                        QtyVal = QtyArr(jCtr)
                    Catch ex As Exception
                        QtyVal = ""
                    End Try
                    ' Only the first occurrence of an item name is created, and only when no stock
                    ' item matches its $Name. Its base unit and rate come from the same position
                    ' in Unit and Rate.
                    If Array.IndexOf(NodeArr, NodeArr(jCtr)) = jCtr AndAlso IsExist(CmpName, "StockItem", "$Name", NodeArr(jCtr), ServerIp.Split(CChar(":"))(0).ToString, TallyPort) = False Then
                        Result = Result + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & "<STOCKITEM NAME=""" & ConverToEncode(NodeArr(jCtr)) & """ ACTION=""Create"">" & vbCrLf
                        Result = Result + "<NAME.LIST>" + vbCrLf + "<NAME>" & ConverToEncode(NodeArr(jCtr)) & "</NAME>" + vbCrLf + "</NAME.LIST>" + vbCrLf
                        Result = Result + "<BASEUNITS>" & ConverToEncode(SubArr(jCtr)) & "</BASEUNITS>" & vbCrLf
                        Result = Result + "<RATE>" & ResArr(jCtr) & "</RATE> </STOCKITEM>" & vbCrLf + "</TALLYMESSAGE>" + vbCrLf + vbCrLf
                    End If
                End If
            Next
            ' A missing party is created under Sundry Creditors so that the voucher's
            ' PARTYLEDGERNAME and first ledger entry resolve.
            If IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(CChar(":"))(0).ToString, TallyPort) = False Then
                Result = Result + "<!-- Create Ledger named ""Sample Party"" if it does not exist -->" + vbCrLf + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & "<LEDGER NAME=""" & ConverToEncode(PartyName) & """ ACTION=""Create"">" & vbCrLf
                Result = Result + "<NAME.LIST>" + vbCrLf + "<NAME>" & ConverToEncode(PartyName) & "</NAME>" + vbCrLf + "</NAME.LIST>" + vbCrLf
                Result = Result + "<PARENT>Sundry Creditors</PARENT>" & vbCrLf + "</LEDGER>" + vbCrLf + "</TALLYMESSAGE>" + vbCrLf + vbCrLf
            End If
            ' The fixed Purchase ledger is required because each item's accounting allocation
            ' below posts to it.
            If IsExist(CmpName, "Ledger", "$Name", "Purchase", ServerIp.Split(CChar(":"))(0).ToString, TallyPort) = False Then
                Result = Result + "<!-- Create Ledger named ""Purchase"" if it does not exist -->" + vbCrLf + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & "<LEDGER NAME=""Purchase"" ACTION=""Create"">" & vbCrLf
                Result = Result + "<NAME.LIST>" + vbCrLf + "<NAME>Purchase</NAME>" + vbCrLf + "</NAME.LIST>" + vbCrLf
                Result = Result + "<PARENT>Purchase Accounts</PARENT>" & vbCrLf + "</LEDGER>" + vbCrLf + "</TALLYMESSAGE>" + vbCrLf + vbCrLf
            End If

            ' Concatenating with "" turns Nothing into an empty string. Split then yields one
            ' empty element, and the tax loops end at once.
            TaxName = "" & (TaxName)
            TaxRate = "" & (TaxRate)
            TaxAmount = "" & (TaxAmount)
            TaxParent = "" & (TaxParent)
            ItemAmount = "" & ItemAmount

            Dim TaxArr() As String = TaxName.Split(CChar(","))
            Dim TaxRateArr() As String = TaxRate.Split(CChar(","))
            Dim TaxAmtArr() As String = TaxAmount.Split(CChar(","))
            Dim TaxParentArr() As String = TaxParent.Split(CChar(","))
            Dim ItemAmtArr() As String = ItemAmount.Split(CChar(","))

            For jCtr = 0 To TaxArr.Length - 1
                If TaxArr(jCtr) = "" Then
                    Exit For
                Else
                    ' Tax ledger names are upper-cased and turned from output to input, so "Vat
                    ' Output @5%" becomes "VAT INPUT @5%". The ledger entries below use the same
                    ' transform, so they match the ledgers created here.
                    If IsExist(CmpName, "Ledger", "$Name", Replace(Replace(TaxArr(jCtr).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT"), ServerIp.Split(CChar(":"))(0).ToString, TallyPort) = False Then
                        Result = Result + "<!-- Create Ledger named ""VAT Output @4%"" -->" + vbCrLf + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & "<LEDGER NAME=""" & Replace(Replace(TaxArr(jCtr).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT") & """ ACTION=""Create"">" & vbCrLf
                        Result = Result + "<NAME.LIST>" + vbCrLf + "<NAME>" & Replace(Replace(TaxArr(jCtr).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT") & "</NAME>" + vbCrLf + "</NAME.LIST>" + vbCrLf
                        ' The parent is inserted without encoding, and the comparison below
                        ' expects it already escaped as "&amp;".
                        Result = Result + "<PARENT>" + TaxParentArr(jCtr) + "</PARENT>" & vbCrLf
                        ' Only ledgers under this parent get a rate, taken from the same position
                        ' in TaxRate.
                        If TaxParentArr(jCtr) = "Duties &amp; Taxes" Then
                            Result = Result + "<RATEOFTAXCALCULATION>" + TaxRateArr(jCtr) + "</RATEOFTAXCALCULATION>" & vbCrLf
                        End If
                        Result = Result + "</LEDGER>" + vbCrLf + "</TALLYMESSAGE>" + vbCrLf + vbCrLf
                    End If
                End If
            Next

            ' REMOTEID and GUID both carry GUID, and DATE and EFFECTIVEDATE both carry vDate.
            ' Narration is split on the upper-cased ÿ: "Goods receivedŸBill No:123" gives
            ' reference "123" and narration "Goods received". Without the separator, the reference
            ' is empty and the whole text is the narration. NetAmount is passed unchanged, while
            ' tax and item amounts are negated, so its sign decides the party side.
            Result = Result + "<!-- Create Purchase Voucher -->" + vbCrLf + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" + vbCrLf + "<VOUCHER REMOTEID=""" & GUID & """ VCHTYPE=""Purchase"" ACTION=""Create"">" + vbCrLf + "<ISOPTIONAL>No</ISOPTIONAL>" + vbCrLf + "<USEFORGAINLOSS>No</USEFORGAINLOSS>" + vbCrLf + "<USEFORCOMPOUND>No</USEFORCOMPOUND>" + vbCrLf + "<VOUCHERTYPENAME>Purchase</VOUCHERTYPENAME>" + vbCrLf + "<DATE>" + vDate + "</DATE>" + vbCrLf + "<EFFECTIVEDATE>" + vDate + "</EFFECTIVEDATE>" + vbCrLf + "<ISCANCELLED>No</ISCANCELLED>" + vbCrLf + "<USETRACKINGNUMBER>No</USETRACKINGNUMBER>" + vbCrLf + "<ISPOSTDATED>No</ISPOSTDATED>" + vbCrLf + "<ISINVOICE>Yes</ISINVOICE>" + vbCrLf + "<DIFFACTUALQTY>No</DIFFACTUALQTY>" + vbCrLf + "<ASPAYSLIP>No</ASPAYSLIP>" + vbCrLf + "<GUID>" & GUID & "</GUID>" + vbCrLf + "<REFERENCE>" & ConverToEncode(If(Narration = "" Or Not Narration.Contains("ÿ".ToUpper), "", Narration.Split(CChar("ÿ".ToUpper))(1).Split(CChar(":"))(1))) & "" & "</REFERENCE>" & vbCrLf & "<PARTYLEDGERNAME>" & ConverToEncode(PartyName) & "</PARTYLEDGERNAME>" & vbCrLf & "<NARRATION>" & ConverToEncode(Narration.Split(CChar("ÿ".ToUpper))(0)) & "</NARRATION>" & vbCrLf & "<LEDGERENTRIES.LIST>" & vbCrLf & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf & "<LEDGERNAME>" & ConverToEncode(PartyName) & "</LEDGERNAME>" & vbCrLf & "<AMOUNT>" & NetAmount & "</AMOUNT>" & vbCrLf & "</LEDGERENTRIES.LIST>"
            ' As in the ledger loop, the first empty tax name ends the entries.
            For jCtr = 0 To TaxArr.Length - 1
                If TaxArr(jCtr) = "" Then
                    Exit For
                Else
                    ' A positive amount gets a "-" prefix on its original text, and anything else
                    ' becomes its absolute value. So "18.5" gives "-18.5", "-18.5" gives "18.5",
                    ' and non-numeric text gives 0.
                    Result = Result + "<LEDGERENTRIES.LIST>" + vbCrLf + "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" + vbCrLf + "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" + vbCrLf + "<LEDGERFROMITEM>No</LEDGERFROMITEM>" + vbCrLf + "<LEDGERNAME>" & Replace(Replace(TaxArr(jCtr).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT") & "</LEDGERNAME>" + vbCrLf + "<AMOUNT>" & IIf(Val(TaxAmtArr(jCtr)) > 0, "-" + TaxAmtArr(jCtr), Math.Abs(Val(TaxAmtArr(jCtr)))) & "</AMOUNT>" & vbCrLf & "</LEDGERENTRIES.LIST>" & vbCrLf
                End If
            Next
            For jCtr = 0 To NodeArr.Length - 1
                If NodeArr(jCtr) = "" Then
                    ' The first empty item name ends the inventory entries, as it does in the
                    ' stock item loop.
                    Exit For
                Else
                    Dim ItemUnit As String = ""
                    Dim RateVal As String = ""
                    Dim QtyVal As String = ""
                    Try
                        QtyVal = QtyArr(jCtr)
                    Catch ex As Exception
                        QtyVal = ""
                    End Try
                    Try
                        RateVal = ResArr(jCtr)
                    Catch ex As Exception
                        RateVal = ""
                    End Try
                    ' The item amount goes through Val before it is negated, so "1200.50" is
                    ' written as "-1200.5". Quantity and rate text is copied as given.
                    Result = Result + "<ALLINVENTORYENTRIES.LIST>" + vbCrLf + "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" + vbCrLf + "<STOCKITEMNAME>" + ConverToEncode(NodeArr(jCtr)) + "</STOCKITEMNAME>" + vbCrLf + "<AMOUNT>-" & Val(ItemAmtArr(jCtr)) & "</AMOUNT>" + vbCrLf + "<ACTUALQTY>" + QtyVal + "</ACTUALQTY>" + vbCrLf + "<BILLEDQTY>" + QtyVal + "</BILLEDQTY>" + vbCrLf + "<RATE>" + RateVal + "</RATE>" + vbCrLf
                    ' Within an item's group, batches are comma-separated, and each batch's fields
                    ' are separated by a lowercase ÿ.
                    Dim BarCode As String() = BarArr(jCtr).Split(CChar(","))
                    For ctr As Integer = 0 To BarCode.Length - 1
                        If Not Trim(BarCode(ctr)) = "" Then
                            Dim BtchNo As String() = BarCode(ctr).Split(CChar("ÿ"))
                            ' Batch fields are read by position: 0 batch name, 1 actual quantity,
                            ' 2 billed quantity, 3 amount (negated after Val), 4 godown, 5 order
                            ' number. A non-blank batch entry needs all six. The manufacture date
                            ' is set to the voucher date.
                            Result = Result + "<BATCHALLOCATIONS.LIST>" + vbCrLf + "<TRACKINGNUMBER/>" + vbCrLf + "<BATCHNAME>" & ConverToEncode(BtchNo(0)) & "</BATCHNAME>" + vbCrLf + "<GODOWNNAME>" & ConverToEncode(BtchNo(4)) & "</GODOWNNAME>" + vbCrLf + "<MFDON>" + vDate + "</MFDON>" + vbCrLf + "<EXPIRYPERIOD/>" + vbCrLf + "<AMOUNT>-" & Val(BtchNo(3)) & "</AMOUNT>" + vbCrLf + "<ACTUALQTY>" + BtchNo(1) + "</ACTUALQTY>" + vbCrLf + "<BILLEDQTY>" + BtchNo(2) + "</BILLEDQTY>" + vbCrLf + "<ORDERNO>" + BtchNo(5) + "</ORDERNO>" + vbCrLf + "</BATCHALLOCATIONS.LIST>" + vbCrLf
                        End If
                    Next
                    ' Each item's amount is also posted to the Purchase ledger, with the same
                    ' negated value as its inventory amount.
                    Result = Result + "<ACCOUNTINGALLOCATIONS.LIST>" + vbCrLf + "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" + vbCrLf + "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" + vbCrLf + "<LEDGERFROMITEM>No</LEDGERFROMITEM>" + vbCrLf + "<TAXCLASSIFICATIONNAME/>" + vbCrLf + "<LEDGERNAME>Purchase</LEDGERNAME>" + vbCrLf + "<AMOUNT>-" & Val(ItemAmtArr(jCtr)) & "</AMOUNT>" + vbCrLf + "</ACCOUNTINGALLOCATIONS.LIST>" + vbCrLf + "</ALLINVENTORYENTRIES.LIST>"
                End If
            Next

            ' Closes the voucher and the envelope opened in the header, in reverse order.
            Result = Result + "<INVOICEDELNOTES.LIST/>" & vbCrLf & "</VOUCHER>" + vbCrLf + "</TALLYMESSAGE>" + vbCrLf + "</REQUESTDATA>" + vbCrLf + "</IMPORTDATA>" + vbCrLf + "</BODY>" + vbCrLf + "</ENVELOPE>"
            ' Send gets the full ServerIp, port included, whereas the IsExist lookups above used
            ' only its host and TallyPort.
            Response = Rtslink.Send(Result, ServerIp)
            ' Success is judged from GetResponse: an empty reply or one containing LINEERROR
            ' leaves the result False.
            If Rtslink.GetResponse = "" Or Rtslink.GetResponse.Contains("<LINEERROR>") Then
                TallyErr = "Tally and Selected Company should be open. Please Check Again."
            Else
                RevStatus = True
            End If
        Catch ex As Exception
            ' Any exception while building or sending, such as a short tax, amount or batch list,
            ' ends here and the function returns False.
            TallyErr = "Tally and Selected Company should be open. Please Check Again."
        End Try
        Return RevStatus
    End Function
#End Region

End Module
