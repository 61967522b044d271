' Builds one Tally XML import envelope that creates a sales invoice voucher and sends it through
' an RTSlink object; a second method sends XMPP chat messages over a client connection.
' PostSalesVch first collects master records into xData: units, stock items, the party ledger, the
' Sales ledger and tax ledgers, each added only when IsExist finds no match. It then appends the
' voucher to form sendData, so the masters come before the voucher inside the same REQUESTDATA
' block. The caller passes line items as parallel delimited lists that are matched by position.
' The xmpp property exposes the module field _xmpp so callers can share one connection.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Data.OleDb
Imports agsXMPP
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web

Partial Module ObjConMod
    ''' <summary>
    ''' Get and set pass the value straight through to _xmpp without any checks.
    ''' </summary>
    Public Property xmpp() As XmppClientConnection
        Get
            Return _xmpp
        End Get
        Set(ByVal Value As XmppClientConnection)
            _xmpp = Value
        End Set
    End Property

    ''' <summary>
    ''' Qty, Unit, Rate and Itemamount are comma lists matched to Items by index. TaxName, TaxRate,
    ''' TaxAmount and TaxParent are comma lists matched to each other by index. BatchName holds one
    ''' þ-separated group per item. ServerIp is host:port, and only the host part goes to IsExist.
    ''' The result is True only when Tally returns a response with no line error.
    ''' </summary>
    Public Function PostSalesVch(ByVal CmpName As String, ByVal PartyName As String, ByVal Items As String, ByVal Qty As String, _
                                 ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, _
                                 ByVal TaxAmount As String, ByVal NetAmount As String, ByVal ServerIp As String, ByRef TallyPort As Integer, _
                                 ByVal Narration As String, ByVal vDate As String, ByVal GUID As String, ByVal TaxParent As String, _
                                 ByVal Itemamount As String, ByVal BatchName As String, ByVal GodownName As String) As Boolean

        ' Stays False on every failure path, including any exception swallowed by the empty Catch
        ' at the end.
        Dim ReturnType As Boolean = False

        Try

            Dim x As Integer = 0, Ind As Integer = 0
            Dim xData As String = "", sendData As String = "", ResVal As String = ""
            ' Init must run before Send is called further down.
            Dim tpsl As New RTSlinkDLL.RTSlink
            tpsl.Init("YOUR-RTSLINK-KEY")

            ' SVCURRENTCOMPANY directs every message in the envelope at CmpName. Every value taken
            ' from the caller passes through ConverToEncode before it is placed inside XML.
            xData = "<ENVELOPE>" & vbCrLf & vbCrLf _
            & "<HEADER>" & vbCrLf _
            & "<TALLYREQUEST>Import Data</TALLYREQUEST>" & vbCrLf _
            & "</HEADER>" & vbCrLf _
            & "<BODY>" & vbCrLf _
            & "<IMPORTDATA>" & vbCrLf _
            & "<REQUESTDESC>" & vbCrLf _
            & "<REPORTNAME>All Masters</REPORTNAME>" & vbCrLf _
            & "<STATICVARIABLES>" & vbCrLf _
            & "     <SVCURRENTCOMPANY>" & ConverToEncode(CmpName) & "</SVCURRENTCOMPANY>" & vbCrLf _
            & "</STATICVARIABLES>" & vbCrLf _
            & "</REQUESTDESC>" & vbCrLf _
            & "<REQUESTDATA>" & vbCrLf & vbCrLf


            ' Example: Items "Pen,Ink" with Qty "2,5" gives Pen quantity 2 and Ink quantity 5.
            Dim mulRat() As String = Rate.Split(",")
            Dim MulItem() As String = Items.Split(",")
            Dim MulUnit() As String = Unit.Split(",")
            Dim MulQty() As String = Qty.Split(",")
            ' BatchName(i) belongs to item i. Its commas separate allocations, which are split
            ' further below.
            Dim MulBatchName() As String = BatchName.Split("þ")

            For Ind = 0 To MulUnit.Length - 1

                ' Skips blanks and repeats. Array.IndexOf finds the first occurrence, so for units
                ' "Nos,Box,Nos" index 2 finds Nos at 0 and is skipped, and each unit is emitted at
                ' most once.
                If MulUnit(Ind) = "" Or Array.IndexOf(MulUnit, MulUnit(Ind)) < Ind Then
                    Continue For
                End If

                ' A unit is created only when neither its $Name nor its OriginalName matches.
                ' Splitting "host:9000" on ':' sends just "host", and the port goes separately as
                ' TallyPort.
                If IsExist(CmpName, "Unit", "$Name", MulUnit(Ind), ServerIp.Split(":")(0).ToString, TallyPort) = False Then

                    If IsExist(CmpName, "Unit", "OriginalName", MulUnit(Ind), ServerIp.Split(":")(0).ToString, TallyPort) = False Then

                        xData = xData _
                        & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf _
                        & " <UNIT NAME=""" & ConverToEncode(MulUnit(Ind)) & """ ACTION=""CREATE"">" & vbCrLf _
                        & "  <NAME>" & ConverToEncode(MulUnit(Ind)) & "</NAME>" & vbCrLf _
                        & "  <ISSIMPLEUNIT>Yes</ISSIMPLEUNIT>" & vbCrLf _
                        & "  <FORPAYROLL>No</FORPAYROLL>" & vbCrLf _
                        & " </UNIT>" & vbCrLf _
                        & "</TALLYMESSAGE>" & vbCrLf & vbCrLf

                    End If

                End If

            Next

            ' Stops at the first blank item, so any entries after a blank are never processed.
            For x = 0 To MulItem.Length - 1

                If MulItem(x) = "" Then
                    Exit For
                End If

                Dim pUnit As String = ""
                Dim pRate As String = ""
                Dim pQty As String = ""

                ' A shorter unit, rate or qty list throws IndexOutOfRangeException here, and the
                ' Catch turns that into an empty value.
                Try
                    pUnit = MulUnit(x)
                Catch ex As Exception
                    pUnit = ""
                End Try

                Try
                    pRate = mulRat(x)
                Catch ex As Exception
                    pRate = ""
                End Try

                Try
                    pQty = MulQty(x)
                Catch ex As Exception
                    pQty = ""
                End Try

                ' The new stock item takes its base unit and rate from the same index as the item.
                If IsExist(CmpName, "StockItem", "$Name", MulItem(x), ServerIp.Split(":")(0).ToString, TallyPort) = False Then
                    xData = xData _
                    & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf _
                    & "<STOCKITEM NAME=""" & ConverToEncode(MulItem(x)) & """ ACTION=""Create"">" & vbCrLf _
                    & "<NAME.LIST>" & vbCrLf _
                    & "<NAME>" & ConverToEncode(MulItem(x)) & "</NAME>" & vbCrLf _
                    & "</NAME.LIST>" & vbCrLf _
                    & "<BASEUNITS>" & ConverToEncode(pUnit) & "</BASEUNITS>" & vbCrLf _
                    & "<RATE>" & ConverToEncode(pRate) & "</RATE> </STOCKITEM>" & vbCrLf _
                    & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
                End If
            Next

            ' A missing party ledger is created under Sundry Debtors.
            If IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(":")(0).ToString, TallyPort) = False Then
                ' The XML comment text is fixed, while the ledger itself is named from PartyName.
                xData = xData _
                        & "<!-- Create Ledger named ""Sample Party"" if it does not exist -->" & vbCrLf _
                        & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf _
                        & "<LEDGER NAME=""" & ConverToEncode(PartyName) & """ ACTION=""Create"">" & vbCrLf _
                        & "<NAME.LIST>" & vbCrLf _
                        & "<NAME>" & ConverToEncode(PartyName) & "</NAME>" & vbCrLf _
                        & "</NAME.LIST>" & vbCrLf _
                        & "<PARENT>Sundry Debtors</PARENT>" & vbCrLf _
                        & "</LEDGER>" & vbCrLf _
                        & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
            End If

            ' Every inventory line below credits this fixed Sales ledger, so it is created under
            ' Sales Accounts when it is missing.
            If IsExist(CmpName, "Ledger", "$Name", "Sales", ServerIp.Split(":")(0).ToString, TallyPort) = False Then
                xData = xData _
                       & "<!-- Create Ledger named ""Sales"" if it does not exist -->" & vbCrLf _
                       & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf _
                       & "<LEDGER NAME=""Sales"" ACTION=""Create"">" & vbCrLf _
                       & "<NAME.LIST>" & vbCrLf _
                       & "<NAME>Sales</NAME>" & vbCrLf _
                       & "</NAME.LIST>" & vbCrLf _
                       & "<PARENT>Sales Accounts</PARENT>" & vbCrLf _
                       & "</LEDGER>" & vbCrLf _
                       & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
            End If

            ' Concatenating with "" turns Nothing into an empty string so Split cannot fail. An
            ' empty string splits into one blank element, and the loop below then exits at once.
            TaxName = TaxName & ""
            TaxRate = TaxRate & ""
            TaxAmount = TaxAmount & ""
            TaxParent = TaxParent & ""
            Itemamount = Itemamount & ""

            Dim TaxNames() As String = TaxName.Split(",")
            Dim TaxRates() As String = TaxRate.Split(",")
            Dim TaxAmounts() As String = TaxAmount.Split(",")
            Dim TaxParents() As String = TaxParent.Split(",")
            Dim ItemAmountss As String() = Itemamount.Split(",")

            ' Stops at the first blank tax name. Later tax entries are ignored.
            For x = 0 To TaxNames.Length - 1
                If TaxNames(x) = "" Then
                    Exit For
                End If

                ' The parent is encoded here, so the check below compares against the encoded form
                ' "Duties &amp; Taxes".
                TaxParents(x) = ConverToEncode(TaxParents(x))

                ' The name is uppercased and then INPUT is replaced by OUTPUT, e.g. "Vat Input 5%"
                ' becomes "VAT OUTPUT 5%". The same rewrite is used for the created ledger name
                ' and for the voucher entry at 221, so they match.
                If IsExist(CmpName, "Ledger", "$Name", Replace(Replace(TaxNames(x).ToUpper, "INPUT", "OUTPUT"), "IN PUT", "OUT PUT"), ServerIp.Split(":")(0).ToString, TallyPort) = False Then
                    xData = xData _
                            & "<!-- Create Ledger named ""VAT Output @4%"" -->" & vbCrLf _
                            & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf _
                            & "<LEDGER NAME=""" & ConverToEncode(Replace(Replace(TaxNames(x).ToUpper, "INPUT", "OUTPUT"), "IN PUT", "OUT PUT")) & """ ACTION=""Create"">" & vbCrLf _
                            & "<NAME.LIST>" & vbCrLf _
                            & "<NAME>" & ConverToEncode(Replace(Replace(TaxNames(x).ToUpper, "INPUT", "OUTPUT"), "IN PUT", "OUT PUT")) & "</NAME>" & vbCrLf _
                            & "</NAME.LIST>" & vbCrLf _
                            & "<PARENT>" & TaxParents(x) & "</PARENT>" & vbCrLf

                    ' Only ledgers under this encoded parent receive a rate of tax calculation.
                    If TaxParents(x) = "Duties &amp; Taxes" Then
                        xData = xData & "<RATEOFTAXCALCULATION>" & ConverToEncode(TaxRates(x)) & "</RATEOFTAXCALCULATION>" & vbCrLf
                    End If

                    xData = xData & "</LEDGER>" & vbCrLf _
                            & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
                End If
            Next

            ' REMOTEID and GUID both carry GUID. When Narration contains the marker character,
            ' NARRATION takes the text before it and REFERENCE takes the text after the first ':'
            ' in the part after it. For example, "Paid cash<marker>Ref:INV7" gives narration "Paid
            ' cash" and reference "INV7". The party entry is always negative: NetAmount "1180" or
            ' "-1180" both give -1180, and non-numeric text gives -0 through Val.
            sendData = xData & "<!-- Create Sales Voucher -->" & vbCrLf _
                       & "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf _
                       & "<VOUCHER REMOTEID=""" & ConverToEncode(GUID) & """ VCHTYPE=""Sales"" ACTION=""Create"">" & vbCrLf _
                       & "<ISOPTIONAL>No</ISOPTIONAL>" & vbCrLf _
                       & "<USEFORGAINLOSS>No</USEFORGAINLOSS>" & vbCrLf _
                       & "<USEFORCOMPOUND>No</USEFORCOMPOUND>" & vbCrLf _
                       & "<VOUCHERTYPENAME>Sales</VOUCHERTYPENAME>" & vbCrLf _
                       & "<DATE>" & ConverToEncode(vDate) & "</DATE>" & vbCrLf _
                       & "<EFFECTIVEDATE>" & ConverToEncode(vDate) & "</EFFECTIVEDATE>" & vbCrLf _
                       & "<ISCANCELLED>No</ISCANCELLED>" & vbCrLf _
                       & "<USETRACKINGNUMBER>No</USETRACKINGNUMBER>" & vbCrLf _
                       & "<ISPOSTDATED>No</ISPOSTDATED>" & vbCrLf _
                       & "<ISINVOICE>Yes</ISINVOICE>" & vbCrLf _
                       & "<DIFFACTUALQTY>No</DIFFACTUALQTY>" & vbCrLf _
                       & "<ASPAYSLIP>No</ASPAYSLIP>" & vbCrLf _
                       & "<GUID>" & ConverToEncode(GUID) & "</GUID>" & vbCrLf _
                       & "<REFERENCE>" & ConverToEncode(If(Narration = "" Or Not Narration.Contains("ÿ".ToUpper), "", Narration.Split("ÿ".ToUpper)(1).Split(":")(1))) & "" & "</REFERENCE>" & vbCrLf _
                       & "<PARTYLEDGERNAME>" & ConverToEncode(PartyName) & "</PARTYLEDGERNAME>" & vbCrLf _
                       & "<NARRATION>" & ConverToEncode(Narration.Split("ÿ".ToUpper)(0)) & "</NARRATION>" & vbCrLf _
                       & "<LEDGERENTRIES.LIST>" & vbCrLf _
                       & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf _
                       & "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" & vbCrLf _
                       & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf _
                       & "<LEDGERNAME>" & ConverToEncode(PartyName) & "</LEDGERNAME>" & vbCrLf _
                       & "<AMOUNT>-" & Math.Abs(Val(NetAmount)) & "</AMOUNT>" & vbCrLf _
                       & "</LEDGERENTRIES.LIST>"

            ' Each tax line goes to its rewritten ledger with ISDEEMEDPOSITIVE No. A positive
            ' amount is written as its absolute value. Any other value keeps its raw text with a
            ' "-" prefix, so "0" becomes "-0".
            For x = 0 To TaxNames.Length - 1
                If TaxNames(x) = "" Then
                    Exit For
                End If
                ' The array now holds encoded, rewritten names and is not looked up again
                ' afterwards.
                TaxNames(x) = ConverToEncode(Replace(Replace(TaxNames(x).ToUpper, "INPUT", "OUTPUT"), "IN PUT", "OUT PUT"))
                sendData = sendData & "<LEDGERENTRIES.LIST>" & vbCrLf _
                           & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf _
                           & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf _
                           & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf _
                           & "<LEDGERNAME>" & TaxNames(x) & "</LEDGERNAME>" & vbCrLf _
                           & "<AMOUNT>" & IIf((Val(TaxAmounts(x)) > 0), Math.Abs(Val(TaxAmounts(x))), "-" & ConverToEncode(TaxAmounts(x))) & "</AMOUNT>" & vbCrLf _
                           & "</LEDGERENTRIES.LIST>" & vbCrLf
            Next

            Dim SerialNo As String = "", BatchNo As String = "", MfgDate As String = ""

            For Ind = 0 To MulItem.Length - 1
                If MulItem(Ind) = "" Then
                    Exit For
                End If

                SerialNo = ""
                MfgDate = ""
                BatchNo = ""

                Try
                    SerialNo = MulQty(Ind)
                Catch ex As Exception
                    SerialNo = ""
                End Try


                Try
                    BatchNo = mulRat(Ind)
                Catch ex As Exception
                    BatchNo = ""
                End Try

                If MulItem(Ind) = "" Then
                    Exit For
                End If

                ' The item name is encoded in place. The amount is the absolute Val of the
                ' matching Itemamount entry, while quantity and rate are written as encoded raw
                ' text.
                MulItem(Ind) = ConverToEncode(MulItem(Ind))
                sendData = sendData & "<ALLINVENTORYENTRIES.LIST>" & vbCrLf _
                           & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf _
                           & "<STOCKITEMNAME>" & MulItem(Ind) & "</STOCKITEMNAME>" & vbCrLf _
                           & "<AMOUNT>" & Math.Abs(Val(ItemAmountss(Ind))) & "</AMOUNT>" & vbCrLf _
                           & "<ACTUALQTY>" & ConverToEncode(MulQty(Ind)) & "</ACTUALQTY>" & vbCrLf _
                           & "<BILLEDQTY>" & ConverToEncode(MulQty(Ind)) & "</BILLEDQTY>" & vbCrLf _
                           & "<RATE>" & ConverToEncode(mulRat(Ind)) & "</RATE>" & vbCrLf

                ' Blank allocations, such as the one left by a trailing comma, are skipped by the
                ' check below.
                Dim SerailNoss() As String = MulBatchName(Ind).Split(",")

                For i As Integer = 0 To SerailNoss.Length - 1

                    If Not Trim(SerailNoss(i)) = "" Then

                        ' Fields by position are batch, actual qty, billed qty, amount, godown and
                        ' order number. For example, "B1ÿ2 Nosÿ2 Nosÿ100ÿMainÿPO9" gives batch B1,
                        ' amount 100, godown Main and order PO9. MFDON always takes the voucher
                        ' date.
                        Dim Serials() As String = SerailNoss(i).Split("ÿ")

                        sendData = sendData & "<BATCHALLOCATIONS.LIST>" & vbCrLf _
                                   & "<TRACKINGNUMBER/>" & vbCrLf _
                                   & "<BATCHNAME>" & ConverToEncode(Serials(0)) & "</BATCHNAME>" & vbCrLf _
                                   & "<GODOWNNAME>" & ConverToEncode(Serials(4)) & "</GODOWNNAME>" & vbCrLf _
                                   & "<MFDON>" & ConverToEncode(vDate) & "</MFDON>" & vbCrLf _
                                   & "<EXPIRYPERIOD/>" & vbCrLf _
                                   & "<AMOUNT>" & Math.Abs(Val(Serials(3))) & "</AMOUNT>" & vbCrLf _
                                   & "<ACTUALQTY>" & ConverToEncode(Serials(1)) & "</ACTUALQTY>" & vbCrLf _
                                   & "<BILLEDQTY>" & ConverToEncode(Serials(2)) & "</BILLEDQTY>" & vbCrLf _
                                   & "<ORDERNO>" & ConverToEncode(Serials(5)) & "</ORDERNO>" & vbCrLf _
                                   & "</BATCHALLOCATIONS.LIST>" & vbCrLf

                    End If

                Next

                ' Each item credits the Sales ledger with the same amount as the item line, so
                ' Sales receives the sum of all item amounts.
                sendData = sendData & "<ACCOUNTINGALLOCATIONS.LIST>" & vbCrLf _
                           & "<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>" & vbCrLf _
                           & "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" & vbCrLf _
                           & "<LEDGERFROMITEM>No</LEDGERFROMITEM>" & vbCrLf _
                           & "<TAXCLASSIFICATIONNAME/>" & vbCrLf _
                           & "<LEDGERNAME>Sales</LEDGERNAME>" & vbCrLf _
                           & "<AMOUNT>" & Math.Abs(Val(ItemAmountss(Ind))) & "</AMOUNT>" & vbCrLf _
                           & "</ACCOUNTINGALLOCATIONS.LIST>" & vbCrLf _
                           & "</ALLINVENTORYENTRIES.LIST>"

            Next

            ' Closes the voucher and the envelope, so the masters and the voucher travel as one
            ' request.
            sendData = sendData & "<INVOICEDELNOTES.LIST/>" & vbCrLf _
                       & "</VOUCHER>" & vbCrLf _
                       & "</TALLYMESSAGE>" & vbCrLf _
                       & "</REQUESTDATA>" & vbCrLf _
                       & "</IMPORTDATA>" & vbCrLf _
                       & "</BODY>" & vbCrLf _
                       & "</ENVELOPE>"


            ' Sends to ServerIp as given, port included, unlike the IsExist calls above, which
            ' receive only the host part.
            Dim objResult As String = tpsl.Send(sendData, ServerIp)

            ' An empty response or any <LINEERROR> counts as failure and leaves ReturnType False.
            If tpsl.GetResponse = "" Or tpsl.GetResponse.Contains("<LINEERROR>") Then
                ResVal = "Tally and Selected Company should be open. Please Check Again."
            Else
                ReturnType = True
            End If


        Catch ex As Exception

        End Try

        Return ReturnType

    End Function

    ''' <summary>
    ''' Returns True only after Send has been called on an authenticated connection. An
    ''' unauthenticated connection or any exception gives False.
    ''' </summary>
    Public Function SendXmppMessage(ByVal OutMessage As String, ByRef xmppConnection As XmppClientConnection, ByRef SendFrom As Jid, ByRef Sendto As Jid) As Boolean
        Dim RetStatus As Boolean
        Try
            RetStatus = False
            Dim omes As New agsXMPP.protocol.client.Message()

            ' The Message object only supplies GenerateId. The stanza actually sent is the
            ' hand-built string below.
            omes.GenerateId()
            omes.Body = OutMessage
            omes.Type = agsXMPP.protocol.client.MessageType.chat

            ' A 17-digit timestamp down to milliseconds, joined with the generated Id, serves as
            ' both the message id and the thread.
            Dim ID As String = Format(Date.Now, "yyyyMMddHHmmssfff")
            ' SecurityElement.Escape encodes &, <, >, quotes and apostrophes so that the addresses
            ' and body cannot break the markup. Bare drops the resource part of each Jid. The
            ' receipts request element asks the recipient to confirm delivery.
            Dim xmlMsg As String = "<message id=""" & ID & omes.Id & """ to=""" & System.Security.SecurityElement.Escape(Sendto.Bare()) & """ from=""" & System.Security.SecurityElement.Escape(SendFrom.Bare()) & """ type=""chat""><body>" & System.Security.SecurityElement.Escape(OutMessage) & "</body><thread>" & ID & omes.Id & "</thread><request xmlns=""urn:xmpp:receipts""></request></message>"

            ' Sending is attempted only once the connection reports that it is authenticated.
            If xmppConnection.Authenticated = True Then
                xmppConnection.Send(xmlMsg)
                RetStatus = True
            Else
                RetStatus = False
            End If

        Catch ex As Exception
            RetStatus = False
        End Try
        Return RetStatus
    End Function

End Module
