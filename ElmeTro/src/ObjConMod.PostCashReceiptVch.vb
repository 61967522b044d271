' Posts a receipt voucher to Tally through the RTSlink component. It builds one XML import
' envelope as a string and sends it to the server given as host:port. Before the voucher, the
' envelope gains a Cash-In-Hand group, the cash or bank ledger and the party ledger, each only
' when IsExist reports it missing, so a single request can both create masters and post the entry.
' Every text value passes through TallyXmlText before it is inserted. The response text decides
' success, and the outcome comes back through the Boolean result and the ByRef strout message.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports ElmeTro.General_Class
Imports System.Web
Imports System.Web.UI

Imports Microsoft.Office.Interop.Excel


Imports System.IO.IsolatedStorage
Imports System.Data.Common


Imports agsXMPP
Imports agsXMPP.net
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports agsXMPP.Xml.Dom
Imports agsXMPP.Xml
Imports System.Data.SQLite
Imports System.Net.Mail
Imports System.ServiceProcess

Partial Module ObjConMod
    ''' <summary>
    ''' Returns True only when Tally answers without a recognised error marker. In that case strout
    ''' holds Tally's raw response; otherwise it holds a fixed message asking that Tally and the
    ''' company be open. ServerIp must be host:port, because the port is read as the second part of
    ''' a colon split; without a colon that read throws and the Catch yields False. Amount is sent
    ''' unchanged as the credit and with a leading minus as the debit.
    ''' </summary>
    Public Function PostCashReceiptVch(ByVal CmpName As String, ByVal PartyName As String, _
                                       ByVal PartyParent As String, ByVal VoucherType As String, _
                                       ByVal ServerIp As String, ByVal Amount As String, _
                                       ByVal LedgerName As String, ByVal LedgerParent As String, _
                                       ByRef strout As String, ByVal vDate As String, _
                                       ByVal MsgID As String, ByVal Narration As String, _
                                       ByVal Transby As String, ByVal Chno As String, _
                                       ByVal chdate As String, _
                                       Optional ByVal Address1 As String = "", Optional ByVal Address2 As String = "", _
                                       Optional ByVal StateName As String = "", Optional ByVal PinCode As String = "", _
                                       Optional ByVal TinNo As String = "", _
                                       Optional ByVal BillRefType As String = "New Ref", Optional ByVal BillRefNo As String = "", _
                                       Optional ByVal IsManualVoucherNumber As String = "N", Optional ByVal ManualVoucherNumber As String = "0", _
                                       Optional ByVal BillRefAmount As String = "") As Boolean
        Dim result As Boolean = False
        Dim rtsl As RTSlinkDLL.RTSlink

        Try
            ' The link object is created and initialised before any IsExist lookup or send, so a
            ' failure here also ends in the Catch branch.
            rtsl = New RTSlinkDLL.RTSlink()
            rtsl.Init("YOUR_RTSLINK_LICENCE_KEY")

            ' A blank or whitespace-only type falls back to Receipt, which is then used both as
            ' VCHTYPE and as VOUCHERTYPENAME.
            If VoucherType.Trim = "" Then
                VoucherType = "Receipt"
            End If

            Dim mstrxml As String = ""
            Dim SendResult As Long = 0

            ' The envelope is left open after REQUESTDATA. The master and voucher messages are
            ' appended in order, and the closing tags are added last.
            mstrxml = "<ENVELOPE>" & vbCrLf & _
                          "<HEADER>" & vbCrLf & _
                          "<TALLYREQUEST>Import Data</TALLYREQUEST>" & vbCrLf & _
                          "</HEADER>" & vbCrLf & _
                          "<BODY>" & vbCrLf & _
                          "<IMPORTDATA>" & vbCrLf & _
                          "<REQUESTDESC>" & vbCrLf & _
                          "<REPORTNAME>All Masters</REPORTNAME>" & vbCrLf & _
                          "<STATICVARIABLES>" & vbCrLf & _
                          "     <SVCURRENTCOMPANY>" & TallyXmlText(CmpName) & "</SVCURRENTCOMPANY>" & vbCrLf & _
                          "</STATICVARIABLES>" & vbCrLf & _
                          "</REQUESTDESC>" & vbCrLf & _
                          "<REQUESTDATA>" & vbCrLf & vbCrLf & vbCrLf

            ' Each existence check splits ServerIp again into host and port. A group or ledger
            ' that already exists is left untouched rather than recreated.
            If IsExist(CmpName, "RTSAllGroup", "$Name", "Cash-In-Hand", ServerIp.Split(":")(0), ServerIp.Split(":")(1)) = False Then
                mstrxml = mstrxml & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & _
                                    "<GROUP NAME=""Cash-In-Hand"" ACTION=""Create"">" & vbCrLf & _
                                    "<NAME.LIST>" & vbCrLf & _
                                    "<NAME>Cash-In-Hand</NAME>" & vbCrLf & _
                                    "</NAME.LIST>" & vbCrLf & _
                                    "<PARENT>Current Assets</PARENT>" & vbCrLf & _
                                    "</GROUP>" & vbCrLf & _
                                    "</TALLYMESSAGE>" & vbCrLf
            End If

            ' A newly created cash or bank ledger is bill-wise only when bill references are given
            ' for this voucher; an existing ledger keeps its own setting.
            If IsExist(CmpName, "Ledger", "$Name", LedgerName, ServerIp.Split(":")(0), ServerIp.Split(":")(1)) = False Then
                mstrxml = mstrxml & "<!-- Create Ledger named ""Cash"" if it does not exist -->" & vbCrLf & _
                                    "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & _
                                    "<LEDGER NAME=""" & TallyXmlText(LedgerName) & """ ACTION=""Create"">" & vbCrLf & _
                                    "<NAME.LIST>" & vbCrLf & _
                                    "<NAME>" & TallyXmlText(LedgerName) & "</NAME>" & vbCrLf & _
                                    "</NAME.LIST>" & vbCrLf & _
                                    "<PARENT>" & TallyXmlText(LedgerParent) & "</PARENT>" & vbCrLf & _
                                    "<ISBILLWISEON>" & IIf(BillRefNo = "", "NO", "YES") & "</ISBILLWISEON>" & vbCrLf & _
                                    "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbCrLf & _
                                    "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbCrLf & _
                                    "<USEFORVAT>No </USEFORVAT>" & vbCrLf & _
                                    "<TAXCLASSIFICATIONNAME/>" & vbCrLf & _
                                    "<TAXTYPE/>" & vbCrLf & _
                                    "<RATEOFTAXCALCULATION/>" & vbCrLf & _
                                    "</LEDGER>" & vbCrLf & _
                                    "</TALLYMESSAGE>" & vbCrLf & _
                                    "" & vbCrLf
            End If

            ' The party ledger is created with its address, state, tax number and PIN. Address1
            ' and Address2 are joined with a comma, so two empty values give just ", ".
            If IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(":")(0), ServerIp.Split(":")(1)) = False Then
                mstrxml = mstrxml & "<!-- Create Ledger named ""Sample Party"" if it does not exist -->" & vbCrLf & _
                                    "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf & _
                                    "<LEDGER NAME=""" & TallyXmlText(PartyName) & """ ACTION=""Create"">" & vbCrLf & _
                                    "<NAME.LIST>" & vbCrLf & _
                                    "<NAME>" & TallyXmlText(PartyName) & "</NAME>" & vbCrLf & _
                                    "</NAME.LIST>" & vbCrLf & _
                                    "<PARENT>" & TallyXmlText(PartyParent) & "</PARENT>" & vbCrLf & _
                                    "<ISBILLWISEON>" & IIf(BillRefNo = "", "NO", "YES") & "</ISBILLWISEON>" & vbCrLf & _
                                    "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbCrLf & _
                                    "<MOBILENO></MOBILENO>" & vbCrLf & _
                                    "<Address>" & TallyXmlText(Address1) & ", " & TallyXmlText(Address2) & "</Address>" & vbCrLf & _
                                    "<StateName>" & TallyXmlText(StateName) & "</StateName>" & vbCrLf & _
                                    "<VATTINNumber>" & TallyXmlText(TinNo) & "</VATTINNumber>" & vbCrLf & _
                                    "<PINCode>" & TallyXmlText(PinCode) & "</PINCode>" & vbCrLf & _
                                    "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbCrLf & _
                                    "<USEFORVAT>No </USEFORVAT>" & vbCrLf & _
                                    "<TAXCLASSIFICATIONNAME/>" & vbCrLf & _
                                    "<TAXTYPE/>" & vbCrLf & _
                                    "<RATEOFTAXCALCULATION/>" & vbCrLf & _
                                    "</LEDGER>" & vbCrLf & _
                                    "</TALLYMESSAGE>" & vbCrLf & _
                                    "" & vbCrLf
            End If

            ' The voucher opens with the party's credit entry. MsgID fills both REMOTEID and GUID,
            ' and ManualVoucherNumber is always sent as the voucher number ("0" by default). This
            ' entry is left open so bill allocations can be added inside it.
            mstrxml = mstrxml & "<TALLYMESSAGE xmlns:UDF=""TallyUDF""><VOUCHER REMOTEID=""" & TallyXmlText(MsgID) & """ VCHTYPE=""" & TallyXmlText(VoucherType) & """ ACTION=""Create""><VOUCHERTYPENAME>" & TallyXmlText(VoucherType) & "</VOUCHERTYPENAME><DATE>" & TallyXmlText(vDate) & "</DATE><EFFECTIVEDATE>" & TallyXmlText(vDate) & "</EFFECTIVEDATE><ISINVOICE>No</ISINVOICE><VOUCHERNUMBER>" & TallyXmlText(ManualVoucherNumber) & "</VOUCHERNUMBER><NARRATION>" & TallyXmlText(Narration) & "</NARRATION><GUID>" & TallyXmlText(MsgID) & "</GUID><!-- Credit Ledger (Party or Expenses Ledger)--><ALLLEDGERENTRIES.LIST> <LEDGERNAME>" & TallyXmlText(PartyName) & "</LEDGERNAME><ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE><!-- Postive amount means CREDIT amount --><AMOUNT>" & TallyXmlText(Amount) & "</AMOUNT><!-- Specify the Bill against which the cash/cheque is Received -->"

            ' Bill allocations are written only when BillRefNo has content. The three lists are
            ' comma-separated and matched by position.
            If BillRefNo <> "" Then
                Dim RefTypes() As String = BillRefType.Split(",")
                Dim RefNos() As String = BillRefNo.Split(",")
                Dim RefAmounts() As String = BillRefAmount.Split(",")

                Dim j As Integer = 0
                ' The loop runs over the reference types, so BillRefNo, and BillRefAmount when
                ' given, need at least as many items; a shorter list makes the index throw, which
                ' the Catch turns into False. Example: types "New Ref,Agst Ref", numbers
                ' "INV1,INV2" and amounts "500,300" give two allocations, of 500 and 300.
                For j = 0 To RefTypes.Length - 1
                    ' An empty type, such as one after a trailing comma, skips that position. When
                    ' BillRefAmount is empty every allocation carries the full Amount, so with the
                    ' default single "New Ref" one allocation of the whole amount is made.
                    If RefTypes(j) <> "" Then mstrxml = mstrxml & "<BILLALLOCATIONS.LIST>" & _
                                                                "    <NAME>" & TallyXmlText(RefNos(j)) & "</NAME>" & _
                                                                "    <BILLTYPE>" & TallyXmlText(RefTypes(j)) & "</BILLTYPE>" & _
                                                                "    <TDSDEDUCTEEISSPECIALRATE>No</TDSDEDUCTEEISSPECIALRATE>" & _
                                                                "    <AMOUNT>" & TallyXmlText(If(BillRefAmount = "", Amount, RefAmounts(j))) & "</AMOUNT>" & _
                                                                "    <INTERESTCOLLECTION.LIST></INTERESTCOLLECTION.LIST>" & _
                                                                "    <STBILLCATEGORIES.LIST></STBILLCATEGORIES.LIST>" & _
                                                              "</BILLALLOCATIONS.LIST>"
                Next
            End If

            ' The credit entry is closed and the debit to LedgerName follows. IIf evaluates both
            ' branches, so the bank block is always built but used only when LedgerParent is
            ' exactly "Bank Accounts". Its NAME is the current time as day, month, year, hours,
            ' minutes, seconds and milliseconds run together into 17 digits.
            mstrxml = mstrxml & "</ALLLEDGERENTRIES.LIST>" & _
                                "<!-- Cash or Bank A/c Debit -->" & _
                                "<ALLLEDGERENTRIES.LIST>" & _
                                "<LEDGERNAME>" & TallyXmlText(LedgerName) & "</LEDGERNAME>" & _
                                "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & _
                                "<!-- Negative amount means DEBIT amount -->" & _
                                "<AMOUNT>-" & TallyXmlText(Amount) & "</AMOUNT>" & _
                                IIf(LedgerParent = "Bank Accounts", "<BANKALLOCATIONS.LIST>" & _
                                                 "<DATE>" & TallyXmlText(chdate) & "</DATE>" & _
                                                 "<INSTRUMENTDATE>" & TallyXmlText(chdate) & "</INSTRUMENTDATE>" & _
                                                 "<INSTRUMENTNUMBER>" & TallyXmlText(Chno) & "</INSTRUMENTNUMBER>" & _
                                                 "<TRANSACTIONTYPE>" & TallyXmlText(Transby) & "</TRANSACTIONTYPE>" & _
                                                 "<PAYMENTFAVOURING>" & TallyXmlText(PartyName) & "</PAYMENTFAVOURING>" & _
                                                 "<AMOUNT>-" & TallyXmlText(Amount) & "</AMOUNT>" & _
                                                 "<PAYMENTMODE>Transacted</PAYMENTMODE>" & _
                                                 "<NAME>" & Format(System.DateTime.Now, "ddMMyyyyHHmmssfff") & "</NAME>" & _
                                                 "</BANKALLOCATIONS.LIST>", "") & _
                                "</ALLLEDGERENTRIES.LIST>" & _
                                "</VOUCHER>" & _
                                "</TALLYMESSAGE>" & _
                                "</REQUESTDATA>" & vbCrLf & _
                                "</IMPORTDATA>" & vbCrLf & _
                                "</BODY>" & vbCrLf & _
                                "</ENVELOPE>"


            ' Uppercase entity spellings left in the assembled text are lowered before the
            ' envelope goes to the server. The numeric return of Send is stored, but the decision
            ' below rests only on the response text.
            SendResult = rtsl.Send(mstrxml.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' Failure is detected from the response alone: no text, a line error, an
            ' unknown-request reply, or an error count of exactly 1. Each of these gives the same
            ' message as a closed Tally.
            If rtsl.GetResponse = "" Or rtsl.GetResponse.Contains("<LINEERROR>") Or rtsl.GetResponse.ToLower.Contains("unknown request") Or rtsl.GetResponse.Contains("<ERRORS>1</ERRORS>") Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Return result
            End If

            ' Reached only when none of the failure markers matched, so the full response is
            ' handed back to the caller.
            result = True
            strout = rtsl.GetResponse
        Catch ex As Exception
            result = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Escapes a value for XML without escaping twice any input that already contains entities.
    ''' </summary>
    Private Function TallyXmlText(ByVal value As String) As String
        ' Nothing yields an empty string instead of failing on the Replace calls below.
        If value Is Nothing Then Return ""
        ' Uppercase entity spellings are first lowered, decoding then turns entities into plain
        ' characters, and SecurityElement.Escape escapes <, >, ", ' and & once. Example: "A & B"
        ' is returned as "A &amp; B", and "A &amp; B" decodes to "A & B" and is returned as the
        ' same "A &amp; B".
        Return System.Security.SecurityElement.Escape(System.Net.WebUtility.HtmlDecode(value.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;")))
    End Function

End Module
