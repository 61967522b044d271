' Holds the module's accounting-voucher posting, invoice page building, drive serial lookup and
' HTTP request helpers. Journal posting first makes sure each ledger and the party exist as
' account masters through IsExistBusy and ExecuteMasterXMLInBusy. It then builds one journal XML
' and submits it with ExecuteVoucherXMLInBusy. The invoice builder reads company and party rows
' through PullDataFromBusy and renders HTML from comma-separated lists that are matched by
' position. Each HTTP helper creates an HttpWebRequest, writes an optional body, obtains the
' response through GetRawResponse and returns the body or a marker string instead of throwing.
Imports System.Data.OleDb
Imports System.Math
Imports System.IO
Imports System.Threading
Imports System.Net
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports Microsoft.Win32
Imports System.Xml
Imports System.Data.Odbc
Imports System.Reflection
Imports System.Xml.XPath
Imports agsXMPP
Imports agsXMPP.protocol.client

Partial Module ObjConMod

    ''' <summary>
    ''' LedgerName and Amount are comma lists paired by position, and each ledger is debited against
    ''' one credit to the party. Returns True only when the voucher call succeeds. If a master
    ''' cannot be created, strout is shown in a message box and the function exits with its default
    ''' result of False.
    ''' </summary>
    Public Function PostJournalVchInBusy(ByVal CmpName As String, ByVal PartyName As String, ByVal PartyParent As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal Amount As String, ByVal LedgerName As String, ByVal LedgerParent As String, ByRef strout As String, ByVal vDate As String, ByVal MsgID As String, ByVal Narration As String, ByVal Transby As String, ByVal Chno As String, ByVal chdate As String, ByRef FI As Object) As Boolean
        Dim blnResult As Boolean = False
        Dim xmlstr As String
        Dim xmlLedger As String
        Dim xmlParty As String
        Dim xmlstr1 As String
        Dim xmlstr2 As String
        Try

            ' The incoming VoucherType is overwritten, so the XML below always describes a journal
            ' (VchType 16) whatever the caller passed.
            VoucherType = "Journal"

            Dim cntTemp As Long = 0
            Dim LedgerNames() As String
            ' Example: LedgerName "Rent, Power" with Amount "100,50.5" gives ledgers Rent and
            ' Power with amounts 100 and 50.5. LedgerAmounts needs at least as many entries as
            ' LedgerNames, otherwise indexing it in the second loop throws and the Catch returns
            ' False.
            LedgerNames = LedgerName.Split(",") ' added two split one for ledger name and other amount

            Dim LedgerAmounts() As String
            LedgerAmounts = Amount.Split(",")


            xmlstr = ""
            For cnt As Integer = 0 To LedgerNames.Length - 1
                LedgerName = LedgerNames(cnt).Trim

                ' Single quotes are doubled because the name goes inside a quoted literal, and
                ' MasterType=2 limits the lookup to account masters. A missing ledger is created
                ' under the Expenses (Indirect/Admn.) group, so an existing ledger keeps its own
                ' group.
                If IsExistBusy(CmpName, "Master1", "Name", "'" & LedgerName.Replace("'", "''") & "'", ServerIp, " and MasterType=2", FI) = False Then
                    ' SecurityElement.Escape replaces XML special characters such as & and < so
                    ' that names containing them still give well-formed XML.
                    xmlLedger = "<Account><Name>" & System.Security.SecurityElement.Escape(LedgerName) & "</Name><ParentGroup>Expenses (Indirect/Admn.)</ParentGroup></Account>" & vbCrLf
                    If ExecuteMasterXMLInBusy(ServerIp, xmlLedger, strout, 2, FI) = False Then
                        MsgBox(strout)
                        Exit Function
                    End If
                End If

            Next

            ' The existence check uses the trimmed party name, but the master XML and the voucher
            ' line use PartyName as given.
            If IsExistBusy(CmpName, "Master1", "Name", "'" & PartyName.Trim.Replace("'", "''") & "'", ServerIp, " and MasterType=2", FI) = False Then
                ' xmlParty starts as Nothing, and VB string concatenation treats Nothing as an
                ' empty string, so this yields a single Account element.
                xmlParty = xmlParty + "<Account><Name>" & System.Security.SecurityElement.Escape(PartyName) & "</Name><ParentGroup>" & System.Security.SecurityElement.Escape(PartyParent) & "</ParentGroup></Account>" & vbCrLf
                If ExecuteMasterXMLInBusy(ServerIp, xmlParty, strout, 2, FI) = False Then
                    MsgBox(strout)
                    Exit Function
                End If
            End If

            xmlstr1 = ""
            ' vDate must be at least eight characters in yyyyMMdd order. Characters 6-7, 4-5 and
            ' 0-3 are reordered into dd-MM-yyyy, and a shorter string throws into the Catch.
            vDate = vDate.Substring(6, 2) & "-" & vDate.Substring(4, 2) & "-" & vDate.Substring(0, 4)

            xmlstr1 = "<Journal><VchSeriesName>Main</VchSeriesName><Date>" & vDate & "</Date><VchType>16</VchType>"
            xmlstr1 += "<AccEntries>"

            ' Amount is reused as a running total of the ledger amounts, held as a string and
            ' re-read with Val on each pass.
            Amount = 0
            xmlstr2 = ""
            Dim dblamt As String
            For cnt As Integer = 0 To LedgerNames.Length - 1
                ' Val reads only the leading numeric part, so a non-numeric entry counts as 0.
                ' Format then fixes two decimals, e.g. "50.5" becomes "50.50".
                dblamt = Format(Val(LedgerAmounts(cnt).Trim), "0.00")
                Amount = Val(Amount) + Val(LedgerAmounts(cnt).Trim)

                ' Ledger lines are numbered from SrNo 2 with AmountType 1, and SrNo 1 is kept for
                ' the party line. With the amounts 100 and 50.5, the party line carries 150.00 as
                ' AmountType 2 and the ledger lines carry 100.00 and 50.50, so the two sides
                ' balance.
                xmlstr2 = xmlstr2 & "<AccDetail><SrNo>" & cnt + 2 & "</SrNo><AccountName>" & System.Security.SecurityElement.Escape(LedgerNames(cnt).Trim) & "</AccountName><AmountType>1</AmountType><AmtMainCur>" & dblamt & "</AmtMainCur></AccDetail>"
            Next cnt
            xmlstr1 += "<AccDetail><SrNo>1</SrNo><AccountName>" & System.Security.SecurityElement.Escape(PartyName) & "</AccountName><AmountType>2</AmountType><AmtMainCur>" & Format(Val(Amount), "0.00") & "</AmtMainCur></AccDetail>"
            ' The party line is appended ahead of the ledger lines, so the entries appear in SrNo
            ' order.
            xmlstr1 = xmlstr1 & xmlstr2
            xmlstr1 += "</AccEntries>"
            xmlstr1 += "</Journal>"

            ' The 16 passed here matches the VchType written into the XML header.
            If ExecuteVoucherXMLInBusy(ServerIp, xmlstr1, strout, 16, FI) = False Then
                MsgBox(strout)
                blnResult = False
            Else
                blnResult = True
            End If

        Catch ex As Exception
            blnResult = False
            ' Any exception, including a malformed date or short amount list, replaces strout with
            ' a generic message and returns False.
            strout = "Check Busy Software. There is some problem."
        End Try
        Return blnResult
    End Function
    '*********** Added for Get Harddisk Serial No

    Public Function GetHDSno() As String

        ' Starts empty so that a failed lookup returns "" rather than Nothing.
        Dim strhddserial As String = ""
        Try
            ' Exceptions are swallowed, so callers see only the possibly empty serial.
            GetDriveSerialNumber(strhddserial)
        Catch ex As Exception
        End Try
        Return Trim(strhddserial)
    End Function
    ''' <summary>
    ''' Uses the late-bound Scripting.FileSystemObject COM object to find the drive holding
    ''' Application.StartupPath. The serial is delivered as text through DriveSerial. If an
    ''' exception occurs, the function returns 0 and DriveSerial keeps its incoming value.
    ''' </summary>
    Public Function GetDriveSerialNumber(ByRef DriveSerial As String) As Long
        Dim fso As Object
        Dim d As Object

        Try
            fso = CreateObject("Scripting.FileSystemObject")


            d = fso.GetDrive(fso.GetDriveName(Application.StartupPath))

            If d.IsReady() Then
                ' Abs turns a negative signed serial into its positive magnitude. A drive that is
                ' not ready reports "-1" instead.
                DriveSerial = Math.Abs(d.SerialNumber)
            Else
                DriveSerial = -1
            End If
            d = Nothing
            fso = Nothing

            ' Converts the serial text back to Long for the return value, so the ByRef string and
            ' the return carry the same number.
            Return DriveSerial

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Returns the response body only for status 200. Any other status returns "", and an exception
    ''' returns "An error occurred: " plus the message. A fresh cookie container is used for each
    ''' call, so no cookies carry over between calls.
    ''' </summary>
    Public Function WRequestNew(ByVal URL As String, ByVal method As String, ByVal POSTdata As String) As String

        Dim responseData As String = ""

        Dim hwrequest As System.Net.HttpWebRequest

        Dim hwresponse As System.Net.HttpWebResponse

        Try
            'Code For Accessing the web URL
            Dim cookieJar As New CookieContainer()

            ' Create the web request object and set the cookie container
            hwrequest = CType(System.Net.WebRequest.Create(URL), System.Net.HttpWebRequest)
            hwrequest.CookieContainer = cookieJar

            ' Set up the response object and save any received cookies 
            hwrequest.Accept = "*/*"
            ' Redirects are followed automatically, and the 60000 ms timeout gives the call one
            ' minute.
            hwrequest.AllowAutoRedirect = True
            hwrequest.UserAgent = "http_requester/0.1"
            hwrequest.Timeout = 60000
            hwrequest.Method = method
            ' The comparison is case-sensitive, so only an exact "POST" method gets a body
            ' written.
            If hwrequest.Method = "POST" Then
                hwrequest.ContentType = "application/x-www-form-urlencoded"
                ' ASCIIEncoding turns any non-ASCII character in POSTdata into '?'.
                Dim encoding As New System.Text.ASCIIEncoding() 'Use UTF8Encoding for XML data
                Dim postByteArray() As Byte = encoding.GetBytes(POSTdata)
                ' ContentLength has to be set before GetRequestStream is opened, because the
                ' request headers are fixed once the stream is obtained.
                hwrequest.ContentLength = postByteArray.Length
                Dim postStream As Stream = hwrequest.GetRequestStream()
                postStream.Write(postByteArray, 0, postByteArray.Length)
                postStream.Close()
            End If
            ' The status check below reads the object that GetRawResponse returns, so the body is
            ' read only when that status is OK.
            hwresponse = GetRawResponse(hwrequest)

            If hwresponse.StatusCode = HttpStatusCode.OK Then
                Dim responseStream As StreamReader = New StreamReader(hwresponse.GetResponseStream())
                responseData = responseStream.ReadToEnd()
            End If

            hwresponse.Close()

        Catch e As Exception
            responseData = "An error occurred: " & e.Message

        End Try

        Return responseData

    End Function


    ''' <summary>
    ''' Sends xmlstr as a POST body through WRequest, not WRequestNew, and swaps the argument order
    ''' to match that function's parameters.
    ''' </summary>
    Public Function GetWebData(ByVal xmlstr As String, ByVal Url As String) As String

        Return WRequest(Url, "POST", xmlstr)

    End Function


    ''' <summary>
    ''' Writes PostData as a request body unless Method is GET. StatusCode is set only once a response is
    ''' obtained. On an exception it keeps its incoming value and "FAILED" is returned. A non-200
    ''' status returns "" with StatusCode set.
    ''' </summary>
    Public Function GetZedApiAccess(ByVal PostData As String, ByVal Method As String, ByVal BaseUrl As String, ByVal UserID As String, ByVal Pwd As String, ByVal AuthKey As String, ByRef StatusCode As Integer) As String

        ' Stays "" for a non-200 reply and becomes "FAILED" only when an exception is raised.
        Dim responseData As String = ""
        Dim retResp As String = ""

        Try
            Dim cookieJar As New CookieContainer()
            ' Create the web request object and set the cookie container
            Dim hwrequest As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(BaseUrl), System.Net.HttpWebRequest)
            hwrequest.CookieContainer = cookieJar

            ' Set up the response object and save any received cookies
            hwrequest.Accept = "*/*"
            hwrequest.AllowAutoRedirect = True
            hwrequest.UserAgent = "http_requester/0.1"
            hwrequest.Timeout = 60000
            hwrequest.Method = Method ' GET/ POST
            hwrequest.KeepAlive = False
            ' Expect100Continue is a process-wide ServicePointManager setting, so this also
            ' affects every later request made by the application.
            System.Net.ServicePointManager.Expect100Continue = False
            hwrequest.ContentType = "application/json"
            ' The caller's AuthKey is sent as a custom header named AuthKey.
            hwrequest.Headers.Add("AuthKey", AuthKey)
            ' Replaces the user agent set a few lines above, so this browser-style string is the
            ' one sent.
            hwrequest.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.1; ru; rv:1.9.2.3) Gecko/20100401 Firefox/4.0 (.NET CLR 3.5.30729)"
            Dim encoding As New System.Text.ASCIIEncoding() 'Use UTF8Encoding for JSON data
            ' The body is always encoded, but it is written only when Method is not exactly "GET".
            ' A GET therefore carries no body and no ContentLength.
            Dim postByteArray() As Byte = encoding.GetBytes(PostData)

            If Method <> "GET" Then
                hwrequest.ContentLength = postByteArray.Length
                Dim postStream As Stream = hwrequest.GetRequestStream()
                postStream.Write(postByteArray, 0, postByteArray.Length)
                postStream.Close()
            End If

            ' response
            Dim hResponse As System.Net.HttpWebResponse = GetRawResponse(hwrequest)
            If hResponse.StatusCode = HttpStatusCode.OK Then
                Dim responseStream As StreamReader = New StreamReader(hResponse.GetResponseStream())
                responseData = responseStream.ReadToEnd()
            End If

            ' Stores the numeric HTTP code, e.g. 404 for Not Found, whether or not the body was
            ' read.
            StatusCode = CInt(hResponse.StatusCode)
            hResponse.Close()
        Catch e As Exception
            responseData = "FAILED"
        End Try

        Return responseData

    End Function

    ''' <summary>
    ''' Posts a JSON request of type validimei and returns the raw response body whatever the
    ''' status. An exception returns "FAILED". IMEINos is inserted verbatim, so "123,456" gives
    ''' {"reqtype":"validimei","imei":"123,456"}.
    ''' </summary>
    Public Function CheckIMEI(ByVal IMEINos As String, ByVal Url As String) As String
        Dim strJson As String = ""
        strJson = "{""reqtype"":""validimei"",""imei"":""" & IMEINos & """}"
        Dim StrOuture = strJson
        Dim Response = ""
        Try
            Dim req = System.Net.WebRequest.Create(Url)
            ' Routes the request through the system default proxy.
            req.Proxy = WebRequest.DefaultWebProxy

            req.Method = "POST"

            Dim strRes As String = StrOuture
            ' The body is UTF-8 encoded, and ContentLength is taken from the byte count, not the
            ' character count.
            Dim bytes = System.Text.Encoding.UTF8.GetBytes(strJson)
            req.ContentType = "application/json"
            req.ContentLength = bytes.Length

            Dim Stream = req.GetRequestStream()
            Stream.Write(bytes, 0, bytes.Length)
            Stream.Close()


            ' The generic WebRequest is cast back to HttpWebRequest before being handed to
            ' GetRawResponse.
            Dim hwrequest = CType(req, HttpWebRequest)

            Dim hwresponse = GetRawResponse(hwrequest)

            Dim resp As HttpWebResponse = hwresponse

            Stream = resp.GetResponseStream()
            Dim sr = New StreamReader(Stream)
            Response = sr.ReadToEnd

            sr.Close()

            Stream.Close()
            resp.Close()

        Catch ex As Exception
            Response = "FAILED"
        End Try
        Return Response

    End Function

    ''' <summary>
    ''' Builds an HTML tax invoice for one company and one buyer. It returns "" when either lookup
    ''' fails or does not find exactly one row. ServerIp carries two parts separated by ChrW(254),
    ''' and parts 1 and 0 are passed to PullDataFromBusy as separate arguments.
    ''' </summary>
    Public Function GetSalesMessageBusy(ByVal CompanyName As String, ByVal ServerIp As String, ByVal PortNo As String, ByVal PartyName As String, ByVal InvoiceNo As String, ByVal vdate As String, ByVal DeliveryNote As String, ByVal ModeofPayment As String, ByVal SupplierRefNo As String, ByVal OtherRef As String, ByVal BuyerOrderNo As String, ByVal OrderDate As String, ByVal GRNo As String, ByVal DeliveryNoteDate As String, ByVal DispatchedThrough As String, ByVal Destination As String, ByVal TermsOfDelivery As String, ByVal AryItem As String, ByVal AryRate As String, ByVal AryBatchName As String, ByVal AryQty As String, ByVal AryUnit As String, ByVal AryAmount As String, ByVal AryTaxName As String, ByVal AryTaxRate As String, ByVal AryTaxAmount As String, ByVal TotalAmount As String, ByRef FI As Object) As String
        Dim strout As String = ""
        Dim dtcmp As New Data.DataTable("dtCompanyDetail")
        Dim dtparty As New Data.DataTable("dtPartyDetail")
        Dim strerr As String = ""
        Dim i As Integer = 0
        ' The column aliases give both tables the same $-prefixed names, so the HTML below can
        ' read fixed columns. The party query fills address fields with empty strings. Names pass
        ' through ConverToEncodeBusy before going into the where clause.
        If PullDataFromBusy(ServerIp, "company", ServerIp, "Name as [$Name],Address1 as [$Address],Address2 as [$StateName],Address3 as [$CountryName],Address4 as [$PinCode],Email as [$Email],'' as [$website],TelNo as [$PhoneNumber]", " where Name='" & ConverToEncodeBusy(CompanyName) & "'", dtcmp, strerr, "", "", ServerIp.Split(ChrW(254))(1), ServerIp.Split(ChrW(254))(0), "", FI) = False Then Return strout
        If PullDataFromBusy(ServerIp, "Master1", ServerIp, "Name as [$Name],'' as [$Address],'' as [$StateName],'' as [$CountryName],'' as [$PinCode],'' as [$Email],'' as [$website],'' as [$PhoneNumber]", " where Name='" & ConverToEncodeBusy(PartyName) & "'", dtparty, strerr, "", "", ServerIp.Split(ChrW(254))(1), ServerIp.Split(ChrW(254))(0), "", FI) = False Then Return strout
        ' A duplicate or missing company or party gives an empty result rather than an invoice
        ' with the wrong header.
        If dtcmp.Rows.Count <> 1 Or dtparty.Rows.Count <> 1 Then Return strout

        Try

            ' Every database value and caller string is HTML-encoded before insertion. vdate is
            ' reordered from yyyyMMdd to dd-MM-yyyy exactly as in journal posting.
            strout = "<html><head><meta http-equiv='Content-Language' content='en-us'>" & _
            "<meta http-equiv='Content-Type' content='text/html; charset=windows-1252'>" & _
            "<meta name='viewport' content='width=device-width, initial-scale=1'>" & _
            "<title></title><style type=text/css>body {	margin:auto}" & _
            "*, *:before, *:after {	box-sizing: border-box;}" & _
                         ".info {	width:95%;	max-width:1024px;	height:auto;	overflow:hidden;	margin:0 auto;	border-top:1px solid #ccc;	border-right:1px solid #ccc;	border-left:1px solid #ccc;	font-size:12px;	font-family:arial;}" & _
            ".info:last-child {	border-bottom:1px solid #ccc;}" & _
                        ".info_inside {	padding:7px;}" & _
            ".info p {	margin:2px 0px;}" & _
            ".info_left, .info_right {	width:50%;	height:auto;	float:left;	padding:7px;}" & _
            ".info_left {	border-right:1px solid #ccc;}" & _
            ".sn, .desc, .qty, .rt, .amt {	float:left;	padding:5px;	margin:0px;	height:auto;	min-height:30px;	overflow:hidden;	border-right:1px solid #ccc;	line-height:18px;}" & _
            ".sn {	width:10%;}" & _
            ".desc {	width:31%;}" & _
            ".qty {	width:14%;}" & _
            ".rt {	width: 20%;	word-wrap: break-word;}" & _
            ".amt {	width:25%;	border-right:none;	word-wrap: break-word;}" & _
            "@media only screen and (min-device-width : 320px) and (max-device-width : 400px) {.info { font-size:10px;}}@media only screen and (min-device-width : 401px) and (max-device-width : 767px) {}</style></head>" & _
                         "<body><p style='text-align:center; margin:20px 0px 5px 0px;font-size:14px;'><strong>TAX INVOICE</strong></p>" & _
            "<div class='info'>" & _
            "	<div class='info_inside'>" & _
            "		<p style='color:#508602;font-size:13px;'><strong>" & HtmlEncode(dtcmp.Rows(0)("$Name").ToString) & "</strong></p>" & _
            "		<p>" & HtmlEncode(dtcmp.Rows(0)("$Address").ToString) & ", " & HtmlEncode(dtcmp.Rows(0)("$StateName").ToString) & " (" & HtmlEncode(dtcmp.Rows(0)("$CountryName").ToString) & "),</p>" & _
            "		<p>" & HtmlEncode(dtcmp.Rows(0)("$PhoneNumber").ToString) & "</p>" & _
            "		<p>Email. " & HtmlEncode(dtcmp.Rows(0)("$Email").ToString) & "</p>" & _
            "		<p>" & HtmlEncode(dtcmp.Rows(0)("$Website").ToString) & "</p>" & _
            "	</div>" & _
            "</div>" & _
            "<div class='info'>" & _
            "	<div class='info_inside'>" & _
            "		<p><strong>Buyer :</strong></p>" & _
            "		<p>" & HtmlEncode(dtparty.Rows(0)("$Name").ToString) & "</p>" & _
            "		<p>" & HtmlEncode(dtparty.Rows(0)("$Address").ToString) & ", " & HtmlEncode(dtparty.Rows(0)("$StateName").ToString) & "</p>" & _
            "	</div>" & _
            "</div>" & _
            "<div class='info'>" & _
            "	<div class='info_left'>" & _
            "		<p><strong>Invoice No. :</strong></p>" & _
            "		<p>" & HtmlEncode(InvoiceNo) & "</p>" & _
            "	</div>" & _
            "	<div class='info_right'>" & _
            "		<p><strong>Date :</strong></p>" & _
            "		<p>" & vdate.Substring(6, 2) & "-" & vdate.Substring(4, 2) & "-" & vdate.Substring(0, 4) & "</p>" & _
            "	</div>" & _
            "	 </div>"


            strout += "<div class='info' style='background:#ebfcd2'>" & _
            "	<div class='sn' style='text-align:center;'>" & _
            "			<p><strong>S.N.</strong></p>" & _
            "	</div>" & _
            "	 <div class='desc' style='text-align:center;'>" & _
            "		<p><strong>Description</strong></p>" & _
            "	 </div>" & _
            "	 " & _
            "	 <div class='qty' style='text-align:center;'>" & _
            "		<p><strong>Qty.</strong></p>" & _
            "	 </div>" & _
            "	 " & _
            "	 <div class='rt' style='text-align:center;'>" & _
            "		<p><strong>Rate</strong></p>" & _
            "	 </div>" & _
            "	 " & _
            "	 <div class='amt' style='text-align:center;'>" & _
            "		<p><strong>Amount</strong></p>" & _
            "	 </div>" & _
            "</div>" & _
            "<!-- space for data variable  -->"


            ' Data for Loop
            Dim ItemDesc() As String = AryItem.Split(",")
            ' The item, rate, unit, quantity and amount lists are matched by position after
            ' splitting on commas, so a value cannot itself contain a comma.
            Dim RateDesc() As String = AryRate.Split(",")
            Dim UnitDesc() As String = AryUnit.Split(",")
            Dim QtyDesc() As String = AryQty.Split(",")
            Dim AmtDesc() As String = AryAmount.Split(",")
            Dim grossTotal As Double = 0

            ' Empty item entries are skipped but still use up an index, so the serial shown is the
            ' list position. For example, "A,,B" prints rows numbered 1 and 3.
            For i = 0 To ItemDesc.Count - 1
                If Not ItemDesc(i) = "" Then

                    strout += "<div class='info'>" & _
                             "	<div class='sn' style='min-height:20px;'>" & _
                             "		<p style='margin-bottom:10px;'>" & i + 1 & ".</p>" & _
                             "	 </div>" & _
                             "	 " & _
                             "	 <div class='desc' style='min-height:20px;'>" & _
                             "		<p style='margin-bottom:10px;'>" & HtmlEncode(ItemDesc(i)) & " </p>" & _
                             "	 </div>" & _
                             "	 " & _
                             "	 <div class='qty' style='min-height:20px;'>" & _
                             "		<p style='margin-bottom:10px;'>"

                    ' When the quantity or unit list is shorter than the item list, the index
                    ' error is caught and the cell is left blank.
                    Try
                        strout += HtmlEncode(QtyDesc(i)) & " " & HtmlEncode(UnitDesc(i))
                    Catch ex As Exception
                        strout += ""
                    End Try


                    strout += "</p> " & _
                             "	 </div>" & _
                             "	 " & _
                             "	 <div class='rt' style='min-height:20px;'>" & _
                             "		<p style='margin-bottom:10px;'>"

                    Try
                        strout += HtmlEncode(RateDesc(i))
                    Catch ex As Exception
                        strout += ""
                    End Try

                    strout += "</p>" & _
                             "	 " & _
                             "	 </div>" & _
                             "	 " & _
                             "	 <div class='amt' style='min-height:20px;'>" & _
                             "		<p style='margin-bottom:10px;text-align:right'>"

                    Try

                        ' The Grand Total is computed here from the amount list, not taken from
                        ' TotalAmount. Amounts "100,50.5" give 150.50. An amount that cannot be
                        ' indexed adds nothing.
                        grossTotal += Val(AmtDesc(i))
                        strout += HtmlEncode(AmtDesc(i))
                    Catch ex As Exception
                        strout += ""
                    End Try

                    strout += "</p>" & _
                             "	 </div>" & _
                             "</div>"

                End If


            Next

            strout += "<!-- footer  -->" & _
                         "<div class='info'  style='background:#ebfcd2'>" & _
            "	 <div class='sn' style='border-right-color:#ebfcd2'></div>" & _
            "	 <div class='desc' style='border-right-color:#ebfcd2'>" & _
            "		<p><strong>Grand Total</strong></p>" & _
            "	 </div>" & _
            "	 " & _
            "	 <div class='qty'> </div>" & _
            "	 " & _
            "	 <div class='rt'></div>" & _
            "	 " & _
            "	 <div class='amt'>" & _
            "		<p style=' text-align:right'><strong>" & Format(grossTotal, "0.00") & "</strong></p>" & _
            "	 </div>" & _
            "</div>"

            ' for tax calc
            Dim TaxNameDescTax() As String = AryTaxName.Split(",")
            Dim TaxRateDescTax() As String = AryTaxRate.Split(",")
            Dim TaxAmtDescTax() As String = AryTaxAmount.Split(",")


            ' tax print
            For i = 0 To AryTaxName.Split(",").Count - 1
                If Not TaxNameDescTax(i) = "" Then
                    strout += "<div class='info'>" & _
                             "	<div class='sn' style='border-right-color:#fff'></div>" & _
                             "	 <div class='desc' style='border-right-color:#fff'>" & _
                             "		<p>" & HtmlEncode(TaxNameDescTax(i)) & "</p>" & _
                             "	 </div>" & _
                             "	 " & _
                             "	 <div class='qty'></div>" & _
                             "	 " & _
                             "	 <div class='rt'>" & _
                             "		 <p><strong>"

                    Try
                        strout += HtmlEncode(TaxRateDescTax(i))
                    Catch ex As Exception
                        strout += ""
                    End Try


                    strout += "</strong></p>" & _
                             "	 </div>" & _
                             "	 " & _
                             "	 <div class='amt' style=' text-align:right'>" & _
                             "		<p><strong>"

                    Try
                        strout += HtmlEncode(TaxAmtDescTax(i))
                    Catch ex As Exception
                        strout += ""
                    End Try

                    strout += "</strong></p>" & _
                             "	 </div>" & _
                             "</div>"

                End If

            Next

            ' Net Total shows TotalAmount exactly as passed. It is not derived from the gross
            ' total or the tax rows.
            strout += "<div class='info' style='margin-bottom:30px;'>" & _
            "	<div class='sn' style='border-right-color:#fff'></div>" & _
            "	 <div class='desc' style='border-right-color:#fff'>" & _
            "		<p><strong>Net Total</strong></p>" & _
            "	 </div>" & _
            "	 " & _
            "	 <div class='qty'></div>" & _
            "	 " & _
            "	 <div class='rt'>" & _
            "		 " & _
            "	 </div>" & _
            "	 " & _
            "	 <div class='amt' style=' text-align:right'>" & _
            "		<p><strong>" & HtmlEncode(TotalAmount) & "</strong></p>" & _
            "	 </div>" & _
            "</div> </body></html>"


        Catch ex As Exception

            ' Any failure part-way through the HTML discards the partial page and returns "".
            strout = ""

        End Try

        Return strout

    End Function


    ''' <summary>
    ''' Posts a submitsale JSON request and returns the raw response body, or "FAILED" on an
    ''' exception. Before sending, XmlStrOut receives the JSON and the URL joined by "|", so the
    ''' caller gets them even when the call fails.
    ''' </summary>
    Public Function SaveIMEIinvoice(ByVal IMEINos As String, ByVal Url As String, ByVal InvoiceDate As String, ByVal PartyName As String, ByVal InvoiceNo As String, ByRef XmlStrOut As String) As String

        Dim strJson As String = ""
        ' Pipes become commas and doubled commas are collapsed twice. For example, "1|2||3"
        ' becomes "1,2,,3" and then "1,2,3". The other fields are inserted verbatim into the JSON.
        strJson = "{""reqtype"":""submitsale"",""imei"":""" & IMEINos.Replace("|", ",").Replace(",,", ",").Replace(",,", ",") & """,""invoicedate"":""" & InvoiceDate & """,""partyname"":""" & PartyName & """,""invoiceno"":""" & InvoiceNo & """}"
        XmlStrOut = strJson & "|" & Url

        Dim StrOuture = strJson
        Dim Response = ""
        Try
            Dim req = System.Net.WebRequest.Create(Url)
            req.Proxy = WebRequest.DefaultWebProxy

            req.Method = "POST"

            Dim strRes As String = StrOuture
            ' The UTF-8 byte count, not the string length, sets ContentLength so that multi-byte
            ' characters in names are sent in full.
            Dim bytes = System.Text.Encoding.UTF8.GetBytes(strJson)
            req.ContentType = "application/json"
            req.ContentLength = bytes.Length

            Dim Stream = req.GetRequestStream()
            Stream.Write(bytes, 0, bytes.Length)
            Stream.Close()


            Dim hwrequest = CType(req, HttpWebRequest)

            Dim hwresponse = GetRawResponse(hwrequest)

            Dim resp As HttpWebResponse = hwresponse

            ' The body is read regardless of status, and the reader, stream and response are each
            ' closed afterwards.
            Stream = resp.GetResponseStream()
            Dim sr = New StreamReader(Stream)
            Response = sr.ReadToEnd

            sr.Close()

            Stream.Close()
            resp.Close()

        Catch ex As Exception
            Response = "FAILED"
        End Try
        Return Response

    End Function


End Module
