' Builds a single Tally XML import request that creates any missing cash group, cash or bank
' ledger and party ledger, and then posts a two-line receipt or payment voucher between them, sent
' through an RTSlink connection to the given server. The two public functions differ only in
' voucher type and in which side carries the debit and credit signs. Both pass every caller value
' through EscapeTallyXml before splicing it into the XML text. Both report through a Boolean
' return plus the ByRef strout, which holds either the server's raw reply or a fixed advice
' message.
Partial Module ObjConMod
    ''' <summary>
    ''' Returns True only when the server's reply is non-empty and contains no LINEERROR element.
    ''' Amount must be an unsigned number in text form, because the debit line is written by
    ''' prefixing "-" to it; a value already starting with a minus would produce a doubled sign.
    ''' Chno, chdate and Transby are used only when the cash ledger's parent is "Bank Accounts".
    ''' </summary>
    Function PostCashReceiptVch(ByVal CmpName As String, ByVal PartyName As String, ByVal PartyParent As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal Amount As String, ByVal LedgerName As String, ByVal LedgerParent As String, ByRef strout As String, ByVal vDate As String, ByVal MsgID As String, ByVal Narration As String, ByVal Transby As String, ByVal Chno As String, ByVal chdate As String) As Boolean
        ' The result starts as False, so the early Exit Function on a rejected reply leaves the
        ' failure value in place.
        PostCashReceiptVch = False
        Try
            ' A new connection object is created and initialised on every call, and Init runs
            ' before Send.
            Dim objRTS = New RTSlinkDLL.RTSlink
            objRTS.Init("YOUR_RTSLINK_LICENSE_KEY")
            ' The VoucherType passed in is overwritten here, so every voucher built by this
            ' function is a Receipt.
            VoucherType = "Receipt"
            ' Each value is escaped before it is concatenated, because names appear inside
            ' double-quoted attributes as well as element text. For example, a party called A&B
            ' "Ltd" becomes A&amp;B &quot;Ltd&quot;.
            CmpName = EscapeTallyXml(CmpName)
            PartyName = EscapeTallyXml(PartyName)
            PartyParent = EscapeTallyXml(PartyParent)
            Amount = EscapeTallyXml(Amount)
            LedgerName = EscapeTallyXml(LedgerName)
            LedgerParent = EscapeTallyXml(LedgerParent)
            vDate = EscapeTallyXml(vDate)
            MsgID = EscapeTallyXml(MsgID)
            Narration = EscapeTallyXml(Narration)
            Transby = EscapeTallyXml(Transby)
            Chno = EscapeTallyXml(Chno)
            chdate = EscapeTallyXml(chdate)
            Dim response As Long = 0
            ' The masters sit ahead of the voucher in the same request, so the voucher's ledger
            ' names are already defined: first the Cash-In-Hand group under Current Assets, then
            ' LedgerName under LedgerParent, then PartyName under PartyParent, each marked Create.
            ' MsgID serves as both REMOTEID and GUID. With Amount "500", the party line carries
            ' 500 with ISDEEMEDPOSITIVE No, which is the credit side, and the cash or bank line
            ' carries -500 with Yes, which is the debit side. The IIf adds a bank allocation, with
            ' the cheque details, a -500 amount and a 17-digit name made from the current date and
            ' time, only when LedgerParent equals "Bank Accounts" exactly; otherwise it adds
            ' nothing.
            Dim mymsg As String = "<ENVELOPE>" & vbNewLine &
"<HEADER>" & vbNewLine &
"<TALLYREQUEST>Import Data</TALLYREQUEST>" & vbNewLine &
"</HEADER>" & vbNewLine &
"<BODY>" & vbNewLine &
"<IMPORTDATA>" & vbNewLine &
"<REQUESTDESC>" & vbNewLine & "<REPORTNAME>All Masters</REPORTNAME>" & vbNewLine &
"<STATICVARIABLES>" & vbNewLine &
"     <SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>" & vbNewLine &
"</STATICVARIABLES>" & vbNewLine &
"</REQUESTDESC>" & vbNewLine &
"<REQUESTDATA>" & vbNewLine & "" & vbNewLine & "" & vbNewLine &
"<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine & "<GROUP NAME=""Cash-In-Hand"" ACTION=""Create"">" & vbNewLine &
    "<NAME.LIST>" & vbNewLine & "<NAME>Cash-In-Hand</NAME>" & vbNewLine &
    "</NAME.LIST>" & vbNewLine & "<PARENT>Current Assets</PARENT>" & vbNewLine &
"</GROUP>" & vbNewLine & "</TALLYMESSAGE>" & vbNewLine & "" & "<!-- Create Ledger named ""Cash"" if it does not exist -->" & vbNewLine &
"<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine &
"<LEDGER NAME=""" & LedgerName & """ ACTION=""Create"">" & vbNewLine &
    "<NAME.LIST>" & vbNewLine & "<NAME>" & LedgerName & "</NAME>" & vbNewLine &
    "</NAME.LIST>" & vbNewLine & "<PARENT>" & LedgerParent & "</PARENT>" & vbNewLine & "<ISBILLWISEON>No</ISBILLWISEON>" & vbNewLine &
    "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbNewLine &
    "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbNewLine &
    "<USEFORVAT>No </USEFORVAT>" & vbNewLine &
    "<TAXCLASSIFICATIONNAME/>" & vbNewLine &
    "<TAXTYPE/>" & vbNewLine &
    "<RATEOFTAXCALCULATION/>" & vbNewLine &
    "</LEDGER>" & vbNewLine &
"</TALLYMESSAGE>" & vbNewLine & "" & vbNewLine &
"<!-- Create Ledger named ""Sample Party"" if it does not exist -->" & vbNewLine &
"<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine &
"<LEDGER NAME=""" & PartyName & """ ACTION=""Create"">" & vbNewLine &
    "<NAME.LIST>" & vbNewLine & "<NAME>" & PartyName & "</NAME>" & vbNewLine &
    "</NAME.LIST>" & vbNewLine & "<PARENT>" & PartyParent & "</PARENT>" & vbNewLine & "<ISBILLWISEON>No</ISBILLWISEON>" & vbNewLine &
    "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbNewLine &
    "<MOBILENO></MOBILENO>" & vbNewLine &
    "<ADDRESS></ADDRESS>" & vbNewLine &
    "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbNewLine &
    "<USEFORVAT>No </USEFORVAT>" & vbNewLine &
    "<TAXCLASSIFICATIONNAME/>" & vbNewLine &
    "<TAXTYPE/>" & vbNewLine &
    "<RATEOFTAXCALCULATION/>" & vbNewLine &
    "</LEDGER>" & vbNewLine &
"</TALLYMESSAGE>" & vbNewLine & "" & vbNewLine &
"<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & "<VOUCHER REMOTEID=""" & MsgID & """ VCHTYPE=""" & VoucherType & """ ACTION=""Create"">" &
    "<VOUCHERTYPENAME>" & VoucherType & "</VOUCHERTYPENAME>" &
    "<DATE>" & vDate & "</DATE>" &
    "<EFFECTIVEDATE>" & vDate & "</EFFECTIVEDATE>" &
    "<ISINVOICE>No</ISINVOICE>" &
    "<VOUCHERNUMBER>0</VOUCHERNUMBER>" &
    "<NARRATION>" & Narration & "</NARRATION>" &
    "<GUID>" & MsgID & "</GUID>" &
    "<!-- Credit Ledger (Party or Expenses Ledger)-->" &
    "<ALLLEDGERENTRIES.LIST> " &
     "<LEDGERNAME>" & PartyName & "</LEDGERNAME>" &
     "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" &
     "<!-- Postive amount means CREDIT amount -->" &
     "<AMOUNT>" & Amount & "</AMOUNT>" &
     "<!-- Specify the Bill against which the cash/cheque is Received -->" &
    "</ALLLEDGERENTRIES.LIST>" &
    "<!-- Cash or Bank A/c Debit -->" &
    "<ALLLEDGERENTRIES.LIST>" &
     "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>" &
     "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" &
     "<!-- Negative amount means DEBIT amount -->" &
    "<AMOUNT>-" & Amount & "</AMOUNT>" & IIf(LedgerParent = "Bank Accounts", "<BANKALLOCATIONS.LIST><DATE>" & chdate & "</DATE><INSTRUMENTDATE>" & chdate & "</INSTRUMENTDATE><INSTRUMENTNUMBER>" & Chno &
                                           "</INSTRUMENTNUMBER><TRANSACTIONTYPE>" & Transby & "</TRANSACTIONTYPE><PAYMENTFAVOURING>" & CmpName & "</PAYMENTFAVOURING><AMOUNT>-" & Amount &
"</AMOUNT><PAYMENTMODE>Transacted</PAYMENTMODE><NAME>" & Format(Date.Now, "ddMMyyyyHHmmssfff") & "</NAME></BANKALLOCATIONS.LIST>", "") & "</ALLLEDGERENTRIES.LIST>" & "</VOUCHER>" &
"</TALLYMESSAGE>" &
"</REQUESTDATA>" & vbNewLine &
"</IMPORTDATA>" & vbNewLine &
"</BODY>" & vbNewLine &
"</ENVELOPE>"
            ' The numeric value returned by Send is stored but not examined; success is judged
            ' only from GetResponse below.
            response = objRTS.Send(mymsg, ServerIp)
            ' An empty reply is treated the same as a LINEERROR. In both cases the caller receives
            ' the generic advice text rather than the server's error detail.
            If objRTS.GetResponse = "" Or objRTS.GetResponse.Contains("<LINEERROR>") Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            Else
                PostCashReceiptVch = True
                ' On success strout holds the server's full reply text, which the caller can
                ' inspect further.
                strout = objRTS.GetResponse
            End If
        Catch ex As Exception
            ' Any exception is reported the same way as a rejected reply, and the exception's own
            ' message is discarded.
            PostCashReceiptVch = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
    End Function
    ''' <summary>
    ''' Takes the same parameters and follows the same rules as PostCashReceiptVch, but builds a
    ''' Payment voucher with the debit and credit sides swapped. As before, Amount must be unsigned
    ''' text, and the cheque fields matter only for a "Bank Accounts" ledger.
    ''' </summary>
    Function PostCashPaymentVch(ByVal CmpName As String, ByVal PartyName As String, ByVal PartyParent As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal Amount As String, ByVal LedgerName As String, ByVal LedgerParent As String, ByRef strout As String, ByVal vDate As String, ByVal MsgID As String, ByVal Narration As String, ByVal Transby As String, ByVal Chno As String, ByVal chdate As String) As Boolean
        PostCashPaymentVch = False
        Try
            Dim objRTS = New RTSlinkDLL.RTSlink
            objRTS.Init("YOUR_RTSLINK_LICENSE_KEY")
            ' The caller's VoucherType is replaced, so this function always posts a Payment.
            VoucherType = "Payment"
            CmpName = EscapeTallyXml(CmpName)
            PartyName = EscapeTallyXml(PartyName)
            PartyParent = EscapeTallyXml(PartyParent)
            Amount = EscapeTallyXml(Amount)
            LedgerName = EscapeTallyXml(LedgerName)
            LedgerParent = EscapeTallyXml(LedgerParent)
            vDate = EscapeTallyXml(vDate)
            MsgID = EscapeTallyXml(MsgID)
            Narration = EscapeTallyXml(Narration)
            Transby = EscapeTallyXml(Transby)
            Chno = EscapeTallyXml(Chno)
            chdate = EscapeTallyXml(chdate)
            Dim response As Long = 0
            ' This is the same master block as the receipt: the Cash-In-Hand group, the cash or
            ' bank ledger and the party ledger, all placed before the voucher. With Amount "500",
            ' the party line carries -500 with ISDEEMEDPOSITIVE Yes, which is the debit side, and
            ' the cash or bank line carries 500 with No, which is the credit side. The bank
            ' allocation, added only for "Bank Accounts", also carries the positive 500.
            Dim mymsg As String = "<ENVELOPE>" & vbNewLine &
"<HEADER>" & vbNewLine &
"<TALLYREQUEST>Import Data</TALLYREQUEST>" & vbNewLine &
"</HEADER>" & vbNewLine &
"<BODY>" & vbNewLine &
"<IMPORTDATA>" & vbNewLine &
"<REQUESTDESC>" & vbNewLine & "<REPORTNAME>All Masters</REPORTNAME>" & vbNewLine &
"<STATICVARIABLES>" & vbNewLine &
"     <SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>" & vbNewLine &
"</STATICVARIABLES>" & vbNewLine &
"</REQUESTDESC>" & vbNewLine & "<REQUESTDATA>" & vbNewLine & "" & vbNewLine & "" & vbNewLine &
"<!-- Create Group named ""Cash-In-Hand"" if it does not exist -->" & vbNewLine & "" &
      "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine & "<GROUP NAME=""Cash-In-Hand"" ACTION=""Create"">" & vbNewLine &
    "<NAME.LIST>" & vbNewLine & "<NAME>Cash-In-Hand</NAME>" & vbNewLine &
    "</NAME.LIST>" & vbNewLine & "<PARENT>Current Assets</PARENT>" & vbNewLine &
"</GROUP>" & vbNewLine & "</TALLYMESSAGE>" & vbNewLine & "" & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine &
"<LEDGER NAME=""" & LedgerName & """ ACTION=""Create"">" & vbNewLine &
    "<NAME.LIST>" & vbNewLine & "<NAME>" & LedgerName & "</NAME>" & vbNewLine &
    "</NAME.LIST>" & vbNewLine & "<PARENT>" & LedgerParent & "</PARENT>" & vbNewLine & "<ISBILLWISEON>No</ISBILLWISEON>" & vbNewLine &
    "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbNewLine &
    "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbNewLine &
             "<USEFORVAT>No </USEFORVAT>" & vbNewLine &
             "<TAXCLASSIFICATIONNAME/>" & vbNewLine &
             "<TAXTYPE/>" & vbNewLine &
             "<RATEOFTAXCALCULATION/>" & vbNewLine &
"</LEDGER>" & vbNewLine &
"</TALLYMESSAGE>" & vbNewLine & "" & vbNewLine & "<!-- Create Ledger named ""Sample Party"" if it does not exist -->" & vbNewLine & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbNewLine &
"<LEDGER NAME=""" & PartyName & """ ACTION=""Create"">" & vbNewLine &
    "<NAME.LIST>" & vbNewLine & "<NAME>" & PartyName & "</NAME>" & vbNewLine &
    "</NAME.LIST>" & vbNewLine & "<PARENT>" & PartyParent & "</PARENT>" & vbNewLine & "<ISBILLWISEON>No</ISBILLWISEON>" & vbNewLine &
    "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbNewLine &
     "<MOBILENO></MOBILENO>" & vbNewLine &
             "<ADDRESS></ADDRESS>" & vbNewLine &
    "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbNewLine &
             "<USEFORVAT>No </USEFORVAT>" & vbNewLine &
             "<TAXCLASSIFICATIONNAME/>" & vbNewLine &
             "<TAXTYPE/>" & vbNewLine &
             "<RATEOFTAXCALCULATION/>" & vbNewLine &
"</LEDGER>" & vbNewLine &
"</TALLYMESSAGE>" & vbNewLine & "" & vbNewLine & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & "<VOUCHER REMOTEID=""" & MsgID & """ VCHTYPE=""" & VoucherType & """ ACTION=""Create"">" &
 "<VOUCHERTYPENAME>" & VoucherType & "</VOUCHERTYPENAME>" &
 "<DATE>" & vDate & "</DATE>" &
 "<EFFECTIVEDATE>" & vDate & "</EFFECTIVEDATE>" &
 "<ISINVOICE>No</ISINVOICE>" &
 "<VOUCHERNUMBER>0</VOUCHERNUMBER>" &
 "<NARRATION>" & Narration & "</NARRATION>" &
 "<GUID>" & MsgID & "</GUID>" &
 "<!-- Credit Ledger (Party or Expenses Ledger)-->" &
 "<ALLLEDGERENTRIES.LIST> " &
  "<LEDGERNAME>" & PartyName & "</LEDGERNAME>" &
  "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" &
  "<!-- Postive amount means CREDIT amount -->" &
  "<AMOUNT>-" & Amount & "</AMOUNT>" &
  "<!-- Specify the Bill against which the cash/cheque is Received -->" &
 "</ALLLEDGERENTRIES.LIST>" &
 "<!-- Cash or Bank A/c Debit -->" &
 "<ALLLEDGERENTRIES.LIST>" &
  "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>" &
  "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" &
  "<!-- Negative amount means DEBIT amount -->" &
 "<AMOUNT>" & Amount & "</AMOUNT>" & IIf(LedgerParent = "Bank Accounts", "<BANKALLOCATIONS.LIST><DATE>" & chdate & "</DATE><INSTRUMENTDATE>" & chdate & "</INSTRUMENTDATE><INSTRUMENTNUMBER>" & Chno &
                                        "</INSTRUMENTNUMBER><TRANSACTIONTYPE>" & Transby & "</TRANSACTIONTYPE><PAYMENTFAVOURING>" & CmpName & "</PAYMENTFAVOURING><AMOUNT>" & Amount &
                                            "</AMOUNT><PAYMENTMODE>Transacted</PAYMENTMODE><NAME>" & Format(Date.Now, "ddMMyyyyHHmmssfff") & "</NAME></BANKALLOCATIONS.LIST>", "") &
 "</ALLLEDGERENTRIES.LIST>" & "</VOUCHER>" &
"</TALLYMESSAGE>" &
"</REQUESTDATA>" & vbNewLine &
"</IMPORTDATA>" & vbNewLine &
"</BODY>" & vbNewLine &
"</ENVELOPE>"
            response = objRTS.Send(mymsg, ServerIp)
            ' The outcome rule matches the receipt: an empty reply or one containing LINEERROR
            ' returns False with the advice text, and anything else returns True with the raw
            ' reply.
            If objRTS.GetResponse = "" Or objRTS.GetResponse.Contains("<LINEERROR>") Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            Else
                PostCashPaymentVch = True
                strout = objRTS.GetResponse
            End If
        Catch ex As Exception
            PostCashPaymentVch = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
    End Function
    ''' <summary>
    ''' Both voucher builders rely on this helper for every spliced value, so any field that skips
    ''' it could break the XML structure.
    ''' </summary>
    Private Function EscapeTallyXml(ByVal value As String) As String
        ' A Nothing input becomes an empty string, so a missing optional field yields an empty
        ' element instead of an error during concatenation.
        If value Is Nothing Then Return ""
        ' SecurityElement.Escape replaces the characters <, >, &, double quote and apostrophe with
        ' XML entities, which keeps the value safe inside both element text and double-quoted
        ' attributes.
        Return System.Security.SecurityElement.Escape(value)
    End Function
End Module
