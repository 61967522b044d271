' Builds a Tally import XML envelope that creates either a stock item or a ledger master in a
' named company, and sends it through an RTSlink client. The single function first asks IsExist
' whether the master is already present, and appends a creation message only when that returns
' False. It then closes and sends the envelope, whichever branch ran. Caller values pass through
' TallyXmlText before they enter the XML, and success is judged from the client's response text.
Partial Module ObjConMod

    ''' <summary>
    ''' MasterType chooses the branch case-insensitively: STOCKITEM uses Items, Unit and the rate
    ''' and opening arguments, and LEDGER uses PartyName and the address and GST arguments. ServerIp
    ''' may carry a port after a colon. Its host part goes to IsExist, while the full string goes to
    ''' Send. Returns False on any exception or on a rejected response.
    ''' </summary>
    Public Function PostMastersImportUtility(CmpName As String, PartyName As String, ParentName As String, Items As String, Unit As String, OpeningUnit As String, IGST_Rate As Double, CGST_Rate As Double, SGST_Rate As Double, ServerIp As String, ByRef TallyPort As Integer, Narration As String, Optional Address1 As String = "", Optional Address2 As String = "", Optional StateName As String = "", Optional PinCode As String = "", Optional MasterType As String = "", Optional GSTN_No As String = "", Optional GSTStateName As String = "", Optional GSTCountryName As String = "INDIA", Optional HSN_Code As String = "", Optional IsBatchWiseOn As String = "No", Optional OpeningBal As String = "", Optional OpeningRate As String = "", Optional OpeningVal As String = "", Optional GSTREGISTRATIONTYPE As String = "") As Boolean
        Dim Flag = False
        Dim ErrMsg As String = ""
        Try
            Dim RetVal As String
            ' An empty parent becomes Primary for ledgers only, so MasterType "ledger" with
            ' ParentName "" gives Primary. Stock items keep an empty parent and later omit the
            ' PARENT tag.
            If ParentName = "" AndAlso MasterType.ToUpper() = "LEDGER" Then ParentName = "Primary"
            ' A new client is created and initialised on each call, and nothing is shared between
            ' calls.
            Dim tallyObj As New RTSlinkDLL.RTSlink
            tallyObj.Init("YOUR_RTSLINK_LICENSE_KEY")
            ' Only the current company varies in the header. REQUESTDATA is left open so the
            ' branches below can append TALLYMESSAGE blocks before the closing tags are added.
            Dim Msg As String = "<ENVELOPE>" & Chr(13) + Chr(10) &
                                "" & Chr(13) + Chr(10) &
                                "<HEADER>" & Chr(13) + Chr(10) &
                                "<TALLYREQUEST>Import Data</TALLYREQUEST>" & Chr(13) + Chr(10) &
                                "</HEADER>" & Chr(13) + Chr(10) &
                                "<BODY>" & Chr(13) + Chr(10) &
                                "<IMPORTDATA>" & Chr(13) + Chr(10) &
                                "<REQUESTDESC>" & Chr(13) + Chr(10) &
                                "<REPORTNAME>All Masters</REPORTNAME>" & Chr(13) + Chr(10) &
                                "<STATICVARIABLES>" & Chr(13) + Chr(10) &
                                "     <SVCURRENTCOMPANY>" & TallyXmlText(CmpName) & "</SVCURRENTCOMPANY>" & Chr(13) + Chr(10) &
                                "</STATICVARIABLES>" & Chr(13) + Chr(10) &
                                "</REQUESTDESC>" & Chr(13) + Chr(10) &
                                "<REQUESTDATA>" & Chr(13) + Chr(10) &
                                "" & Chr(13) + Chr(10)
            ' If MasterType matches neither branch, or the master already exists, the envelope is
            ' still sent with an empty REQUESTDATA. IsExist gets only the host, so "host:9000"
            ' becomes "host", and TallyPort is passed separately.
            If MasterType.ToUpper() = "STOCKITEM" Then
                'Creating Item
                If IsExist(CmpName, "StockItem", "$Name", Items, ServerIp.Split(":")(0), TallyPort) = False Then
                    ' PARENT is left out entirely when ParentName is empty. RATE is always
                    ' written, even when OpeningRate is empty.
                    Msg = Msg & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & Chr(13) + Chr(10) &
                          "<STOCKITEM NAME=""" & TallyXmlText(Items) & """ ACTION=""Create"">" & Chr(13) + Chr(10) &
                          "<NAME.LIST>" & Chr(13) + Chr(10) &
                          "<NAME>" & TallyXmlText(Items) & "</NAME>" & Chr(13) + Chr(10) &
                          "</NAME.LIST>" & Chr(13) + Chr(10) &
                          IIf(ParentName = "", "", "<PARENT>" & TallyXmlText(ParentName) & "</PARENT>") &
                          "<BASEUNITS>" & TallyXmlText(Unit) & "</BASEUNITS>" & Chr(13) + Chr(10) &
                          "<ISBATCHWISEON>" & TallyXmlText(IsBatchWiseOn) & "</ISBATCHWISEON>" &
                          "<RATE>" & TallyXmlText(OpeningRate) & "</RATE>"

                    ' Val reads the leading number of OpeningBal, so "", "0" or non-numeric text
                    ' skip the opening block. For OpeningBal "12", OpeningUnit "Nos" and
                    ' OpeningVal "500", it writes an opening balance of " 12 Nos" and an opening
                    ' value of "-500".
                    If Val(OpeningBal) <> 0 Then
                        Msg = Msg & "<OPENINGBALANCE> " & TallyXmlText(OpeningBal) & " " & TallyXmlText(OpeningUnit) & "</OPENINGBALANCE><OPENINGVALUE>-" & TallyXmlText(OpeningVal) & "</OPENINGVALUE><OPENINGRATE>" & TallyXmlText(OpeningRate) & "</OPENINGRATE>"
                    End If
                    ' The GST block is attached when either an HSN code or a GSTIN is supplied, so
                    ' a GSTIN alone still writes an empty HSNCODE.
                    If HSN_Code <> "" Or GSTN_No <> "" Then

                        Msg = Msg & "<GSTAPPLICABLE>&#4; Applicable</GSTAPPLICABLE>" & vbCrLf
                        Msg = Msg & "<GSTDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<APPLICABLEFROM>20170701</APPLICABLEFROM>" & vbCrLf
                        Msg = Msg & "<CALCULATIONTYPE>On Value</CALCULATIONTYPE>" & vbCrLf
                        Msg = Msg & "<HSNCODE>" & TallyXmlText(HSN_Code) & "</HSNCODE>" & vbCrLf
                        Msg = Msg & "<HSNMASTERNAME/>" & vbCrLf
                        Msg = Msg & "<TAXABILITY>Taxable</TAXABILITY>" & vbCrLf
                        Msg = Msg & "<ISREVERSECHARGEAPPLICABLE>No</ISREVERSECHARGEAPPLICABLE>" & vbCrLf
                        Msg = Msg & "<ISNONGSTGOODS>No</ISNONGSTGOODS>" & vbCrLf
                        Msg = Msg & "<GSTINELIGIBLEITC>No</GSTINELIGIBLEITC>" & vbCrLf
                        Msg = Msg & "<STATEWISEDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<STATENAME>&#4; Any</STATENAME>" & vbCrLf
                        Msg = Msg & "<RATEDETAILS.LIST>" & vbCrLf
                        ' Central, state and integrated rates each get their own rate entry,
                        ' written after a leading space. The Cess entry carries no rate.
                        Msg = Msg & "<GSTRATEDUTYHEAD>Central Tax</GSTRATEDUTYHEAD>" & vbCrLf
                        Msg = Msg & "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" & vbCrLf
                        Msg = Msg & "<GSTRATE> " & Val(CGST_Rate) & "</GSTRATE>" & vbCrLf
                        Msg = Msg & "</RATEDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<RATEDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<GSTRATEDUTYHEAD>State Tax</GSTRATEDUTYHEAD>" & vbCrLf
                        Msg = Msg & "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" & vbCrLf
                        Msg = Msg & "<GSTRATE> " & Val(SGST_Rate) & "</GSTRATE>" & vbCrLf
                        Msg = Msg & "</RATEDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<RATEDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<GSTRATEDUTYHEAD>Integrated Tax</GSTRATEDUTYHEAD>" & vbCrLf
                        Msg = Msg & "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" & vbCrLf
                        Msg = Msg & "<GSTRATE> " & Val(IGST_Rate) & "</GSTRATE>" & vbCrLf
                        Msg = Msg & "</RATEDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<RATEDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<GSTRATEDUTYHEAD>Cess</GSTRATEDUTYHEAD>" & vbCrLf
                        Msg = Msg & "<GSTRATEVALUATIONTYPE>Based on Value</GSTRATEVALUATIONTYPE>" & vbCrLf
                        Msg = Msg & "</RATEDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<GSTSLABRATES.LIST></GSTSLABRATES.LIST>" & vbCrLf
                        Msg = Msg & "</STATEWISEDETAILS.LIST>" & vbCrLf
                        Msg = Msg & "<TEMPGSTDETAILSLABRATES.LIST></TEMPGSTDETAILSLABRATES.LIST>" & vbCrLf
                        Msg = Msg & "</GSTDETAILS.LIST>" & vbCrLf

                    End If
                    Msg = Msg & " </STOCKITEM>" & Chr(13) + Chr(10) &
                          "</TALLYMESSAGE>" & Chr(13) + Chr(10) &
                          "" & Chr(13) + Chr(10)
                End If
            End If
            If MasterType.ToUpper = "LEDGER" Then
                ' Ledgers are looked up by PartyName, the same way items are looked up by Items.
                If IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(":")(0), TallyPort) = False Then
                    Msg = Msg & "<!-- Create Ledger named ""Demo Party"" if it does not exist -->" & Chr(13) + Chr(10) &
                          "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & Chr(13) + Chr(10) &
                          "<LEDGER NAME=""" & TallyXmlText(PartyName) & """ ACTION=""Create"">" & Chr(13) + Chr(10) &
                          "<NAME.LIST>" & Chr(13) + Chr(10) &
                          "<NAME>" & TallyXmlText(PartyName) & "</NAME>" & Chr(13) + Chr(10) &
                          "</NAME.LIST>" & Chr(13) + Chr(10) &
                          "<PARENT>" & TallyXmlText(ParentName) & "</PARENT>" & Chr(13) + Chr(10) &
                          "<Address>" & TallyXmlText(Address1) & ", " & TallyXmlText(Address2) & "</Address>" & Chr(13) + Chr(10) &
                          "<StateName>" & TallyXmlText(StateName) & "</StateName>" & Chr(13) + Chr(10) &
                          "<PINCode>" & TallyXmlText(PinCode) & "</PINCode>" & Chr(13) + Chr(10)
                    ' The registration type is written for every new ledger, even when it is
                    ' empty. Country and GST state follow only when a GSTIN is given.
                    Msg = Msg & "<GSTREGISTRATIONTYPE>" & TallyXmlText(GSTREGISTRATIONTYPE) & "</GSTREGISTRATIONTYPE>" + Chr(13) + Chr(10)
                    If GSTN_No <> "" Then
                        Msg = Msg & "<PARTYGSTIN>" & TallyXmlText(GSTN_No) & "</PARTYGSTIN>" + Chr(13) + Chr(10)
                        Msg = Msg & "<COUNTRYOFRESIDENCE>" & TallyXmlText(GSTCountryName) & "</COUNTRYOFRESIDENCE>" + Chr(13) + Chr(10)
                        Msg = Msg & "<LEDSTATENAME>" & TallyXmlText(GSTStateName) & "</LEDSTATENAME>" + Chr(13) + Chr(10)
                        Msg = Msg & "<ISGSTAPPLICABLE>YES</ISGSTAPPLICABLE>" + Chr(13) + Chr(10)
                    End If
                    ' The match is against the escaped text, so callers must pass "Duties &amp;
                    ' Taxes"; plain "Duties & Taxes" skips this block. TallyXmlText still writes
                    ' the escaped form correctly into PARENT.
                    If ParentName = "Duties &amp; Taxes" Then
                        ' The rate is chosen from the upper-cased ledger name by testing IGST,
                        ' then CGST, then SGST, with IGST_Rate as the fallback. For example,
                        ' "Output CGST 9%" gets CGST_Rate, while "Tax Payable" gets IGST_Rate.
                        Msg = Msg & "<RATEOFTAXCALCULATION>" & IIf(PartyName.ToUpper().Contains("IGST") = True, IGST_Rate, IIf(PartyName.ToUpper().Contains("CGST") = True, CGST_Rate, IIf(PartyName.ToUpper().Contains("SGST") = True, SGST_Rate, IGST_Rate))) & "</RATEOFTAXCALCULATION>" + Chr(13) + Chr(10)
                        Msg = Msg & "<VATTINNumber>" & TallyXmlText(GSTN_No) & "</VATTINNumber>" + Chr(13) + Chr(10)
                    End If
                    Msg = Msg & "</LEDGER>" & Chr(13) + Chr(10) &
                          "</TALLYMESSAGE>" & Chr(13) + Chr(10) &
                          "" & Chr(13) + Chr(10)
                End If
            End If
            ' Closing tags are appended whatever branch ran, so the envelope stays well formed for
            ' the send below.
            Msg = Msg & "</REQUESTDATA>" & Chr(13) + Chr(10) &
                "</IMPORTDATA>" & Chr(13) + Chr(10) &
                "</BODY>" & Chr(13) + Chr(10) &
                "</ENVELOPE>"

            ' Uppercase &AMP; and &APOS; anywhere in the envelope are lowered to the standard
            ' entity forms before sending.
            RetVal = tallyObj.Send(Msg.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' Or evaluates both tests, so GetResponse is read twice. An empty response, or one
            ' containing LINEERROR, leaves Flag False, and any other response counts as success.
            If tallyObj.GetResponse = "" Or tallyObj.GetResponse.Contains("<LINEERROR>") Then ErrMsg = "Tally and Selected Company should be open. Please Check Again." Else Flag = True
        Catch ex As Exception
            ' Exceptions from building the message, from IsExist or from the send all end here, so
            ' the caller sees False rather than an exception.
            ErrMsg = "Tally and Selected Company should be open. Please Check Again."
        End Try
        Return Flag
    End Function


End Module
