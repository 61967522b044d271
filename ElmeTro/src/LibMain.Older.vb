' Provides helper routines for a client of a remote service: a loose e-mail pattern test, text
' escaping, reading local network identity, and several calls to the service. Every service call
' follows the same sequence. It builds a JSON request, escaping each value with
' JsonConvert.ToString, encrypts it with the same key string, and sends it through
' objMaster.SendRequest. It then decrypts and parses the reply and treats it as successful only
' when its "response" value, with quotes removed, equals "OK" exactly. These calls write to the
' shared jsonString, result_post and readingJson variables, so their values reflect only the most
' recent call.
Imports System
Imports System.Xml
Imports VB = Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports System.Data.DataTable
Imports agsXMPP
Imports agsXMPP.Net
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Sockets
Imports Newtonsoft.Json.Linq

Public Class LibMain

    Function emailaddresscheck(ByVal emailaddress As String) As Boolean
        Dim pattern As String = "\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*"
        Dim emailAddressMatch As Match = Regex.Match(emailaddress, pattern)
        If emailAddressMatch.Success Then
            emailaddresscheck = True
        Else
            emailaddresscheck = False
        End If
    End Function

    ''' <summary>
    ''' Single quotes are doubled first, so "it's" becomes "it''s", and tabs become spaces. A
    ''' doubled backslash is then collapsed to one, and each platform newline becomes the literal
    ''' text " \n ".
    ''' </summary>
    Public Function ClearInject(ByVal Str As String) As String
        ClearInject = Replace(Replace(Str, "'", "''"), vbTab, " ")
        ClearInject = Replace(ClearInject, "\\", "\")
        If ClearInject <> "" Then ClearInject = ClearInject.Replace(System.Environment.NewLine, " \n ")
    End Function
    ''' <summary>
    ''' Always returns a table whose first row is a placeholder with code "0". When the reply is not
    ''' "OK", that placeholder is the only row.
    ''' </summary>
    Public Function fillCountry(ByVal userEmail As String, ByVal Password As String) As Data.DataTable
        Dim dtCountry As New Data.DataTable
        dtCountry.Columns.Add("CountryCode")
        dtCountry.Columns.Add("CountryName")
        Dim drow As DataRow
        drow = dtCountry.NewRow
        drow("CountryCode") = "0"
        drow("CountryName") = "-- Select Country --"
        dtCountry.Rows.Add(drow)
        ' JsonConvert.ToString wraps each value in quotes and escapes it, so credentials
        ' containing quotes or backslashes keep the request valid JSON.
        jsonString = "{""reqtype"":""country"",""userid"":" + Newtonsoft.Json.JsonConvert.ToString(userEmail) + ",""passwd"":" + Newtonsoft.Json.JsonConvert.ToString(Password) + "}"
        result_post = objMaster.SendRequest(EncryptWithKey(jsonString, "ENCRYPTION_KEY"))
        readingJson = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(result_post, "ENCRYPTION_KEY"))
        If Replace(readingJson("response").ToString, """", "") = "OK" Then
            Dim props As List(Of Newtonsoft.Json.Linq.JToken) = readingJson.Children().ToList
            ' Only a property named "countries" is read; any other property in the reply is passed
            ' over.
            For Each item As Newtonsoft.Json.Linq.JProperty In props
                item.CreateReader()
                Select Case item.Name
                    Case "countries"
                        ' Each element of the array must be a JSON object; any other kind of
                        ' element raises a cast error.
                        For Each ObjData As Newtonsoft.Json.Linq.JObject In item.Values
                            drow = dtCountry.NewRow
                            ' Double quotes are stripped from the code and name before they are
                            ' stored.
                            drow("CountryCode") = Replace(ObjData("countrycode").ToString, """", "")
                            drow("CountryName") = Replace(ObjData("countryname").ToString, """", "")
                            dtCountry.Rows.Add(drow)
                        Next
                End Select
            Next
            Return dtCountry
        Else
            Return dtCountry
        End If
    End Function
    ''' <summary>
    ''' Follows the same steps as fillCountry but sends the chosen country code as "countrycode" and
    ''' reads the "states" array into StateCode/StateName columns, with a "0" placeholder row first.
    ''' </summary>
    Public Function fillState(ByVal userEmail As String, ByVal Password As String, ByVal CountryCode As String) As Data.DataTable
        Dim dtCountry As New Data.DataTable
        dtCountry.Columns.Add("StateCode")
        dtCountry.Columns.Add("StateName")
        Dim drow As DataRow
        drow = dtCountry.NewRow
        drow("StateCode") = "0"
        drow("StateName") = "-- Select State --"
        dtCountry.Rows.Add(drow)
        jsonString = "{""reqtype"":""statelist"",""userid"":" + Newtonsoft.Json.JsonConvert.ToString(userEmail) + ",""passwd"":" + Newtonsoft.Json.JsonConvert.ToString(Password) + ",""countrycode"":" + Newtonsoft.Json.JsonConvert.ToString(CountryCode) + "}"
        result_post = objMaster.SendRequest(EncryptWithKey(jsonString, "ENCRYPTION_KEY"))
        readingJson = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(result_post, "ENCRYPTION_KEY"))
        If Replace(readingJson("response").ToString, """", "") = "OK" Then
            Dim props As List(Of Newtonsoft.Json.Linq.JToken) = readingJson.Children().ToList
            For Each item As Newtonsoft.Json.Linq.JProperty In props
                item.CreateReader()
                Select Case item.Name
                    Case "states"
                        For Each ObjData As Newtonsoft.Json.Linq.JObject In item.Values
                            drow = dtCountry.NewRow
                            drow("StateCode") = Replace(ObjData("statecode").ToString, """", "")
                            drow("StateName") = Replace(ObjData("statename").ToString, """", "")
                            dtCountry.Rows.Add(drow)
                        Next
                End Select
            Next
            Return dtCountry
        Else
            Return dtCountry
        End If
    End Function
    ''' <summary>
    ''' Follows the same steps as fillState, sending "statecode" and reading the "cities" array into
    ''' CityCode/CityName columns, with a "0" placeholder row first.
    ''' </summary>
    Public Function fillCity(ByVal userEmail As String, ByVal Password As String, ByVal StateCode As String) As Data.DataTable
        Dim dtCountry As New Data.DataTable
        dtCountry.Columns.Add("CityCode")
        dtCountry.Columns.Add("CityName")
        Dim drow As DataRow
        drow = dtCountry.NewRow
        drow("CityCode") = "0"
        drow("CityName") = "-- Select City --"
        dtCountry.Rows.Add(drow)
        jsonString = "{""reqtype"":""citylist"",""userid"":" + Newtonsoft.Json.JsonConvert.ToString(userEmail) + ",""passwd"":" + Newtonsoft.Json.JsonConvert.ToString(Password) + ",""statecode"":" + Newtonsoft.Json.JsonConvert.ToString(StateCode) + "}"
        result_post = objMaster.SendRequest(EncryptWithKey(jsonString, "ENCRYPTION_KEY"))
        readingJson = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(result_post, "ENCRYPTION_KEY"))
        If Replace(readingJson("response").ToString, """", "") = "OK" Then
            Dim props As List(Of Newtonsoft.Json.Linq.JToken) = readingJson.Children().ToList
            For Each item As Newtonsoft.Json.Linq.JProperty In props
                item.CreateReader()
                Select Case item.Name
                    Case "cities"
                        For Each ObjData As Newtonsoft.Json.Linq.JObject In item.Values
                            drow = dtCountry.NewRow
                            drow("CityCode") = Replace(ObjData("citycode").ToString, """", "")
                            drow("CityName") = Replace(ObjData("cityname").ToString, """", "")
                            dtCountry.Rows.Add(drow)
                        Next
                End Select
            Next
            Return dtCountry
        Else
            Return dtCountry
        End If
    End Function
    ''' <summary>
    ''' Uses the second interface's physical address unless it is empty, and then falls back to the
    ''' first. PhysicalAddress.ToString gives hex digits without separators. IIf evaluates both
    ''' branches, so at least two interfaces must exist or an index error is raised.
    ''' </summary>
    Function getMacAddress() As String
        Dim Interfaces() As System.Net.NetworkInformation.NetworkInterface
        Interfaces = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        Return CStr(IIf(Interfaces(1).GetPhysicalAddress.ToString = "", Interfaces(0).GetPhysicalAddress.ToString, Interfaces(1).GetPhysicalAddress.ToString))
    End Function
    Public Function GetIPAddress() As String
        Dim IP As String = ""
        Dim myName As String = ""
        myName = System.Net.Dns.GetHostName()
        ' Takes the first address the resolver returns for the host name, which may be IPv6 rather
        ' than IPv4.
        IP = System.Net.Dns.GetHostEntry(myName).AddressList(0).ToString
        Return IP
    End Function

    Private Function GetIPv4Address() As String
        GetIPv4Address = String.Empty
        Dim strHostName As String = System.Net.Dns.GetHostName()
        Dim iphostentry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)

        ' The loop keeps overwriting the result, so the last IPv4 address in the list wins. It
        ' returns an empty string when none is found.
        For Each ipheal As System.Net.IPAddress In iphostentry.AddressList
            If ipheal.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                GetIPv4Address = ipheal.ToString()
            End If
        Next
    End Function
   
    ''' <summary>
    ''' Sends a "chkname" request with the given name as "compname". It returns True only for an
    ''' exact "OK" reply; any other response value gives False.
    ''' </summary>
    Public Function checkName(ByVal userEmail As String, ByVal Password As String, ByVal myName As String) As Boolean
        jsonString = "{""reqtype"":""chkname"",""userid"":" + Newtonsoft.Json.JsonConvert.ToString(userEmail) + ",""passwd"":" + Newtonsoft.Json.JsonConvert.ToString(Password) + ",""compname"":" + Newtonsoft.Json.JsonConvert.ToString(myName) + "}"

        result_post = objMaster.SendRequest(EncryptWithKey(jsonString, "ENCRYPTION_KEY"))

        readingJson = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(result_post, "ENCRYPTION_KEY"))
        If Replace(readingJson("response").ToString, """", "") = "OK" Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
