Imports RTSlinkDLL
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports Newtonsoft.Json
Imports System.Security


Partial Module ObjConMod


    ''' <summary>
    ''' Posts one voucher and creates any missing ledgers in the same request. Ledger, party, parent
    ''' and amount arguments are parallel comma-separated lists, and ServerIp is host:port. Returns
    ''' True only on a response without a line error. strout receives either the response or the
    ''' error text.
    ''' </summary>
    Function PostJournalVch(ByVal CmpName As String, ByVal PartyName As String, ByVal PartyParent As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal Amount As String, ByVal LedgerName As String, ByVal LedgerParent As String, ByRef strout As String, ByVal vDate As String, ByVal MsgID As String, ByVal Narration As String, ByVal Transby As String, ByVal Chno As String, ByVal chdate As String, Optional ByVal Address1 As String = "", Optional ByVal Address2 As String = "", Optional ByVal StateName As String = "", Optional ByVal PinCode As String = "", Optional ByVal TinNo As String = "", Optional ByVal VoucherTypeName As String = "Journal", Optional ByVal PartyAmount As String = "0", Optional ByVal IsManualVoucherNumber As String = "N", Optional ByVal ManualVoucherNumber As String = "0", Optional ByVal BillRefType As String = "", Optional ByVal BillRefNo As String = "", Optional ByVal BillRefAmount As String = "", Optional ByVal GSTREGISTRATIONTYPE As String = "Regular", Optional ByVal GstCountryName As String = "INDIA") As Boolean
        ' Every step below runs inside this Try, including the IsExist lookups, the splitting and
        ' indexing of the comma lists, and the Send. Any exception, such as a list too short for
        ' an index or a Nothing argument reaching Split or Trim, goes to the outer Catch. That
        ' Catch returns False and puts the generic message in strout.
        Try
            ' A new link object is created on every call. No response text or state from an
            ' earlier request is carried into this one, and GetResponse later reads only the reply
            ' to this call's Send.
            Dim RTSLinkApp As New RTSlinkDLL.RTSlink
            Dim RTSRes As Long
            Dim REQXML As String
            Dim LedName() As String
            Dim PartName() As String
            Dim Parentx() As String
            Dim AmtStr() As String
            Dim PartAmtStr() As String
            Dim LedParentStr() As String

            ' Init runs before anything is sent. The same instance later performs Send and
            ' supplies GetResponse, so all three calls have to go to this one object, in this
            ' order.
            RTSLinkApp.Init("YOUR-RTSLINK-LICENSE-KEY")

            VoucherType = "Receipt"


            ' The test is an exact string match, so only the literal "0" copies Amount, and "0.00"
            ' does not. The copy happens before the split, so Amount "100,200" gives PartAmtStr
            ' {"100","200"}.
            If PartyAmount = "0" Then PartyAmount = Amount
            ' Scalar values are escaped once here and inserted directly later on. Names are left
            ' raw because the existence checks need them unescaped.
            PartyAmount = TallyXmlValue(PartyAmount)
            ' PartyParent is escaped while it is still a single string. Escape leaves commas
            ' alone, so the later Split divides it at the same positions. Each Parentx entry then
            ' goes straight into PARENT with no second escaping.
            PartyParent = TallyXmlValue(PartyParent)
            ' LedgerParent is handled the same way, and its split entries are inserted into the
            ' ledger's PARENT element as they stand. Escaping does not change the Sundry Debtors,
            ' Sundry Creditors or BANK tests below, because those words contain no character that
            ' Escape rewrites.
            LedgerParent = TallyXmlValue(LedgerParent)
            ' VoucherTypeName supplies both VCHTYPE and VOUCHERTYPENAME. Its upper-cased text also
            ' chooses the branch below that orders the entries. PURCHASE is tested first, then
            ' SALES, PAYMENT, RECEIPT and CREDIT NOTE, and any other value falls through to the
            ' Journal-style Else.
            VoucherTypeName = TallyXmlValue(VoucherTypeName)
            ' vDate goes verbatim into both DATE and EFFECTIVEDATE. Its format is whatever the
            ' caller passes, and nothing here parses, converts or checks it.
            vDate = TallyXmlValue(vDate)
            MsgID = TallyXmlValue(MsgID)
            ManualVoucherNumber = TallyXmlValue(ManualVoucherNumber)
            ' Narration is escaped before it is divided on the ÿ character further down. The
            ' NARRATION part before that character and the REFERENCE part after it are both
            ' already escaped when they are inserted.
            Narration = TallyXmlValue(Narration)
            ' chdate, Chno and Transby are read only inside bank allocation blocks. Those blocks
            ' appear only on entries whose parent text contains BANK, so for other vouchers these
            ' three values never reach the request.
            chdate = TallyXmlValue(chdate)
            Chno = TallyXmlValue(Chno)
            Transby = TallyXmlValue(Transby)
            ' Address1 and Address2 are joined with a single space wherever an ADDRESS element is
            ' written. An empty Address2 therefore leaves a trailing space inside the element.
            Address1 = TallyXmlValue(Address1)
            Address2 = TallyXmlValue(Address2)
            ' TinNo is later compared with the empty string to decide whether GST fields are
            ' written. Escaping keeps an empty value empty, so this step does not change that
            ' decision.
            TinNo = TallyXmlValue(TinNo)
            GSTREGISTRATIONTYPE = TallyXmlValue(GSTREGISTRATIONTYPE)
            GstCountryName = TallyXmlValue(GstCountryName)
            ' The three bill lists are escaped before they are split. Commas survive escaping, so
            ' entry positions stay aligned across the lists. Whether BillRefNo is empty decides
            ' both ISBILLWISEON on newly created ledgers and whether any bill allocations are
            ' written at all.
            BillRefType = TallyXmlValue(BillRefType)
            BillRefNo = TallyXmlValue(BillRefNo)
            BillRefAmount = TallyXmlValue(BillRefAmount)
            ' RTSRes later receives Send's return value. Success is judged only from the
            ' GetResponse text, not from this number.
            RTSRes = 0
            ' Each comma list is read in parallel with the others: entry i of the names, parents
            ' and amounts describes the same ledger or party. A name containing a comma is split
            ' into two entries. An empty list yields one blank element.
            LedName = LedgerName.Split(",")
            ' Party names are split from the raw text because IsExist must be given unescaped
            ' names. The array is escaped in place only after every existence check has run.
            PartName = PartyName.Split(",")
            Parentx = PartyParent.Split(",")
            AmtStr = Amount.Split(",")
            ' PartAmtStr comes from the already escaped PartyAmount. Its entries are inserted into
            ' AMOUNT exactly as they stand and are not formatted to two decimals the way ledger
            ' amounts are.
            PartAmtStr = PartyAmount.Split(",")
            LedParentStr = LedgerParent.Split(",")
            ' One request carries both the masters and the voucher. The ledger creation messages
            ' are appended ahead of the voucher message that names those ledgers.
            REQXML = "<ENVELOPE>" & vbCrLf & _
                     "<HEADER>" & vbCrLf & _
                     "<TALLYREQUEST>Import Data</TALLYREQUEST>" & vbCrLf & _
                     "</HEADER>" & vbCrLf & _
                     "<BODY>" & vbCrLf & _
                     "<IMPORTDATA>" & vbCrLf & _
                     "<REQUESTDESC>" & vbCrLf & _
                     "<REPORTNAME>All Masters</REPORTNAME>" & vbCrLf & _
                     "<STATICVARIABLES>" & vbCrLf & _
                     "     <SVCURRENTCOMPANY>" & TallyXmlValue(CmpName) & "</SVCURRENTCOMPANY>" & vbCrLf & _
                     "</STATICVARIABLES>" & vbCrLf & _
                     "</REQUESTDESC>" & vbCrLf & _
                     "<REQUESTDATA>" & vbCrLf & vbCrLf & vbCrLf & _
                     "<!-- Create Ledger named ""Cash"" if it does not exist -->" & vbCrLf

            ' A ledger master is created for each listed ledger that IsExist reports as missing.
            ' Each check is a separate query to the server, made before the single import request
            ' is sent.
            For strCls = 0 To LedName.Length - 1
                LedgerName = LedName(strCls).Trim
                ' The loop stops at the first blank name, so "A,,B" creates only ledger A.
                If LedgerName.Trim = "" Then Exit For
                ' Example: LedgerName "A,B,C" with LedgerParent "Bank Accounts" puts all three
                ' ledgers under Bank Accounts. With LedgerParent "X,Y", ledger C falls back to X
                ' because there is no third parent.
                LedgerParent = If(strCls < LedParentStr.Length, LedParentStr(strCls), LedParentStr(0)).Trim

                ' ServerIp must have the form host:port. Without a colon, the index 1 lookup
                ' throws and the outer Catch returns False.
                If IsExist(CmpName, "Ledger", "$Name", LedgerName, ServerIp.Split(":")(0), ServerIp.Split(":")(1)) = False Then

                    ' The LEDGER element is opened here and closed only after the optional address
                    ' and GST fields. Those fields therefore land inside this one master.
                    ' ISBILLWISEON is YES only when bill references were passed.
                    REQXML = REQXML & _
                             "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & _
                             "<LEDGER NAME=""" & TallyXmlValue(LedgerName) & """ ACTION=""Create"">" & vbCrLf & _
                             "<NAME.LIST>" & vbCrLf & _
                             "<NAME>" & TallyXmlValue(LedgerName) & "</NAME>" & vbCrLf & _
                             "</NAME.LIST>" & vbCrLf & _
                             "<PARENT>" & LedgerParent & "</PARENT>" & vbCrLf & _
                             "<ISBILLWISEON>" & IIf(BillRefNo = "", "NO", "YES") & "</ISBILLWISEON>" & vbCrLf & _
                             "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbCrLf & _
                             "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbCrLf

                    ' The comparison is done on upper-cased text, so both "Sundry Debtors" and
                    ' "sundry debtors" get the address. A parent under any other group gets no
                    ' ADDRESS element at all.
                    If LedgerParent.ToUpper = "SUNDRY DEBTORS" Or LedgerParent.ToUpper = "SUNDRY CREDITORS" Then

                        REQXML = REQXML & _
                                    "<ADDRESS>" & Address1 & " " & Address2 & "</ADDRESS>" & vbCrLf
                    End If
                    ' GST details are written only when a TIN is given and the parent is Sundry
                    ' Debtors or Sundry Creditors. The same address, TIN, state and country go
                    ' onto every ledger created in this call.
                    If TinNo <> "" And (LedgerParent.ToUpper = "SUNDRY DEBTORS" Or LedgerParent.ToUpper = "SUNDRY CREDITORS") Then

                        ' The five GST fields are appended in a fixed order. GSTREGISTRATIONTYPE
                        ' defaults to Regular and GstCountryName to INDIA when the caller leaves
                        ' them out.
                        REQXML = REQXML & _
                                    "<GSTREGISTRATIONTYPE>" & GSTREGISTRATIONTYPE & "</GSTREGISTRATIONTYPE>" & vbCrLf
                        REQXML = REQXML & _
                                    "<PARTYGSTIN>" & TinNo & "</PARTYGSTIN>" & vbCrLf
                        REQXML = REQXML & _
                            "<COUNTRYOFRESIDENCE>" & GstCountryName & "</COUNTRYOFRESIDENCE>" & vbCrLf
                        ' StateName is the only value escaped at the point of use, because it was
                        ' not in the escaping list above. It is escaped again on every ledger that
                        ' reaches this block.
                        REQXML = REQXML & _
                            "<LEDSTATENAME>" & TallyXmlValue(StateName) & "</LEDSTATENAME>" & vbCrLf
                        REQXML = REQXML & _
                            "<ISGSTAPPLICABLE>YES</ISGSTAPPLICABLE>" & vbCrLf

                    End If
                    ' These closing fields are written whether or not the address and GST parts
                    ' were added, so every master created here ends in the same way.
                    REQXML = REQXML & _
                             "<USEFORVAT>No </USEFORVAT>" & vbCrLf & _
                             "<TAXCLASSIFICATIONNAME/>" & vbCrLf & _
                             "<TAXTYPE/>" & vbCrLf & _
                             "<RATEOFTAXCALCULATION/>" & vbCrLf & _
                             "</LEDGER>" & vbCrLf & _
                             "</TALLYMESSAGE>"

                End If
            Next

            ' Parties get the same existence check and creation as ledgers. Each party uses its
            ' own parent from Parentx and always receives the address.
            For strCls = 0 To PartName.Length - 1
                PartyName = PartName(strCls).Trim
                ' Parentx has no fallback, so PartyParent needs at least as many entries as
                ' PartyName.
                PartyParent = Parentx(strCls).Trim
                ' The blank-name test comes after the parent lookup. Even a trailing blank party
                ' name therefore needs a matching Parentx entry, or the index error reaches the
                ' outer Catch.
                If PartyName.Trim = "" Then Exit For

                ' IsExist receives the raw, trimmed name, which is the same text that is escaped
                ' into the LEDGER NAME attribute and the NAME element below.
                If IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(":")(0), ServerIp.Split(":")(1)) = False Then

                    ' Party ledgers always get the address. Plain ledgers get it only under Sundry
                    ' Debtors or Sundry Creditors.
                    REQXML = REQXML & vbCrLf & _
                             "<!-- Create Ledger named ""Kiran"" if it does not exist -->" & vbCrLf & _
                             "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & _
                             "<LEDGER NAME=""" & TallyXmlValue(PartyName) & """ ACTION=""Create"">" & vbCrLf & _
                             "<NAME.LIST>" & vbCrLf & _
                             "<NAME>" & TallyXmlValue(PartyName) & "</NAME>" & vbCrLf & _
                             "</NAME.LIST>" & vbCrLf & _
                             "<PARENT>" & PartyParent & "</PARENT>" & vbCrLf & _
                             "<ISBILLWISEON>" & IIf(BillRefNo = "", "NO", "YES") & "</ISBILLWISEON>" & vbCrLf & _
                             "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbCrLf & _
                             "<MOBILENO></MOBILENO>" & vbCrLf & _
                             "<ADDRESS>" & Address1 & " " & Address2 & "</ADDRESS>" & vbCrLf
                    ' Any exception raised while appending the GST fields is caught here. The
                    ' party master is still closed by the lines that follow, and building the
                    ' request continues.
                    Try
                        If TinNo <> "" And (PartyParent.ToUpper = "SUNDRY DEBTORS" Or PartyParent.ToUpper = "SUNDRY CREDITORS") Then

                            REQXML = REQXML & _
                                        "<GSTREGISTRATIONTYPE>" & GSTREGISTRATIONTYPE & "</GSTREGISTRATIONTYPE>" & vbCrLf
                            REQXML = REQXML & _
                                        "<PARTYGSTIN>" & TinNo & "</PARTYGSTIN>" & vbCrLf
                            REQXML = REQXML & _
                                "<COUNTRYOFRESIDENCE>" & GstCountryName & "</COUNTRYOFRESIDENCE>" & vbCrLf
                            REQXML = REQXML & _
                                "<LEDSTATENAME>" & TallyXmlValue(StateName) & "</LEDSTATENAME>" & vbCrLf
                            REQXML = REQXML & _
                                "<ISGSTAPPLICABLE>YES</ISGSTAPPLICABLE>" & vbCrLf

                        End If
                    Catch ex As Exception

                    End Try
                    ' The opening balance and tax fields come after the GST part, so they close
                    ' the party master whether or not GST details were written.
                    REQXML = REQXML & _
                             "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbCrLf & _
                             "<USEFORVAT>No </USEFORVAT>" & vbCrLf & _
                             "<TAXCLASSIFICATIONNAME/>" & vbCrLf & _
                             "<TAXTYPE/>" & vbCrLf & _
                             "<RATEOFTAXCALCULATION/>" & vbCrLf & _
                             "</LEDGER>" & vbCrLf & _
                             "</TALLYMESSAGE>" & vbCrLf & vbCrLf

                End If
            Next

            ' Company, ledger and party names are escaped only here, after the IsExist lookups,
            ' which are given the raw names. From this point the arrays hold escaped text and
            ' later steps insert them with no further escaping.
            CmpName = TallyXmlValue(CmpName)
            ' Each ledger name is escaped exactly once here. The voucher entries below insert
            ' LedName values unchanged, and the existence checks have already run on the raw
            ' names.
            For n = 0 To LedName.Length - 1
                LedName(n) = TallyXmlValue(LedName(n))
            Next
            ' Party names are escaped the same way. Each PartName entry is trimmed when it is read
            ' below, and trimming does not disturb the escaping.
            For n = 0 To PartName.Length - 1
                PartName(n) = TallyXmlValue(PartName(n))
            Next

            ' MsgID is used as both REMOTEID and GUID for the voucher.
            REQXML = REQXML & _
                     "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & _
                      "<VOUCHER REMOTEID=""" & MsgID & """ VCHTYPE=""" & VoucherTypeName & """ ACTION=""Create"">" & _
                      "<VOUCHERTYPENAME>" & VoucherTypeName & "</VOUCHERTYPENAME>" & _
                      "<DATE>" & vDate & "</DATE>" & _
                      "<EFFECTIVEDATE>" & vDate & "</EFFECTIVEDATE>" & _
                      "<ISINVOICE>No</ISINVOICE>" & _
                      "<VOUCHERNUMBER>" & ManualVoucherNumber & "</VOUCHERNUMBER>" & _
                      "<NARRATION>" & Narration.Split("ÿ")(0) & "</NARRATION>" & _
                      "<REFERENCE>" & IIf(Narration.Contains("ÿ"), Narration.Split("ÿ")(1), "") & "</REFERENCE>" & vbCrLf & _
                        "<GUID>" & MsgID & "</GUID>" & _
                    "<!-- Cash or Bank A/c Debit -->"


            ' Amount is reused from here as a running total of the ledger amounts. Resetting it is
            ' harmless because AmtStr already holds the split values.
            Amount = 0
            ' For Debting money in Purchase only
            If VoucherTypeName.ToUpper.Contains("PURCHASE") Then
                ' Purchase credits the parties first. The loop stops at the first blank party
                ' name, so parties listed after a gap are neither created above nor credited here.
                For strPrt = 0 To PartName.Length - 1
                    PartyName = PartName(strPrt).Trim
                    PartyParent = Parentx(strPrt).Trim
                    If PartyName.Trim = "" Then Exit For

                    ' In Purchase the parties are credited first, with their amounts inserted as
                    ' passed. Any bill allocations go inside each party entry.
                    REQXML = REQXML & _
                             "<ALLLEDGERENTRIES.LIST> " & _
                             "<LEDGERNAME>" & PartyName & "</LEDGERNAME>" & _
                             "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & _
                             "<!-- Postive amount means CREDIT amount -->" & _
                             "<AMOUNT>" & PartAmtStr(strPrt) & "</AMOUNT>" & _
                             "<!-- Specify the Bill against which the cash/cheque is Received -->"

                    ' The whole allocation list is written inside every party entry. With two
                    ' parties, each one carries every allocation from BillRefNo. When
                    ' BillRefAmount is empty, each allocation takes that party's own amount from
                    ' PartAmtStr(strPrt).
                    If BillRefNo <> "" Then

                        Dim BillRefTypeArr() As String = BillRefType.Split(",")
                        Dim BillRefNoArr() As String = BillRefNo.Split(",")
                        Dim BillRefAmountArr() As String = BillRefAmount.Split(",")

                        For i = 0 To BillRefTypeArr.Length - 1
                            If BillRefTypeArr(i) <> "" Then
                                REQXML = REQXML + "<BILLALLOCATIONS.LIST>" & _
                                "    <NAME>" & BillRefNoArr(i) & "</NAME>" & _
                                "    <BILLTYPE>" & BillRefTypeArr(i) & "</BILLTYPE>" & _
                                "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" & _
                                "    <AMOUNT>" & If(BillRefAmount = "", PartAmtStr(strPrt), BillRefAmountArr(i)) & "</AMOUNT>" & _
                                "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" & _
                                "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" & _
                                "</BILLALLOCATIONS.LIST>"
                            End If
                        Next


                    End If
                    ' The party entry is closed only after its allocations, so the allocations sit
                    ' inside this ALLLEDGERENTRIES element.
                    REQXML = REQXML & "</ALLLEDGERENTRIES.LIST>"
                Next

                ' The ledgers are debited after the parties. Unlike the party loop, this loop has
                ' no blank-name exit, so it writes one entry for each element of LedName. AmtStr
                ' needs an entry at every one of those positions, otherwise the index error makes
                ' the call return False.
                For i = 0 To LedName.Length - 1
                    LedgerName = LedName(i).Trim
                    Try

                        ' A missing parent entry falls back to the first parent, so a single
                        ' parent can serve every ledger in the list.
                        LedgerParent = LedParentStr(i).Trim
                    Catch ex As Exception
                        LedgerParent = LedParentStr(0).Trim
                    End Try
                    ' Val reads leading digits only and gives 0 for non-numeric text, so "12.5x"
                    ' becomes "12.50" and "abc" becomes "0.00" instead of failing.
                    Dim lA As String = Format(Val(AmtStr(i).Trim), "0.00")
                    ' Amount is a String, so Val reads the previous total and the sum is stored
                    ' back as text. Example: AmtStr {"100","50.5"} leaves Amount at "100" after
                    ' the first pass and at "150.5" after the second.
                    Amount = Val(Amount) + Val(AmtStr(i).Trim)
                    ' A unary minus on the string gives a Double, which drops trailing zeros. For
                    ' example, lA "150.50" is written as -150.5, while the bank allocation's "-" &
                    ' lA keeps "-150.50". The two values are numerically equal.
                    REQXML = REQXML & "<ALLLEDGERENTRIES.LIST>" & _
                          "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>" & _
                          "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & _
                          "<!-- Negative amount means DEBIT amount -->" & _
                          "<AMOUNT>" & -lA & "</AMOUNT>" &
                                   IIf(LedgerParent.ToUpper.Contains("BANK"), "<BANKALLOCATIONS.LIST><DATE>" & chdate & "</DATE><INSTRUMENTDATE>" & chdate & "</INSTRUMENTDATE><INSTRUMENTNUMBER>" & Chno & "</INSTRUMENTNUMBER><TRANSACTIONTYPE>" & Transby & "</TRANSACTIONTYPE><PAYMENTFAVOURING>" & CmpName & "</PAYMENTFAVOURING><AMOUNT>" & "-" & lA & "</AMOUNT><PAYMENTMODE>Transacted</PAYMENTMODE><NAME>" & Format(DateTime.Now, "ddMMyyyyHHmmssfff") & "</NAME></BANKALLOCATIONS.LIST>", "") & _
                          "</ALLLEDGERENTRIES.LIST>"
                Next

                'Debting money in Purchase only


            ElseIf VoucherTypeName.ToUpper.Contains("SALES") Then
                ' In Sales the ledgers are debited first, each carrying the bill allocations. The
                ' parties are credited afterwards.
                For i = 0 To LedName.Length - 1
                    ' Sales debits the ledgers first. Each ledger's parent is looked up with the
                    ' same fallback to the first parent that the other branches use.
                    LedgerName = LedName(i).Trim
                    Try
                        LedgerParent = LedParentStr(i).Trim
                    Catch ex As Exception
                        LedgerParent = LedParentStr(0).Trim
                    End Try
                    ' lA holds the ledger amount with two decimals. For example, an AmtStr entry
                    ' of "1000" becomes "1000.00". The debit and any bank allocation both use this
                    ' value.
                    Dim lA As String = Format(Val(AmtStr(i).Trim), "0.00")
                    Amount = Val(Amount) + Val(AmtStr(i).Trim)
                    ' Here the debit is written as "-" & lA, a string join, so it keeps its two
                    ' decimals. lA "150.50" goes out as -150.50, the same text the bank allocation
                    ' uses.
                    REQXML = REQXML & "<ALLLEDGERENTRIES.LIST>" & _
                          "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>" & _
                          "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & _
                          "<!-- Negative amount means DEBIT amount -->" & _
                          "<AMOUNT>" & "-" & lA & "</AMOUNT>" &
                        IIf(LedgerParent.ToUpper.Contains("BANK"), "<BANKALLOCATIONS.LIST><DATE>" & chdate & "</DATE><INSTRUMENTDATE>" & chdate & "</INSTRUMENTDATE><INSTRUMENTNUMBER>" & Chno & "</INSTRUMENTNUMBER><TRANSACTIONTYPE>" & Transby & "</TRANSACTIONTYPE><PAYMENTFAVOURING>" & CmpName & "</PAYMENTFAVOURING><AMOUNT>" & "-" & lA & "</AMOUNT><PAYMENTMODE>Transacted</PAYMENTMODE><NAME>" & Format(DateTime.Now, "ddMMyyyyHHmmssfff") & "</NAME></BANKALLOCATIONS.LIST>", "")

                    ' Every ledger entry receives the full allocation list, and the allocation
                    ' amounts are prefixed with "-". When BillRefAmount is empty, the amount comes
                    ' from PartAmtStr by ledger index i, so PartyAmount needs an entry at every
                    ' ledger position.
                    If BillRefNo <> "" Then

                        Dim BillRefTypeArr() As String = BillRefType.Split(",")
                        Dim BillRefNoArr() As String = BillRefNo.Split(",")
                        Dim BillRefAmountArr() As String = BillRefAmount.Split(",")

                        For j = 0 To BillRefTypeArr.Length - 1
                            If BillRefTypeArr(j) <> "" Then

                                REQXML = REQXML & "<BILLALLOCATIONS.LIST>" & _
                                         "    <NAME>" & BillRefNoArr(j) & "</NAME>" & vbCrLf & _
                                         "    <BILLTYPE>" & BillRefTypeArr(j) & "</BILLTYPE>" & vbCrLf & _
                                         "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" & vbCrLf & _
                                         "    <AMOUNT>-" & If(BillRefAmount = "", PartAmtStr(i), BillRefAmountArr(j)) & "</AMOUNT>" & vbCrLf & _
                                         "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" & vbCrLf & _
                                         "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" & vbCrLf & _
                                         "</BILLALLOCATIONS.LIST>" & vbCrLf
                            End If
                        Next


                    End If
                    ' The ledger entry is closed only after the allocations, which keeps them
                    ' inside it, and the party credits follow.
                    REQXML = REQXML & "</ALLLEDGERENTRIES.LIST>" & vbCrLf

                Next
                ' for Credting to Sales
                For i = 0 To PartName.Length - 1
                    PartyName = PartName(i).Trim
                    PartyParent = Parentx(i).Trim
                    If PartyName.Trim = "" Then Exit For

                    ' Party entries whose amount evaluates to zero are left out of the Sales
                    ' voucher.
                    If Val(PartAmtStr(i)) <> 0 Then
                        ' Party amounts are written as passed, so "1180" stays "1180". No bill
                        ' allocations are added on the party side in Sales.
                        REQXML = REQXML & _
                                "<ALLLEDGERENTRIES.LIST> " & _
                                 vbCrLf & _
                                "<LEDGERNAME>" & PartyName & "</LEDGERNAME>" & _
                                vbCrLf & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & _
                                vbCrLf & "<!-- Postive amount means CREDIT amount -->" & _
                                vbCrLf & "<AMOUNT>" & PartAmtStr(i) & "</AMOUNT>" & _
                                vbCrLf & "<!-- Specify the Bill against which the cash/cheque is Received -->" & vbCrLf & _
                                 "</ALLLEDGERENTRIES.LIST>" & vbCrLf
                    End If


                Next

            ElseIf VoucherTypeName.ToUpper.Contains("PAYMENT") Then
                ' In Payment, Receipt, Credit Note and the final Else, bill allocations are
                ' written at voucher level, ahead of the ledger entries. This differs from
                ' Purchase and Sales, where they sit inside a party or ledger entry. The fallback
                ' amount is taken by bill position j from PartAmtStr.
                If BillRefNo <> "" Then

                    ' Payment writes allocations at voucher level. An empty BillRefAmount makes
                    ' bill j take PartAmtStr(j), so PartyAmount then needs as many entries as
                    ' there are bill types.
                    Dim BillRefTypeArr() As String = BillRefType.Split(",")
                    Dim BillRefNoArr() As String = BillRefNo.Split(",")
                    Dim BillRefAmountArr() As String = BillRefAmount.Split(",")

                    For j = 0 To BillRefTypeArr.Length - 1
                        If BillRefTypeArr(j) <> "" Then

                            REQXML = REQXML & "<BILLALLOCATIONS.LIST>" & _
                                     "    <NAME>" & BillRefNoArr(j) & "</NAME>" & vbCrLf & _
                                     "    <BILLTYPE>" & BillRefTypeArr(j) & "</BILLTYPE>" & vbCrLf & _
                                     "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" & vbCrLf & _
                                     "    <AMOUNT>" & If(BillRefAmount = "", PartAmtStr(j), BillRefAmountArr(j)) & "</AMOUNT>" & vbCrLf & _
                                       "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" &
                                   "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" & vbCrLf & _
                                     "</BILLALLOCATIONS.LIST>" & vbCrLf
                        End If
                    Next


                End If

                ' For Paying money in Payment
                For i = 0 To LedName.Length - 1
                    ' Payment debits the ledgers before crediting the parties. Whatever their
                    ' parent, ledger entries here carry no bank allocation; bank details go on the
                    ' party side instead.
                    LedgerName = LedName(i).Trim
                    Try
                        LedgerParent = LedParentStr(i).Trim
                    Catch ex As Exception
                        LedgerParent = LedParentStr(0).Trim
                    End Try
                    Dim lA As String = Format(Val(AmtStr(i).Trim), "0.00")
                    Amount = Val(Amount) + Val(AmtStr(i).Trim)
                    ' Each ledger debit goes out as -lA, so a trailing zero drops off: "80.50" is
                    ' written as -80.5.
                    REQXML = REQXML & "<ALLLEDGERENTRIES.LIST>" & _
                          vbCrLf & "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>" & _
                          vbCrLf & "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & _
                          vbCrLf & "<!-- Negative amount means DEBIT amount -->" & _
                          vbCrLf & "<AMOUNT>" & -lA & "</AMOUNT>" & _
                                   vbCrLf & "</ALLLEDGERENTRIES.LIST>" & vbCrLf
                Next


                ' For Paying money in Payment

                For strPrt = 0 To PartName.Length - 1
                    PartyName = PartName(strPrt).Trim
                    PartyParent = Parentx(strPrt).Trim
                    If PartyName.Trim = "" Then Exit For

                    ' pa is formatted only for the bank allocation. The ledger entry itself keeps
                    ' the party amount as passed.
                    Dim pa As String = Format(Val(PartAmtStr(strPrt).Trim), "0.00")
                    ' A party whose parent contains BANK gets a bank allocation carrying the
                    ' positive, two-decimal pa. For example, PartAmtStr "250" gives 250.00 in the
                    ' allocation, while the entry's own AMOUNT stays "250".
                    REQXML = REQXML & _
                             "<ALLLEDGERENTRIES.LIST> " & vbCrLf & _
                             "<LEDGERNAME>" & PartyName & "</LEDGERNAME>" & vbCrLf & _
                             "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf & _
                             "<!-- Postive amount means CREDIT amount -->" & vbCrLf & _
                             "<AMOUNT>" & PartAmtStr(strPrt) & "</AMOUNT>" & vbCrLf & _
                             "<!-- Specify the Bill against which the cash/cheque is Received -->" & vbCrLf &
                              IIf(PartyParent.ToUpper.Contains("BANK"), "<BANKALLOCATIONS.LIST>" & vbCrLf & "<DATE>" & chdate & "</DATE>" & vbCrLf & "<INSTRUMENTDATE>" & chdate & "</INSTRUMENTDATE>" & vbCrLf & "<INSTRUMENTNUMBER>" & Chno & "</INSTRUMENTNUMBER>" & vbCrLf & "<TRANSACTIONTYPE>" & Transby & "</TRANSACTIONTYPE>" & vbCrLf & "<PAYMENTFAVOURING>" & CmpName & "</PAYMENTFAVOURING>" & vbCrLf & "<AMOUNT>" & pa & "</AMOUNT>" & vbCrLf & "<PAYMENTMODE>Transacted</PAYMENTMODE>" & vbCrLf & "<NAME>" & Format(DateTime.Now, "ddMMyyyyHHmmssfff") & "</NAME>" & vbCrLf & "</BANKALLOCATIONS.LIST>", "") & vbCrLf & _
                         "</ALLLEDGERENTRIES.LIST>" & vbCrLf
                Next


            ElseIf VoucherTypeName.ToUpper.Contains("RECEIPT") Then
                ' Receipt allocations work the same way as in Payment and are written before any
                ' ledger entry, at voucher level.
                If BillRefNo <> "" Then

                    Dim BillRefTypeArr() As String = BillRefType.Split(",")
                    Dim BillRefNoArr() As String = BillRefNo.Split(",")
                    Dim BillRefAmountArr() As String = BillRefAmount.Split(",")

                    For j = 0 To BillRefTypeArr.Length - 1
                        If BillRefTypeArr(j) <> "" Then

                            REQXML = REQXML & "<BILLALLOCATIONS.LIST>" & _
                                     "    <NAME>" & BillRefNoArr(j) & "</NAME>" & vbCrLf & _
                                     "    <BILLTYPE>" & BillRefTypeArr(j) & "</BILLTYPE>" & vbCrLf & _
                                     "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" & vbCrLf & _
                                     "    <AMOUNT>" & If(BillRefAmount = "", PartAmtStr(j), BillRefAmountArr(j)) & "</AMOUNT>" & vbCrLf & _
                                    "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" & _
                                  "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" & vbCrLf & _
                                     "</BILLALLOCATIONS.LIST>" & vbCrLf
                        End If
                    Next


                End If

                ' In Receipt and Credit Note the parties are credited first, then the ledgers are
                ' debited. Ledgers whose parent contains "BANK" get a negative bank allocation.
                For i = 0 To PartName.Length - 1
                    ' Every party is credited with its amount exactly as passed. The loop stops at
                    ' the first blank party name.
                    PartyName = PartName(i).Trim
                    PartyParent = Parentx(i).Trim
                    If PartyName.Trim = "" Then Exit For
                    REQXML = REQXML & _
                                "<ALLLEDGERENTRIES.LIST> " & vbCrLf & _
                                "<LEDGERNAME>" & PartyName & "</LEDGERNAME>" & vbCrLf & _
                                "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf & _
                                "<!-- Postive amount means CREDIT amount -->" & vbCrLf & _
                                "<AMOUNT>" & PartAmtStr(i) & "</AMOUNT>" & vbCrLf & _
                                "<!-- Specify the Bill against which the cash/cheque is Received -->" & vbCrLf & _
                                "</ALLLEDGERENTRIES.LIST>" & vbCrLf
                Next

                For i = 0 To LedName.Length - 1
                    LedgerName = LedName(i).Trim
                    Try
                        LedgerParent = LedParentStr(i).Trim
                    Catch ex As Exception
                        LedgerParent = LedParentStr(0).Trim
                    End Try
                    ' The ledger amount is trimmed and then formatted. For example, an AmtStr
                    ' entry of " 75 " becomes "75.00" in lA.
                    Dim lA As String = Format(Val(AmtStr(i).Trim), "0.00")
                    Amount = Val(Amount) + Val(AmtStr(i).Trim)
                    ' The debit is -lA. A ledger whose parent contains BANK also gets a bank
                    ' allocation of "-" & lA, dated chdate and favouring CmpName.
                    REQXML = REQXML & "<ALLLEDGERENTRIES.LIST>" & vbCrLf & _
                          "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>" & vbCrLf & _
                          "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbCrLf & _
                          "<!-- Negative amount means DEBIT amount -->" & vbCrLf & _
                          "<AMOUNT>" & -lA & "</AMOUNT>" & _
                                   vbCrLf & IIf(LedgerParent.ToUpper.Contains("BANK"), "<BANKALLOCATIONS.LIST>" & vbCrLf & "<DATE>" & chdate & "</DATE>" & vbCrLf & _
                                   "<INSTRUMENTDATE>" & chdate & "</INSTRUMENTDATE>" & vbCrLf & _
                                   "<INSTRUMENTNUMBER>" & Chno & "</INSTRUMENTNUMBER>" & vbCrLf & _
                                   "<TRANSACTIONTYPE>" & Transby & "</TRANSACTIONTYPE>" & vbCrLf & _
                                   "<PAYMENTFAVOURING>" & CmpName & "</PAYMENTFAVOURING>" & vbCrLf & _
                                   "<AMOUNT>" & "-" & lA & "</AMOUNT>" & vbCrLf & _
                                   "<PAYMENTMODE>Transacted</PAYMENTMODE>" & vbCrLf & _
                                   "<NAME>" & Format(DateTime.Now, "ddMMyyyyHHmmssfff") & "</NAME>" & vbCrLf & _
                                   "</BANKALLOCATIONS.LIST>", "") & vbCrLf & _
                          "</ALLLEDGERENTRIES.LIST>" & vbCrLf

                Next

            ElseIf VoucherTypeName.ToUpper.Contains("CREDIT NOTE") Then
                ' Credit Note builds the same layout as Receipt: allocations first, then party
                ' credits, then ledger debits with optional bank allocations.
                If BillRefNo <> "" Then

                    Dim BillRefTypeArr() As String = BillRefType.Split(",")
                    Dim BillRefNoArr() As String = BillRefNo.Split(",")
                    Dim BillRefAmountArr() As String = BillRefAmount.Split(",")

                    For j = 0 To BillRefTypeArr.Length - 1
                        If BillRefTypeArr(j) <> "" Then

                            REQXML = REQXML & "<BILLALLOCATIONS.LIST>" & _
                                       "    <NAME>" & BillRefNoArr(j) & "</NAME>" & vbCrLf & _
                                       "    <BILLTYPE>" & BillRefTypeArr(j) & "</BILLTYPE>" & vbCrLf & _
                                       "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" & vbCrLf & _
                                       "    <AMOUNT>" & If(BillRefAmount = "", PartAmtStr(j), BillRefAmountArr(j)) & "</AMOUNT>" & vbCrLf & _
                                      "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" & _
                                    "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" & vbCrLf & _
                                       "</BILLALLOCATIONS.LIST>" & vbCrLf
                        End If
                    Next


                End If

                ' Credit Note parties are credited as passed, and the loop stops at the first
                ' blank party name.
                For i = 0 To PartName.Length - 1
                    PartyName = PartName(i).Trim
                    PartyParent = Parentx(i).Trim
                    If PartyName.Trim = "" Then Exit For
                    REQXML = REQXML & _
                          "<ALLLEDGERENTRIES.LIST> " & vbCrLf & _
                          "<LEDGERNAME>" & PartyName & "</LEDGERNAME>" & vbCrLf & _
                          "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf & _
                          "<!-- Postive amount means CREDIT amount -->" & vbCrLf & _
                          "<AMOUNT>" & PartAmtStr(i) & "</AMOUNT>" & vbCrLf & _
                          "<!-- Specify the Bill against which the cash/cheque is Received -->" & vbCrLf & _
                          "</ALLLEDGERENTRIES.LIST>" & vbCrLf
                Next

                ' The ledger debits here follow the same parent fallback and amount formatting as
                ' in the Receipt branch.
                For i = 0 To LedName.Length - 1
                    LedgerName = LedName(i).Trim
                    Try
                        LedgerParent = LedParentStr(i).Trim
                    Catch ex As Exception
                        LedgerParent = LedParentStr(0).Trim
                    End Try
                    Dim lA As String = Format(Val(AmtStr(i).Trim), "0.00")
                    Amount = Val(Amount) + Val(AmtStr(i).Trim)
                    REQXML = REQXML & "<ALLLEDGERENTRIES.LIST>" & vbCrLf & _
                          "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>" & vbCrLf & _
                          "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbCrLf & _
                          "<!-- Negative amount means DEBIT amount -->" & vbCrLf & _
                          "<AMOUNT>" & -lA & "</AMOUNT>" & _
                                   vbCrLf & IIf(LedgerParent.ToUpper.Contains("BANK"), "<BANKALLOCATIONS.LIST>" & vbCrLf & "<DATE>" & chdate & "</DATE>" & vbCrLf & _
                                   "<INSTRUMENTDATE>" & chdate & "</INSTRUMENTDATE>" & vbCrLf & _
                                   "<INSTRUMENTNUMBER>" & Chno & "</INSTRUMENTNUMBER>" & vbCrLf & _
                                   "<TRANSACTIONTYPE>" & Transby & "</TRANSACTIONTYPE>" & vbCrLf & _
                                   "<PAYMENTFAVOURING>" & CmpName & "</PAYMENTFAVOURING>" & vbCrLf & _
                                   "<AMOUNT>" & "-" & lA & "</AMOUNT>" & vbCrLf & _
                                  "<PAYMENTMODE>Transacted</PAYMENTMODE>" & vbCrLf & _
                                  "<NAME>" & Format(DateTime.Now, "ddMMyyyyHHmmssfff") & "</NAME>" & vbCrLf & _
                                  "</BANKALLOCATIONS.LIST>", "") & vbCrLf & "</ALLLEDGERENTRIES.LIST>" & vbCrLf

                Next

            Else

                ' Any type that matched none of the earlier tests, including Journal, lands here.
                ' Its allocations are written at voucher level as in Payment.
                If BillRefNo <> "" Then

                    Dim BillRefTypeArr() As String = BillRefType.Split(",")
                    Dim BillRefNoArr() As String = BillRefNo.Split(",")
                    Dim BillRefAmountArr() As String = BillRefAmount.Split(",")

                    For j = 0 To BillRefTypeArr.Length - 1
                        If BillRefTypeArr(j) <> "" Then

                            REQXML = REQXML & "<BILLALLOCATIONS.LIST>" & _
                                     "    <NAME>" & BillRefNoArr(j) & "</NAME>" & vbCrLf & _
                                     "    <BILLTYPE>" & BillRefTypeArr(j) & "</BILLTYPE>" & vbCrLf & _
                                     "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" & vbCrLf & _
                                     "    <AMOUNT>" & If(BillRefAmount = "", PartAmtStr(j), BillRefAmountArr(j)) & "</AMOUNT>" & vbCrLf & _
                                    "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" & _
                                  "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" & vbCrLf & _
                                     "</BILLALLOCATIONS.LIST>" & vbCrLf
                        End If
                    Next


                End If

                ' In the final Else, as used for Journal and any unmatched type, the ledgers are
                ' debited before the parties are credited.
                For i = 0 To LedName.Length - 1
                    ' Each ledger in the fallback branch is trimmed and matched to its parent by
                    ' position, falling back to the first parent when the list is shorter.
                    LedgerName = LedName(i).Trim
                    Try
                        LedgerParent = LedParentStr(i).Trim
                    Catch ex As Exception
                        LedgerParent = LedParentStr(0).Trim
                    End Try
                    Dim lA As String = Format(Val(AmtStr(i).Trim), "0.00")
                    Amount = Val(Amount) + Val(AmtStr(i).Trim)
                    REQXML = REQXML & "<ALLLEDGERENTRIES.LIST>" & vbCrLf & _
                          "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>" & vbCrLf & _
                          "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbCrLf & _
                          "<!-- Negative amount means DEBIT amount -->" & vbCrLf & _
                          "<AMOUNT>" & -lA & "</AMOUNT>" & vbCrLf &
                                   IIf(LedgerParent.ToUpper.Contains("BANK"), "<BANKALLOCATIONS.LIST>" & vbCrLf & "<DATE>" & chdate & "</DATE>" & vbCrLf & _
                                   "<INSTRUMENTDATE>" & chdate & "</INSTRUMENTDATE>" & vbCrLf & _
                                   "<INSTRUMENTNUMBER>" & Chno & "</INSTRUMENTNUMBER>" & vbCrLf & _
                                   "<TRANSACTIONTYPE>" & Transby & "</TRANSACTIONTYPE>" & vbCrLf & _
                                   "<PAYMENTFAVOURING>" & CmpName & "</PAYMENTFAVOURING>" & vbCrLf & _
                                   "<AMOUNT>" & "-" & lA & "</AMOUNT>" & vbCrLf & _
                                   "<PAYMENTMODE>Transacted</PAYMENTMODE>" & vbCrLf & _
                                   "<NAME>" & Format(DateTime.Now, "ddMMyyyyHHmmssfff") & "</NAME>" & vbCrLf & _
                                   "</BANKALLOCATIONS.LIST>", "") & vbCrLf & _
                          "</ALLLEDGERENTRIES.LIST>" & vbCrLf

                Next

                ' Parties are credited last in this branch, each with its PartAmtStr entry
                ' unchanged.
                For i = 0 To PartName.Length - 1
                    PartyName = PartName(i).Trim
                    PartyParent = Parentx(i).Trim
                    If PartyName.Trim = "" Then Exit For
                    REQXML = REQXML & _
                          "<ALLLEDGERENTRIES.LIST> " & vbCrLf & _
                          "<LEDGERNAME>" & PartyName & "</LEDGERNAME>" & vbCrLf & _
                          "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf & _
                          "<!-- Postive amount means CREDIT amount -->" & vbCrLf & _
                          "<AMOUNT>" & PartAmtStr(i) & "</AMOUNT>" & vbCrLf & _
                          "<!-- Specify the Bill against which the cash/cheque is Received -->" & vbCrLf & _
                          "</ALLLEDGERENTRIES.LIST>" & vbCrLf
                Next
            End If

            ' These tags close the voucher, the message, the request data and the envelope opened
            ' at the top. Every branch must leave its last entry closed before this point.
            REQXML = REQXML & "</VOUCHER></TALLYMESSAGE></REQUESTDATA>" & vbCrLf & _
                     "</IMPORTDATA>" & vbCrLf & _
                     "</BODY>" & vbCrLf & _
                     "</ENVELOPE>"

            ' XML entity names are case-sensitive, and only lower-case amp and apos are
            ' predefined. Any upper-case form left in the assembled request is lowered before
            ' sending. ServerIp is passed whole here, as host:port.
            RTSRes = RTSLinkApp.Send(REQXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' Any response that is non-empty and has no <LINEERROR> counts as success, and the
            ' full response goes back to the caller in strout. An empty response or a line error
            ' returns False with the generic message.
            If RTSLinkApp.GetResponse = "" Or RTSLinkApp.GetResponse.Contains("<LINEERROR>") Then
                ' The same text is used for every failure, whether the response was empty or
                ' contained a line error, so the caller cannot tell the two apart from strout.
                strout = "Tally and Selected Company should be open. Please Check Again."
                Return False
            End If
            ' Assigning to the function name sets the return value. On this path, strout receives
            ' the full response text rather than a message for the user.
            PostJournalVch = True
            strout = RTSLinkApp.GetResponse()

        Catch ex As Exception
            ' A failure anywhere, from list indexing to Send itself, ends the same way: False is
            ' returned and strout holds the generic message.
            PostJournalVch = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try

    End Function

    ''' <summary>
    ''' Turns any already-escaped ampersand or apostrophe (either case) back into the literal
    ''' character and then escapes the whole value. Input that arrives pre-escaped is therefore not
    ''' escaped twice for these two entities. Example: "A &amp;amp; B" becomes "A &amp; B" and then
    ''' "A &amp;amp; B" again, and "Tom's" becomes "Tom&amp;apos;s". Nothing comes back as Nothing.
    ''' </summary>
    Private Function TallyXmlValue(ByVal value As String) As String
        ' Returning Nothing instead of "" means a Nothing argument stays Nothing. A later Split or
        ' Trim on that value then throws into the outer Catch of PostJournalVch.
        If value Is Nothing Then Return value
        ' Only amp and apos are unescaped before Escape runs, so other entities are escaped again:
        ' "a &lt; b" goes out as "a &amp;lt; b". Escape then rewrites &, <, >, the double quote
        ' and the apostrophe.
        Return SecurityElement.Escape(value.Replace("&amp;", "&").Replace("&AMP;", "&").Replace("&apos;", "'").Replace("&APOS;", "'"))
    End Function

End Module
