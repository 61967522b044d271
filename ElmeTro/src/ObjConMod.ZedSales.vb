' Talks to a remote sales service over HTTP, keeps a local SQLite name-mapping table, and loads
' DataTables into list views and FlexCell grids. The web functions build JSON or form bodies by
' string concatenation and send them with an authKey header. Most of them read the reply through
' GetRawResponse, so a reply with an error status still gives back its body instead of an
' exception. Most return the reply text, or the literal "FAILED" when anything throws;
' ZedSalesPostSales instead returns a Boolean and passes text back through ByRef parameters.
' RemoveDuplicateValues is shared by the IMEI validation and sale-posting paths to drop repeats
' and count non-empty items, and the mapping functions run on the shared SqlConn, which must be
' open before they are called.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports FlexCell
Imports System.Data.SQLite

Partial Module ObjConMod

    ''' <summary>
    ''' Posts a boxinfo request for one box number to Url and returns the raw reply text, or
    ''' "FAILED" if any step throws.
    ''' </summary>
    Public Function GetBoxIMEI(BoxNo As String, Url As String) As String

        Dim poststring As String = "{""reqtype"":""boxinfo"",""boxno"":""" & BoxNo & """}"
        Dim postdata As String = poststring
        Dim ReceiveStr As String = ""
        Try
            Dim request As WebRequest
            request = WebRequest.Create(Url)
            'Set the method to POST
            request.Proxy = WebRequest.DefaultWebProxy
            request.Method = "POST"
            Dim MyRec As String = postdata
            'Obtain the bytes from the message content
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(poststring)
            'SET THE CONTENT TYPE PROPERTY
            request.ContentType = "application/x-www-form-urlencoded"
            'SET THE CONTENT LENGTH PROPERTY
            request.ContentLength = bytes.Length
            ' The body must be written and the request stream closed before the response is
            ' requested, and the bytes written must match the ContentLength set above.
            Dim requestStream As Stream = request.GetRequestStream
            requestStream.Write(bytes, 0, bytes.Length)
            requestStream.Close()
            ' A reply with an error status still comes back here with its body, so that body is
            ' returned rather than "FAILED". With no reply at all, GetRawResponse gives Nothing,
            ' the next line throws, and the Catch turns it into "FAILED".
            Dim rawreponse As System.Net.HttpWebResponse = GetRawResponse(request)
            requestStream = rawreponse.GetResponseStream()
            Dim streamRead As New StreamReader(requestStream)
            ReceiveStr = streamRead.ReadToEnd()
            streamRead.Close()
            requestStream.Close()
            rawreponse.Close()
        Catch ex As Exception
            ReceiveStr = "FAILED"
        End Try
        Return ReceiveStr


    End Function

    ''' <summary>
    ''' Asks the validate endpoint which IMEIs in a comma-separated list are valid and returns the
    ''' reply text, or "FAILED" on any exception.
    ''' </summary>
    Public Function GetZedValidIMEI(ByVal AuthKey As String, ByVal AccountID As String, ByVal Imeinos As String, ByVal BaseUrl As String) As String
        ' BaseUrl is concatenated directly, so it is expected to end with a path separator.
        Dim GetUrl As String = BaseUrl & "validate" & "?" & "data=imei"
        Dim result As String
        Dim JSONParam As String


        Dim itemCount As Integer = 0
        Dim DuplicateValues As String = ""
        ' Example: "111,222,111," splits into 111, 222, 111 and an empty item; Distinct keeps 111,
        ' 222 and the empty item, so Imeinos becomes "111,222," and itemCount becomes 2.
        Imeinos = RemoveDuplicateValues(Imeinos, ",", itemCount, DuplicateValues)

        ' Turns each comma into "," so the list becomes a JSON string array; for the example the
        ' text is {"verifyimeiList":["111","222",""]}.
        Dim ImeiList As String = "{""verifyimeiList"":[""" & Imeinos.Replace(",", """,""") & """]}"

        ' Strips the empty string element left by a trailing comma, giving
        ' {"verifyimeiList":["111","222"]} for the example.
        JSONParam = ImeiList.Replace(",""""", "")

        Dim postdata As String = JSONParam

        result = ""
        Try
            Dim proxyObject As New System.Net.WebProxy(GetUrl, True)
            Dim request As WebRequest
            request = WebRequest.Create(GetUrl)
            request.Method = "POST"
            Dim MyRec As String = postdata
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(postdata)
            request.ContentType = "application/json"
            request.Headers.Add("authKey", AuthKey)
            request.ContentLength = bytes.Length
            Dim requestStream As Stream = request.GetRequestStream
            requestStream.Write(bytes, 0, bytes.Length)
            requestStream.Close()
            Dim rawreponse As System.Net.HttpWebResponse = GetRawResponse(request)
            requestStream = rawreponse.GetResponseStream()
            Dim streamRead As New StreamReader(requestStream)
            result = streamRead.ReadToEnd()
            streamRead.Close()
            requestStream.Close()
            rawreponse.Close()
        Catch ex As Exception
            result = "FAILED"
        End Try
        Return result
    End Function

    ''' <summary>
    ''' SkuCode and Imeinos are parallel pipe-separated lists: group i of Imeinos is the
    ''' comma-separated IMEIs for SKU i, so Imeinos needs at least as many groups as SkuCode.
    ''' Otherwise the index throws, and the Catch returns False with the message in StrOut. The
    ''' posted skuQty is the count of distinct non-empty IMEIs, not the SkyQty value. For example,
    ''' "A|B" with "1,2,2|3" posts A with qty 2 and IMEIs 1, 2, and B with qty 1 and IMEI 3.
    ''' </summary>
    Public Function ZedSalesPostSales(ByVal AuthKey As String, ByVal AccountID As String, ByVal Imeinos As String, ByVal SkuCode As String, ByVal SkyQty As String, _
                                                                 ByVal SaleToCode As String, ByVal InvoiceNo As String, ByVal InvoiceDate As String, _
                                                                 ByVal SaleType As String, ByRef StrOut As String, ByVal BaseUrl As String, ByRef XmlStrOut As String) As Boolean
        Dim resp As HttpWebResponse
        Dim opStatus As Boolean = False
        Dim PostUrl As String = BaseUrl & "sale" & "/" & AccountID
        Dim jsondata As String = ""
        Dim SkuCodeArray As String() = SkuCode.Split("|")
        Dim SkyQtyArray As String() = SkyQty.Split("|")
        Dim Imei As String() = Imeinos.Split("|")
        Dim TempImeiArray() As String
        Dim SaleItemList As String = ""
        SaleItemList = String.Concat(SaleItemList, "{""saleItemList"": [ ")
        Dim i = 0
        Dim j = 0


        For i = 0 To SkuCodeArray.Length - 1
            'Remove duplicate Imei code
            Dim length As Integer = 0

            ' length receives the number of distinct non-empty IMEIs in this group, and that
            ' number is what goes out as skuQty.
            Imei(i) = RemoveDuplicateValues(Imei(i), ",", length)
            SaleItemList = String.Concat(SaleItemList, "{""skuCode"": """, SkuCodeArray(i), """,""skuQty"": """, length, """,""imei"": [")

            TempImeiArray = Imei(i).Split(",")
            For j = 0 To TempImeiArray.Length - 1
                ' Stops at the first empty entry, so only the IMEIs before it are added to this
                ' SKU's array.
                If Replace(TempImeiArray(j), ",", "") = "" Then Exit For
                SaleItemList = String.Concat(SaleItemList, """", Replace(TempImeiArray(j), ",", "", , , CompareMethod.Binary), """,")
            Next j
            ' Drops the comma after the last IMEI so the array closes cleanly. When no IMEI was
            ' added, the text ends with "[", and the array stays empty.
            If SaleItemList.EndsWith(",") Then SaleItemList = SaleItemList.Remove(SaleItemList.Length - 1, 1)
            SaleItemList = String.Concat(SaleItemList, "]", "}")
            ' Separates SKU objects with commas, with none after the last one.
            If i < SkuCodeArray.Length - 1 Then
                SaleItemList = String.Concat(SaleItemList, ",")
            End If
        Next
        ' A numeric InvoiceNo is sent as InvoiceNo, a JSON-escaped backslash, then InvoiceDate.
        ' For example, "123" with date "D" is written as 123\\D, which JSON reads as 123\D. A
        ' non-numeric InvoiceNo is sent unchanged, and saletype is lowercased.
        SaleItemList = String.Concat(SaleItemList, "", "], ", """saleCode"": """, SaleToCode, """,""invoiceNumber"": """, IIf(IsNumeric(InvoiceNo), String.Concat(InvoiceNo, "\\", InvoiceDate), InvoiceNo), """,""invoiceDate"": """, InvoiceDate, """,""saletype"": """, SaleType.ToLower(), """}")

        ' Hands the built body back to the caller before posting, so it is available even when the
        ' post fails.
        XmlStrOut = SaleItemList

        Dim postdata As String = SaleItemList
        Try
            Dim cookieJar As New System.Net.CookieContainer()
            Dim request As System.Net.HttpWebRequest = WebRequest.Create(PostUrl)
            request.CookieContainer = cookieJar

            request.Accept = "*/*"
            request.AllowAutoRedirect = True

            request.UserAgent = "http_requester/0.1"
            ' Waits at most 60 seconds. No keep-alive and no Expect: 100-continue means the body
            ' goes out with the headers in one exchange, without waiting for a continue reply.
            request.Timeout = 60000
            request.Method = "POST"
            request.KeepAlive = False
            request.ServicePoint.Expect100Continue = False

            request.ContentType = "application/json"
            request.Headers.Add("authKey", AuthKey)

            ' ASCII encoding turns any non-ASCII character in the body into "?".
            Dim encoding As New ASCIIEncoding()
            Dim postByteArray() As Byte = encoding.GetBytes(postdata)
            request.ContentLength = postByteArray.Length

            Dim requestStream As System.IO.Stream = request.GetRequestStream()
            requestStream.Write(postByteArray, 0, postByteArray.Length)
            requestStream.Close()

            ' If there is no reply at all, resp is Nothing and the status check throws, which the
            ' Catch reports as False.
            resp = GetRawResponse(request)
            Dim sr As StreamReader
            ' Only HTTP 200 counts as success; for other statuses the body is still read so the
            ' server's message reaches the caller.
            If resp.StatusCode = HttpStatusCode.OK Then
                sr = New StreamReader(resp.GetResponseStream())
                opStatus = True
            Else
                If resp.StatusCode = HttpStatusCode.NotFound Then
                    StrOut = resp.StatusDescription
                End If
                sr = New StreamReader(resp.GetResponseStream())
            End If

            ' StrOut holds the reply body for every status, and this assignment replaces any
            ' status description set above.
            StrOut = sr.ReadToEnd()
            resp.Close()
        Catch ex As Exception

            opStatus = False
            ' Includes the inner exception's full text when there is one, since the outer message
            ' alone often lacks the network cause.
            If ex.InnerException IsNot Nothing Then
                StrOut = String.Concat(ex.Message, ex.InnerException.ToString())
            Else
                StrOut = ex.Message
            End If
        End Try
        Return opStatus
    End Function

    ''' <summary>
    ''' Splits on Seprater, keeps the first occurrence of each value in its original order, and
    ''' rejoins with Seprater. itemCount becomes the number of distinct non-empty values. An empty
    ''' input gives back an empty string with itemCount 0.
    ''' </summary>
    Public Function RemoveDuplicateValues(ByVal StrArray As String, ByVal Seprater As String, Optional ByRef itemCount As Integer = 0, Optional ByRef DuplicateValues As String = "") As String
        RemoveDuplicateValues = ""
        Try
            Dim StrNewArrayList As New List(Of String)
            Dim StrArrayval() As String = StrArray.Split(Seprater)
            For i As Integer = 0 To StrArrayval.Length - 1
                StrNewArrayList.Add(StrArrayval(i))
            Next i
            Dim StrUniqueArrayList As List(Of String) = StrNewArrayList.Distinct().ToList()
            itemCount = 0
            For Each str As String In StrUniqueArrayList
                ' Any non-empty string compares greater than "", so only empty items go uncounted
                ' while still being kept in the output.
                If str > "" Then itemCount = itemCount + 1
                RemoveDuplicateValues = RemoveDuplicateValues & str & Seprater
            Next
            ' Removes the separator appended after the last value; because Split always yields at
            ' least one item, the string is never empty here.
            RemoveDuplicateValues = RemoveDuplicateValues.Remove(RemoveDuplicateValues.Length - 1, 1)
        Catch ex As Exception
            ' On any failure, such as a Nothing input, the input is returned unchanged.
            RemoveDuplicateValues = StrArray
        End Try
    End Function

    ''' <summary>
    ''' Posts a single party code, wrapped as a one-element RDSList array, to the rds validation
    ''' endpoint. Returns the reply text, or "FAILED" on any exception.
    ''' </summary>
    Public Function GetZedSalePartyNameJson(ByVal AuthKey As String, ByVal AccountID As String, ByVal PartyCode As String, ByVal BaseUrl As String) As String
        Dim GetUrl As String = BaseUrl & "validate/?data=rds"

        Dim result As String
        Dim JSONParam As String
        Dim partyList As String = "{""RDSList"":[""" & PartyCode & """]}"
        JSONParam = partyList

        Dim postdata As String = JSONParam

        result = ""
        Try
            Dim proxyObject As New System.Net.WebProxy(GetUrl, True)
            Dim request As WebRequest
            request = WebRequest.Create(GetUrl)
            request.Method = "POST"
            Dim MyRec As String = postdata
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(partyList)
            request.ContentType = "application/json"
            request.Headers.Add("authKey", AuthKey)
            request.ContentLength = bytes.Length
            Dim requestStream As Stream = request.GetRequestStream
            requestStream.Write(bytes, 0, bytes.Length)
            requestStream.Close()
            Dim rawreponse As System.Net.HttpWebResponse = GetRawResponse(request)
            requestStream = rawreponse.GetResponseStream()
            Dim streamRead As New StreamReader(requestStream)
            result = streamRead.ReadToEnd()
            streamRead.Close()
            requestStream.Close()
            rawreponse.Close()
        Catch ex As Exception
            result = "FAILED"
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Rebuilds the ListView's columns from the table's column names. The first column becomes each
    ''' item's text and the rest become subitems, and Details view is set so the columns show. Any
    ''' exception is swallowed and can leave the view partly filled.
    ''' </summary>
    Public Sub FillListView(ByRef dt As DataTable, ByRef Lv As ListView)
        Try
            Lv.Items.Clear()
            Lv.Columns.Clear()
            Dim iRow, iCol As Integer
            For iCol = 0 To dt.Columns.Count - 1
                Lv.Columns.Add(dt.Columns(iCol).ColumnName)
            Next
            For iRow = 0 To dt.Rows.Count - 1
                Dim lvItem As New ListViewItem
                lvItem.Text = dt.Rows.Item(iRow).Item(0).ToString
                For iCol = 1 To dt.Columns.Count - 1
                    lvItem.SubItems.Add(dt.Rows.Item(iRow).Item(iCol).ToString())
                Next
                Lv.Items.Add(lvItem)
            Next
            Lv.View = View.Details
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Row 0 and column 0 of the grid serve as headers: row 0 holds the column names, and column 0
    ''' holds a 1-based row number. For example, a table of 3 rows and 2 columns gives a 4 by 3
    ''' grid, with data in rows 1 to 3 and columns 1 to 2. Exceptions are swallowed.
    ''' </summary>
    Public Sub FillGrid(ByRef dt As DataTable, ByRef Gv As Grid)
        Try
            With Gv
                ' Deletes row 1 once for each existing data row, leaving only header row 0 before
                ' resizing.
                For delIndex As Integer = 1 To .Rows - 1
                    .Row(1).Delete()
                Next
                .Rows = (dt.Rows.Count + 1)
                .Cols = (dt.Columns.Count + 1)
                For widthCol As Integer = 1 To .Cols - 1
                    ' Every data column gets a width of one tenth of the grid's width.
                    .Column(widthCol).Width = Val(Gv.Width * 10 / 100)
                Next
                Dim iRow, iCol As Integer
                Dim i As Integer = 0
                .Cell(0, 0).Text = ""
                For iCol = 1 To .Cols - 1
                    .Cell(i, iCol).Text = dt.Columns(iCol - 1).ColumnName
                Next
                For iRow = 0 To dt.Rows.Count - 1
                    i = i + 1
                    .Cell(iRow + 1, 0).Text = i
                    For iCol = 0 To dt.Columns.Count - 1
                        .Cell(iRow + 1, iCol + 1).Text = dt.Rows.Item(iRow).Item(iCol).ToString()
                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fetches the sale for one invoice with a GET request. WebClient throws on an error status, so
    ''' the server's error body is not returned here, and the result is "FAILED" instead.
    ''' </summary>
    Public Function GetZedViewSales(ByVal AuthKey As String, ByVal AccountID As String, ByVal InvoiceNo As String, ByVal BaseUrl As String) As String
        Dim GetUrl As String = String.Concat(BaseUrl, "sale/", AccountID, "?invoice=", InvoiceNo)
        Dim result As String = ""
        Try
            Dim objWebClient As New WebClient()
            objWebClient.Headers.Add("authKey", AuthKey)
            result = objWebClient.DownloadString(GetUrl)
        Catch ex As Exception
            result = "FAILED"
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Rebuilds Dt as a per-SKU tally of the list items whose background is LightGreen, taking the
    ''' SKU from subitem 6. The IMEI column holds the count, and NAME holds "SKU -&gt; count". For
    ''' example, green rows with SKUs A, B and A give A with 2 ("A -&gt; 2") and B with 1.
    ''' </summary>
    Public Sub GetFinalSkuCodeWiseQty(ByRef Dt As DataTable, ByRef Lv As ListView)
        Dim dr As DataRow
        Dim j As Integer = 0

        Dim i As Integer = 0
        Try
            If Not Dt Is Nothing Then
                Dt.Rows.Clear()
                Dt.Columns.Clear()
                Dt.Columns.Add("SkuCode")
                Dt.Columns.Add("IMEI")
                Dt.Columns.Add("NAME")
            End If
            With Lv
                For i = 0 To .Items.Count - 1
                    ' Compares colour names, so only a colour set as the named LightGreen matches;
                    ' the same shade built from ARGB values has a different name.
                    If .Items.Item(i).BackColor.Name = Color.LightGreen.Name Then
                        ' Doubles single quotes so the SKU text can sit inside the quoted
                        ' DataTable filter expression.
                        Dim drr2 As DataRow() = Dt.[Select]("SkuCode='" & .Items(i).SubItems(6).Text.Replace("'", "''") & "'")
                        If drr2.Length > 0 Then
                            j = 0
                            ' Uses the index of the first matching row only; as rows are only
                            ' added when no match exists, there is one row per SKU.
                            For Each dr In drr2
                                j = Dt.Rows.IndexOf(dr)
                                Exit For
                            Next
                            Dt.Rows(j)("IMEI") = Val(Dt.Rows(j)("IMEI").ToString()) + 1
                            Dt.Rows(j)("NAME") = .Items(i).SubItems(6).Text & " -> " & Dt.Rows(j)("IMEI")
                        Else
                            dr = Dt.NewRow()
                            dr("SkuCode") = .Items(i).SubItems(6).Text
                            dr("IMEI") = 1
                            dr("NAME") = .Items(i).SubItems(6).Text & " -> " & 1
                            Dt.Rows.Add(dr)
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fetches the sales between two dates, URL-encoding both so separators in the dates survive
    ''' the query string. Returns "FAILED" on any exception, including an error status.
    ''' </summary>
    Public Function GetZedViewSalesDateWise(ByVal AuthKey As String, ByVal AccountID As String, ByVal FromDate As String, ByVal ToDate As String, ByVal BaseUrl As String) As String
        Dim GetUrl As String = String.Concat(BaseUrl, "sale/", AccountID, "?fromdate=", UrlEncode(FromDate), "&todate=", UrlEncode(ToDate))
        Dim result As String = ""
        Try
            Dim objWebClient As New WebClient()
            objWebClient.Headers.Add("authKey", AuthKey)
            result = objWebClient.DownloadString(GetUrl)

        Catch ex As Exception
            result = "FAILED"
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Sends postdata to Url through WRequest. For GET, postdata becomes the query string and no
    ''' body is sent.
    ''' </summary>
    Public Function PostWebData(postdata As String, Url As String, Optional MethodName As String = "POST") As String
        Dim ReceiveStr As String = ""
        ' Strips a surrounding pair of quotes by dropping the first and last character, so "a=1"
        ' in quotes becomes a=1. This runs outside the Try, so its exceptions reach the caller.
        If postdata.StartsWith("""") Then
            postdata = postdata.Substring(1, postdata.Length - 2)
        End If
        Try
            If MethodName = "GET" Then
                Url = Url & "?" & postdata
                postdata = ""
            End If
            ReceiveStr = WRequest(Url, MethodName, postdata)
        Catch ex As Exception
            ReceiveStr = "FAILED"
        End Try
        Return ReceiveStr
    End Function

    ''' <summary>
    ''' Has three outcomes: the body on HTTP 200, an empty string for any other status, and "FAILED"
    ''' when an exception occurs, including when there is no reply.
    ''' </summary>
    Public Function WRequest(URL As String, method As String, POSTdata As String) As String
        Dim ReceiveStr As String = ""
        Try
            Dim cookieJar As New System.Net.CookieContainer()
            Dim request As System.Net.HttpWebRequest = WebRequest.Create(URL)
            request.CookieContainer = cookieJar

            request.Accept = "*/*"
            request.AllowAutoRedirect = True

            request.UserAgent = "http_requester/0.1"
            request.Timeout = 60000
            request.Method = method

            ' Only POST sends a body, as ASCII form data; other methods send headers only.
            If request.Method = "POST" Then
                request.KeepAlive = False
                request.ContentType = "application/x-www-form-urlencoded"
                request.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.1; ru; rv:1.9.2.3) Gecko/20100401 Firefox/4.0 (.NET CLR 3.5.30729)"

                Dim encoding As New ASCIIEncoding()
                Dim postByteArray() As Byte = encoding.GetBytes(POSTdata)
                request.ContentLength = postByteArray.Length
                Dim requestStream As System.IO.Stream = request.GetRequestStream()

                requestStream.Write(postByteArray, 0, postByteArray.Length)
                requestStream.Close()
            End If
            Dim response As HttpWebResponse = GetRawResponse(request)

            If response.StatusCode = HttpStatusCode.OK Then
                Dim sr As New StreamReader(response.GetResponseStream())
                ReceiveStr = sr.ReadToEnd()
            End If

            response.Close()

        Catch ex As Exception
            ReceiveStr = "FAILED"
        End Try
        Return ReceiveStr
    End Function

    ''' <summary>
    ''' Returns the server's reply even when it carries an error status, because the WebException
    ''' holds it. When no reply exists, such as on a timeout or a failed connection, it returns
    ''' Nothing, and callers then throw inside their own Try blocks. Exceptions other than
    ''' WebException propagate.
    ''' </summary>
    Private Function GetRawResponse(ByRef request As HttpWebRequest) As HttpWebResponse
        Dim rawResp As HttpWebResponse = Nothing
        Try
            rawResp = request.GetResponse()
        Catch ex As WebException
            rawResp = ex.Response
        End Try
        Return rawResp
    End Function

    ''' <summary>
    ''' Returns MapFinalName from the first active row matching all three keys, or "" when none
    ''' matches or any step throws, including a null MapFinalName.
    ''' </summary>
    Public Function GetMappedItems(ByVal OrgMapName As String, ByVal ElmeTroID As String, ByVal MapType As String) As String
        Dim MappedName As String = ""
        Try
            Dim StrQuery As String = "SELECT MapFinalName FROM MapMaster WHERE OrgMapName=@OrgMapName AND ElmeTroID=@ElmeTroID and MapType=@MapType and ActiveStatus='Y'"
            Dim SqlCmd As SQLiteCommand
            Dim sqlRdr As SQLiteDataReader
            SqlCmd = New SQLiteCommand(StrQuery, SqlConn)
            SqlCmd.Parameters.AddWithValue("@OrgMapName", OrgMapName)
            SqlCmd.Parameters.AddWithValue("@ElmeTroID", ElmeTroID)
            SqlCmd.Parameters.AddWithValue("@MapType", MapType)
            sqlRdr = SqlCmd.ExecuteReader()
            Try
                If sqlRdr.Read() = True Then
                    MappedName = sqlRdr("MapFinalName")
                End If
            Finally
                sqlRdr.Close()
                SqlCmd.Dispose()
            End Try
        Catch ex As Exception
            MappedName = ""
        End Try
        Return MappedName
    End Function

    ''' <summary>
    ''' Inserts an active mapping when no active row matches the three keys, and otherwise updates
    ''' MapFinalName on the matching active rows. Returns True only when exactly one row was
    ''' affected, so an update that touches several matching rows returns False even though they
    ''' changed.
    ''' </summary>
    Public Function SetMappedItems(ByVal OrgMapName As String, ByVal MapFinalName As String, ByVal ElmeTroID As String, ByVal MapType As String) As Boolean
        SetMappedItems = False
        Try
            Dim StrQuery As String = "SELECT MapFinalName FROM MapMaster WHERE OrgMapName=@OrgMapName AND ElmeTroID=@ElmeTroID and MapType=@MapType and ActiveStatus='Y'"
            Dim SqlCmd As SQLiteCommand
            Dim sqlRdr As SQLiteDataReader
            SqlCmd = New SQLiteCommand(StrQuery, SqlConn)
            SqlCmd.Parameters.AddWithValue("@OrgMapName", OrgMapName)
            SqlCmd.Parameters.AddWithValue("@ElmeTroID", ElmeTroID)
            SqlCmd.Parameters.AddWithValue("@MapType", MapType)
            sqlRdr = SqlCmd.ExecuteReader()
            ' The reader and the command are closed in both branches before the insert or update
            ' runs on the same connection.
            If sqlRdr.Read() = False Then
                sqlRdr.Close()
                SqlCmd.Dispose()
                StrQuery = "Insert Into MapMaster(ElmeTroID,MapType,OrgMapName,MapFinalName,ActiveStatus) Values(@ElmeTroID,@MapType,@OrgMapName,@MapFinalName,'Y')"
                SqlCmd = New SQLiteCommand(StrQuery, SqlConn)
                SqlCmd.Parameters.AddWithValue("@ElmeTroID", ElmeTroID)
                SqlCmd.Parameters.AddWithValue("@MapType", MapType)
                SqlCmd.Parameters.AddWithValue("@OrgMapName", OrgMapName)
                SqlCmd.Parameters.AddWithValue("@MapFinalName", MapFinalName)
                If SqlCmd.ExecuteNonQuery() = 1 Then
                    SetMappedItems = True
                Else
                    SetMappedItems = False
                End If
                SqlCmd.Dispose()
            Else
                sqlRdr.Close()
                SqlCmd.Dispose()
                StrQuery = "Update MapMaster Set MapFinalName=@MapFinalName WHERE OrgMapName=@OrgMapName AND ElmeTroID=@ElmeTroID and MapType=@MapType and ActiveStatus='Y'"
                SqlCmd = New SQLiteCommand(StrQuery, SqlConn)
                SqlCmd.Parameters.AddWithValue("@MapFinalName", MapFinalName)
                SqlCmd.Parameters.AddWithValue("@OrgMapName", OrgMapName)
                SqlCmd.Parameters.AddWithValue("@ElmeTroID", ElmeTroID)
                SqlCmd.Parameters.AddWithValue("@MapType", MapType)
                If SqlCmd.ExecuteNonQuery() = 1 Then
                    SetMappedItems = True
                Else
                    SetMappedItems = False
                End If
                SqlCmd.Dispose()
            End If
        Catch ex As Exception
            SetMappedItems = False
        End Try
    End Function

    ''' <summary>The IMEIs of one validIMEIList entry: its validIMEI array text without brackets and quotes, split on commas, each trimmed.</summary>
    Friend Function ValidImeis(ByVal entry As Newtonsoft.Json.Linq.JToken) As String()
        ' JToken.ToString writes indented JSON, so the trim removes the line breaks and spaces
        ' left around each value. For example, ["1","2"] gives "1" and "2". An empty array gives
        ' one empty string, and a missing validIMEI token makes SelectToken return Nothing and the
        ' call throw.
        Return Array.ConvertAll(entry.SelectToken("validIMEI").ToString.Replace("[", "").Replace("]", "").Replace("""", "").Split(","c), Function(x) x.Trim)
    End Function

End Module
