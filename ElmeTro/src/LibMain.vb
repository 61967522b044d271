' Holds helper routines for a client that checks input text, reads address lists and company
' lists, and identifies the local machine. The country, state, city and name lookups each build a
' JSON request, encrypt it with ObjConMod, post it through objMaster.SendRequest, decrypt the
' reply, and continue only when its "response" field reads OK. These lookups write jsonString,
' result_post and readingJson, which are declared outside the methods, so each call overwrites the
' previous call's request and reply. Company lists come from ObjConMod.PullData, or in
' fillcompanyBusy from folders on disk or from a COM object chosen by version.
Imports agsXMPP.protocol.iq.time
Imports System.Security.Cryptography
Imports System.Net
Imports System.Web
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Public Class LibMain
    ''' <summary>
    ''' Returns True when the whole text matches this pattern: word characters joined by single - +
    ''' . or ' marks, then an @, then dotted or hyphenated word groups that end in a dot and a word.
    ''' So "a.b@c-d.org" passes and "a@b" fails.
    ''' </summary>
    Function emailaddresscheck(ByVal emailaddress As String) As Boolean
        Dim pattern As String = "^\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*$"
        Dim matchResult As Match = Regex.Match(emailaddress, pattern)
        If matchResult.Success Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Prepares text for a SQL literal: single quotes are doubled, tabs become spaces, doubled
    ''' backslashes collapse to one, and line breaks become the two characters \n with a space on
    ''' each side. For example, O'Neil&lt;tab&gt;x gives O''Neil x.
    ''' </summary>
    Public Function ClearInject(ByVal Str As String) As String
        Dim Result As String
        Result = Replace(Replace(Str, "'", "''"), vbTab, " ")
        Result = Replace(Result, "\\", "\")
        ' In VB a Nothing string equals "", so Nothing input skips this call instead of raising an
        ' error.
        If Result <> "" Then
            Result = Result.Replace(Environment.NewLine, " \n ")
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Any error from PullData is swallowed, so callers get an empty or partly filled table rather
    ''' than an exception.
    ''' </summary>
    Public Function fillcompany(ServerIP As String, Port As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim DsErr As String = ""
            ObjConMod.PullData("", "company", ServerIP, "$Name", "", dt, DsErr, "", "", Port, "")
        Catch ex As Exception

        End Try
        Return dt
    End Function

    ''' <summary>
    ''' The table always starts with a "0" placeholder row, and if the reply is not OK, that row is
    ''' all the caller gets.
    ''' </summary>
    Public Function fillCountry(ByVal userEmail As String, ByVal Password As String) As DataTable
        Dim dsCountry As New DataTable
        dsCountry.Columns.Add("CountryCode")
        dsCountry.Columns.Add("CountryName")
        Dim dr As DataRow = dsCountry.NewRow()
        dr("CountryCode") = "0"
        dr("CountryName") = "-- Select Country --"
        dsCountry.Rows.Add(dr)

        ' JsonText quotes and escapes each value, so credentials that contain quotes or
        ' backslashes still give valid JSON.
        jsonString = "{""reqtype"":""country"",""userid"":" & JsonText(userEmail) & ",""passwd"":" & JsonText(Password) & "}"
        result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"))
        readingJson = JObject.Parse(ObjConMod.DecryptWithKey(result_post, "YOUR_ENCRYPTION_KEY"))
        ' Quotes are stripped before the comparison, so both a JSON string and its plain text form
        ' match OK.
        If Replace(readingJson("response").ToString, """", "") = "OK" Then
            Dim items As List(Of JToken) = readingJson.Children().ToList

            ' Only the top-level property named countries is read, and each of its elements adds a
            ' row in reply order after the placeholder.
            For Each item As JProperty In items
                item.CreateReader()
                Select Case item.Name
                    Case "countries"
                        For Each country As JObject In item.Values
                            dr = dsCountry.NewRow()
                            dr("CountryCode") = Replace(country("countrycode").ToString, """", "")
                            dr("CountryName") = Replace(country("countryname").ToString, """", "")
                            dsCountry.Rows.Add(dr)
                        Next
                End Select
            Next
            Return dsCountry
        Else
            Return dsCountry
        End If
    End Function
    ''' <summary>
    ''' Uses the same request, check and row-building steps as fillCountry, but sends statelist with
    ''' the chosen country code and reads the states array.
    ''' </summary>
    Public Function fillState(ByVal userEmail As String, ByVal Password As String, ByVal CountryCode As String) As DataTable
        Dim dsState As New DataTable
        dsState.Columns.Add("StateCode")
        dsState.Columns.Add("StateName")
        Dim dr As DataRow = dsState.NewRow()
        dr("StateCode") = "0"
        dr("StateName") = "-- Select State --"
        dsState.Rows.Add(dr)

        jsonString = "{""reqtype"":""statelist"",""userid"":" & JsonText(userEmail) & ",""passwd"":" & JsonText(Password) & ",""countrycode"":" & JsonText(CountryCode) & "}"
        result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"))
        readingJson = JObject.Parse(ObjConMod.DecryptWithKey(result_post, "YOUR_ENCRYPTION_KEY"))
        If Replace(readingJson("response").ToString, """", "") = "OK" Then
            Dim items As List(Of JToken) = readingJson.Children().ToList

            For Each item As JProperty In items
                item.CreateReader()
                Select Case item.Name
                    Case "states"
                        For Each state As JObject In item.Values
                            dr = dsState.NewRow()
                            dr("StateCode") = Replace(state("statecode").ToString, """", "")
                            dr("StateName") = Replace(state("statename").ToString, """", "")
                            dsState.Rows.Add(dr)
                        Next
                End Select
            Next
            Return dsState
        Else
            Return dsState
        End If
    End Function
    ''' <summary>
    ''' Follows the same pattern with citylist, filtered by state code, and reads the cities array
    ''' into CityCode and CityName rows behind a "0" placeholder.
    ''' </summary>
    Public Function fillCity(ByVal userEmail As String, ByVal Password As String, ByVal StateCode As String) As DataTable
        Dim dsCity As New DataTable
        dsCity.Columns.Add("CityCode")
        dsCity.Columns.Add("CityName")
        Dim dr As DataRow = dsCity.NewRow()
        dr("CityCode") = "0"
        dr("CityName") = "-- Select City --"
        dsCity.Rows.Add(dr)

        jsonString = "{""reqtype"":""citylist"",""userid"":" & JsonText(userEmail) & ",""passwd"":" & JsonText(Password) & ",""statecode"":" & JsonText(StateCode) & "}"
        result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"))
        readingJson = JObject.Parse(ObjConMod.DecryptWithKey(result_post, "YOUR_ENCRYPTION_KEY"))
        If Replace(readingJson("response").ToString, """", "") = "OK" Then
            Dim items As List(Of JToken) = readingJson.Children().ToList

            For Each item As JProperty In items
                item.CreateReader()
                Select Case item.Name
                    Case "cities"
                        For Each city As JObject In item.Values
                            dr = dsCity.NewRow()
                            dr("CityCode") = Replace(city("citycode").ToString, """", "")
                            dr("CityName") = Replace(city("cityname").ToString, """", "")
                            dsCity.Rows.Add(dr)
                        Next
                End Select
            Next
            Return dsCity
        Else
            Return dsCity
        End If
    End Function
    Public Function getMacAddress() As String
        Dim nics() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces()
        ' Uses the second interface's physical address unless it renders as empty, in which case
        ' it returns the first interface's address.
        Return IIf(nics(1).GetPhysicalAddress.ToString() = "", nics(0).GetPhysicalAddress.ToString(), nics(1).GetPhysicalAddress.ToString())
    End Function
    Public Function GetIPAddress() As String
        Dim strHostName As String = ""
        strHostName = System.Net.Dns.GetHostName()
        ' Returns the first address DNS lists for this host, which can be IPv4 or IPv6 depending
        ' on the order the resolver gives.
        Return System.Net.Dns.GetHostEntry(strHostName).AddressList(0).ToString()
    End Function
    Private Function GetIPv4Address() As String
        GetIPv4Address = String.Empty
        Dim strHostName As String = System.Net.Dns.GetHostName()
        Dim hostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)

        ' Each IPv4 entry overwrites the previous one, so the last IPv4 address in the list wins;
        ' if there is none, the result stays String.Empty.
        For Each address As System.Net.IPAddress In hostEntry.AddressList
            If address.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                GetIPv4Address = address.ToString()
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns True only when the server answers OK to a chkname request for the given company
    ''' name; any other answer gives False.
    ''' </summary>
    Function checkName(ByVal userEmail As String, ByVal Password As String, ByVal myName As String) As Boolean
        jsonString = "{""reqtype"":""chkname"",""userid"":" & JsonText(userEmail) & ",""passwd"":" & JsonText(Password) & ",""compname"":" & JsonText(myName) & "}"
        result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"))
        readingJson = JObject.Parse(ObjConMod.DecryptWithKey(result_post, "YOUR_ENCRYPTION_KEY"))
        If Replace(readingJson("response").ToString, """", "") = "OK" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' JsonConvert.ToString wraps the text in double quotes and escapes it, and Nothing becomes an
    ''' empty string, giving "". For example, a"b becomes "a\"b".
    ''' </summary>
    Private Shared Function JsonText(ByVal value As String) As String
        Return JsonConvert.ToString(If(value, String.Empty))
    End Function
    ''' <summary>
    ''' Lists companies with code, name and first address line, either from the subfolders of
    ''' BusyDataPath for Access data or from a COM component for other types.
    ''' </summary>
    Public Function fillcompanyBusy(ByVal BusyPath As String, ByVal BusyDataPath As String, ByVal DataType As String, ByVal UserID As String, ByVal Pwd As String, ByVal BusyVersion As String, ByVal BusyServer As String) As DataTable
        Dim dtBusy As New DataTable
        Dim dtCompany As New DataTable("dtCompanyList")
        Dim CS As Object = Nothing
        Try
            Dim ConMap As String
            Dim Result As String
            Dim DsErr As String
            ' The connection settings are joined with the þ character, so for type msaccess and
            ' version 9 the text begins msaccessþ9þ. The Access branch appends the folder name as
            ' one more field.
            ConMap = DataType & "þ" & BusyVersion & "þ" & BusyPath & "þ" & BusyDataPath & "þ" & BusyServer & "þ" & UserID & "þ" & Pwd
            Result = ""
            DsErr = ""
            Dim dir As DirectoryInfo
            Dim dircol As DirectoryInfo()
            dir = New DirectoryInfo(BusyDataPath)
            dtCompany.Columns.Add("CompanyCode", GetType(String))
            dtCompany.Columns.Add("CompanyName", GetType(String))
            dtCompany.Columns.Add("Address1", GetType(String))
            Dim i As Integer = 0
            ' The type test ignores case, so MSACCESS also selects folder scanning.
            If DataType.ToLower() = "msaccess" Then
                dircol = dir.GetDirectories

                ' Each subfolder counts as one company, with the folder name as its code. The i-th
                ' folder is paired with row i of dtBusy, so those rows are read in the same order
                ' the folders are visited.
                For Each dir In dircol

                    ObjConMod.PullDataFromBusy(ConMap & "þ" & dir.Name, "company", ConMap, "Name,Address1", "", dtBusy, Result, "", "", BusyVersion, DataType, "", CS)
                    Dim dr As DataRow = dtCompany.NewRow
                    dr(0) = dir.Name
                    dr(1) = dtBusy.Rows(i)(0).ToString()
                    dr(2) = dtBusy.Rows(i)(1).ToString()
                    dtCompany.Rows.Add(dr)
                    i += 1
                    ' CloseDB is called and CS is cleared after every folder, before the next
                    ' pull.
                    CS.CloseDB()
                    CS = Nothing
                Next
            Else

                ' SQL
                ' The COM class name is built from the version, e.g. version "9" gives
                ' "Busy2L9.CFixedInterface".
                CS = CreateObject("Busy2L" + BusyVersion + ".CFixedInterface")

                Dim CL As Object
                CL = CS.GetCompListForCS(BusyServer, UserID, Pwd)
                ' The company list from the COM call is indexed from 1 to Count, and each entry
                ' supplies its Code and Name by key.
                For i = 1 To CL.Count()
                    Dim dr As DataRow = dtCompany.NewRow
                    dr(0) = CL(i)("Code")
                    dr(1) = CL(i)("Name")
                    dr(1) = CL(i)("Name")

                    dtCompany.Rows.Add(dr)
                Next
                CL = Nothing

            End If
        Finally
            ' CloseDB runs inside its own Try because CS may already be Nothing after the folder
            ' loop. Any error here is discarded, so the table is still returned.
            Try
                CS.CloseDB()
            Catch
            End Try
            CS = Nothing
        End Try
        Return dtCompany
    End Function
    ''' <summary>
    ''' Posts an encrypted request to the web API and gives its encrypted answer.
    ''' </summary>
    Public Function SendRequest(ByVal request As String) As String
        ' The target URL is read from ObjConMod.ApiUrl on each call, so changing it there
        ' redirects later requests.
        Return ObjConMod.GetWebData(request, ObjConMod.ApiUrl)
    End Function
End Class
