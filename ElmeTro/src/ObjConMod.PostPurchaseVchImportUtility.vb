#Region "Imports"

Imports System
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports System.Data.Odbc
#End Region

Partial Module ObjConMod

    ''' <summary>
    ''' Builds one import envelope for company CmpName and sends it in a single RTS.Send to
    ''' ServerIp. The envelope first creates whichever units, stock items, party, purchase ledgers,
    ''' Round Off and tax ledgers are missing, then the purchase voucher. The comma lists are
    ''' parallel, so entry i of Items, Qty, Unit, Rate, ItemAmount, HSN_Code, IGST_Item_Slab,
    ''' Item_DiscountSlab, the Opening lists and PurchaseLedgerMulti all belong to item i. ItemDesc
    ''' and BatchName are split on þ instead, because each item's part is itself a comma list.
    ''' Returns True only when the reply passes the check at the end.
    ''' </summary>
    Public Function PostPurchaseVchImportUtility(ByVal CmpName As String, ByVal PartyName As String, ByVal Items As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByVal NetAmount As String, ByVal ServerIp As String, ByRef TallyPort As Integer, ByVal Narration As String, ByVal vDate As String, ByVal GUID As String, ByVal TaxParent As String, ByVal ItemAmount As String, ByVal BatchName As String, ByVal GodownName As String, Optional ByVal Address1 As String = "", Optional ByVal Address2 As String = "", Optional ByVal StateName As String = "", Optional ByVal PinCode As String = "", Optional ByVal TinNo As String = "", Optional ByVal ItemDesc As String = "", Optional ByVal PurchaseLedger As String = "", Optional ByVal PurchaseVoucherType As String = "", Optional ByVal GodownNameDefault As String = "My Location", Optional ByVal IsConvertDescToBatch As Boolean = False, Optional ByVal PurchaseLedgerMulti As String = "", Optional ByVal IsConvertBatchToDesc As Boolean = False, Optional ByVal GSTN_No As String = "", Optional ByVal GSTStateName As String = "", Optional ByVal GSTCountryName As String = "INDIA", Optional ByVal HSN_Code As String = "", Optional ByVal IGST_Item_Slab As String = "", Optional ByVal VoucherNumber As String = "", Optional ByVal RoundOff As Double = 0, Optional ByVal VchType As String = "Purchase", Optional ByVal OpeningBal As String = "", Optional ByVal OpeningRate As String = "", Optional ByVal OpeningVal As String = "", Optional ByVal GSTREGISTRATIONTYPE As String = "Regular", Optional ByVal BillRefType As String = "", Optional ByVal BillRefNo As String = "", Optional ByVal BillRefAmount As String = "", Optional ByVal Item_DiscountSlab As String = "") As Boolean
        ' Stays False unless the reply passes the check after Send, so every exception path also
        ' returns False.
        Dim IsPost As Boolean = False
        Dim ErrString As String = ""
        ' A blank purchase ledger falls back to "Purchase", which is created under Purchase
        ' Accounts further down if the company lacks it.
        If PurchaseLedger.Trim = "" Then
            PurchaseLedger = "Purchase"
        End If
        If PurchaseVoucherType.Trim = "" Then
            PurchaseVoucherType = "Purchase"
        End If
        Try
            Dim i As Integer = 0
            Dim PostData As String = ""
            Dim ResponseStr As String = ""
            ' RTS carries the finished XML to ServerIp and exposes the reply through GetResponse.
            ' Init is called before the only Send.
            Dim RTS As RTSlinkDLL.RTSlink = New RTSlinkDLL.RTSlink
            RTS.Init("RTSLINK-LICENSE-KEY")
            ' Every master and the voucher are appended as TALLYMESSAGE blocks inside this single
            ' REQUESTDATA. The masters are appended ahead of the voucher block that refers to them
            ' by name.
            PostData = "<ENVELOPE>" + vbCrLf + vbCrLf + _
                    "<HEADER>" + vbCrLf + _
                        "<TALLYREQUEST>" + "Import Data" + "</TALLYREQUEST>" + vbCrLf + _
                    "</HEADER>" + vbCrLf + _
                    "<BODY>" + vbCrLf + "<IMPORTDATA>" + vbCrLf + _
                      "<REQUESTDESC>" + vbCrLf + _
                            "<REPORTNAME>All Masters</REPORTNAME>" + vbCrLf + _
                            "<STATICVARIABLES>" + vbCrLf + _
                                 "     <SVCURRENTCOMPANY>" + CmpName + "</SVCURRENTCOMPANY>" + vbCrLf + _
                            "</STATICVARIABLES>" + vbCrLf + _
                        "</REQUESTDESC>" + vbCrLf + _
                     "<REQUESTDATA>" + vbCrLf + vbCrLf
            ' Element i of each array belongs to item i. Lists shorter than Items are handled
            ' further down by Try/Catch or length checks, but only at some of the places that
            ' index them.
            Dim RateNew() As String = Rate.Split(",")
            Dim ItemsNew() As String = Items.Split(",")
            Dim PurchaseLedgerMultiNew() As String = PurchaseLedgerMulti.Split(",")
            Dim UnitNew() As String = Unit.Split(",")
            Dim QtyNew() As String = Qty.Split(",")
            ' Each item's description part is a comma list, so items are separated by þ, e.g.
            ' "SN1,SN2þSN3" gives item 0 two descriptions and item 1 one.
            Dim ItemDescNew() As String = ItemDesc.Split("þ")
            Dim HSN_CodeNew() As String = HSN_Code.Split(",")
            Dim Item_DiscountSlabNew() As String = Item_DiscountSlab.Split(",")
            Dim IGST_Item_SlabNew() As String = IGST_Item_Slab.Split(",")
            ' Each item's batch part is a comma list of ÿ-separated batch records (see the batch
            ' loop below), hence the þ separator between items.
            Dim BatchNameNew() As String = BatchName.Split("þ")
            Dim OpeningBalNew() As String = OpeningBal.Split(",")
            Dim OpeningRateNew() As String = OpeningRate.Split(",")
            Dim OpeningValNew() As String = OpeningVal.Split(",")


            ' Each distinct unit name is checked once. Empty names are skipped, and so is a name
            ' found at a lower index, because Array.IndexOf returns the first match. For
            ' "Nos,Kg,Nos", i=2 finds index 0 and is skipped.
            For i = 0 To UnitNew.Length - 1
                If UnitNew(i) = "" OrElse Array.IndexOf(UnitNew, UnitNew(i)) < i Then
                ElseIf IsExist(CmpName, "Unit", "$Name", UnitNew(i), ServerIp.Split(":")(0), TallyPort) = False Then
                    ' A unit is created only when neither its $Name nor its OriginalName matches
                    ' an existing unit. It is created as a simple, non-payroll unit.
                    If IsExist(CmpName, "Unit", "OriginalName", UnitNew(i), ServerIp.Split(":")(0), TallyPort) = False Then
                        PostData += "<TALLYMESSAGE xmlns:UDF=" & Chr(34) & "TallyUDF" & Chr(34) & ">" & vbCrLf + _
                               " <UNIT NAME=" & Chr(34) & UnitNew(i) & Chr(34) & " ACTION=" & Chr(34) & "CREATE" & Chr(34) & ">" & vbCrLf + _
                                "  <NAME>" & UnitNew(i) & "</NAME>" + vbCrLf + _
                                "  <ISSIMPLEUNIT>Yes</ISSIMPLEUNIT>" + vbCrLf + _
                                "  <FORPAYROLL>No</FORPAYROLL>" + vbCrLf + _
                                " </UNIT>" + vbCrLf + _
                               "</TALLYMESSAGE>" + vbCrLf + vbCrLf

                    End If
                End If
            Next
            ' Stops at the first empty name, so with "A,,B" or a leading comma, later items are
            ' neither created here nor entered in the voucher. The inventory loop further down
            ' stops the same way.
            For i = 0 To ItemsNew.Length - 1
                If ItemsNew(i) = "" Then
                    Exit For
                ElseIf (ItemsNew(i) <> "") Then
                    Dim itemQty As String = ""
                    Dim itemRate As String = ""
                    Dim itemUnit As String = ""
                    ' These Try blocks turn a missing Unit, Rate or Qty entry into an empty
                    ' string. The STOCKITEM text on the create line still indexes UnitNew(i) and
                    ' RateNew(i) directly, so a new item beyond those lists throws and the outer
                    ' Catch returns False.
                    Try
                        itemUnit = UnitNew(i)

                    Catch ex As Exception
                        itemUnit = ""
                    End Try
                    Try
                        itemRate = RateNew(i)
                    Catch ex As Exception
                        itemRate = ""
                    End Try
                    Try
                        itemQty = QtyNew(i)
                    Catch ex As Exception
                        itemQty = ""
                    End Try
                    ' Only the first occurrence of a repeated item name is considered, and only
                    ' when no stock item with that $Name exists. A name listed twice therefore
                    ' produces one create block.
                    If Array.IndexOf(ItemsNew, ItemsNew(i)) = i AndAlso IsExist(CmpName, "StockItem", "$Name", ItemsNew(i), ServerIp.Split(":")(0), TallyPort) = False Then
                        ' ISBATCHWISEON depends on the whole BatchName, not on this item. It is
                        ' Yes for every new item whenever BatchName holds at least one þ, e.g.
                        ' "b1ÿ…þb2ÿ…" splits into 2 parts.
                        PostData = PostData + "<TALLYMESSAGE xmlns:UDF=" + Chr(34) + "TallyUDF" + Chr(34) + ">" + vbCrLf + "<STOCKITEM NAME=" + Chr(34) + TallyXmlText(ItemsNew(i)) + Chr(34) + " ACTION=" + Chr(34) + "Create" + Chr(34) + ">" + vbCrLf + "<NAME.LIST>" + vbCrLf + "<NAME>" + TallyXmlText(ItemsNew(i)) + "</NAME>" + vbCrLf + "</NAME.LIST>" + vbCrLf + "<BASEUNITS>" + UnitNew(i) + "</BASEUNITS>" + vbCrLf + "<ISBATCHWISEON>" & IIf(BatchNameNew.Length > 1, "Yes", "No") & "</ISBATCHWISEON>" & "<RATE>" & RateNew(i) & "</RATE>"
                        ' Opening stock is written only when this index has a non-zero opening
                        ' balance. The value is written with a leading minus. OpeningValNew(i) and
                        ' OpeningRateNew(i) are indexed without a length check.
                        If i < OpeningBalNew.Length AndAlso Val(OpeningBalNew(i)) <> 0 Then
                            PostData = PostData & "<OPENINGBALANCE> " & OpeningBalNew(i) & " " & UnitNew(i) & "</OPENINGBALANCE><OPENINGVALUE>-" & OpeningValNew(i) & "</OPENINGVALUE><OPENINGRATE>" & OpeningRateNew(i) & "</OPENINGRATE>"
                        End If
                        ' The test looks at the whole HSN_Code string and GSTN_No, not at this
                        ' item. Once any HSN code or a party GSTIN is given, every new item gets
                        ' the GST block, with an empty HSNCODE if its own entry is missing.
                        If HSN_Code <> "" Or GSTN_No <> "" Then
                            PostData = PostData & "<GSTAPPLICABLE>&#4; Applicable</GSTAPPLICABLE>" + vbCrLf
                            PostData = PostData & "<GSTDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<APPLICABLEFROM>20170701</APPLICABLEFROM>" + vbCrLf
                            PostData = PostData & "<CALCULATIONTYPE>On Value</CALCULATIONTYPE>" + vbCrLf
                            PostData = PostData & "<HSNCODE>" & If(i < HSN_CodeNew.Length, HSN_CodeNew(i), "") & "</HSNCODE>" + vbCrLf
                            PostData = PostData & "<HSNMASTERNAME/>" + vbCrLf
                            PostData = PostData & "<TAXABILITY>Taxable</TAXABILITY>" + vbCrLf
                            PostData = PostData & "<ISREVERSECHARGEAPPLICABLE>No</ISREVERSECHARGEAPPLICABLE>" + vbCrLf
                            PostData = PostData & "<ISNONGSTGOODS>No</ISNONGSTGOODS>" + vbCrLf
                            PostData = PostData & "<GSTINELIGIBLEITC>No</GSTINELIGIBLEITC>" + vbCrLf
                            PostData = PostData & "<STATEWISEDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<STATENAME>&#4; Any</STATENAME>" + vbCrLf
                            PostData = PostData & "<RATEDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<GSTRATEDUTYHEAD>Central Tax</GSTRATEDUTYHEAD>" + vbCrLf
                            PostData = PostData & "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + vbCrLf
                            ' Central Tax and State Tax each get half of the item's IGST slab, and
                            ' Integrated Tax below gets the full slab. A slab of 18 gives 9, 9 and
                            ' 18. A missing slab gives Val("") = 0.
                            PostData = PostData & "<GSTRATE> " & Val(If(i < IGST_Item_SlabNew.Length, IGST_Item_SlabNew(i), "")) / 2 & "</GSTRATE>" + vbCrLf
                            PostData = PostData & "</RATEDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<RATEDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<GSTRATEDUTYHEAD>State Tax</GSTRATEDUTYHEAD>" + vbCrLf
                            PostData = PostData & "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + vbCrLf
                            PostData = PostData & "<GSTRATE> " & Val(If(i < IGST_Item_SlabNew.Length, IGST_Item_SlabNew(i), "")) / 2 & "</GSTRATE>" + vbCrLf
                            PostData = PostData & "</RATEDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<RATEDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<GSTRATEDUTYHEAD>Integrated Tax</GSTRATEDUTYHEAD>" + vbCrLf
                            PostData = PostData & "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + vbCrLf
                            PostData = PostData & "<GSTRATE> " & Val(If(i < IGST_Item_SlabNew.Length, IGST_Item_SlabNew(i), "")) & "</GSTRATE>" + vbCrLf
                            PostData = PostData & "</RATEDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<RATEDETAILS.LIST>" + vbCrLf
                            ' The Cess head is written without a GSTRATE.
                            PostData = PostData & "<GSTRATEDUTYHEAD>Cess</GSTRATEDUTYHEAD>" + vbCrLf
                            PostData = PostData & "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" + vbCrLf
                            PostData = PostData & "</RATEDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<GSTSLABRATES.LIST></GSTSLABRATES.LIST>" + vbCrLf
                            PostData = PostData & "</STATEWISEDETAILS.LIST>" + vbCrLf
                            PostData = PostData & "<TEMPGSTDETAILSLABRATES.LIST></TEMPGSTDETAILSLABRATES.LIST>" + vbCrLf
                            PostData = PostData & "</GSTDETAILS.LIST>" + vbCrLf

                        End If
                        PostData = PostData + " </STOCKITEM>" + vbCrLf + "</TALLYMESSAGE>" + vbCrLf + vbCrLf
                    End If
                End If
            Next
            ' A missing party is created under Sundry Creditors, with the address as "Address1,
            ' Address2" even when one half is empty. StateName is decoded then re-encoded so that
            ' text already holding &amp; is not encoded twice: "A &amp; B" → "A & B" → "A &amp;
            ' B". ISBILLWISEON is YES exactly when BillRefNo is set, the same test that adds bill
            ' allocations to the party entry below.
            If IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(":")(0), TallyPort) = False Then
                PostData = PostData & "<!-- Create Ledger named " & Chr(34) & "Party" & Chr(34) & " if it does not exist -->" & vbCrLf & "<TALLYMESSAGE xmlns:UDF=" & Chr(34) & "TallyUDF" & Chr(34) & ">" & vbCrLf & "<LEDGER NAME=" & Chr(34) & TallyXmlText(PartyName) & Chr(34) & " ACTION=" & Chr(34) & "Create" & Chr(34) & ">" & vbCrLf & "<NAME.LIST>" & vbCrLf & "<NAME>" & TallyXmlText(PartyName) & "</NAME>" & vbCrLf & "</NAME.LIST>" & vbCrLf & "<PARENT>Sundry Creditors</PARENT>" & vbCrLf & "<Address>" & TallyXmlText(Address1) & ", " & TallyXmlText(Address2) & "</Address>" & vbCrLf & "<StateName>" & StateName.Replace("&amp;", "&").Replace("&", "&amp;") & "</StateName>" & vbCrLf & "<VATTINNumber>" & TinNo & "</VATTINNumber>" & vbCrLf & "<ISBILLWISEON>" & IIf(BillRefNo = "", "NO", "YES") & "</ISBILLWISEON>" & vbCrLf & "<PINCode>" & PinCode & "</PINCode>" & vbCrLf

                ' Always written for a new party; the parameter defaults to Regular.
                PostData = PostData & "<GSTREGISTRATIONTYPE>" + GSTREGISTRATIONTYPE + "</GSTREGISTRATIONTYPE>" + vbCrLf

                ' GSTIN, country and GST state are added only when a GSTIN is supplied. The state
                ' name gets the same decode-then-encode as StateName.
                If GSTN_No <> "" Then
                    PostData = PostData & "<PARTYGSTIN>" + GSTN_No + "</PARTYGSTIN>" + vbCrLf
                    PostData = PostData & "<COUNTRYOFRESIDENCE>" + GSTCountryName + "</COUNTRYOFRESIDENCE>" + vbCrLf
                    PostData = PostData & "<LEDSTATENAME>" + GSTStateName.Replace("&amp;", "&").Replace("&", "&amp;") + "</LEDSTATENAME>" + vbCrLf
                    PostData = PostData & "<ISGSTAPPLICABLE>YES</ISGSTAPPLICABLE>" + vbCrLf

                End If

                PostData = PostData + "</LEDGER>" & vbCrLf & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
            End If
            ' Counts as empty when PurchaseLedgerMulti holds only commas or spaces, e.g. ",,". In
            ' that case one ledger serves every item: the first comma part of PurchaseLedger, so
            ' "Purch GST,Other" becomes "Purch GST". The inventory loop repeats this test to pick
            ' each item's ledger, so both places must change together.
            If PurchaseLedgerMulti.Replace(",", "").Trim = "" Then
                PurchaseLedger = PurchaseLedger.Split(",")(0)
                If IsExist(CmpName, "Ledger", "$Name", PurchaseLedger, ServerIp.Split(":")(0), TallyPort) = False Then
                    PostData = PostData & "<!-- Create Ledger named " & Chr(34) & "Purchase" & Chr(34) & " if it does not exist -->" & vbCrLf & "<TALLYMESSAGE xmlns:UDF=" & Chr(34) & "TallyUDF" & Chr(34) & ">" & vbCrLf & "<LEDGER NAME=" & Chr(34) & PurchaseLedger & Chr(34) & " ACTION=" & Chr(34) & "Create" & Chr(34) & ">" & vbCrLf & "<NAME.LIST>" & vbCrLf & "<NAME>" & PurchaseLedger & "</NAME>" & vbCrLf & "</NAME.LIST>" & vbCrLf & "<PARENT>Purchase Accounts</PARENT>" & vbCrLf & "<AFFECTSSTOCK>Yes</AFFECTSSTOCK>" & vbCrLf & "</LEDGER>" & vbCrLf & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
                End If
            Else
                ' In multi-ledger mode every non-blank entry is looked up and, if absent, created
                ' under Purchase Accounts with AFFECTSSTOCK Yes. Entry i is later used as item i's
                ' purchase ledger.
                For i = 0 To PurchaseLedgerMultiNew.Length - 1
                    If PurchaseLedgerMultiNew(i).Trim = "" Then
                    Else
                        If IsExist(CmpName, "Ledger", "$Name", PurchaseLedgerMultiNew(i), ServerIp.Split(":")(0), TallyPort) = False Then
                            PostData = PostData & "<!-- Create Ledger named " & Chr(34) & "Purchase" & Chr(34) & " if it does not exist -->" & vbCrLf & "<TALLYMESSAGE xmlns:UDF=" & Chr(34) & "TallyUDF" & Chr(34) & ">" & vbCrLf & "<LEDGER NAME=" & Chr(34) & PurchaseLedgerMultiNew(i) & Chr(34) & " ACTION=" & Chr(34) & "Create" & Chr(34) & ">" & vbCrLf & "<NAME.LIST>" & vbCrLf & "<NAME>" & PurchaseLedgerMultiNew(i) & "</NAME>" & vbCrLf & "</NAME.LIST>" & vbCrLf & "<PARENT>Purchase Accounts</PARENT>" & vbCrLf & "<AFFECTSSTOCK>Yes</AFFECTSSTOCK>" & vbCrLf & "</LEDGER>" & vbCrLf & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
                        End If
                    End If
                Next
            End If
            ' The Round Off ledger is only needed when a round-off entry will be posted. It is
            ' created under Indirect Expenses.
            If RoundOff <> 0 Then
                If IsExist(CmpName, "Ledger", "$Name", "Round Off", ServerIp.Split(":")(0), TallyPort) = False Then
                    PostData = PostData & "<!-- Create Round Off named " & Chr(34) & "Round Off" & Chr(34) & " if it does not exist -->" & vbCrLf & "<TALLYMESSAGE xmlns:UDF=" & Chr(34) & "TallyUDF" & Chr(34) & ">" & vbCrLf & "<LEDGER NAME=" & Chr(34) & "Round Off" & Chr(34) & " ACTION=" & Chr(34) & "Create" & Chr(34) & ">" & vbCrLf & "<NAME.LIST>" & vbCrLf & "<NAME>Round Off</NAME>" & vbCrLf & "</NAME.LIST>" & vbCrLf & "<PARENT>Indirect Expenses</PARENT>" & vbCrLf & "</LEDGER>" & vbCrLf & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
                End If
            End If
            ' In VB, concatenating Nothing with "" yields "", so these lines let the Split calls
            ' below run even when a caller passes Nothing.
            TaxName = TaxName + ""
            TaxRate = TaxRate + ""
            TaxAmount = TaxAmount + ""
            TaxParent = TaxParent + ""
            ItemAmount = ItemAmount + ""
            Dim TaxNameNew() As String = TaxName.Split(",")
            Dim TaxRateNew() As String = TaxRate.Split(",")
            Dim TaxAmountNew() As String = TaxAmount.Split(",")
            Dim TaxParentNew() As String = TaxParent.Split(",")
            Dim ItemAmountNew() As String = ItemAmount.Split(",")
            ' Stops at the first empty tax name. Each name is upper-cased and OUTPUT/OUT PUT
            ' become INPUT/IN PUT, so "cgst output 9%" is looked up and created as "CGST INPUT
            ' 9%". The voucher's tax entries apply the same mapping, so both must stay identical.
            For i = 0 To TaxNameNew.Length - 1
                Dim parent As String
                If TaxNameNew(i) = "" Then
                    Exit For
                Else
                    ' Stored already XML-encoded because it is pasted into the XML as is. The test
                    ' on the next branch compares against this encoded text, so change both
                    ' together.
                    parent = "Duties &amp; Taxes"
                    If IsExist(CmpName, "Ledger", "$Name", Replace(Replace(TaxNameNew(i).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT"), ServerIp.Split(":")(0), TallyPort) = False Then
                        PostData = PostData & "<!-- Create Ledger named " & Chr(34) & "VAT Output @4%" & Chr(34) & " -->" & vbCrLf & "<TALLYMESSAGE xmlns:UDF=" & Chr(34) & "TallyUDF" & Chr(34) & ">" & vbCrLf & "<LEDGER NAME=" & Chr(34) & Replace(Replace(TaxNameNew(i).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT") & Chr(34) & " ACTION=" & Chr(34) & "Create" & Chr(34) & ">" & vbCrLf & "<NAME.LIST>" & vbCrLf & "<NAME>" & Replace(Replace(TaxNameNew(i).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT") & "</NAME>" & vbCrLf & "</NAME.LIST>" & vbCrLf & "<PARENT>" & parent & "</PARENT>" & vbCrLf
                        If parent = "Duties &amp; Taxes" Then
                            ' A ledger whose name contains IGST gets the full rate; any other gets
                            ' half. With TaxRate "18", "CGST INPUT" gets 9 and "IGST INPUT" gets
                            ' 18.
                            PostData = PostData & "<RATEOFTAXCALCULATION>" & IIf((TaxNameNew(i).ToUpper.Contains("IGST")), TaxRateNew(i), Val(TaxRateNew(i)) / 2) & "</RATEOFTAXCALCULATION>" & vbCrLf
                        End If
                        PostData = PostData & "</LEDGER>" & vbCrLf & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
                    End If
                End If
            Next
            ' The narration carries "text ÿ reference". When no ÿ is present (lower-casing also
            ' maps Ÿ to ÿ), one is appended, so Split("ÿ")(0) and (1) both exist. "Goods recd"
            ' becomes "Goods recdÿ", giving narration "Goods recd" and an empty reference.
            If Narration.Trim = "" Or Narration.ToLower.Contains("ÿ") = False Then
                Narration = Narration + "ÿ"
            End If

            ' Turns an upper-case Ÿ into ÿ, because the split below only matches the lower-case
            ' separator.
            Narration = Narration.Replace("Ÿ", "ÿ")
            ' REMOTEID and GUID both take the caller's GUID, and a blank voucher number is sent as
            ' "0". The party entry is not deemed positive and carries |NetAmount| + RoundOff, e.g.
            ' NetAmount "-1179.6" with RoundOff 0.4 posts 1180.
            PostData = PostData & "<!-- Create Purchase Voucher -->" & vbCrLf & _
                                "<TALLYMESSAGE xmlns:UDF=" & Chr(34) & "TallyUDF" & Chr(34) & ">" & vbCrLf & _
                                "<VOUCHER REMOTEID=" & Chr(34) & GUID & Chr(34) & " VCHTYPE=" & Chr(34) & VchType & Chr(34) & " ACTION=" & Chr(34) & "Create" & Chr(34) & ">" & vbCrLf & _
                                 "<ISOPTIONAL>No</ISOPTIONAL>" & vbCrLf & _
                                    "<USEFORGAINLOSS>No</USEFORGAINLOSS>" & vbCrLf & _
                                    "<USEFORCOMPOUND>No</USEFORCOMPOUND>" & vbCrLf & _
                                    "<VOUCHERTYPENAME>" & VchType & "</VOUCHERTYPENAME>" & vbCrLf & _
                                    "<DATE>" & vDate & "</DATE>" & vbCrLf & _
                                    "<REFERENCEDATE>" & vDate & "</REFERENCEDATE>" & vbCrLf & _
                                    "<EFFECTIVEDATE>" & vDate & "</EFFECTIVEDATE>" & vbCrLf & _
                                     "<VOUCHERNUMBER>" & IIf(VoucherNumber.Trim = "", "0", Trim(VoucherNumber)) & "</VOUCHERNUMBER>" & vbCrLf & _
                                    "<ISCANCELLED>No</ISCANCELLED>" & vbCrLf & _
                                    "<USETRACKINGNUMBER>No</USETRACKINGNUMBER>" & vbCrLf & _
                                    "<ISPOSTDATED>No</ISPOSTDATED>" & vbCrLf & _
                                    "<ISINVOICE>Yes</ISINVOICE>" & vbCrLf & _
                                    "<DIFFACTUALQTY>No</DIFFACTUALQTY>" & vbCrLf & _
                                    "<ASPAYSLIP>No</ASPAYSLIP>" & vbCrLf & _
                                    "<GUID>" & GUID & "</GUID>" & vbCrLf & _
                                    "<REFERENCE>" & IIf(Narration.Contains("ÿ"), Narration.Split("ÿ")(1), "") & "</REFERENCE>" & vbCrLf & _
                                    "<PARTYLEDGERNAME>" & TallyXmlText(PartyName) & "</PARTYLEDGERNAME>" & vbCrLf & _
                                    "<NARRATION>" & Narration.Split("ÿ")(0) & "</NARRATION>" & vbCrLf & _
                                    "<LEDGERENTRIES.LIST>" & vbCrLf & _
                                      "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf & _
                                       "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf & _
                                       "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf & _
                                       "<LEDGERNAME>" & TallyXmlText(PartyName) & "</LEDGERNAME>" & vbCrLf & _
                                       "<AMOUNT>" & Math.Abs(Val(NetAmount)) + RoundOff & "</AMOUNT>"

            ' Bill allocations nest inside the party entry, one per non-blank BillRefType.
            ' BillRefNoNew(j) and BillRefAmountNew(j) are read at the same index. When
            ' BillRefAmount is empty, each allocation carries the full party amount.
            If (BillRefNo <> "") Then
                Dim BillRefTypeNew() As String = BillRefType.Split(",")
                Dim BillRefNoNew() As String = BillRefNo.Split(",")
                Dim BillRefAmountNew() As String = BillRefAmount.Split(",")

                Dim j As Integer = 0
                For j = 0 To BillRefTypeNew.Length - 1
                    If BillRefTypeNew(j) <> "" Then
                        PostData = PostData & "<BILLALLOCATIONS.LIST>" _
                                & "    <NAME>" & BillRefNoNew(j) & "</NAME>" _
                                & "    <BILLTYPE>" & BillRefTypeNew(j) & "</BILLTYPE>" _
                                & "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" _
                                & "    <AMOUNT>" & If(BillRefAmount = "", CStr(Math.Abs(Val(NetAmount)) + RoundOff), BillRefAmountNew(j)) & "</AMOUNT>" _
                                & "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" _
                                & "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" _
                                & "</BILLALLOCATIONS.LIST>"

                    End If
                Next
            End If
            ' Closes the party entry, and must follow the bill allocations so they stay nested
            ' inside it.
            PostData = PostData & "</LEDGERENTRIES.LIST>"

            ' Stops at the first empty name. The name is encoded before it is upper-cased, so an
            ' entity such as &amp; becomes &AMP;, which is restored just before Send. A positive
            ' tax amount becomes a debit written as "-54" for "54"; a zero or negative one is
            ' written as its absolute value, e.g. "-5" gives 5.
            For i = 0 To TaxNameNew.Length - 1
                If TaxNameNew(i) = "" Then
                    Exit For
                Else
                    TaxNameNew(i) = ConverToEncode(TaxNameNew(i))
                    PostData = PostData & "<LEDGERENTRIES.LIST>" & vbCrLf & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf & "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbCrLf & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf & "<LEDGERNAME>" & Replace(Replace(TaxNameNew(i).ToUpper, "OUTPUT", "INPUT"), "OUT PUT", "IN PUT") & "</LEDGERNAME>" & vbCrLf & "<AMOUNT>" & IIf(Val(TaxAmountNew(i)) > 0, "-" & TaxAmountNew(i), Math.Abs(Val(TaxAmountNew(i)))) & "</AMOUNT>" & vbCrLf & "</LEDGERENTRIES.LIST>" & vbCrLf
                End If
            Next
            ' The Round Off entry offsets what was added to the party amount. RoundOff 0.4 gives
            ' party +0.4 and Round Off -0.4; RoundOff -0.3 gives Round Off 0.3.
            If RoundOff <> 0 Then
                PostData = PostData & "<LEDGERENTRIES.LIST>" & vbCrLf & _
                "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf & _
                "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf & _
                "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf & _
                "<LEDGERNAME>" & "Round Off" & "</LEDGERNAME>" & vbCrLf & _
                   "<AMOUNT>" & IIf(RoundOff > 0, "-" & Math.Abs(RoundOff), Math.Abs(RoundOff)) & "</AMOUNT>" & vbCrLf & _
                "</LEDGERENTRIES.LIST>" & vbCrLf
            End If
            ' Stops at the first empty name, like the creation loop. Unlike creation, a repeated
            ' item name gets its own inventory entry each time.
            For i = 0 To ItemsNew.Length - 1
                If ItemsNew(i) = "" Then
                    Exit For
                End If

                Dim QtyUnit As String = ""
                Dim itemUnit As String = ""
                Dim itemRate As String = ""
                Dim ItemDiscount As String = ""
                ' These Try blocks default a missing quantity, rate, unit or discount entry to an
                ' empty string. ItemAmountNew(i) on the next line has no such guard.
                Try
                    QtyUnit = QtyNew(i)
                Catch ex As Exception
                    QtyUnit = ""
                End Try
                Try
                    itemRate = RateNew(i)
                Catch ex As Exception
                    itemRate = ""
                End Try
                Try
                    itemUnit = UnitNew(i)

                Catch ex As Exception
                    itemUnit = ""
                End Try
                Try
                    ItemDiscount = Item_DiscountSlabNew(i)

                Catch ex As Exception
                    ItemDiscount = ""
                End Try
                ' Quantities take the first space-separated token of the Qty entry and append the
                ' unit with no space, so "5 Nos" with unit "Nos" gives "5Nos". The amount is
                ' -|ItemAmount|, and DISCOUNT is written only when this item has one.
                PostData = PostData + "<ALLINVENTORYENTRIES.LIST>" + vbCrLf + "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" + vbCrLf + "<STOCKITEMNAME>" + TallyXmlText(ItemsNew(i)) + "</STOCKITEMNAME>" + vbCrLf + "<AMOUNT>-" & Math.Abs(Val(ItemAmountNew(i))) & "</AMOUNT>" + vbCrLf + "<ACTUALQTY>" & QtyUnit.Split(" ")(0) & itemUnit & "</ACTUALQTY>" + vbCrLf + "<BILLEDQTY>" & QtyUnit.Split(" ")(0) & itemUnit & "</BILLEDQTY>" + vbCrLf & IIf(ItemDiscount = "", "", "<DISCOUNT>" & ItemDiscount & "</DISCOUNT>") & vbCrLf & "<RATE>" & itemRate & "</RATE>" & vbCrLf
                Dim ItemsBatchAlloc As String = ""
                ' Batches are written in one of three modes. By default, batch records come from
                ' BatchName. With IsConvertBatchToDesc, only the first batch is posted and all
                ' batch names go to the description. With IsConvertDescToBatch, which wins when
                ' both flags are set, each description becomes a one-unit batch.
                If IsConvertDescToBatch = False Then
                    If IsConvertBatchToDesc = False Then
                        ' Each record is a ÿ-separated list: 0 batch name, 1 actual quantity, 2
                        ' billed quantity, 3 amount, 4 godown, 5 order number. A non-blank record
                        ' with fewer than six fields throws, and the outer Catch returns False. A
                        ' non-empty GodownNameDefault overrides field 4, and every batch gets the
                        ' voucher date as MFDON.
                        Dim convertItem() As String = If(i < BatchNameNew.Length, BatchNameNew(i), "").Split(",")
                        Dim convertItemName As String = If(i < BatchNameNew.Length, BatchNameNew(i), "")
                        For z = 0 To convertItem.Length - 1
                            Dim line() As String = convertItem(z).Split("ÿ")
                            If Trim(convertItem(z)) <> "" Then
                                PostData = PostData + "<BATCHALLOCATIONS.LIST>" + vbCrLf + "<TRACKINGNUMBER/>" + vbCrLf + "<BATCHNAME>" & ConverToEncode(line(0)) & "</BATCHNAME>" + vbCrLf + "<GODOWNNAME>" & IIf(GodownNameDefault = "", ConverToEncode(line(4)), GodownNameDefault) & "</GODOWNNAME>" + vbCrLf + "<MFDON>" + vDate + "</MFDON>" & vbCrLf + "<EXPIRYPERIOD/>" + vbCrLf + "<AMOUNT>-" & Math.Abs(Val(line(3))) & "</AMOUNT>" + vbCrLf + "<ACTUALQTY>" & line(1).Split(" ")(0) & itemUnit & "</ACTUALQTY>" + vbCrLf + "<BILLEDQTY>" & line(2).Split(" ")(0) & itemUnit & "</BILLEDQTY>" + vbCrLf + "<ORDERNO>" & ConverToEncode(IIf(line(5).Trim = ",", "", line(5))) & "</ORDERNO>" + vbCrLf + "</BATCHALLOCATIONS.LIST>" + vbCrLf
                            End If
                        Next
                    Else
                        ' Only the first non-blank record becomes a batch allocation. Every
                        ' record's name is collected with a trailing comma, e.g. "B1,B2,", for the
                        ' description list below. BatchNameNew(i) is indexed here without a length
                        ' check.
                        Dim convertItem() As String = BatchNameNew(i).Split(",")
                        Dim convertItemName As String = BatchNameNew(i)
                        Dim batchIdexer As Integer = 0
                        For z = 0 To convertItem.Length - 1
                            Dim line() As String = convertItem(z).Split("ÿ")
                            If Trim(convertItem(z)) <> "" Then
                                batchIdexer = batchIdexer + 1
                                If (batchIdexer = 1) Then
                                    PostData = PostData + "<BATCHALLOCATIONS.LIST>" + vbCrLf + "<TRACKINGNUMBER/>" + vbCrLf + "<BATCHNAME>" & ConverToEncode(line(0)) & "</BATCHNAME>" + vbCrLf + "<GODOWNNAME>" & IIf(GodownNameDefault = "", ConverToEncode(line(4)), GodownNameDefault) & "</GODOWNNAME>" + vbCrLf + "<MFDON>" + vDate + "</MFDON>" & vbCrLf + "<EXPIRYPERIOD/>" + vbCrLf + "<AMOUNT>-" & Math.Abs(Val(line(3))) & "</AMOUNT>" + vbCrLf + "<ACTUALQTY>" & line(1).Split(" ")(0) & itemUnit & "</ACTUALQTY>" + vbCrLf + "<BILLEDQTY>" & line(2).Split(" ")(0) & itemUnit & "</BILLEDQTY>" + vbCrLf + "<ORDERNO>" & ConverToEncode(IIf(line(5).Trim = ",", "", line(5))) & "</ORDERNO>" + vbCrLf + "</BATCHALLOCATIONS.LIST>" + vbCrLf
                                End If
                                ItemsBatchAlloc = ItemsBatchAlloc & ConverToEncode(line(0)) & ","
                            End If
                        Next
                    End If

                Else
                    ' Each non-blank description becomes its own batch of 1 unit priced at |Rate|.
                    ' Descriptions "SN1,SN2" at rate 500 give two batches of -500. An empty
                    ' GodownNameDefault falls back to "Main Location" here.
                    Dim convertItem() As String = BatchNameNew(i).Split(",")
                    Dim convertDesc() As String = ItemDescNew(i).Split(",")
                    Dim convertItemName As String = BatchNameNew(i)
                    For z = 0 To convertDesc.Length - 1
                        If Trim(convertDesc(z)) <> "" Then
                            PostData = PostData + "<BATCHALLOCATIONS.LIST>" + vbCrLf + "<TRACKINGNUMBER/>" + vbCrLf + "<BATCHNAME>" & ConverToEncode(convertDesc(z)) & "</BATCHNAME>" + vbCrLf + "<GODOWNNAME>" & IIf(GodownNameDefault = "", "Main Location", GodownNameDefault) & "</GODOWNNAME>" + vbCrLf + "<MFDON>" + vDate + "</MFDON>" & vbCrLf + "<EXPIRYPERIOD/>" + vbCrLf + "<AMOUNT>-" & Math.Abs(Val(RateNew(i))) & "</AMOUNT>" + vbCrLf + "<ACTUALQTY>1 " & itemUnit & "</ACTUALQTY>" + vbCrLf + "<BILLEDQTY>1 " & itemUnit & "</BILLEDQTY>" + vbCrLf + "<ORDERNO></ORDERNO>" + vbCrLf + "</BATCHALLOCATIONS.LIST>" + vbCrLf
                        End If
                    Next

                End If

                ' Descriptions are written only when ItemDesc contained a þ, i.e. had more than
                ' one part. The batch names collected in batch-to-description mode are used when
                ' present, otherwise the item's own description entries. Blank pieces, such as
                ' after a trailing comma, are skipped.
                If ItemDescNew.Length > 1 Then
                    Dim convertDescName As String() = IIf(ItemsBatchAlloc = "", ItemDescNew(i).Split(","), ItemsBatchAlloc.Split(","))
                    PostData = PostData & "<BASICUSERDESCRIPTION.LIST TYPE=" & Chr(34) & "String" & Chr(34) & ">"
                    For k = 0 To convertDescName.Length - 1
                        If Trim(convertDescName(k)) <> "" Then
                            PostData = PostData & "<BASICUSERDESCRIPTION>" & convertDescName(k) & "</BASICUSERDESCRIPTION>" + vbCrLf
                        End If
                    Next
                    PostData = PostData & "</BASICUSERDESCRIPTION.LIST>"
                End If

                ' Uses the same empty-multi test as the ledger creation above. Either every item
                ' uses PurchaseLedger, or item i uses PurchaseLedgerMultiNew(i). The allocation
                ' amount equals the inventory amount, and both branches also close
                ' ALLINVENTORYENTRIES.LIST.
                If PurchaseLedgerMulti.Replace(",", "").Trim = "" Then
                    PostData = PostData & "<ACCOUNTINGALLOCATIONS.LIST>" & vbCrLf & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf & "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbCrLf & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf & "<TAXCLASSIFICATIONNAME/>" & vbCrLf & "<LEDGERNAME>" & PurchaseLedger & "</LEDGERNAME>" & vbCrLf & "<AMOUNT>-" & Math.Abs(Val(ItemAmountNew(i))) & "</AMOUNT>" & vbCrLf & "</ACCOUNTINGALLOCATIONS.LIST>" & vbCrLf & "</ALLINVENTORYENTRIES.LIST>"
                Else
                    PostData = PostData & "<ACCOUNTINGALLOCATIONS.LIST>" & vbCrLf & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf & "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbCrLf & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf & "<TAXCLASSIFICATIONNAME/>" & vbCrLf & "<LEDGERNAME>" & PurchaseLedgerMultiNew(i) & "</LEDGERNAME>" & vbCrLf & "<AMOUNT>-" & Math.Abs(Val(ItemAmountNew(i))) & "</AMOUNT>" & vbCrLf & "</ACCOUNTINGALLOCATIONS.LIST>" & vbCrLf & "</ALLINVENTORYENTRIES.LIST>"
                End If

            Next
            ' Closes the voucher, then the TALLYMESSAGE, REQUESTDATA, IMPORTDATA, BODY and
            ' ENVELOPE in reverse order of opening.
            PostData = PostData & "<INVOICEDELNOTES.LIST/>" & vbCrLf & "</VOUCHER>" & vbCrLf & "</TALLYMESSAGE>" & vbCrLf & "</REQUESTDATA>" & vbCrLf & "</IMPORTDATA>" & vbCrLf & "</BODY>" & vbCrLf & "</ENVELOPE>"
            ' Upper-casing the tax ledger names turned &amp; and &apos; into &AMP; and &APOS;;
            ' these two are turned back into lower-case entities before sending. The check below
            ' reads RTS.GetResponse rather than ResponseStr.
            ResponseStr = RTS.Send(PostData.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' The post counts as done only when the reply is non-empty and contains no
            ' <LINEERROR>. Any other reply leaves IsPost False.
            If RTS.GetResponse = "" Or RTS.GetResponse.Contains("<LINEERROR>") Then
                ErrString = "Tally and Selected Company should be open. Please Check Again."
            Else
                IsPost = True
            End If
        Catch ex As Exception
            ' Any exception, including an index past the end of a short list, ends here and
            ' returns False.
            ErrString = "Tally and Selected Company should be open. Please Check Again."
        End Try
        Return IsPost
    End Function

End Module
