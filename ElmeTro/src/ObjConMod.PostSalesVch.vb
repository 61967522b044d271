' Builds one Tally XML import request for a sales invoice from comma-separated field lists, then
' posts it through an RTSlink object. It first appends master records that IsExist does not find:
' units, stock items, the party ledger, the sales ledger and tax ledgers. After those it appends
' the voucher itself, with party, tax, inventory, batch and sales-ledger entries. Lists are
' matched by position, so the n-th item uses the n-th unit, rate, quantity, amount, HSN code, GST
' slab, batch group and description group. The result is True only when a non-empty response
' without a line error comes back, and any exception while building or sending leaves it False.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports System.Configuration.Install
Imports System.Security.Cryptography
Imports RTSlinkDLL

Partial Module ObjConMod

    ''' <summary>
    ''' Items, Qty, Unit, Rate, HSN_Code, IGST_Item_Slab, TaxName, TaxRate, TaxAmount, TaxParent and
    ''' Itemamount are comma-separated lists, while BatchName and ItemDesc hold "þ"-separated
    ''' groups, one per item. ServerIp may carry a port after a colon: the part before the colon
    ''' goes to IsExist together with TallyPort, and the whole string goes to Send.
    ''' </summary>
    Public Function PostSalesVch(ByVal CmpName As String, ByVal PartyName As String, ByVal Items As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByVal NetAmount As String, ByVal ServerIp As String, ByRef TallyPort As Integer, ByVal Narration As String, ByVal vDate As String, ByVal GUID As String, ByVal TaxParent As String, ByVal Itemamount As String, ByVal BatchName As String, ByVal GodownName As String, Optional ByVal Address1 As String = "", Optional ByVal Address2 As String = "", Optional ByVal StateName As String = "", Optional ByVal PinCode As String = "", Optional ByVal TinNo As String = "", Optional ByVal ItemDesc As String = "", Optional ByVal SalesLedger As String = "Sales", Optional ByVal GSTN_No As String = "", Optional ByVal GSTStateName As String = "", Optional ByVal GSTCountryName As String = "INDIA", Optional ByVal HSN_Code As String = "", Optional ByVal IGST_Item_Slab As String = "") As Boolean
        ' Stays False unless the response check at the end passes; the empty Catch means any
        ' exception, such as indexing past a short list, also returns False.
        PostSalesVch = False
        Try
            Dim nI, nCount As Integer
            Dim mRes As String = ""
            Dim RespStr, ErrStr As String
            Dim RTSLinkObj As New RTSlinkDLL.RTSlink
            Dim Narr() As String
            Dim rate1() As String
            Dim itemname() As String
            Dim unitname() As String
            Dim Qty1() As String
            Dim TaxN() As String
            Dim Batch_Array() As String
            Dim ItemDesc_Array() As String
            Dim HSN_Code_Array() As String
            Dim IGST_Slab_Array() As String

            nI = 0
            mRes = ""
            RespStr = ""
            ErrStr = ""
            ' Init is called on the new link object before Send uses it at the end.
            RTSLinkObj.Init("YOUR_RTSLINK_KEY")

            ' The envelope is opened once here and closed only after the voucher, so every master
            ' and the voucher travel in one Import Data request for the company named in
            ' SVCURRENTCOMPANY.
            mRes = "<ENVELOPE>" & vbNewLine & _
                   vbNewLine & _
                   "<HEADER>" & vbNewLine & _
                   "<TALLYREQUEST>Import Data</TALLYREQUEST>" & vbNewLine & _
                   "</HEADER>" & vbNewLine & _
                   "<BODY>" & vbNewLine & _
                   "<IMPORTDATA>" & vbNewLine & _
                   "<REQUESTDESC>" & vbNewLine & _
                   "<REPORTNAME>All Masters</REPORTNAME>" & vbNewLine & _
                   "<STATICVARIABLES>" & vbNewLine & _
                   "     <SVCURRENTCOMPANY>" & EscapeXmlValue(CmpName) & "</SVCURRENTCOMPANY>" & vbNewLine & _
                   "</STATICVARIABLES>" & vbNewLine & _
                   "</REQUESTDESC>" & vbNewLine & _
                   "<REQUESTDATA>" & vbNewLine & vbNewLine

            ' Splitting an empty string yields one empty element, so an empty list gives an array
            ' of length one; the loops below treat that as no entries through their empty-string
            ' checks.
            rate1 = Rate.Split(",")
            itemname = Items.Split(",")
            unitname = Unit.Split(",")
            Qty1 = Qty.Split(",")
            HSN_Code_Array = HSN_Code.Split(",")
            IGST_Slab_Array = IGST_Item_Slab.Split(",")

            ' A "þ" divides these into per-item groups, and more than one group in BatchName also
            ' turns on batch-wise tracking for each newly created stock item.
            ItemDesc_Array = ItemDesc.Split("þ")
            Batch_Array = BatchName.Split("þ")
            ' Queues each distinct, non-empty unit once: IndexOf returns the first position, so
            ' for "Nos,Kg,Nos" index 2 is skipped because IndexOf gives 0.
            For nI = 0 To unitname.Length - 1
                If unitname(nI) <> "" AndAlso Array.IndexOf(unitname, unitname(nI)) = nI Then
                    ' A unit is created only when neither the $Name lookup nor the OriginalName
                    ' lookup finds it.
                    If Not IsExist(CmpName, "Unit", "$Name", unitname(nI), ServerIp.Split(":")(0), TallyPort) Then
                        If Not IsExist(CmpName, "Unit", "OriginalName", unitname(nI), ServerIp.Split(":")(0), TallyPort) Then

                            mRes &= "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine & _
                                                    " <UNIT NAME=""" & EscapeXmlValue(unitname(nI)) & """ ACTION=""CREATE"">" & vbNewLine & _
                                                    "  <NAME>" & EscapeXmlValue(unitname(nI)) & "</NAME>" & vbNewLine & _
                                                    "  <ISSIMPLEUNIT>Yes</ISSIMPLEUNIT>" & vbNewLine & _
                                                    "  <FORPAYROLL>No</FORPAYROLL>" & vbNewLine & _
                                                    " </UNIT>" & vbNewLine & _
                                                    "</TALLYMESSAGE>" & vbNewLine & vbNewLine
                        End If
                    End If
                End If
            Next

            ' Stops at the first empty item name, so items after a blank entry are neither created
            ' here nor posted by the voucher loop, which uses the same stop rule.
            For nI = 0 To itemname.Length - 1
                If itemname(nI) = "" Then Exit For
                Dim ItmUnit As String = "", ItmRate As String = "", ItmQty As String = ""
                ' The unit, rate and qty lists may be shorter than the item list; an out-of-range
                ' index falls back to an empty value instead of ending the call.
                Try
                    ItmUnit = unitname(nI)
                Catch ex As System.Exception
                    ItmUnit = ""
                End Try

                Try
                    ItmRate = rate1(nI)
                Catch ex As System.Exception
                    ItmRate = ""
                End Try

                Try
                    ItmQty = Qty1(nI)
                Catch ex As System.Exception
                    ItmQty = ""
                End Try
                ' Only the first occurrence of a repeated item is considered, and AndAlso skips
                ' the IsExist call for later duplicates.
                If Array.IndexOf(itemname, itemname(nI)) = nI AndAlso Not IsExist(CmpName, "StockItem", "$Name", itemname(nI), ServerIp.Split(":")(0), TallyPort) Then
                    ' BASEUNITS takes the unit at the same position, which the unit loop above has
                    ' already queued for creation if it was missing.
                    mRes &= "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & "<STOCKITEM NAME=""" & EscapeXmlValue(itemname(nI)) & """ ACTION=""Create"">" & vbCrLf & "<NAME.LIST>" & vbCrLf & "<NAME>" & EscapeXmlValue(itemname(nI)) & "</NAME>" & vbCrLf & "</NAME.LIST>" & vbCrLf & "<BASEUNITS>" & EscapeXmlValue(ItmUnit) & "</BASEUNITS>" & vbCrLf & "<ISBATCHWISEON>" & IIf(Batch_Array.Length > 1, "Yes", "No") & "</ISBATCHWISEON>" & "<RATE>" & EscapeXmlValue(ItmRate) & "</RATE>"
                    ' The GST block is added to every new item whenever either whole string is
                    ' non-empty, not per item; an item with no HSN entry of its own just omits
                    ' HSNCODE.
                    If HSN_Code <> "" Or GSTN_No <> "" Then
                        mRes &= "<GSTDETAILS.LIST>" + vbCrLf
                        mRes &= "<APPLICABLEFROM>20170701</APPLICABLEFROM>" + vbCrLf
                        Try
                            ' A missing HSN entry throws IndexOutOfRange, and the empty Catch lets
                            ' the item go on without that tag.
                            mRes &= "<HSNCODE>" & EscapeXmlValue(HSN_Code_Array(nI)) & "</HSNCODE>"
                        Catch ex As Exception

                        End Try
                        mRes &= "<STATEWISEDETAILS.LIST>" + vbCrLf
                        mRes &= "<RATEDETAILS.LIST>" + vbCrLf
                        ' The slab is split over three duty heads: Integrated Tax gets the full
                        ' slab, and State Tax and Central Tax each get half, so "18" gives 18, 9
                        ' and 9; a missing slab gives 0 for all three.
                        mRes &= "<GSTRATEDUTYHEAD>Integrated Tax</GSTRATEDUTYHEAD>" + vbCrLf
                        mRes &= "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + vbCrLf
                        Try
                            mRes &= "<GSTRATE>" & EscapeXmlValue(IGST_Slab_Array(nI)) & "</GSTRATE>"
                        Catch ex As Exception
                            mRes &= "<GSTRATE>" & 0 & "</GSTRATE>"
                        End Try
                        mRes &= "<GSTRATEPERUNIT>0</GSTRATEPERUNIT>" + vbCrLf
                        mRes &= "<TEMPGSTRATE>0</TEMPGSTRATE>" + vbCrLf
                        mRes &= "</RATEDETAILS.LIST>" + vbCrLf
                        mRes &= "<RATEDETAILS.LIST>" + vbCrLf
                        mRes &= "<GSTRATEDUTYHEAD>State Tax</GSTRATEDUTYHEAD>" + vbCrLf
                        mRes &= "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + vbCrLf
                        Try
                            ' Val reads the leading number and yields 0 for text that does not
                            ' start with one, so "12.5" gives 6.25 here.
                            mRes &= "<GSTRATE>" & Val(IGST_Slab_Array(nI)) / 2 & "</GSTRATE>"
                        Catch ex As Exception
                            mRes &= "<GSTRATE>" & 0 & "</GSTRATE>"
                        End Try
                        mRes &= "<GSTRATEPERUNIT>0</GSTRATEPERUNIT>" + vbCrLf
                        mRes &= "<TEMPGSTRATE>0</TEMPGSTRATE>" + vbCrLf
                        mRes &= "</RATEDETAILS.LIST>" + vbCrLf
                        mRes &= "<RATEDETAILS.LIST>" + vbCrLf
                        mRes &= "<GSTRATEDUTYHEAD>Central Tax</GSTRATEDUTYHEAD>" + vbCrLf
                        mRes &= "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + vbCrLf
                        Try
                            mRes &= "<GSTRATE>" & Val(IGST_Slab_Array(nI)) / 2 & "</GSTRATE>"
                        Catch ex As Exception
                            mRes &= "<GSTRATE>" & 0 & "</GSTRATE>"
                        End Try
                        mRes &= "<GSTRATEPERUNIT>0</GSTRATEPERUNIT>" + vbCrLf
                        mRes &= "<TEMPGSTRATE>0</TEMPGSTRATE>" + vbCrLf
                        mRes &= "</RATEDETAILS.LIST>" + vbCrLf
                        mRes &= "</STATEWISEDETAILS.LIST>" + vbCrLf
                        mRes &= "</GSTDETAILS.LIST>" + vbCrLf
                    End If
                    mRes &= " </STOCKITEM>" & vbNewLine & "</TALLYMESSAGE>" & vbNewLine & vbNewLine
                End If
            Next
            ' The party ledger is created under Sundry Debtors only when IsExist does not find
            ' PartyName, and its address is Address1 and Address2 joined by a comma.
            If Not IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(":")(0), TallyPort) Then
                mRes &= "<!-- Create Ledger named ""Sample Party"" if it does not exist -->" & vbNewLine & _
                        "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine & _
                        "<LEDGER NAME=""" & EscapeXmlValue(PartyName) & """ ACTION=""Create"">" & vbNewLine & _
                        "<NAME.LIST>" & vbNewLine & _
                        "<NAME>" & EscapeXmlValue(PartyName) & "</NAME>" & vbNewLine & _
                        "</NAME.LIST>" & vbNewLine & _
                        "<PARENT>Sundry Debtors</PARENT>" & vbNewLine & _
                        "<Address>" & EscapeXmlValue(Address1) & ", " & EscapeXmlValue(Address2) & "</Address>" & vbNewLine & _
                        "<StateName>" & EscapeXmlValue(StateName) & "</StateName>" & vbNewLine & _
                        "<VATTINNumber>" & EscapeXmlValue(TinNo) & "</VATTINNumber>" & vbNewLine & _
                        "<PINCode>" & EscapeXmlValue(PinCode) & "</PINCode>" & vbNewLine
                ' GST registration fields are added only when a GSTIN is supplied; GSTCountryName
                ' and GSTStateName are written only in that case.
                If Not GSTN_No = "" Then
                    mRes &= "<GSTREGISTRATIONTYPE>Regular</GSTREGISTRATIONTYPE>" & vbNewLine
                    mRes &= "<PARTYGSTIN>" & EscapeXmlValue(GSTN_No) & "</PARTYGSTIN>" & vbNewLine
                    mRes &= "<GSTREGISTRATIONTYPE>Regular</GSTREGISTRATIONTYPE>" & vbNewLine
                    mRes &= "<COUNTRYOFRESIDENCE>" & EscapeXmlValue(GSTCountryName) & "</COUNTRYOFRESIDENCE>" & vbNewLine
                    mRes &= "<LEDSTATENAME>" & EscapeXmlValue(GSTStateName) & "</LEDSTATENAME>" & vbNewLine
                    mRes &= "<ISGSTAPPLICABLE>YES</ISGSTAPPLICABLE>" & vbNewLine
                End If

                mRes &= "</LEDGER>" & vbNewLine & _
                        "</TALLYMESSAGE>" & vbNewLine & vbNewLine
            End If

            ' An empty SalesLedger skips this check, and the accounting allocations later fall
            ' back to the literal name Sales.
            If SalesLedger <> "" Then
                If Not IsExist(CmpName, "Ledger", "$Name", SalesLedger, ServerIp.Split(":")(0), TallyPort) Then
                    mRes &= "<!-- Create Ledger named ""Sales"" if it does not exist -->" & vbNewLine & _
                          "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine & _
                          "<LEDGER NAME=""" & EscapeXmlValue(SalesLedger) & """ ACTION=""Create"">" & vbNewLine & _
                          "<NAME.LIST>" & vbNewLine & _
                          "<NAME>" & EscapeXmlValue(SalesLedger) & "</NAME>" & vbNewLine & _
                          "</NAME.LIST>" & vbNewLine & _
                          "<PARENT>Sales Accounts</PARENT>" & vbNewLine & _
                          "</LEDGER>" & vbNewLine & _
                          "</TALLYMESSAGE>" & vbNewLine & vbNewLine
                End If
            End If

            ' Appending an empty string turns a Nothing argument into an empty string, so the
            ' Split calls below do not fail on a missing list.
            TaxName &= ""
            TaxRate &= ""
            TaxAmount &= ""
            TaxParent &= ""
            Itemamount &= ""

            ' The tax lists are matched by position. The parent and amount lists must reach at
            ' least as far as the names before the first blank name, or indexing throws and the
            ' call returns False.
            TaxN = TaxName.Split(",")
            Dim TaxR() As String = TaxRate.Split(",")
            Dim TaxAMT() As String = TaxAmount.Split(",")
            Dim TaxPr() As String = TaxParent.Split(",")
            ' Itemamt is indexed for every posted item without a fallback, so an amount list
            ' shorter than the item list also ends the call with False.
            Dim Itemamt() As String = Itemamount.Split(",")

            Dim NI1, NI2 As Integer

            ' Stops at the first blank tax name; the ledger-entry loop below uses the same rule,
            ' so both loops cover the same taxes.
            For NI1 = 0 To TaxN.Length - 1
                If TaxN(NI1) = "" Then Exit For
                ' The parent is inserted as returned by ConverToEncode, without EscapeXmlValue.
                ' The check below therefore compares against the entity form "Duties &amp; Taxes".
                TaxPr(NI1) = ConverToEncode(TaxPr(NI1))
                ' The existence check and the created ledger use the same INPUT/OUTPUT mapping.
                ' The created name and the posting name use the same mapping, so the voucher
                ' entries refer to the ledger created here.
                If Not IsExist(CmpName, "Ledger", "$Name", Replace(Replace(TaxN(NI1).ToUpper(), "INPUT", "OUTPUT"), "IN PUT", "OUT PUT"), ServerIp.Split(":")(0), TallyPort) Then
                    mRes &= "<!-- Create Ledger named ""VAT Output @4%"" -->" & vbCrLf & _
                          "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & _
                          "<LEDGER NAME=""" & EscapeXmlValue(Replace(Replace(TaxN(NI1).ToUpper(), "INPUT", "OUTPUT"), "IN PUT", "OUT PUT")) & """ ACTION=""Create"">" & vbCrLf & _
                          "<NAME.LIST>" & vbCrLf & _
                          "<NAME>" & EscapeXmlValue(Replace(Replace(TaxN(NI1).ToUpper(), "INPUT", "OUTPUT"), "IN PUT", "OUT PUT")) & "</NAME>" & vbCrLf & _
                          "</NAME.LIST>" & vbCrLf & _
                          "<PARENT>" & TaxPr(NI1) & "</PARENT>" & vbCrLf
                    ' Only a ledger under Duties & Taxes gets a rate, taken unchanged from the
                    ' TaxRate entry at the same position.
                    If TaxPr(NI1) = "Duties &amp; Taxes" Then
                        mRes &= "<RATEOFTAXCALCULATION>" & EscapeXmlValue(TaxR(NI1)) & "</RATEOFTAXCALCULATION>" & vbCrLf
                    End If
                    mRes &= "</LEDGER>" & vbCrLf & _
                          "</TALLYMESSAGE>" & vbCrLf & vbCrLf
                End If
            Next
            ' REMOTEID and GUID both take the GUID argument, and vDate goes unchanged into DATE,
            ' REFERENCEDATE, EFFECTIVEDATE and later each batch's MFDON. Narration is split on the
            ' upper-case form of "ÿ": the first part becomes NARRATION, and the text after the
            ' first colon of the second part becomes REFERENCE. For "Goods sold", the separator,
            ' then "Bill No:123", the reference is 123; with no separator or no colon it is empty.
            ' The party line is deemed positive and always gets a negative amount, so NetAmount
            ' "1180" and "-1180" both give -1180.
            mRes &= "<!-- Create Sales Voucher -->" & vbNewLine & _
                   "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine & _
                   "<VOUCHER REMOTEID=""" & EscapeXmlValue(GUID) & """ VCHTYPE=""Sales"" ACTION=""Create"">" & vbNewLine & _
                   "<ISOPTIONAL>No</ISOPTIONAL>" & vbNewLine & _
                   "<USEFORGAINLOSS>No</USEFORGAINLOSS>" & vbNewLine & _
                   "<USEFORCOMPOUND>No</USEFORCOMPOUND>" & vbNewLine & _
                   "<VOUCHERTYPENAME>Sales</VOUCHERTYPENAME>" & vbNewLine & _
                   "<DATE>" & EscapeXmlValue(vDate) & "</DATE>" & vbNewLine & _
                   "<REFERENCEDATE>" & EscapeXmlValue(vDate) & "</REFERENCEDATE>" & vbNewLine & _
                   "<EFFECTIVEDATE>" & EscapeXmlValue(vDate) & "</EFFECTIVEDATE>" & vbNewLine & _
                   "<ISCANCELLED>No</ISCANCELLED>" & vbNewLine & _
                   "<USETRACKINGNUMBER>No</USETRACKINGNUMBER>" & vbNewLine & _
                   "<ISPOSTDATED>No</ISPOSTDATED>" & vbNewLine & _
                   "<ISINVOICE>Yes</ISINVOICE>" & vbNewLine & _
                   "<DIFFACTUALQTY>No</DIFFACTUALQTY>" & vbNewLine & _
                   "<ASPAYSLIP>No</ASPAYSLIP>" & vbNewLine & _
                   "<GUID>" & EscapeXmlValue(GUID) & "</GUID>" & vbNewLine & _
                   "<REFERENCE>" & EscapeXmlValue(If(Narration = "" Or Not Narration.Contains("ÿ".ToUpper) OrElse Not Narration.Split("ÿ".ToUpper)(1).Contains(":"), "", Narration.Split("ÿ".ToUpper)(1).Split(":")(1))) & "" & "</REFERENCE>" & vbNewLine & _
                   "<PARTYLEDGERNAME>" & EscapeXmlValue(PartyName) & "</PARTYLEDGERNAME>" & vbNewLine & _
                   "<NARRATION>" & EscapeXmlValue(Narration.Split("ÿ".ToUpper)(0)) & "</NARRATION>" & vbNewLine & _
                   "<LEDGERENTRIES.LIST>" & vbNewLine & _
                   "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbNewLine & _
                   "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbNewLine & _
                   "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbNewLine & _
                   "<LEDGERNAME>" & EscapeXmlValue(PartyName) & "</LEDGERNAME>" & vbNewLine & _
                   "<AMOUNT>-" & System.Math.Abs(Val(NetAmount)) & "</AMOUNT>" & vbNewLine & _
                   "</LEDGERENTRIES.LIST>"

            For NI1 = 0 To TaxN.Length - 1
                If TaxN(NI1) = "" Then Exit For
                ' The name is overwritten in place with its ConverToEncode form before being
                ' upper-cased and mapped to its OUTPUT spelling.
                TaxN(NI1) = ConverToEncode(TaxN(NI1))
                ' A positive TaxAmount is written unchanged, and any other value gets a leading
                ' minus on its absolute value, so "90" gives 90 and "-90" gives -90.
                mRes &= "<LEDGERENTRIES.LIST>" + vbCrLf & _
                        "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" + vbCrLf & _
                        "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" + vbCrLf & _
                        "<LEDGERFROMITEM>No</LEDGERFROMITEM>" + vbCrLf & _
                        "<LEDGERNAME>" & Replace(Replace(TaxN(NI1).ToUpper(), "INPUT", "OUTPUT"), "IN PUT", "OUT PUT") & "</LEDGERNAME>" + vbCrLf & _
                        "<AMOUNT>" & IIf(Val(TaxAMT(NI1)) > 0, System.Math.Abs(Val(TaxAMT(NI1))), "-" & System.Math.Abs(Val(TaxAMT(NI1)))) & "</AMOUNT>" + vbCrLf & _
                        "</LEDGERENTRIES.LIST>" + vbCrLf
            Next
            ' Writes one inventory entry per item up to the first blank name. Each entry's
            ' positive item amount is used both as the inventory AMOUNT and in the accounting
            ' allocation to the sales ledger, so the two always match.
            For NI1 = 0 To itemname.Length - 1
                If itemname(NI1) = "" Then Exit For
                Dim ItmQty As String = "", ItmRate As String = "", ItmAmt As String = ""
                ' Missing qty or rate entries fall back to empty strings, as in the master loop.
                Try
                    ItmQty = Qty1(NI1)
                Catch ex As System.Exception
                    ItmQty = ""
                End Try

                Try
                    ItmRate = rate1(NI1)
                Catch ex As System.Exception
                    ItmRate = ""
                End Try
                If itemname(NI1) = "" Then Exit For
                ' Item names go through ConverToEncode rather than EscapeXmlValue, and the encoded
                ' value replaces the array entry.
                itemname(NI1) = ConverToEncode(itemname(NI1))
                mRes &= "<ALLINVENTORYENTRIES.LIST>" & vbCrLf & _
                "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf & _
                "<STOCKITEMNAME>" & itemname(NI1) & "</STOCKITEMNAME>" & vbCrLf & _
                "<AMOUNT>" & Math.Abs(Val(Itemamt(NI1))) & "</AMOUNT>" & vbCrLf & _
                "<ACTUALQTY>" & EscapeXmlValue(ItmQty) & "</ACTUALQTY>" & vbCrLf & _
                "<BILLEDQTY>" & EscapeXmlValue(ItmQty) & "</BILLEDQTY>" & vbCrLf & _
                "<RATE>" & EscapeXmlValue(ItmRate) & "</RATE>" & vbCrLf
                ' An item without a group gets no batch allocations. Entries are comma
                ' separated, and each holds "ÿ"-separated fields:
                ' 0 batch, 1 actual qty, 2 billed qty, 3 amount, 4 godown, 5 order no. An entry
                ' with fewer than six fields makes the whole call return False.
                Dim Batch_Array_Trim() As String = If(NI1 < Batch_Array.Length, Batch_Array(NI1), "").Split(",")
                ' Blank entries, such as the one a trailing comma leaves, are skipped.
                For bCount = 0 To Batch_Array_Trim.Length - 1
                    If Not Trim(Batch_Array_Trim(bCount)) = "" Then
                        Dim BatchFields As String() = Batch_Array_Trim(bCount).Split("ÿ")
                        ' The batch amount is made positive with Abs, the two quantities are
                        ' written as given, and batch, godown and order number all go through
                        ' ConverToEncode.
                        mRes &= "<BATCHALLOCATIONS.LIST>" & vbCrLf & _
                           "<TRACKINGNUMBER/>" & vbCrLf & _
                           "<BATCHNAME>" & ConverToEncode(BatchFields(0)) & "</BATCHNAME>" & vbCrLf & _
                           "<GODOWNNAME>" & ConverToEncode(BatchFields(4)) & "</GODOWNNAME>" & vbCrLf & _
                           "<MFDON>" & EscapeXmlValue(vDate) & "</MFDON>" & vbCrLf & _
                           "<EXPIRYPERIOD/>" & vbCrLf & _
                           "<AMOUNT>" & Math.Abs(Val(BatchFields(3))) & "</AMOUNT>" & vbCrLf & _
                           "<ACTUALQTY>" & EscapeXmlValue(BatchFields(1)) & "</ACTUALQTY>" & vbCrLf & _
                           "<BILLEDQTY>" & EscapeXmlValue(BatchFields(2)) & "</BILLEDQTY>" & vbCrLf & _
                           "<ORDERNO>" & ConverToEncode(IIf(BatchFields(5).Trim() = ",", "", BatchFields(5))) & "</ORDERNO>" & vbCrLf & _
                           "</BATCHALLOCATIONS.LIST>" + vbCrLf
                    End If
                Next
                ' Descriptions are written only when ItemDesc contains at least one "þ". In that
                ' case every posted item indexes its own group, and a shorter group list makes the
                ' call return False. Within a group, each non-blank comma-separated entry becomes
                ' one description line.
                If ItemDesc_Array.Length > 1 Then
                    Dim ItemDesc_Array_Trim() As String = ItemDesc_Array(NI1).Split(",")
                    mRes &= "<BASICUSERDESCRIPTION.LIST TYPE=""String"">"
                    For iCount = 0 To ItemDesc_Array_Trim.Length - 1
                        If Not Trim(ItemDesc_Array_Trim(iCount)) = "" Then
                            mRes &= "<BASICUSERDESCRIPTION>" & EscapeXmlValue(ItemDesc_Array_Trim(iCount)) & "</BASICUSERDESCRIPTION>" & vbCrLf
                        End If
                    Next
                    mRes &= "</BASICUSERDESCRIPTION.LIST>"
                End If
                ' A blank SalesLedger falls back to the literal Sales here, matching the
                ' parameter's default value.
                mRes &= "<ACCOUNTINGALLOCATIONS.LIST>" & vbCrLf & _
                "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf & _
                "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf & _
                "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf & _
                "<TAXCLASSIFICATIONNAME/>" & vbCrLf & _
                "<LEDGERNAME>" & IIf(SalesLedger.Trim() = "", "Sales", EscapeXmlValue(SalesLedger)) & "</LEDGERNAME>" & vbCrLf & _
                "<AMOUNT>" & System.Math.Abs(Val(Itemamt(NI1))) & "</AMOUNT>" & vbCrLf & _
                "</ACCOUNTINGALLOCATIONS.LIST>" & vbCrLf & _
                "</ALLINVENTORYENTRIES.LIST>"
            Next

            ' Closes the voucher and the envelope opened at the start; nothing is sent before this
            ' point, so a failure while building sends no request.
            mRes &= "<INVOICEDELNOTES.LIST/>" & vbNewLine & _
                    "</VOUCHER>" & vbNewLine & _
                    "</TALLYMESSAGE>" & vbNewLine & _
                    "</REQUESTDATA>" & vbNewLine & _
                    "</IMPORTDATA>" & vbNewLine & _
                    "</BODY>" & vbNewLine & _
                    "</ENVELOPE>"


            ' XML entity names are case-sensitive. The ToUpper calls on tax names can leave
            ' "&AMP;" or "&APOS;", which would not parse, so these two are turned back to lower
            ' case before sending.
            RespStr = RTSLinkObj.Send(mRes.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)

            ' An empty response, or one containing LINEERROR, keeps the result False; any other
            ' response counts as success.
            If RTSLinkObj.GetResponse = "" Or RTSLinkObj.GetResponse.Contains("<LINEERROR>") Then
                ErrStr = "Tally and Selected Company should be open. Please Check Again."
            Else
                PostSalesVch = True
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing. Otherwise SecurityElement.Escape replaces &lt;, &gt;,
    ''' double quote, apostrophe and &amp; with their XML entities, so "A &amp; B" becomes "A
    ''' &amp;amp; B".
    ''' </summary>
    Private Function EscapeXmlValue(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        Return System.Security.SecurityElement.Escape(Value)
    End Function
End Module
