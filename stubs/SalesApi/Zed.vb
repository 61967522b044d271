' Stand-in for the Zed sales service (the program's PnlZedSalesLogin.Tag / PnlVoucherTypeUpdate.Tag /
' JalroRias addresses), as ObjConMod.GetZedApiAccess, GetZedValidIMEI, GetZedSalePartyNameJson,
' ZedSalesPostSales, GetZedViewSales and GetZedViewSalesDateWise call it. Paths follow the base address:
'   POST <base>                      {"loginDetail":[{"loginid","password","clientKey"}]} -> authKey, userId, accountId
'   POST <base>validate?data=imei    {"verifyimeiList":[...]}  -> validIMEIList [{validIMEI[], skuCode, partyCode}]
'   POST <base>validate/?data=rds    {"RDSList":[code]}        -> RDSList [{rdscode, rdsname}]
'   POST <base>sale/<accountId>      {"saleItemList":[{skuCode, skuQty, imei[]}], saleCode, invoiceNumber, invoiceDate, saletype}
'   GET  <base>sale/<accountId>?invoice=N  or  ?fromdate=yyyyMMdd&todate=yyyyMMdd
' All but the login need the header authKey from the login.
Imports Newtonsoft.Json.Linq

Public Class Zed
    Private ReadOnly data As Store

    Public Sub New(ByVal store As Store)
        data = store
    End Sub

    Public Function Login(ByVal body As String) As Answer
        Dim detail As JToken = Nothing
        Dim request As JObject = Answer.ParseObject(body)
        If request IsNot Nothing Then detail = request.SelectToken("loginDetail[0]")
        If detail Is Nothing Then Return Answer.Text(400, "loginDetail is missing.")
        Dim user As SalesUser = data.users.FirstOrDefault(Function(u) String.Equals(u.loginid, CStr(detail("loginid")), StringComparison.OrdinalIgnoreCase) AndAlso u.password = CStr(detail("password")))
        If user Is Nothing Then Return Answer.Json(401, New JObject(New JProperty("message", "Invalid login id or password.")))
        user.authkey = Guid.NewGuid().ToString("N")
        data.Save()
        Return Answer.Json(200, New JObject(New JProperty("authKey", user.authkey), New JProperty("userId", user.userid), New JProperty("accountId", user.accountid)))
    End Function

    Public Function SignedIn(ByVal authKey As String) As SalesUser
        If String.IsNullOrEmpty(authKey) Then Return Nothing
        Return data.users.FirstOrDefault(Function(u) u.authkey <> "" AndAlso u.authkey = authKey)
    End Function

    ''' <summary>IMEI check or party-name lookup, told apart by the list in the body.</summary>
    Public Function Validate(ByVal body As String) As Answer
        Dim request As JObject = Answer.ParseObject(body)
        If request Is Nothing Then Return Answer.Text(400, "The body is not JSON.")
        If TypeOf request("RDSList") Is JArray Then
            Dim found As New JArray()
            For Each code As String In request("RDSList").Values(Of String)()
                Dim party As Party = data.FindParty(code)
                If party IsNot Nothing Then found.Add(New JObject(New JProperty("rdscode", party.code), New JProperty("rdsname", party.name)))
            Next
            Return Answer.Json(200, New JObject(New JProperty("RDSList", found)))
        End If
        If Not TypeOf request("verifyimeiList") Is JArray Then Return Answer.Text(400, "verifyimeiList or RDSList is missing.")
        Dim numbers As List(Of String) = request("verifyimeiList").Values(Of String)().Select(Function(n) Trim(n)).Where(Function(n) n <> "").Distinct().ToList()
        Dim known As List(Of Imei) = numbers.Select(Function(n) data.FindImei(n)).Where(Function(i) i IsNot Nothing).ToList()
        ' One entry per SKU and holder, as the program splits validIMEI into rows sharing skuCode and partyCode.
        Dim valid As New JArray(known.GroupBy(Function(i) i.skucode & vbTab & Holder(i)).Select(
            Function(g) New JObject(New JProperty("validIMEI", New JArray(g.Select(Function(i) i.imei))),
                                    New JProperty("skuCode", g.First().skucode), New JProperty("partyCode", Holder(g.First())))))
        Dim unknown As New JArray(numbers.Where(Function(n) data.FindImei(n) Is Nothing))
        Return Answer.Json(200, New JObject(New JProperty("validIMEIList", valid), New JProperty("invalidIMEIList", unknown)))
    End Function

    ''' <summary>
    ''' A sale moves each IMEI from the account's own party code to the sale code; a sale return moves it
    ''' back. Nothing changes unless every IMEI passes. Errors come back as plain text, status 400.
    ''' </summary>
    Public Function PostSale(ByVal user As SalesUser, ByVal body As String) As Answer
        Dim request As JObject = Answer.ParseObject(body)
        If request Is Nothing OrElse Not TypeOf request("saleItemList") Is JArray Then Return Answer.Text(400, "saleItemList is missing.")
        Dim saleType As String = CStr(request("saletype")).ToLowerInvariant()
        Dim saleCode As String = Trim(CStr(request("saleCode")))
        Dim invoice As String = Trim(CStr(request("invoiceNumber")))
        If saleType <> "sale" AndAlso saleType <> "salereturn" Then Return Answer.Text(400, "Unknown sale type " & saleType & ".")
        If data.FindParty(saleCode) Is Nothing Then Return Answer.Text(400, "Invalid sale code " & saleCode & ".")
        If invoice = "" Then Return Answer.Text(400, "Invoice number is missing.")
        If data.sales.Any(Function(s) s.accountid = user.accountid AndAlso s.saletype = saleType AndAlso s.invoicenumber = invoice) Then Return Answer.Text(400, "Invoice " & invoice & " is already posted.")

        Dim sale As New ZedSale With {.accountid = user.accountid, .saletype = saleType, .salecode = saleCode, .invoicenumber = invoice, .invoicedate = CStr(request("invoiceDate"))}
        Dim moved As New List(Of Imei)
        Dim from As String = If(saleType = "sale", user.partycode, saleCode)
        For Each item As JToken In request("saleItemList")
            Dim line As New SaleItem With {.skucode = Trim(CStr(item("skuCode")))}
            line.imei = If(TypeOf item("imei") Is JArray, item("imei").Values(Of String)().Select(Function(n) Trim(n)).Where(Function(n) n <> "").ToList(), New List(Of String))
            If line.imei.Count = 0 OrElse Val(CStr(item("skuQty"))) <> line.imei.Count Then Return Answer.Text(400, "skuQty of " & line.skucode & " does not match its IMEIs.")
            For Each number As String In line.imei
                Dim handset As Imei = data.FindImei(number)
                If handset Is Nothing Then Return Answer.Text(400, "IMEI " & number & " is not in Zed Sales.")
                If Not String.Equals(handset.skucode, line.skucode, StringComparison.OrdinalIgnoreCase) Then Return Answer.Text(400, "IMEI " & number & " is not of SKU " & line.skucode & ".")
                If handset.sold OrElse Not String.Equals(handset.partycode, from, StringComparison.OrdinalIgnoreCase) OrElse moved.Contains(handset) Then Return Answer.Text(400, "IMEI " & number & " is not in stock of " & from & ".")
                moved.Add(handset)
            Next
            sale.items.Add(line)
        Next
        For Each handset As Imei In moved
            handset.partycode = If(saleType = "sale", saleCode, user.partycode)
        Next
        data.sales.Add(sale)
        data.Save()
        Return Answer.Json(200, New JObject(New JProperty("message", "Saved"), New JProperty("invoiceNumber", invoice), New JProperty("imeiCount", moved.Count)))
    End Function

    ''' <summary>The account's sales by invoice number (saleItemList) or by date range (invoiceList).</summary>
    Public Function ViewSales(ByVal user As SalesUser, ByVal invoice As String, ByVal fromDate As String, ByVal toDate As String) As Answer
        Dim mine = data.sales.Where(Function(s) s.accountid = user.accountid)
        If invoice IsNot Nothing Then
            ' A numeric invoice number was posted as "number\date"; the user types only the number.
            Dim found = mine.Where(Function(s) s.invoicenumber = invoice OrElse s.invoicenumber.StartsWith(invoice & "\"))
            ' skuCode and skuQty as one-element arrays: the program counts skuCode's elements.
            Dim list As New JArray(found.SelectMany(Function(s) s.items).Select(
                Function(i) New JObject(New JProperty("skuCode", New JArray(i.skucode)), New JProperty("skuQty", New JArray(i.imei.Count.ToString())),
                                        New JProperty("imei", New JArray(i.imei)))))
            Return Answer.Json(200, New JObject(New JProperty("saleItemList", list)))
        End If
        Dim inRange = mine.Where(Function(s) String.CompareOrdinal(s.invoicedate, If(fromDate, "")) >= 0 AndAlso String.CompareOrdinal(s.invoicedate, If(toDate, "99999999")) <= 0)
        Dim invoices As New JArray(inRange.Select(
            Function(s) New JObject(New JProperty("invoiceDate", s.invoicedate), New JProperty("saleToCode", s.salecode),
                                    New JProperty("invoiceNumber", s.invoicenumber), New JProperty("saletype", s.saletype),
                                    New JProperty("salesItemList", New JArray(s.items.Select(
                                        Function(i) New JObject(New JProperty("skuCode", i.skucode), New JProperty("skuQty", i.imei.Count.ToString()),
                                                                New JProperty("imei", New JArray(i.imei)))))))))
        Return Answer.Json(200, New JObject(New JProperty("invoiceList", invoices)))
    End Function

    ''' <summary>Who holds the IMEI now: a party code, or "sold out" once sold to a customer.</summary>
    Private Shared Function Holder(ByVal handset As Imei) As String
        Return If(handset.sold, "sold out", handset.partycode)
    End Function
End Class
