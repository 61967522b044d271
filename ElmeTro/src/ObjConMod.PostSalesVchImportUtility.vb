' Builds one XML import envelope that creates any missing units, stock items, party ledger, sales
' ledgers, round-off ledger and tax ledgers, and then one sales voucher, and sends it through an
' RTSlink object to the server given by ServerIp. Most item data arrives as parallel
' comma-separated strings. Each string is split once, and every loop reads the same index m across
' them. Item descriptions and batch groups use "þ" between items, and batch fields use "ÿ". Each
' master is appended only when IsExist reports it absent, and all masters are written ahead of the
' voucher in the same request. The result is True only when the server reply shows no error, and
' any exception ends in False.
Imports Microsoft.VisualBasic.ControlChars

Partial Module ObjConMod

    ''' <summary>
    ''' Returns whether the voucher was accepted. These lists must line up by position: Items, Qty,
    ''' Unit, Rate, Itemamount, HSN_Code, HSN_Desc, Part_No, IGST_Item_Slab, OpeningBal,
    ''' OpeningRate, OpeningVal, Item_DiscountSlab and SalesLedgerMulti split by comma, and ItemDesc
    ''' and BatchName split by "þ". TaxName, TaxRate, TaxAmount and TaxParent line up the same way.
    ''' TallyPort is handed by reference to every IsExist call. RoundOff is added to the absolute
    ''' NetAmount for the party entry and is also posted to a "Round Off" ledger.
    ''' </summary>
    Public Function PostSalesVchImportUtility(ByVal CmpName As String, ByVal PartyName As String, ByVal Items As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String,
                                              ByVal TaxRate As String, ByVal TaxAmount As String, ByVal NetAmount As String, ByVal ServerIp As String, ByRef TallyPort As Integer,
                                              ByVal Narration As String, ByVal vDate As String, ByVal GUID As String, ByVal TaxParent As String, ByVal Itemamount As String,
                                              ByVal BatchName As String, ByVal GodownName As String, Optional ByVal Address1 As String = "", Optional ByVal Address2 As String = "",
                                              Optional ByVal StateName As String = "", Optional ByVal PinCode As String = "", Optional ByVal TinNo As String = "",
                                              Optional ByVal ItemDesc As String = "", Optional ByVal SalesLedger As String = "Sales", Optional ByVal GSTN_No As String = "",
                                              Optional ByVal GSTStateName As String = "", Optional ByVal GSTCountryName As String = "INDIA", Optional ByVal HSN_Code As String = "",
                                              Optional ByVal IGST_Item_Slab As String = "", Optional ByVal VoucherNumber As String = "", Optional ByVal RoundOff As Double = 0.0,
                                              Optional ByVal VchType As String = "Sales", Optional ByVal SalesLedgerMulti As String = "", Optional ByVal OpeningBal As String = "",
                                              Optional ByVal OpeningRate As String = "", Optional ByVal OpeningVal As String = "",
                                              Optional ByVal GSTREGISTRATIONTYPE As String = "Regular", Optional ByVal BillRefType As String = "", Optional ByVal BillRefNo As String = "",
                                              Optional ByVal BillRefAmount As String = "", Optional ByVal Buyer_Name As String = "", Optional ByVal Buyer_Address As String = "",
                                              Optional ByVal Buyer_Address1 As String = "", Optional ByVal Buyer_Counrty As String = "", Optional ByVal Buyer_State As String = "",
                                              Optional ByVal Buyer_GstRegType As String = "", Optional ByVal Buyer_GstRegNo As String = "", Optional ByVal Buyer_SupplyState As String = "",
                                              Optional ByVal HSN_Desc As String = "", Optional ByVal Part_No As String = "", Optional ByVal Item_DiscountSlab As String = "") As Boolean

        ' Every step sits in this one Try. An exception from any index, conversion or the send
        ' falls into the empty Catch, so the function ends without a Return and yields False.
        Try
            Dim StockItem() As String
            Dim SalesLedgerMultiArray() As String
            Dim unitArray() As String
            Dim HSN_Code_array() As String
            Dim HSN_Desc_array() As String
            Dim Part_No_array() As String
            Dim ItemDescArray() As String
            Dim IGST_ItemSlabArray() As String
            Dim BatchNameArray() As String
            Dim OpeningBalArray() As String
            Dim OpeningRateArray() As String
            Dim OpeningValArray() As String
            Dim TaxNameArray() As String
            Dim RateArray() As String
            Dim TaxRateArray() As String
            Dim TaxAmountArray() As String
            Dim TaxParentArray() As String
            Dim ItemAmountArray() As String
            Dim Item_DiscountSlab_Array() As String
            Dim QtyArray() As String
            ' Shared loop index; each For below restarts it from zero.
            Dim m As Integer = 0
            Dim ImportXml As String = ""
            Dim RtsResponse As String
            Dim ErrMsg As String = ""
            Dim IsPosted As Boolean = False
            ' One link object is created per call. It is initialised here and used for the single
            ' Send near the end, whose reply is then read through GetResponse.
            Dim Mydocument As New RTSlinkDLL.RTSlink()

            Mydocument.Init("YOUR-RTSLINK-KEY")
            ' Opens the envelope as an Import Data request for the All Masters report, with
            ' SVCURRENTCOMPANY choosing the company. REQUESTDATA stays open while master and
            ' voucher messages are appended, and it is closed only in the final concatenation
            ' before sending.
            ImportXml = "<ENVELOPE>" + _
            NewLine + NewLine + _
            "<HEADER>" + NewLine + _
            "<TALLYREQUEST>Import Data</TALLYREQUEST>" + _
            NewLine + "</HEADER>" + NewLine + _
            "<BODY>" + NewLine + _
            "<IMPORTDATA>" + NewLine + _
            "<REQUESTDESC>" + NewLine + _
            "<REPORTNAME>All Masters</REPORTNAME>" + _
            NewLine + "<STATICVARIABLES>" + NewLine + _
            "     <SVCURRENTCOMPANY>" + EscapeTallyText(CmpName) + "</SVCURRENTCOMPANY>" + NewLine + _
            "</STATICVARIABLES>" + NewLine + _
            "</REQUESTDESC>" + NewLine + _
             "<REQUESTDATA>" + NewLine + NewLine

            ' Splitting on "," turns each parallel list into an array indexed by item position. An
            ' empty input gives a one-element array holding "", which the later loops either skip
            ' or stop at.
            RateArray = Rate.Split(",")
            StockItem = Items.Split(",")
            SalesLedgerMultiArray = SalesLedgerMulti.Split(",")
            unitArray = Unit.Split(",")
            QtyArray = Qty.Split(",")
            HSN_Code_array = HSN_Code.Split(",")
            Item_DiscountSlab_Array = Item_DiscountSlab.Split(",")
            HSN_Desc_array = HSN_Desc.Split(",")
            Part_No_array = Part_No.Split(",")
            ' Descriptions and batch groups use "þ" between items because each item's entry holds
            ' commas of its own. A description lists several lines and a batch group lists several
            ' batches, and both are split again by comma further down.
            ItemDescArray = ItemDesc.Split("þ")
            IGST_ItemSlabArray = IGST_Item_Slab.Split(",")
            BatchNameArray = BatchName.Split("þ")
            OpeningBalArray = OpeningBal.Split(",")
            OpeningRateArray = OpeningRate.Split(",")
            OpeningValArray = OpeningVal.Split(",")

            ' Creates missing units. Array.IndexOf returning m means this is the first occurrence,
            ' so a repeated unit is looked up once: for "Nos,Kg,Nos" only indexes 0 and 1 are
            ' checked. ServerIp.Split(":")(0) passes just the host part of a "host:port" value.
            For m = 0 To unitArray.Length - 1
                If (unitArray(m) <> "") AndAlso Array.IndexOf(unitArray, unitArray(m)) = m Then
                    ' A unit is created only when neither its $Name nor its OriginalName matches
                    ' an existing unit.
                    If IsExist(CmpName, "Unit", "$Name", unitArray(m), ServerIp.Split(":")(0), TallyPort) = False Then
                        If IsExist(CmpName, "Unit", "OriginalName", unitArray(m), ServerIp.Split(":")(0), TallyPort) = False Then
                            ImportXml = ImportXml + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" + NewLine + " <UNIT NAME=""" + EscapeTallyText(unitArray(m)) + """ ACTION=""CREATE"">" + NewLine + "  <NAME>" + EscapeTallyText(unitArray(m)) + "</NAME>" + NewLine + "  <ISSIMPLEUNIT>Yes</ISSIMPLEUNIT>" + NewLine + "  <FORPAYROLL>No</FORPAYROLL>" + NewLine + " </UNIT>" + NewLine + "</TALLYMESSAGE>" + NewLine + NewLine
                        End If
                    End If
                End If
            Next

            ' Creates missing stock items. The loop stops at the first empty item name, so items
            ' after a gap are neither created here nor posted in the voucher, which stops at the
            ' same place.
            For m = 0 To StockItem.Length - 1
                Dim StockItemUnit As String = ""
                Dim Rate_Item As String = ""
                Dim ItemQty As String = ""

                If StockItem(m) <> "" Then
                    ' The unit, rate and quantity lists may be shorter than the item list, and
                    ' these Try blocks give "" for a missing position instead of throwing. The
                    ' other parallel lists are indexed directly, so they need an entry at every
                    ' position read.
                    Try
                        StockItemUnit = unitArray(m)
                    Catch ex As Exception
                        StockItemUnit = ""
                    End Try
                    Try
                        Rate_Item = RateArray(m)
                    Catch ex As Exception
                        Rate_Item = ""

                    End Try
                    Try
                        ItemQty = QtyArray(m)
                    Catch ex As Exception
                        ItemQty = ""
                    End Try

                    ' Only the first occurrence of a name is considered, and only a $Name match
                    ' counts as existing, whereas units also check OriginalName.
                    If Array.IndexOf(StockItem, StockItem(m)) = m AndAlso IsExist(CmpName, "StockItem", "$Name", StockItem(m), ServerIp.Split(":")(0), TallyPort) = False Then
                        ' The mailing name is taken from Part_No_array only when Part_No is
                        ' non-empty. ISBATCHWISEON is Yes only when BatchName contains at least
                        ' one "þ", and that same value is written for every item in the call.
                        ImportXml = ImportXml & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" &
                                        NewLine & "<STOCKITEM NAME=""" & EscapeTallyText(StockItem(m)) & """ ACTION=""Create"">" & NewLine &
                                        "<NAME.LIST>" & NewLine & "<NAME>" & EscapeTallyText(StockItem(m)) & "</NAME>" & NewLine & "</NAME.LIST>" & NewLine &
                                         If(Part_No <> "", "<MAILINGNAME.LIST TYPE=""String""><MAILINGNAME>" & EscapeTallyText(Part_No_array(m)) & "</MAILINGNAME></MAILINGNAME.LIST>", "") &
                                        "<BASEUNITS>" & EscapeTallyText(StockItemUnit) & "</BASEUNITS>" & NewLine &
                                        "<ISBATCHWISEON>" & IIf(BatchNameArray.Length > 1, "Yes", "No") & "</ISBATCHWISEON>" &
                                        "<RATE>" & EscapeTallyText(Rate_Item) & "</RATE>"
                        ' Opening figures are written only when Val of the opening balance is
                        ' non-zero. The balance is followed by the item's unit, and the opening
                        ' value gets a leading minus, so "500" is sent as -500.
                        If Val(OpeningBalArray(m)) <> 0 Then
                            ImportXml = ImportXml + "<OPENINGBALANCE> " + EscapeTallyText(OpeningBalArray(m)) + " " + EscapeTallyText(unitArray(m)) + "</OPENINGBALANCE>" +
                                "<OPENINGVALUE>" + "-" + EscapeTallyText(OpeningValArray(m)) + "</OPENINGVALUE>" +
                               "<OPENINGRATE>" + EscapeTallyText(OpeningRateArray(m)) + "</OPENINGRATE>"
                        End If

                        ' The GST block is added when any HSN code or a party GSTIN is given. The
                        ' test uses the whole strings, so it gives the same answer for every item.
                        If HSN_Code <> "" Or GSTN_No <> "" Then

                            ImportXml = ImportXml + "<GSTAPPLICABLE>&#4; Applicable</GSTAPPLICABLE>" + NewLine
                            ImportXml = ImportXml + "<GSTDETAILS.LIST>" + NewLine
                            ImportXml = ImportXml + "<APPLICABLEFROM>20170701</APPLICABLEFROM>" + NewLine

                            ImportXml = ImportXml + "<CALCULATIONTYPE>On Value</CALCULATIONTYPE>" + NewLine
                            ImportXml = ImportXml + "<HSNCODE>" + EscapeTallyText(HSN_Code_array(m)) + "</HSNCODE>" + NewLine
                            ImportXml = ImportXml + "<HSN>" + EscapeTallyText(HSN_Desc_array(m)) + "</HSN>" + NewLine
                            ImportXml = ImportXml + "<HSNMASTERNAME/>" + NewLine
                            ImportXml = ImportXml + "<TAXABILITY>Taxable</TAXABILITY>" + NewLine
                            ImportXml = ImportXml + "<ISREVERSECHARGEAPPLICABLE>No</ISREVERSECHARGEAPPLICABLE>" + NewLine
                            ImportXml = ImportXml + "<ISNONGSTGOODS>No</ISNONGSTGOODS>" + NewLine
                            ImportXml = ImportXml + "<GSTINELIGIBLEITC>No</GSTINELIGIBLEITC>" + NewLine

                            ' These rates apply to any state. Three duty heads are derived from
                            ' this item's single IGST slab.
                            ImportXml = ImportXml + "<STATEWISEDETAILS.LIST>" + NewLine
                            ImportXml = ImportXml + "<STATENAME>&#4; Any</STATENAME>" + NewLine


                            ImportXml = ImportXml + "<RATEDETAILS.LIST>" + NewLine
                            ImportXml = ImportXml + "<GSTRATEDUTYHEAD>Central Tax</GSTRATEDUTYHEAD>" + NewLine
                            ImportXml = ImportXml + "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + NewLine
                            ' Central Tax and State Tax each get half the item's slab, and
                            ' Integrated Tax gets all of it, so a slab of 18 gives 9, 9 and 18.
                            ' Val turns a blank or non-numeric slab into 0.
                            ImportXml = ImportXml & "<GSTRATE> " & Val(IGST_ItemSlabArray(m)) / 2 & "</GSTRATE>" & NewLine
                            ImportXml = ImportXml + "</RATEDETAILS.LIST>" + NewLine

                            ImportXml = ImportXml + "<RATEDETAILS.LIST>" + NewLine
                            ImportXml = ImportXml + "<GSTRATEDUTYHEAD>State Tax</GSTRATEDUTYHEAD>" + NewLine
                            ImportXml = ImportXml + "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + NewLine
                            ImportXml = ImportXml & "<GSTRATE> " & Val(IGST_ItemSlabArray(m)) / 2 & "</GSTRATE>" & NewLine
                            ImportXml = ImportXml + "</RATEDETAILS.LIST>" + NewLine

                            ImportXml = ImportXml + "<RATEDETAILS.LIST>" + NewLine
                            ImportXml = ImportXml + "<GSTRATEDUTYHEAD>Integrated Tax</GSTRATEDUTYHEAD>" + NewLine
                            ImportXml = ImportXml + "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + NewLine
                            ImportXml = ImportXml & "<GSTRATE> " & Val(IGST_ItemSlabArray(m)) & "</GSTRATE>" & NewLine
                            ImportXml = ImportXml + "</RATEDETAILS.LIST>" + NewLine


                            ' The Cess head is written without a rate.
                            ImportXml = ImportXml + "<RATEDETAILS.LIST>" + NewLine
                            ImportXml = ImportXml + "<GSTRATEDUTYHEAD>Cess</GSTRATEDUTYHEAD>" + NewLine
                            ImportXml = ImportXml + "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + NewLine

                            ImportXml = ImportXml + "</RATEDETAILS.LIST>" + NewLine

                            ImportXml = ImportXml + "<GSTSLABRATES.LIST></GSTSLABRATES.LIST>" + NewLine

                            ImportXml = ImportXml + "</STATEWISEDETAILS.LIST>" + NewLine

                            ImportXml = ImportXml + "<TEMPGSTDETAILSLABRATES.LIST></TEMPGSTDETAILSLABRATES.LIST>" + NewLine

                            ImportXml = ImportXml + "</GSTDETAILS.LIST>" + NewLine

                        End If

                        ' Closes the stock item message. This runs for every item that was opened,
                        ' whether or not opening or GST details were added.
                        ImportXml = ImportXml + " </STOCKITEM>" +
                                    NewLine + "</TALLYMESSAGE>" + NewLine + NewLine
                    End If
                Else
                    Exit For
                End If
            Next
            ' Creates the party under Sundry Debtors if no ledger has its name. Address1 and
            ' Address2 are joined with ", " even when one is blank. Bill-wise tracking is turned
            ' on only when BillRefNo is given, matching the bill allocations added to the voucher
            ' below.
            If IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(":")(0), TallyPort) = False Then
                ImportXml = ImportXml & "<!-- Create Ledger named ""Party"" if it does not exist -->" & NewLine & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & NewLine & "<LEDGER NAME=""" & EscapeTallyText(PartyName) & """ ACTION=""Create"">" & NewLine & "<NAME.LIST>" & NewLine & "<NAME>" & EscapeTallyText(PartyName) & "</NAME>" & NewLine & "</NAME.LIST>" & NewLine & "<PARENT>Sundry Debtors</PARENT>" & NewLine & "<Address>" & EscapeTallyText(Address1) & ", " & EscapeTallyText(Address2) & "</Address>" & NewLine & "<StateName>" & EscapeTallyText(StateName) & "</StateName>" & NewLine & "<VATTINNumber>" & EscapeTallyText(TinNo) & "</VATTINNumber>" & NewLine & "<ISBILLWISEON>" & IIf((BillRefNo = ""), "NO", "YES") & "</ISBILLWISEON>" & NewLine & "<PINCode>" & EscapeTallyText(PinCode) & "</PINCode>" & NewLine
                ImportXml = ImportXml + "<GSTREGISTRATIONTYPE>" + EscapeTallyText(GSTREGISTRATIONTYPE) + "</GSTREGISTRATIONTYPE>" + NewLine
                ' GSTIN, country and GST state are written only when a GSTIN is given. The
                ' registration type is written either way and defaults to Regular.
                If GSTN_No <> "" Then
                    ImportXml = ImportXml + "<PARTYGSTIN>" + EscapeTallyText(GSTN_No) + "</PARTYGSTIN>" + NewLine
                    ImportXml = ImportXml + "<COUNTRYOFRESIDENCE>" + EscapeTallyText(GSTCountryName) + "</COUNTRYOFRESIDENCE>" + NewLine
                    ImportXml = ImportXml + "<LEDSTATENAME>" + EscapeTallyText(GSTStateName) + "</LEDSTATENAME>" + NewLine
                    ImportXml = ImportXml + "<ISGSTAPPLICABLE>YES</ISGSTAPPLICABLE>" + NewLine

                End If
                ImportXml = ImportXml + "</LEDGER>" + NewLine + "</TALLYMESSAGE>" + NewLine + NewLine
            End If

            ' When SalesLedgerMulti holds nothing but commas or spaces, one sales ledger serves
            ' all items. SalesLedger is cut to its first comma part here, and that shortened value
            ' is also what the inventory allocations use later.
            If SalesLedgerMulti.Replace(",", "").Trim = "" Then
                SalesLedger = SalesLedger.Split(",")(0)
                If SalesLedger <> "" Then
                    If IsExist(CmpName, "Ledger", "$Name", SalesLedger.Split(",")(0), ServerIp.Split(":")(0), TallyPort) = False Then
                        ImportXml = ImportXml + "<!-- Create Ledger named ""Sales"" if it does not exist -->" + NewLine + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" + NewLine + "<LEDGER NAME=""" + EscapeTallyText(SalesLedger) + """ ACTION=""Create"">" + NewLine + "<NAME.LIST>" + NewLine + "<NAME>" + EscapeTallyText(SalesLedger.Split(",")(0)) + "</NAME>" + NewLine + "</NAME.LIST>" + NewLine + "<PARENT>Sales Accounts</PARENT>" + NewLine + "</LEDGER>" + NewLine + "</TALLYMESSAGE>" + NewLine + NewLine
                    End If
                End If
            Else
                ' Otherwise each non-blank name in SalesLedgerMulti is created if missing, with
                ' AFFECTSSTOCK set. The inventory allocations later pick SalesLedgerMultiArray(m)
                ' for item m.
                For m = 0 To SalesLedgerMultiArray.Length - 1
                    If SalesLedgerMultiArray(m).Trim <> "" Then
                        If IsExist(CmpName, "Ledger", "$Name", SalesLedgerMultiArray(m), ServerIp.Split(":")(0), TallyPort) = False Then
                            ImportXml = ImportXml + "<!-- Create Ledger named ""Sales"" if it does not exist -->" + NewLine + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" + NewLine + "<LEDGER NAME=""" + EscapeTallyText(SalesLedgerMultiArray(m)) + """ ACTION=""Create"">" + NewLine + "<NAME.LIST>" + NewLine + "<NAME>" + EscapeTallyText(SalesLedgerMultiArray(m)) + "</NAME>" + NewLine + "</NAME.LIST>" + NewLine + "<PARENT>Sales Accounts</PARENT>" + NewLine + "<AFFECTSSTOCK>Yes</AFFECTSSTOCK>" + NewLine + "</LEDGER>" + NewLine + "</TALLYMESSAGE>" + NewLine + NewLine
                        End If
                    End If
                Next
            End If

            ' The Round Off ledger is checked and created under Indirect Expenses only when a
            ' non-zero RoundOff will be posted.
            If RoundOff <> 0.0 Then
                If IsExist(CmpName, "Ledger", "$Name", "Round Off", ServerIp.Split(":")(0), TallyPort) = False Then
                    ImportXml = ImportXml + "<!-- Create Round Off named ""Round Off"" if it does not exist -->" + NewLine + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" + NewLine + "<LEDGER NAME=""Round Off"" ACTION=""Create"">" + NewLine + "<NAME.LIST>" + NewLine + "<NAME>Round Off</NAME>" + NewLine + "</NAME.LIST>" + NewLine + "<PARENT>Indirect Expenses</PARENT>" + NewLine + "</LEDGER>" + NewLine + "</TALLYMESSAGE>" + NewLine + NewLine
                End If
            End If

            ' Concatenating "" turns a Nothing argument into an empty string, so the Split calls
            ' below return one empty element instead of throwing.
            TaxName += ""
            TaxRate += ""
            TaxAmount += ""
            TaxParent += ""
            Itemamount += ""
            TaxNameArray = TaxName.Split(",")
            TaxRateArray = TaxRate.Split(",")
            TaxAmountArray = TaxAmount.Split(",")
            TaxParentArray = TaxParent.Split(",")
            ItemAmountArray = Itemamount.Split(",")

            ' Creates missing tax ledgers. The loop stops at the first empty tax name, as the
            ' voucher's tax loop does, so both cover the same entries.
            For m = 0 To TaxNameArray.Length - 1
                If TaxNameArray(m) <> "" Then

                    ' Already in entity form because it is inserted into the XML without escaping.
                    Dim Major_Parent As String = "Duties &amp; Taxes"

                    ' The ledger name is the tax name upper-cased, with INPUT changed to OUTPUT
                    ' and IN PUT to OUT PUT, so "cgst input 9%" is looked up and created as "CGST
                    ' OUTPUT 9%". The voucher's tax entries derive the same name.
                    If IsExist(CmpName, "Ledger", "$Name", Replace(Replace(TaxNameArray(m).ToUpper(), "INPUT", "OUTPUT"), "IN PUT", "OUT PUT"), ServerIp.Split(":")(0), TallyPort) = False Then
                        ImportXml = ImportXml + "<!-- Create Ledger named ""VAT Output @4%"" -->" + NewLine + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" + NewLine + "<LEDGER NAME=""" + EscapeTallyText(Replace(Replace(TaxNameArray(m).ToUpper(), "INPUT", "OUTPUT"), "IN PUT", "OUT PUT")) + """ ACTION=""Create"">" + NewLine + "<NAME.LIST>" + NewLine + "<NAME>" + EscapeTallyText(Replace(Replace(TaxNameArray(m).ToUpper(), "INPUT", "OUTPUT"), "IN PUT", "OUT PUT")) + "</NAME>" + NewLine + "</NAME.LIST>" + NewLine + "<PARENT>" + Major_Parent + "</PARENT>" + NewLine
                        ' The comparison is with the entity form, so the caller must pass the
                        ' parent as "Duties &amp; Taxes", and only the first parent is checked.
                        ' Names containing IGST get their own rate. All other names get half of
                        ' their own rate (the first one when TaxRate is shorter), so 18 gives 9.
                        If TaxParentArray(0) = "Duties &amp; Taxes" Then
                            ImportXml = ImportXml & "<RATEOFTAXCALCULATION>" & If(TaxNameArray(m).ToUpper().Contains("IGST"), EscapeTallyText(TaxRateArray(m)), CStr(Val(TaxRateArray(If(m < TaxRateArray.Length, m, 0))) / 2)) & "</RATEOFTAXCALCULATION>" & NewLine
                        End If
                        ImportXml = ImportXml + "</LEDGER>" + NewLine + "</TALLYMESSAGE>" + NewLine + NewLine
                    End If
                Else
                    Exit For
                End If
            Next

            ' The narration carries the voucher reference after a "ÿ". Appending "ÿ" when it is
            ' absent keeps Split("ÿ")(1) in range below: "Sold goods" becomes "Sold goodsÿ", which
            ' gives the narration "Sold goods" and an empty reference.
            If Narration.Trim() = "" Or Not Narration.Contains("ÿ") Then
                Narration = Narration + "ÿ"
            End If

            ' Opens the voucher. GUID is used both as REMOTEID and as the GUID element, and
            ' VchType sets both the VCHTYPE attribute and the voucher type name.
            ImportXml = ImportXml + "<!-- Create Sales Voucher -->" + NewLine + "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" + NewLine + "<VOUCHER REMOTEID=""" + EscapeTallyText(GUID) + """ VCHTYPE=""" + EscapeTallyText(VchType) + """ ACTION=""Create"">" + NewLine
            ' Buyer and place-of-supply details are added only when Buyer_Name is set, and the
            ' consignee address with GSTN_No only when Address1 is also set. A blank VoucherNumber
            ' is sent as 0. The party entry comes first, and its amount is minus the sum of the
            ' absolute NetAmount and RoundOff, so NetAmount 999.5 with RoundOff 0.5 gives -1000.
            ImportXml = ImportXml & IIf(Buyer_Name <> "", "<ADDRESS.LIST TYPE=""String""><ADDRESS>" & EscapeTallyText(Buyer_Address) & "</ADDRESS>" & "<ADDRESS>" & EscapeTallyText(Buyer_Address1) & "</ADDRESS></ADDRESS.LIST>" & IIf(Address1 <> "", "<BASICBUYERADDRESS.LIST TYPE=""String""><BASICBUYERADDRESS>" & EscapeTallyText(Address1) & "</BASICBUYERADDRESS>" & "<BASICBUYERADDRESS>" & EscapeTallyText(Address2) & "</BASICBUYERADDRESS></BASICBUYERADDRESS.LIST>" & "<CONSIGNEEGSTIN>" & EscapeTallyText(GSTN_No) & "</CONSIGNEEGSTIN>", "") & "<PARTYGSTIN>" & EscapeTallyText(Buyer_GstRegNo) & "</PARTYGSTIN>" & "<PARTYNAME>" & EscapeTallyText(Buyer_Name) & "</PARTYNAME>" & "<GSTREGISTRATIONTYPE>" & EscapeTallyText(Buyer_GstRegType) & "</GSTREGISTRATIONTYPE>" & "<PLACEOFSUPPLY>" & EscapeTallyText(Buyer_SupplyState) & "</PLACEOFSUPPLY>" & "<STATENAME>" & EscapeTallyText(Buyer_SupplyState) & "</STATENAME>" & "<CONSIGNEESTATENAME>" & EscapeTallyText(StateName) & "</CONSIGNEESTATENAME>" & "<COUNTRYOFRESIDENCE>" & EscapeTallyText(Buyer_Counrty) & "</COUNTRYOFRESIDENCE>", "") &
            "<ISOPTIONAL>No</ISOPTIONAL>" & NewLine & "<USEFORGAINLOSS>No</USEFORGAINLOSS>" & NewLine & "<USEFORCOMPOUND>No</USEFORCOMPOUND>" & NewLine & "<VOUCHERTYPENAME>" & EscapeTallyText(VchType) & "</VOUCHERTYPENAME>" & NewLine & "<DATE>" & EscapeTallyText(vDate) & "</DATE>" & NewLine & "<REFERENCEDATE>" & EscapeTallyText(vDate) & "</REFERENCEDATE>" & NewLine & "<EFFECTIVEDATE>" & EscapeTallyText(vDate) & "</EFFECTIVEDATE>" & NewLine & "<VOUCHERNUMBER>" & _
            IIf(VoucherNumber.Trim = "", "0", EscapeTallyText(Trim(VoucherNumber))) & "</VOUCHERNUMBER>" & NewLine & "<ISCANCELLED>No</ISCANCELLED>" & NewLine & "<USETRACKINGNUMBER>No</USETRACKINGNUMBER>" & NewLine & "<ISPOSTDATED>No</ISPOSTDATED>" & NewLine & "<ISINVOICE>Yes</ISINVOICE>" & NewLine & "<DIFFACTUALQTY>No</DIFFACTUALQTY>" & NewLine & "<ASPAYSLIP>No</ASPAYSLIP>" & NewLine & "<GUID>" & EscapeTallyText(GUID) & "</GUID>" & NewLine & "<REFERENCE>" & IIf(Narration.Contains("ÿ"), EscapeTallyText(Narration.Split("ÿ")(1)), "") & "" & "</REFERENCE>" & NewLine & "<PARTYLEDGERNAME>" & EscapeTallyText(PartyName) & "</PARTYLEDGERNAME>" & NewLine & "<BASICBASEPARTYNAME>" & EscapeTallyText(PartyName) & "</BASICBASEPARTYNAME>" & NewLine & "<BASICBUYERNAME>" & EscapeTallyText(PartyName) & "</BASICBUYERNAME>" &
            NewLine & "<MAILINGNAME>" & EscapeTallyText(PartyName) & "</MAILINGNAME>" & NewLine &
            "<NARRATION>" & EscapeTallyText(Narration.Split("ÿ")(0)) & "</NARRATION>" & NewLine &
            "<LEDGERENTRIES.LIST>" & NewLine &
            "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & NewLine &
            "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & NewLine &
            "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & NewLine &
            "<LEDGERNAME>" & EscapeTallyText(PartyName) & "</LEDGERNAME>" & NewLine &
            "<AMOUNT>" & "-" & (Math.Abs(Val(NetAmount)) + RoundOff) & "</AMOUNT>"

            ' One bill allocation is written for each non-empty BillRefType entry, paired by
            ' position with BillRefNo and BillRefAmount. When BillRefAmount is empty as a whole,
            ' each allocation takes the full party amount; otherwise it takes its own listed
            ' amount, and in both cases a minus sign is placed in front.
            If BillRefNo <> "" Then
                Dim BillRefTypeArray() As String
                Dim BillRefNo_Array() As String
                Dim BillRefAmount_Array() As String

                BillRefTypeArray = BillRefType.Split(",")
                BillRefNo_Array = BillRefNo.Split(",")
                BillRefAmount_Array = BillRefAmount.Split(",")

                For k As Integer = 0 To BillRefTypeArray.Length - 1
                    If BillRefTypeArray(k) <> "" Then
                        ImportXml = ImportXml & "<BILLALLOCATIONS.LIST>" &
                "    <NAME>" & EscapeTallyText(BillRefNo_Array(k)) & "</NAME>" & "    <BILLTYPE>" & EscapeTallyText(BillRefTypeArray(k)) & "</BILLTYPE>" & "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" & "    <AMOUNT>-" & If(BillRefAmount = "", CStr(Math.Abs(Val(NetAmount)) + RoundOff), EscapeTallyText(BillRefAmount_Array(k))) & "</AMOUNT>" &
                "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" & "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" & "</BILLALLOCATIONS.LIST>"
                    End If
                Next
            End If

            ' Closes the party entry only after the bill allocations, so they sit inside it.
            ImportXml = ImportXml + "</LEDGERENTRIES.LIST>"
            Dim ItemBatches() As String


            ' Writes one tax ledger entry per tax name, up to the first empty one. ConverToEncode
            ' is applied first, then the same upper-casing and INPUT-to-OUTPUT rename used when
            ' the ledger was created. A positive amount is written as is, while zero or a negative
            ' amount becomes a minus and its absolute value, so "-12.5" gives -12.5 and "0" gives
            ' -0.
            For m = 0 To TaxNameArray.Length - 1
                If TaxNameArray(m) <> "" Then
                    TaxNameArray(m) = ConverToEncode(TaxNameArray(m))
                    ImportXml = ImportXml & "<LEDGERENTRIES.LIST>" & NewLine & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & NewLine & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & NewLine & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & NewLine & "<LEDGERNAME>" & Replace(Replace(TaxNameArray(m).ToUpper(), "INPUT", "OUTPUT"), "IN PUT", "OUT PUT") & "</LEDGERNAME>" & NewLine &
                    "<AMOUNT>" & IIf(Val(TaxAmountArray(m)) > 0, Math.Abs(Val(TaxAmountArray(m))), "-" & Math.Abs(Val(TaxAmountArray(m)))) & "</AMOUNT>" & NewLine &
                    "</LEDGERENTRIES.LIST>" & NewLine
                Else
                    Exit For
                End If
            Next

            ' The round-off entry carries RoundOff with its own sign. With RoundOff 0.5 the party
            ' gets minus (net + 0.5) and this entry gets 0.5, so the entries balance when item and
            ' tax amounts add up to the absolute NetAmount.
            If RoundOff <> 0.0 Then
                ImportXml = ImportXml & "<LEDGERENTRIES.LIST>" & NewLine &
                "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & NewLine &
                "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & NewLine &
                "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & NewLine &
                "<LEDGERNAME>" & "Round Off" & "</LEDGERNAME>" & NewLine &
                "<AMOUNT>" & IIf(RoundOff > 0.0, Math.Abs(RoundOff), "-" & Math.Abs(RoundOff)) & "</AMOUNT>" & NewLine &
                "</LEDGERENTRIES.LIST>" & NewLine
            End If


            ' Writes one inventory entry per item, stopping at the first empty name just as the
            ' creation loop does. Item amounts are absolute values, and quantities are sent
            ' followed by the item's unit, as in "5 Nos".
            For m = 0 To StockItem.Length - 1
                If StockItem(m) <> "" Then
                    Dim Qty_Item As String = ""
                    Dim Rate_Item As String = ""
                    Dim StockItemUnit As String = ""
                    Dim StockItemGST As String = ""
                    Try
                        Qty_Item = QtyArray(m)
                    Catch ex As Exception
                        Qty_Item = ""
                    End Try
                    Try
                        Rate_Item = RateArray(m)
                    Catch ex As Exception
                        Rate_Item = ""

                    End Try
                    Try
                        StockItemUnit = unitArray(m)
                    Catch ex As Exception
                        StockItemUnit = ""
                    End Try

                    If StockItem(m) <> "" Then
                        ' Here the item name passes through ConverToEncode rather than
                        ' EscapeTallyText. A DISCOUNT element is written only when
                        ' Item_DiscountSlab is non-empty, and it takes this item's entry.
                        StockItem(m) = ConverToEncode(StockItem(m))
                        ImportXml = ImportXml & "<ALLINVENTORYENTRIES.LIST>" & NewLine & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & NewLine & "<STOCKITEMNAME>" & StockItem(m) & "</STOCKITEMNAME>" & NewLine &
                                "<AMOUNT>" & Math.Abs(Val(ItemAmountArray(m))) & "</AMOUNT>" & NewLine &
                                "<ACTUALQTY>" & EscapeTallyText(QtyArray(m)) & " " & EscapeTallyText(StockItemUnit) & "</ACTUALQTY>" & NewLine &
                                "<BILLEDQTY>" & EscapeTallyText(QtyArray(m)) & " " & EscapeTallyText(StockItemUnit) & "</BILLEDQTY>" & NewLine &
                                 If(Item_DiscountSlab = "", "", "<DISCOUNT>" & EscapeTallyText(Item_DiscountSlab_Array(m)) & "</DISCOUNT>") & NewLine &
                                "<RATE>" & EscapeTallyText(RateArray(m)) & "</RATE>" & NewLine
                        ' This item's "þ" group holds its batches separated by commas. Each batch
                        ' gives six fields separated by "ÿ": name, actual quantity, billed
                        ' quantity, amount, godown and order number, as in "B1ÿ5 Nosÿ5
                        ' Nosÿ500ÿMainÿPO1". Every non-blank batch must carry all six fields, and
                        ' MFDON is set to the voucher date.
                        ItemBatches = BatchNameArray(m).Split(",")

                        For CC As Integer = 0 To ItemBatches.Length - 1
                            If Trim(ItemBatches(CC)) <> "" Then
                                Dim BatchDetArray() As String
                                BatchDetArray = ItemBatches(CC).Split("ÿ")
                                ImportXml = ImportXml & "<BATCHALLOCATIONS.LIST>" & NewLine &
                                   "<TRACKINGNUMBER/>" & NewLine &
                                   "<BATCHNAME>" & ConverToEncode(BatchDetArray(0)) & "</BATCHNAME>" & NewLine &
                                   "<GODOWNNAME>" & ConverToEncode(BatchDetArray(4)) & "</GODOWNNAME>" & NewLine &
                                   "<MFDON>" & EscapeTallyText(vDate) & "</MFDON>" & NewLine &
                                   "<EXPIRYPERIOD/>" & NewLine &
                                   "<AMOUNT>" & Math.Abs(Val(BatchDetArray(3))) & "</AMOUNT>" & NewLine &
                                   "<ACTUALQTY>" & EscapeTallyText(BatchDetArray(1)) & "</ACTUALQTY>" & NewLine &
                                   "<BILLEDQTY>" & EscapeTallyText(BatchDetArray(2)) & "</BILLEDQTY>" & NewLine &
                                   "<ORDERNO>" & ConverToEncode(IIf(BatchDetArray(5).Trim = ",", "", BatchDetArray(5))) & "</ORDERNO>" & NewLine &
                                   "</BATCHALLOCATIONS.LIST>" & NewLine
                            End If
                        Next
                        ' Descriptions are written only when ItemDesc contains "þ". This item's
                        ' group is split by comma, and each non-blank part becomes one description
                        ' line.
                        If ItemDescArray.Length > 1 Then
                            Dim ItemDescArray2() As String
                            ItemDescArray2 = ItemDescArray(m).Split(",")
                            ImportXml = ImportXml + "<BASICUSERDESCRIPTION.LIST TYPE=""String"">"
                            For m1 As Integer = 0 To ItemDescArray2.Length - 1
                                If Trim(ItemDescArray2(m1)) <> "" Then
                                    ImportXml = ImportXml + "<BASICUSERDESCRIPTION>" + EscapeTallyText(ItemDescArray2(m1)) + "</BASICUSERDESCRIPTION>" + NewLine
                                End If
                            Next
                            ImportXml = ImportXml + "</BASICUSERDESCRIPTION.LIST>"
                        End If

                        ' With a single sales ledger, every item is allocated to SalesLedger, or
                        ' to "Sales" if it is blank. Otherwise item m goes to
                        ' SalesLedgerMultiArray(m), or to "Sales" if that entry is empty. The
                        ' allocation amount equals the item amount, and this string also closes
                        ' the inventory entry.
                        If SalesLedgerMulti.Replace(",", "").Trim = "" Then
                            ImportXml = ImportXml & "<ACCOUNTINGALLOCATIONS.LIST>" & NewLine & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & NewLine & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & NewLine & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & NewLine & "<TAXCLASSIFICATIONNAME/>" & NewLine & "<LEDGERNAME>" & IIf(SalesLedger.Trim = "", "Sales", EscapeTallyText(SalesLedger)) & "</LEDGERNAME>" & NewLine & "<AMOUNT>" & Math.Abs(Val(ItemAmountArray(m))) & "</AMOUNT>" & NewLine & "</ACCOUNTINGALLOCATIONS.LIST>" & NewLine & "</ALLINVENTORYENTRIES.LIST>"
                        Else
                            ImportXml = ImportXml & "<ACCOUNTINGALLOCATIONS.LIST>" & NewLine & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & NewLine & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & NewLine & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & NewLine & "<TAXCLASSIFICATIONNAME/>" & NewLine & "<LEDGERNAME>" & IIf(SalesLedgerMultiArray(m) = "", "Sales", EscapeTallyText(SalesLedgerMultiArray(m))) & "</LEDGERNAME>" & NewLine & "<AMOUNT>" & Math.Abs(Val(ItemAmountArray(m))) & "</AMOUNT>" & NewLine & "</ACCOUNTINGALLOCATIONS.LIST>" & NewLine & "</ALLINVENTORYENTRIES.LIST>"
                        End If
                    End If


                Else
                    Exit For
                End If

            Next

            ' Closes the voucher, message, request data, import data, body and envelope opened
            ' earlier.
            ImportXml = ImportXml + "<INVOICEDELNOTES.LIST/>" + NewLine + "</VOUCHER>" + NewLine + "</TALLYMESSAGE>" + NewLine + "</REQUESTDATA>" + NewLine + "</IMPORTDATA>" + NewLine + "</BODY>" + NewLine + "</ENVELOPE>"

            ' Upper-casing text that already holds XML entities leaves them as &AMP; or &APOS;,
            ' which an XML parser does not recognise. These two are turned back to lower case just
            ' before sending. Any other upper-cased entity is sent as it stands.
            RtsResponse = Mydocument.Send(ImportXml.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' The import counts as posted only when the reply is non-empty and contains no
            ' LINEERROR, no "unknown request" in any letter case, and no <ERRORS>1</ERRORS>.
            ' Otherwise IsPosted stays False.
            If Mydocument.GetResponse = "" Or Mydocument.GetResponse.Contains("<LINEERROR>") Or Mydocument.GetResponse.ToLower.Contains("unknown request") Or Mydocument.GetResponse.Contains("<ERRORS>1</ERRORS>") Then
                ErrMsg = "Tally and Selected Company should be open. Please Check Again."
            Else
                IsPosted = True

            End If

            Return IsPosted
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Escapes text for XML content and attributes, and turns Nothing into "". An existing
    ''' "&amp;amp;" is first turned back into "&amp;" so that text already escaped once is not
    ''' escaped twice: "A &amp;amp; B" and "A &amp; B" both come out as "A &amp;amp; B".
    ''' SecurityElement.Escape then replaces ampersand, less-than, greater-than, quote and
    ''' apostrophe with entities.
    ''' </summary>
    Private Function EscapeTallyText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return System.Security.SecurityElement.Escape(value.Replace("&amp;", "&"))
    End Function

End Module
