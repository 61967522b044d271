Imports System.Collections.Generic
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports FlexCell.Grid
Imports FlexCell

Partial Module ObjConMod


    ''' <summary>
    ''' Builds a single Tally import envelope. It creates the Cash-In-Hand group, the cash/bank
    ''' ledger and the party ledger when each is missing, then a voucher that credits PartyName and
    ''' debits LedgerName. Each IsExist check is a separate request made before the import. ServerIp
    ''' must be in "host:port" form. On success strout holds Tally's raw response.
    ''' </summary>
    Public Function PostCashPaymentVch(ByVal CmpName As String, ByVal PartyName As String, ByVal PartyParent As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal Amount As String, ByVal LedgerName As String, ByVal LedgerParent As String, ByRef strout As String, ByVal vDate As String, ByVal MsgID As String, ByVal Narration As String, ByVal Transby As String, ByVal Chno As String, ByVal chdate As String, Optional ByVal Address1 As String = "", Optional ByVal Address2 As String = "",
    Optional ByVal StateName As String = "", Optional ByVal PinCode As String = "", Optional ByVal TinNo As String = "",
                              Optional ByVal BillRefType As String = "New Ref", Optional ByVal BillRefNo As String = "", Optional ByVal IsManualVoucherNumber As String = "N", Optional ByVal ManualVoucherNumber As String = "0", Optional ByVal BillRefAmount As String = "") As Boolean

        Dim RetVal As Boolean = False
        Try
            Dim CashPayment As String
            Dim m As New RTSlinkDLL.RTSlink
            ' The RTSlink object must be initialised with a key before Send is called.
            m.Init("YOUR_RTSLINK_KEY")
            Dim j As Long = 0
            ''''''''Code Create Group''''''
            If VoucherType.Trim = "" Then
                ' A blank or whitespace-only voucher type falls back to "Payment".
                VoucherType = "Payment"
            End If
            CashPayment = "<ENVELOPE>" & vbCrLf _
                        & "<HEADER>" & vbCrLf _
                        & "<TALLYREQUEST>Import Data</TALLYREQUEST>" & vbCrLf _
                        & "</HEADER>" & vbCrLf _
                        & "<BODY>" & vbCrLf _
                        & "<IMPORTDATA>" & vbCrLf _
                        & "<REQUESTDESC>" & vbCrLf _
                        & "<REPORTNAME>All Masters</REPORTNAME>" & vbCrLf _
                        & "<STATICVARIABLES>" & vbCrLf _
                        & "     <SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>" & vbCrLf _
                        & "</STATICVARIABLES>" & vbCrLf _
                        & "</REQUESTDESC>" & vbCrLf _
                        & "<REQUESTDATA>" & vbCrLf &
                        vbCrLf & vbCrLf

            CashPayment += "<!-- Create Group named ""Cash-In-Hand"" if it does not exist -->" & vbCrLf
            ' Checks the "RTSAllGroup" collection. The group message is added only when no match
            ' is found, or when the lookup itself fails.
            If IsExist(CmpName, "RTSAllGroup", "$Name", "Cash-In-Hand", ServerIp.Split(":")(0), ServerIp.Split(":")(1)) = False Then
                CashPayment += _
                         "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf _
                        & "<GROUP NAME=""Cash-In-Hand"" ACTION=""Create"">" & vbCrLf _
                        & "<NAME.LIST>" & vbCrLf _
                        & "<NAME>Cash-In-Hand</NAME>" & vbCrLf _
                        & "</NAME.LIST>" & vbCrLf _
                        & "<PARENT>Current Assets</PARENT>" & vbCrLf _
                        & "</GROUP>" & vbCrLf _
                        & "</TALLYMESSAGE>" & vbCrLf
            End If

            ''''''''Code Create Ledger''''''''
            If IsExist(CmpName, "LEDGER", "$Name", LedgerName, ServerIp.Split(":")(0), ServerIp.Split(":")(1)) = False Then
                ' The cash/bank ledger is created under LedgerParent. Bill-wise tracking is
                ' switched on only when BillRefNo is given.
                CashPayment = CashPayment & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf _
                         & "<LEDGER NAME=""" & TallyXmlText(LedgerName) & """ ACTION=""Create"">" & vbCrLf _
                         & "<NAME.LIST>" & vbCrLf _
                         & "<NAME>" & TallyXmlText(LedgerName) & "</NAME>" & vbCrLf _
                         & "</NAME.LIST>" & vbCrLf _
                         & "<PARENT>" & LedgerParent & "</PARENT>" & vbCrLf _
                         & "<ISBILLWISEON>" & IIf(BillRefNo = "", "NO", "YES") & "</ISBILLWISEON>" & vbCrLf _
                         & "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbCrLf _
                         & "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbCrLf _
                         & "<USEFORVAT>No </USEFORVAT>" & vbCrLf _
                         & "<TAXCLASSIFICATIONNAME/>" & vbCrLf _
                         & "<TAXTYPE/>" & vbCrLf _
                         & "<RATEOFTAXCALCULATION/>" & vbCrLf _
                         & "</LEDGER>" & vbCrLf _
                         & "</TALLYMESSAGE>" & vbCrLf _
                         & "" & vbCrLf
            End If


            ''''''''Code Create Supplier Ledger''''''''
            If IsExist(CmpName, "LEDGER", "$Name", PartyName, ServerIp.Split(":")(0), ServerIp.Split(":")(1)) = False Then
                ' Creates the party ledger under PartyParent with its address fields. Address1 and
                ' Address2 are joined with ", ", so two empty parts give ", ".
                CashPayment = CashPayment & "<!-- Create Ledger named ""Sample Party"" if it does not exist -->" & vbCrLf _
                    & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf _
                    & "<LEDGER NAME=""" & TallyXmlText(PartyName) & """ ACTION=""Create"">" & vbCrLf _
                    & "<NAME.LIST>" & vbCrLf _
                    & "<NAME>" & TallyXmlText(PartyName) & "</NAME>" & vbCrLf _
                    & "</NAME.LIST>" & vbCrLf _
                    & "<PARENT>" & PartyParent & "</PARENT>" & vbCrLf _
                    & "<ISBILLWISEON>" & IIf(BillRefNo = "", "NO", "YES") & "</ISBILLWISEON>" & vbCrLf _
                    & "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbCrLf _
                    & "<MOBILENO></MOBILENO>" & vbCrLf _
                         & "<Address>" & TallyXmlText(Address1) & ", " & TallyXmlText(Address2) & "</Address>" & vbCrLf _
                         & "<StateName>" & StateName & "</StateName>" & vbCrLf _
                         & "<VATTINNumber>" & TinNo & "</VATTINNumber>" & vbCrLf _
                         & "<PINCode>" & PinCode & "</PINCode>" & vbCrLf _
                    & "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbCrLf _
                         & "<USEFORVAT>No </USEFORVAT>" & vbCrLf _
                         & "<TAXCLASSIFICATIONNAME/>" & vbCrLf _
                         & "<TAXTYPE/>" & vbCrLf _
                         & "<RATEOFTAXCALCULATION/>" & vbCrLf _
                         & "</LEDGER>" & vbCrLf _
                    & "</TALLYMESSAGE>" & vbCrLf _
                    & "" & vbCrLf

            End If
            ' MsgID is used as both REMOTEID and GUID. The party line is deemed positive and gets
            ' "-" & Amount, so Amount is expected as unsigned text: "500" becomes "-500".
            CashPayment = CashPayment _
                    & "<TALLYMESSAGE xmlns:UDF=""TallyUDF""><VOUCHER REMOTEID=""" & MsgID & """ VCHTYPE=""" & VoucherType & """ ACTION=""Create""><VOUCHERTYPENAME>" & VoucherType & "</VOUCHERTYPENAME><DATE>" & vDate & "</DATE><EFFECTIVEDATE>" & vDate & "</EFFECTIVEDATE><ISINVOICE>No</ISINVOICE><VOUCHERNUMBER>" & ManualVoucherNumber & "</VOUCHERNUMBER><NARRATION>" & Narration & "</NARRATION><GUID>" & MsgID & "</GUID>" &
                    "<!-- Credit Ledger (Party or Expenses Ledger)-->" &
                    "<ALLLEDGERENTRIES.LIST> <LEDGERNAME>" & TallyXmlText(PartyName) & "</LEDGERNAME>" &
                    "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" &
                    "<!-- Postive amount means CREDIT amount --><AMOUNT>-" & Amount & "</AMOUNT>" &
                    "<!-- Specify the Bill against which the cash/cheque is Received -->"

            'Add ref bill allocation if more than 1 used ref bill
            If BillRefNo <> "" Then
                ' The three lists are matched by position, driven by the BillRefType count. For
                ' example, types "Agst Ref,New Ref", numbers "INV1,INV2" and amounts "300,200"
                ' give allocations of -300 and -200. If BillRefNo or BillRefAmount has fewer
                ' items, indexing throws and the call returns False.
                Dim bRefType() As String = BillRefType.Split(",")
                Dim bRefNo() As String = BillRefNo.Split(",")
                Dim bRefAmt() As String = BillRefAmount.Split(",")

                For i As Int32 = 0 To bRefType.Length - 1
                    ' Empty type entries are skipped without shifting the others; in "New
                    ' Ref,,Agst Ref" index 1 is skipped and index 2 still pairs with the third
                    ' number. When BillRefAmount is empty, every allocation takes the full Amount.
                    If bRefType(i) <> "" Then
                        CashPayment &= "<BILLALLOCATIONS.LIST>" & _
                                            "    <NAME>" & bRefNo(i) & "</NAME>" & _
                                            "    <BILLTYPE>" & bRefType(i) & "</BILLTYPE>" & _
                                            "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" & _
                                            "    <AMOUNT>-" & If(BillRefAmount = "", Amount, bRefAmt(i)) & "</AMOUNT>" & _
                                            "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" & _
                                            "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" & _
                                            "</BILLALLOCATIONS.LIST>"
                    End If
                Next
            End If
            'end

            CashPayment = CashPayment & "</ALLLEDGERENTRIES.LIST>" & _
                      "<!-- Cash or Bank A/c Debit -->" & _
                      "<ALLLEDGERENTRIES.LIST>" & _
                      "<LEDGERNAME>" & TallyXmlText(LedgerName) & "</LEDGERNAME>" & _
                      "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & _
                      "<!-- Negative amount means DEBIT amount -->" & _
                      "<AMOUNT>" & Amount & "</AMOUNT>" & _
                      IIf(LedgerParent = "Bank Accounts", _
                      "<BANKALLOCATIONS.LIST>" & _
                      "<DATE>" & chdate & "</DATE>" & _
                      "<INSTRUMENTDATE>" & chdate & "</INSTRUMENTDATE>" & _
                     "<INSTRUMENTNUMBER>" & Chno & "</INSTRUMENTNUMBER>" & _
                      "<TRANSACTIONTYPE>" & Transby & "</TRANSACTIONTYPE>" & _
                      "<PAYMENTFAVOURING>" & TallyXmlText(PartyName) & "</PAYMENTFAVOURING>" & _
                      "<AMOUNT>" & Amount & "</AMOUNT>" & _
                      "<PAYMENTMODE>Transacted</PAYMENTMODE>" & _
                      "<NAME>" & Format(Date.Now, "ddMMyyyyHHmmssfff") & "</NAME>" & _
                        "</BANKALLOCATIONS.LIST>", "")


            CashPayment = CashPayment & "</ALLLEDGERENTRIES.LIST>" & _
                       "</VOUCHER></TALLYMESSAGE>" & _
                       "</REQUESTDATA>" & vbCrLf _
                        & "</IMPORTDATA>" & vbCrLf _
                        & "</BODY>" & vbCrLf _
                        & "</ENVELOPE>"
            ' Rewrites the uppercase entity spellings &AMP; and &APOS; to their lowercase forms
            ' before sending, as in GetPartyVch.
            j = m.Send(CashPayment.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' The import counts as failed on an empty response, a LINEERROR, "unknown request" in
            ' any case, or exactly "<ERRORS>1</ERRORS>". Exit Try jumps to the Return with RetVal
            ' still False.
            If m.GetResponse = "" Or m.GetResponse.Contains("<LINEERROR>") Or m.GetResponse.ToLower.Contains("unknown request") Or m.GetResponse.Contains("<ERRORS>1</ERRORS>") Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Try
            Else
                RetVal = True
                strout = m.GetResponse()
            End If
        Catch ex As Exception
            RetVal = False
            ' Any exception, including a ServerIp without a ":" or mismatched bill lists, is
            ' reported with the same message.
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try


        Return RetVal
    End Function

End Module
