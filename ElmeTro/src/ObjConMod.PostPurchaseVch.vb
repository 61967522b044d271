Imports System, System.IO, System.Web
Imports System.Data, System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows.Forms.Form
Imports System.Windows.Forms
Imports RTSlinkDLL
Imports System.Security.Cryptography


Partial Module ObjConMod

    ''' <summary>
    ''' Builds a single Tally import envelope and posts it through RTSlink to ServerIp. The envelope
    ''' holds, in order: creation messages for any missing units, stock items, party ledger,
    ''' purchase ledger and tax ledgers, followed by one purchase voucher that uses them. The item
    ''' inputs are parallel comma-separated lists matched by position. ItemDesc and BatchName are
    ''' split on a different separator. The function returns True when Tally's response is non-empty
    ''' and contains no &lt;LINEERROR&gt;. It returns False on any other outcome, including a thrown
    ''' exception.
    ''' </summary>
    Function PostPurchaseVch(ByVal CmpName As String, ByVal PartyName As String, ByVal Items As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByVal NetAmount As String, ByVal ServerIp As String, ByRef TallyPort As Integer, ByVal Narration As String, ByVal vDate As String, ByVal GUID As String, ByVal TaxParent As String, ByVal ItemAmount As String, ByVal BatchName As String, ByVal GodownName As String, Optional ByVal Address1 As String = "", Optional ByVal Address2 As String = "", Optional ByVal StateName As String = "", Optional ByVal PinCode As String = "", Optional ByVal TinNo As String = "", Optional ByVal ItemDesc As String = "", Optional ByVal PurchaseLedger As String = "", Optional ByVal PurchaseVoucherType As String = "", Optional ByVal GodownNameDefault As String = "", Optional ByVal IsConvertDescToBatch As Boolean = False, Optional ByVal PurchaseLedgerMulti As String = "", Optional IsConvertBatchToDesc As Boolean = False) As Boolean
        Dim vIsSucess As Boolean = False
        Dim vMessage As String = ""
        ' A blank PurchaseLedger falls back to a ledger named Purchase, which is checked and
        ' created further down if absent.
        If PurchaseLedger.Trim = "" Then
            PurchaseLedger = "Purchase"
        End If
        ' A blank voucher type falls back to Purchase, which fills both the VCHTYPE attribute and
        ' VOUCHERTYPENAME.
        If PurchaseVoucherType.Trim = "" Then
            PurchaseVoucherType = "Purchase"
        End If
        Try
            Dim i As Integer = 0

            Dim vImportVch As String = ""
            Dim result As String = ""
            ' Create a Tally object
            Dim objTally As New RTSlinkDLL.RTSlink
            ' The RTSlink object has to be initialised before Send and GetResponse are called on
            ' it at the end of the function.
            objTally.Init("YOUR-RTSLINK-KEY")

            ' The envelope is built by appending strings. STATICVARIABLES picks the target
            ' company, so every master and the voucher below land in CmpName.
            vImportVch = "<ENVELOPE>" + vbNewLine + vbNewLine
            vImportVch = vImportVch + "<HEADER>" + vbNewLine + "<TALLYREQUEST>Import Data</TALLYREQUEST>" + vbNewLine + "</HEADER>" + vbNewLine
            vImportVch = vImportVch + "<BODY>" & vbNewLine
            vImportVch = vImportVch + "<IMPORTDATA>" & vbNewLine
            vImportVch = vImportVch + "<REQUESTDESC>" & vbNewLine
            vImportVch = vImportVch + "<REPORTNAME>All Masters</REPORTNAME>" & vbNewLine
            vImportVch = vImportVch + "<STATICVARIABLES>" & vbNewLine
            vImportVch = vImportVch + "     <SVCURRENTCOMPANY>" + CmpName + "</SVCURRENTCOMPANY>" + vbNewLine
            vImportVch = vImportVch + "</STATICVARIABLES>" & vbNewLine
            vImportVch = vImportVch + "</REQUESTDESC>" & vbNewLine
            vImportVch = vImportVch + "<REQUESTDATA>" & vbNewLine & vbNewLine
            Dim arrItem() As String
            Dim arrRate() As String
            Dim arrPurchaseLedgerMulti() As String
            Dim arrAmount() As String
            Dim arrUnit() As String
            Dim arrQty() As String

            Dim arrItemDesc() As String

            Dim arrBatchName() As String

            ' These lists are positional: entry i of Items, Rate, Unit, Qty and
            ' PurchaseLedgerMulti (and ItemAmount below) all describe the same invoice line. For
            ' example, Items "A,B" with Qty "2 Nos,3 Nos" and Unit "Nos,Nos" gives two lines.
            arrRate = Rate.Split(",")
            arrItem = Items.Split(",")
            arrPurchaseLedgerMulti = PurchaseLedgerMulti.Split(",")
            arrUnit = Unit.Split(",")
            arrQty = Qty.Split(",")

            ' Descriptions and batches are split on a separate character because each item's own
            ' entry is itself comma-separated (several description lines or several batches per
            ' item).
            arrItemDesc = ItemDesc.Split("þ")
            arrBatchName = BatchName.Split("þ")

            ' Array.IndexOf(...) = i handles only the first occurrence of each unit name. With
            ' Unit "Nos,Kg,Nos", Nos is checked at index 0 and Kg at 1, and index 2 is skipped, so
            ' no unit is created twice.
            For i = 0 To arrUnit.Length - 1
                If arrUnit(i) <> "" AndAlso Array.IndexOf(arrUnit, arrUnit(i)) = i Then
                    ' The host is the part of ServerIp before ":", and the port comes from
                    ' TallyPort. A unit is created only when it matches neither by $Name nor by
                    ' OriginalName.
                    If IsExist(CmpName, "Unit", "$Name", arrUnit(i), ServerIp.Split(":")(0), CStr(TallyPort)) = False Then
                        If IsExist(CmpName, "Unit", "OriginalName", arrUnit(i), ServerIp.Split(":")(0), CStr(TallyPort)) = False Then

                            vImportVch = vImportVch + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine
                            vImportVch = vImportVch + " <UNIT NAME=""" & arrUnit(i) & """ ACTION=""CREATE"">" & vbNewLine
                            vImportVch = vImportVch + "  <NAME>" & arrUnit(i) & "</NAME>" & vbNewLine
                            vImportVch = vImportVch + "  <ISSIMPLEUNIT>Yes</ISSIMPLEUNIT>" & vbNewLine
                            vImportVch = vImportVch + "  <FORPAYROLL>No</FORPAYROLL>" & vbNewLine
                            vImportVch = vImportVch + " </UNIT>" & vbNewLine
                            vImportVch = vImportVch + "</TALLYMESSAGE>" & vbNewLine & vbNewLine

                        End If
                    End If
                End If

            Next i
            ' The loop stops at the first empty item name, so any items after a blank entry are
            ' left out here. The later item loop stops at the same point.
            For i = 0 To arrItem.Length - 1
                If arrItem(i) = "" Then
                    Exit For
                End If
                If arrItem(i) <> "" Then

                    Dim vUnit, vRate, vQty As String
                    vUnit = "" : vRate = "" : vQty = ""
                    ' Unit, Rate and Qty lists may be shorter than Items. An index past their end
                    ' is caught and treated as an empty value.
                    Try
                        vUnit = arrUnit(i)
                    Catch ex As Exception
                        vUnit = ""
                    End Try
                    Try
                        vRate = arrRate(i)
                    Catch ex As Exception
                        vRate = ""
                    End Try
                    Try
                        vQty = arrQty(i)
                    Catch ex As Exception
                        vQty = ""
                    End Try
                    ' A stock item is created only at its first position in Items and only when
                    ' IsExist reports no item with that $Name.
                    If Array.IndexOf(arrItem, arrItem(i)) = i AndAlso IsExist(CmpName, "StockItem", "$Name", arrItem(i), ServerIp.Split(":")(0), CStr(TallyPort)) = False Then
                        vImportVch = vImportVch & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine
                        vImportVch = vImportVch & "<STOCKITEM NAME=""" & TallyXmlText(arrItem(i)) & """ ACTION=""Create"">" & vbNewLine
                        vImportVch = vImportVch & "<NAME.LIST>" & vbNewLine
                        vImportVch = vImportVch & "<NAME>" & TallyXmlText(arrItem(i)) & "</NAME>" & vbNewLine
                        vImportVch = vImportVch & "</NAME.LIST>" & vbNewLine
                        vImportVch = vImportVch & "<BASEUNITS>" & vUnit & "</BASEUNITS>" & vbNewLine
                        ' Batch-wise tracking is set to Yes for every item created in this call
                        ' whenever BatchName held the item separator, meaning it split into more
                        ' than one part.
                        vImportVch = vImportVch & "<ISBATCHWISEON>" & IIf(arrBatchName.Length > 1, "Yes", "No") & "</ISBATCHWISEON>" & "<RATE>" & vRate & "</RATE>" & " </STOCKITEM>" + vbNewLine & "</TALLYMESSAGE>" + vbNewLine & "" & vbNewLine
                    End If
                End If

            Next i

            ' A missing party is created under Sundry Creditors. Its address is Address1 and
            ' Address2 joined with ", ", so blank address fields still leave the comma.
            If IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(":")(0), CStr(TallyPort)) = False Then
                vImportVch = vImportVch & "<!-- Create Ledger named ""Sample Party"" if it does not exist -->" & vbNewLine
                vImportVch = vImportVch & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine
                vImportVch = vImportVch & "<LEDGER NAME=""" & TallyXmlText(PartyName) & """ ACTION=""Create"">" & vbNewLine
                vImportVch = vImportVch & "<NAME.LIST>" & vbNewLine
                vImportVch = vImportVch & "<NAME>" & TallyXmlText(PartyName) & "</NAME>" & vbNewLine
                vImportVch = vImportVch & "</NAME.LIST>" & vbNewLine
                vImportVch = vImportVch & "<PARENT>Sundry Creditors</PARENT>" & vbNewLine
                vImportVch = vImportVch & "<Address>" & TallyXmlText(Address1) & ", " & TallyXmlText(Address2) & "</Address>" & vbNewLine
                vImportVch = vImportVch & "<StateName>" & StateName & "</StateName>" & vbNewLine
                vImportVch = vImportVch & "<VATTINNumber>" & TinNo & "</VATTINNumber>" & vbNewLine
                vImportVch = vImportVch & "<PINCode>" & PinCode & "</PINCode>" & vbNewLine
                vImportVch = vImportVch & "</LEDGER>" & vbNewLine
                vImportVch = vImportVch & "</TALLYMESSAGE>" & vbNewLine & vbNewLine
            End If
            ' The ledger named in PurchaseLedger (defaulted above) is created under Purchase
            ' Accounts when missing.
            If IsExist(CmpName, "Ledger", "$Name", PurchaseLedger, ServerIp.Split(":")(0), CStr(TallyPort)) = False Then
                vImportVch = vImportVch & "<!-- Create Ledger named ""Purchase"" if it does not exist -->" & vbNewLine
                vImportVch = vImportVch & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine
                vImportVch = vImportVch & "<LEDGER NAME=""" & PurchaseLedger & """ ACTION=""Create"">" & vbNewLine
                vImportVch = vImportVch & "<NAME.LIST>" & vbNewLine
                vImportVch = vImportVch & "<NAME>" & PurchaseLedger & "</NAME>" & vbNewLine
                vImportVch = vImportVch & "</NAME.LIST>" & vbNewLine
                vImportVch = vImportVch & "<PARENT>Purchase Accounts</PARENT>" & vbNewLine
                vImportVch = vImportVch & "</LEDGER>" & vbNewLine
                vImportVch = vImportVch & "</TALLYMESSAGE>" & vbNewLine & vbNewLine
            End If

            Dim arrTaxName() As String
            Dim arrTaxRate() As String
            Dim arrTaxAmount() As String
            Dim arrTaxParent() As String
            Dim arrItemAmount() As String

            ' Appending "" turns a Nothing argument into an empty string, so the Split calls below
            ' return a one-element array with "" instead of throwing.
            TaxName = TaxName & "" : TaxRate = TaxRate & "" : TaxAmount = TaxAmount + "" : TaxParent = TaxParent + "" : ItemAmount = ItemAmount & ""
            arrTaxName = TaxName.Split(",")
            arrTaxRate = TaxRate.Split(",")
            arrTaxAmount = TaxAmount.Split(",")
            arrTaxParent = TaxParent.Split(",")
            arrItemAmount = ItemAmount.Split(",")

            ' Tax ledger names are uppercased and OUTPUT/OUT PUT are changed to INPUT/IN PUT. For
            ' example, "Vat Output @5%" becomes "VAT INPUT @5%". The same expression is repeated
            ' for the existence check, the created ledger and the voucher entry, so all three must
            ' stay identical.
            For i = 0 To arrTaxName.Length - 1
                If arrTaxName(i) = "" Then
                    Exit For
                End If
                If IsExist(CmpName, "Ledger", "$Name", Replace(Replace(arrTaxName(i).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT"), ServerIp.Split(":")(0), CStr(TallyPort)) = False Then


                    ' The parent group is taken from TaxParent at the same position as the tax
                    ' name.
                    Dim vParent As String
                    vParent = arrTaxParent(i)
                    ' Parents that mention expenses along with direct or indirect are rewritten to
                    ' the group names Expenses (Direct) and Expenses (Indirect). Any other parent
                    ' is passed through unchanged.
                    If vParent.ToLower.Contains("expenses") And vParent.ToLower.Contains("direct") Then
                        vParent = "Expenses (Direct)"
                    ElseIf vParent.ToLower.Contains("expenses") And vParent.ToLower.Contains("indirect") Then
                        vParent = "Expenses (Indirect)"
                    End If

                    vImportVch = vImportVch & "<!-- Create Ledger named ""VAT Output @4%"" -->" & vbNewLine
                    vImportVch = vImportVch & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine
                    vImportVch = vImportVch & "<LEDGER NAME=""" & Replace(Replace(arrTaxName(i).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT") & """ ACTION=""Create"">" & vbNewLine
                    vImportVch = vImportVch & "<NAME.LIST>" & vbNewLine
                    vImportVch = vImportVch & "<NAME>" & Replace(Replace(arrTaxName(i).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT") & "</NAME>" & vbNewLine
                    vImportVch = vImportVch & "</NAME.LIST>" & vbNewLine
                    vImportVch = vImportVch & "<PARENT>" & vParent & "</PARENT>" & vbNewLine
                    ' The comparison is against the already-escaped text "Duties &amp; Taxes",
                    ' which is how the caller passes that parent. A tax rate is written only for
                    ' ledgers under that group.
                    If arrTaxParent(i) = "Duties &amp; Taxes" Then
                        vImportVch = vImportVch & "<RATEOFTAXCALCULATION>" & arrTaxRate(i) & "</RATEOFTAXCALCULATION>" & vbNewLine
                    End If
                    vImportVch = vImportVch & "</LEDGER>" & vbNewLine
                    vImportVch = vImportVch & "</TALLYMESSAGE>" & vbNewLine & vbNewLine
                End If
            Next

            ' The reference is taken from the narration. The text after the narration separator
            ' must contain ":", and the reference is the piece between the first and second colon.
            ' For example, "Goods received<sep>Bill No:4521" gives reference 4521. OrElse stops
            ' Split(...)(1) from running when there is no separator.
            Dim strReference As String = ""
            If Narration = "" Or Narration.Contains("ÿ".ToUpper) = False OrElse Narration.Split("ÿ".ToUpper)(1).Contains(":") = False Then
                strReference = ""
            Else
                strReference = Narration.Split("ÿ".ToUpper)(1).Split(":")(1)
            End If

            vImportVch = vImportVch & "<!-- Create Purchase Voucher -->" & vbNewLine
            vImportVch = vImportVch & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine
            ' The caller's GUID is used both as REMOTEID and as GUID, so it is the identity Tally
            ' records for this voucher.
            vImportVch = vImportVch & "<VOUCHER REMOTEID=""" & GUID & """ VCHTYPE=""" & PurchaseVoucherType & """ ACTION=""Create"">" & vbNewLine
            vImportVch = vImportVch & "<ISOPTIONAL>No</ISOPTIONAL>" & vbNewLine
            vImportVch = vImportVch & "<USEFORGAINLOSS>No</USEFORGAINLOSS>" & vbNewLine
            vImportVch = vImportVch & "<USEFORCOMPOUND>No</USEFORCOMPOUND>" & vbNewLine
            vImportVch = vImportVch & "<VOUCHERTYPENAME>" & PurchaseVoucherType & "</VOUCHERTYPENAME>" & vbNewLine
            ' vDate is inserted as given into the voucher, reference and effective dates, and
            ' later into each batch's MFDON. Any formatting has to be done by the caller.
            vImportVch = vImportVch & "<DATE>" & vDate & "</DATE>" & vbNewLine
            vImportVch = vImportVch & "<REFERENCEDATE>" & vDate & "</REFERENCEDATE>" & vbNewLine
            vImportVch = vImportVch & "<EFFECTIVEDATE>" & vDate & "</EFFECTIVEDATE>" & vbNewLine
            vImportVch = vImportVch & "<ISCANCELLED>No</ISCANCELLED>" & vbNewLine
            vImportVch = vImportVch & "<USETRACKINGNUMBER>No</USETRACKINGNUMBER>" & vbNewLine
            vImportVch = vImportVch & "<ISPOSTDATED>No</ISPOSTDATED>" & vbNewLine
            vImportVch = vImportVch & "<ISINVOICE>Yes</ISINVOICE>" & vbNewLine
            vImportVch = vImportVch & "<DIFFACTUALQTY>No</DIFFACTUALQTY>" & vbNewLine
            vImportVch = vImportVch & "<ASPAYSLIP>No</ASPAYSLIP>" & vbNewLine
            vImportVch = vImportVch & "<GUID>" & GUID & "</GUID>" & vbNewLine
            vImportVch = vImportVch & "<REFERENCE>" & strReference & "</REFERENCE>" & vbNewLine
            vImportVch = vImportVch & "<PARTYLEDGERNAME>" & TallyXmlText(PartyName) & "</PARTYLEDGERNAME>" & vbNewLine
            ' Only the text before the narration separator is kept as the narration. The part
            ' after it went into REFERENCE above.
            vImportVch = vImportVch & "<NARRATION>" & Narration.Split("ÿ".ToUpper)(0) & "</NARRATION>" & vbNewLine
            vImportVch = vImportVch & "<LEDGERENTRIES.LIST>" & vbNewLine
            vImportVch = vImportVch & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbNewLine
            vImportVch = vImportVch & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbNewLine
            vImportVch = vImportVch & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbNewLine
            vImportVch = vImportVch & "<LEDGERNAME>" & TallyXmlText(PartyName) & "</LEDGERNAME>" & vbNewLine
            ' The party line is not deemed positive and carries the absolute NetAmount as a
            ' positive number. In Tally's sign convention this makes it the credit side, while the
            ' tax and item lines below carry negative (debit) amounts.
            vImportVch = vImportVch & "<AMOUNT>" & Math.Abs(Val(NetAmount)) & "</AMOUNT>" & vbNewLine
            vImportVch = vImportVch & "</LEDGERENTRIES.LIST>"

            ' One ledger entry is added per tax name, stopping at the first blank. Each refers to
            ' the same renamed INPUT ledger that the creation loop checked.
            For i = 0 To arrTaxName.Length - 1
                If arrTaxName(i) = "" Then
                    Exit For
                End If
                vImportVch = vImportVch & "<LEDGERENTRIES.LIST>" & vbNewLine
                vImportVch = vImportVch & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbNewLine
                vImportVch = vImportVch & "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbNewLine
                vImportVch = vImportVch & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbNewLine
                vImportVch = vImportVch & "<LEDGERNAME>" & Replace(Replace(arrTaxName(i).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT") & "</LEDGERNAME>" & vbNewLine
                ' A positive tax amount is written with a leading minus using its original text,
                ' so "12.50" becomes "-12.50". A zero or negative amount is written as its
                ' absolute value, so "-3" becomes 3.
                vImportVch = vImportVch & "<AMOUNT>" & IIf(Val(arrTaxAmount(i)) > 0, "-" & arrTaxAmount(i), Math.Abs(Val(arrTaxAmount(i)))) & "</AMOUNT>" & vbNewLine
                vImportVch = vImportVch & "</LEDGERENTRIES.LIST>" & vbNewLine
            Next

            ' One inventory entry is added per item, using the same stop-at-blank rule as the
            ' stock item loop. ItemAmount supplies the value for position i.
            For i = 0 To arrItem.Length - 1
                If arrItem(i) = "" Then
                    Exit For
                End If

                Dim vQty, vRate, vUnit As String
                vQty = "" : vRate = "" : vUnit = ""
                Try
                    vQty = arrQty(i)
                Catch ex As Exception
                    vQty = ""
                End Try
                Try
                    vRate = arrRate(i)
                Catch ex As Exception
                    vRate = ""
                End Try
                Try
                    vUnit = arrUnit(i)
                Catch ex As Exception
                    vUnit = ""
                End Try

                vImportVch = vImportVch + "<ALLINVENTORYENTRIES.LIST>" & vbNewLine
                vImportVch = vImportVch + "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbNewLine
                vImportVch = vImportVch + "<STOCKITEMNAME>" & TallyXmlText(arrItem(i)) & "</STOCKITEMNAME>" & vbNewLine
                ' The line value is the negated absolute ItemAmount. For quantity, only the first
                ' space-separated token of Qty is kept and the item's unit is appended, so "5 Nos"
                ' with unit Nos gives "5 Nos".
                vImportVch = vImportVch + "<AMOUNT>-" & Math.Abs(Val(arrItemAmount(i))) & "</AMOUNT>" & vbNewLine
                vImportVch = vImportVch + "<ACTUALQTY>" & vQty.Split(" ")(0) & " " & vUnit & "</ACTUALQTY>" & vbNewLine
                vImportVch = vImportVch + "<BILLEDQTY>" & vQty.Split(" ")(0) & " " & vUnit & "</BILLEDQTY>" & vbNewLine

                vImportVch = vImportVch + "<RATE>" & vRate & "</RATE>" & vbNewLine

                Dim strBatch As String
                strBatch = ""
                ' There are three batch modes. IsConvertDescToBatch is checked first and takes
                ' precedence. Otherwise, IsConvertBatchToDesc writes one allocation and moves the
                ' batch names into the description. With neither flag set, every batch becomes its
                ' own allocation.
                If IsConvertDescToBatch = False Then
                    If IsConvertBatchToDesc = False Then
                        Dim arrBatch() As String
                        Dim strBatchNumberProduct As String

                        Dim vBatchName As String = ""
                        ' An item with no BatchName entry gets an empty string, which yields a
                        ' single blank batch that the Trim check below skips.
                        If i < arrBatchName.Length Then vBatchName = arrBatchName(i)
                        arrBatch = vBatchName.Split(",")
                        strBatchNumberProduct = vBatchName

                        For j = 0 To arrBatch.Length - 1
                            Dim arrBatchInner() As String
                            ' Each batch is split into fields: 0 name, 1 actual qty, 2 billed qty,
                            ' 3 amount, 4 godown, 5 order number. Fields up to index 5 are read,
                            ' so every non-blank batch must carry six fields.
                            arrBatchInner = arrBatch(j).Split("ÿ")
                            If Trim(arrBatch(j)) <> "" Then
                                vImportVch = vImportVch + "<BATCHALLOCATIONS.LIST>" & vbNewLine
                                vImportVch = vImportVch + "<TRACKINGNUMBER/>" & vbNewLine
                                vImportVch = vImportVch + "<BATCHNAME>" & ConverToEncode(arrBatchInner(0)) & "</BATCHNAME>" & vbNewLine
                                ' A non-empty GodownNameDefault overrides the godown given in each
                                ' batch.
                                vImportVch = vImportVch + "<GODOWNNAME>" & IIf(GodownNameDefault = "", ConverToEncode(arrBatchInner(4)), GodownNameDefault) & "</GODOWNNAME>" & vbNewLine
                                vImportVch = vImportVch + "<MFDON>" + vDate + "</MFDON>" & vbNewLine
                                vImportVch = vImportVch + "<EXPIRYPERIOD/>" & vbNewLine
                                vImportVch = vImportVch + "<AMOUNT>-" & Math.Abs(Val(arrBatchInner(3))) & "</AMOUNT>" & vbNewLine
                                vImportVch = vImportVch + "<ACTUALQTY>" & arrBatchInner(1).Split(" ")(0) & " " & vUnit & "</ACTUALQTY>" & vbNewLine
                                vImportVch = vImportVch + "<BILLEDQTY>" & arrBatchInner(2).Split(" ")(0) & " " & vUnit & "</BILLEDQTY>" & vbNewLine
                                ' An order number consisting of just "," is written as empty.
                                vImportVch = vImportVch + "<ORDERNO>" & ConverToEncode(IIf(arrBatchInner(5).Trim = ",", "", arrBatchInner(5))) & "</ORDERNO>" & vbNewLine
                                vImportVch = vImportVch + "</BATCHALLOCATIONS.LIST>" & vbNewLine
                            End If
                        Next
                    Else


                        Dim arrBatch() As String
                        Dim strBatchNumberProduct As String

                        arrBatch = If(i < arrBatchName.Length, arrBatchName(i), "").Split(",")
                        strBatchNumberProduct = If(i < arrBatchName.Length, arrBatchName(i), "")
                        Dim cntBatch As Integer = 0

                        For j = 0 To arrBatch.Length - 1
                            Dim arrBatchInner() As String
                            arrBatchInner = arrBatch(j).Split("ÿ")

                            If Trim(arrBatch(j)) <> "" Then
                                ' cntBatch lets only the first non-blank batch produce an
                                ' allocation. strBatch still collects every batch name with a
                                ' trailing comma, for example "B1,B2,", for the description block
                                ' below.
                                cntBatch = cntBatch + 1
                                If cntBatch = 1 Then
                                    vImportVch = vImportVch + "<BATCHALLOCATIONS.LIST>" & vbNewLine
                                    vImportVch = vImportVch + "<TRACKINGNUMBER/>" & vbNewLine
                                    vImportVch = vImportVch + "<BATCHNAME>" & ConverToEncode(arrBatchInner(0)) & "</BATCHNAME>" & vbNewLine
                                    vImportVch = vImportVch + "<GODOWNNAME>" & IIf(GodownNameDefault = "", ConverToEncode(arrBatchInner(4)), GodownNameDefault) & "</GODOWNNAME>" & vbNewLine
                                    vImportVch = vImportVch + "<MFDON>" + vDate + "</MFDON>" & vbNewLine
                                    vImportVch = vImportVch + "<EXPIRYPERIOD/>" & vbNewLine
                                    vImportVch = vImportVch + "<AMOUNT>-" & Math.Abs(Val(arrBatchInner(3))) & "</AMOUNT>" & vbNewLine
                                    vImportVch = vImportVch + "<ACTUALQTY>" & arrBatchInner(1).Split(" ")(0) & " " & vUnit & "</ACTUALQTY>" & vbNewLine
                                    vImportVch = vImportVch + "<BILLEDQTY>" & arrBatchInner(2).Split(" ")(0) & " " & vUnit & "</BILLEDQTY>" & vbNewLine
                                    vImportVch = vImportVch + "<ORDERNO>" & ConverToEncode(IIf(arrBatchInner(5).Trim = ",", "", arrBatchInner(5))) & "</ORDERNO>" & vbNewLine
                                    vImportVch = vImportVch + "</BATCHALLOCATIONS.LIST>" & vbNewLine
                                End If

                                strBatch = strBatch & ConverToEncode(arrBatchInner(0)) & ","
                            End If
                        Next
                    End If
                Else
                    Dim arrBatch() As String
                    Dim arrBatchItems() As String
                    Dim strBatchNumberProduct As String

                    arrBatch = If(i < arrBatchName.Length, arrBatchName(i), "").Split(",")
                    ' In this mode each description line of the item becomes a batch name with
                    ' quantity 1 and amount equal to the item's Rate. For example, Rate 250 with
                    ' description "SN1,SN2" gives two allocations of 1 unit at -250. The godown
                    ' defaults to Main Location.
                    arrBatchItems = arrItemDesc(i).Split(",")
                    strBatchNumberProduct = If(i < arrBatchName.Length, arrBatchName(i), "")

                    For j = 0 To arrBatchItems.Length - 1
                        If Trim(arrBatchItems(j)) <> "" Then
                            vImportVch = vImportVch + "<BATCHALLOCATIONS.LIST>" & vbNewLine
                            vImportVch = vImportVch + "<TRACKINGNUMBER/>" & vbNewLine
                            vImportVch = vImportVch + "<BATCHNAME>" & ConverToEncode(arrBatchItems(j)) & "</BATCHNAME>" & vbNewLine
                            vImportVch = vImportVch + "<GODOWNNAME>" & IIf(GodownNameDefault = "", "Main Location", GodownNameDefault) & "</GODOWNNAME>" & vbNewLine
                            vImportVch = vImportVch + "<MFDON>" + vDate + "</MFDON>" & vbNewLine
                            vImportVch = vImportVch + "<EXPIRYPERIOD/>" & vbNewLine
                            vImportVch = vImportVch + "<AMOUNT>-" & Math.Abs(Val(arrRate(i))) & "</AMOUNT>" & vbNewLine
                            vImportVch = vImportVch + "<ACTUALQTY>1 " & vUnit & "</ACTUALQTY>" & vbNewLine
                            vImportVch = vImportVch + "<BILLEDQTY>1 " & vUnit & "</BILLEDQTY>" & vbNewLine

                            vImportVch = vImportVch + "<ORDERNO></ORDERNO>" & vbNewLine
                            vImportVch = vImportVch + "</BATCHALLOCATIONS.LIST>" & vbNewLine
                        End If
                    Next

                End If

                ' Description lines are written only when ItemDesc held the separator. They come
                ' from strBatch when batch names were collected, otherwise from the item's own
                ' description. The empty piece left by a trailing comma is skipped.
                If arrItemDesc.Length > 1 Then
                    Dim DescLines() As String
                    DescLines = IIf(strBatch = "", arrItemDesc(i).Split(","), strBatch.Split(","))

                    vImportVch = vImportVch & "<BASICUSERDESCRIPTION.LIST TYPE=""String"">"
                    For j = 0 To DescLines.Length - 1
                        If Trim(DescLines(j)) <> "" Then
                            vImportVch = vImportVch & "<BASICUSERDESCRIPTION>" & DescLines(j) & "</BASICUSERDESCRIPTION>" & vbNewLine
                        End If
                    Next
                    vImportVch = vImportVch & "</BASICUSERDESCRIPTION.LIST>"
                End If
                ' When PurchaseLedgerMulti is empty or only commas and spaces, every item is
                ' booked to PurchaseLedger. Otherwise each item uses the ledger at its own
                ' position in PurchaseLedgerMulti.
                If PurchaseLedgerMulti.Replace(",", "").Trim = "" Then
                    vImportVch = vImportVch & "<ACCOUNTINGALLOCATIONS.LIST>" & vbNewLine
                    vImportVch = vImportVch & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbNewLine
                    vImportVch = vImportVch & "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbNewLine
                    vImportVch = vImportVch & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbNewLine
                    vImportVch = vImportVch & "<TAXCLASSIFICATIONNAME/>" & vbNewLine
                    vImportVch = vImportVch & "<LEDGERNAME>" & PurchaseLedger & "</LEDGERNAME>" & vbNewLine
                    vImportVch = vImportVch & "<AMOUNT>-" & Math.Abs(Val(arrItemAmount(i))) & "</AMOUNT>" & vbNewLine
                    vImportVch = vImportVch & "</ACCOUNTINGALLOCATIONS.LIST>" & vbNewLine
                    vImportVch = vImportVch & "</ALLINVENTORYENTRIES.LIST>"

                Else
                    vImportVch = vImportVch & "<ACCOUNTINGALLOCATIONS.LIST>" & vbNewLine
                    vImportVch = vImportVch & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbNewLine
                    vImportVch = vImportVch & "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbNewLine
                    vImportVch = vImportVch & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbNewLine
                    vImportVch = vImportVch & "<TAXCLASSIFICATIONNAME/>" & vbNewLine
                    ' Per-item ledger names are written as given. They are not checked or created
                    ' by the master section above.
                    vImportVch = vImportVch & "<LEDGERNAME>" & arrPurchaseLedgerMulti(i) & "</LEDGERNAME>" & vbNewLine
                    vImportVch = vImportVch & "<AMOUNT>-" & Math.Abs(Val(arrItemAmount(i))) & "</AMOUNT>" & vbNewLine
                    vImportVch = vImportVch & "</ACCOUNTINGALLOCATIONS.LIST>" & vbNewLine
                    vImportVch = vImportVch & "</ALLINVENTORYENTRIES.LIST>"
                End If
            Next
            ' This closes the voucher, the message and the envelope in the reverse order of the
            ' opening tags.
            vImportVch = vImportVch & "<INVOICEDELNOTES.LIST/>" + vbNewLine
            vImportVch = vImportVch + "</VOUCHER>" + vbNewLine + "</TALLYMESSAGE>" & vbNewLine & "</REQUESTDATA>" + vbNewLine + "</IMPORTDATA>" & vbNewLine + "</BODY>" & vbNewLine & "</ENVELOPE>"

            ' The uppercasing of tax names also uppercases escaped entities inside them; for
            ' example, "Tax &amp; Cess" becomes "TAX &AMP; CESS". Restoring &amp; and &apos; keeps
            ' the XML valid before it is sent to ServerIp.
            result = objTally.Send(vImportVch.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)

            ' Success is judged only from the response text: an empty response or one containing
            ' <LINEERROR> counts as failure.
            If objTally.GetResponse = "" Or objTally.GetResponse.Contains("<LINEERROR>") Then
                vMessage = "Tally and Selected Company should be open. Please Check Again."
            Else
                vIsSucess = True
            End If
        Catch ex As Exception
            ' Any exception, whether from an IsExist call, an index past a list's end, or the send
            ' itself, ends the function with False.
            vMessage = "Tally and Selected Company should be open. Please Check Again."
        End Try
        ' The returned flag is the only result; vMessage is not passed back to the caller.
        Return vIsSucess
    End Function


End Module
