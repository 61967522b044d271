Imports System.IO
Imports System.Data.SQLite
Imports Microsoft.Win32
Imports Newtonsoft.Json.Linq

''' <summary>
''' Program-wide names and the start routine that Splash calls after its wait.
''' </summary>
Module MainModule
    Public _Company As String = "ElmeTro"
    Public _RegPath As String = "SOFTWARE\elmeTro"
    Public regKey As RegistryKey
    Public jsonString As String
    Public result_post As String
    Public readingJson As JObject
    Public objMaster As New LibMain
    Public dbConnection As String = "Data Source=" & Path.Combine(ObjConMod.LocalFolder, "ElmeTro.db").Replace("\"c, Path.DirectorySeparatorChar)

    ''' <summary>
    ''' Points the web API, the XMPP host, the host the internet check probes, the local API port and the
    ''' sales services at other machines when the environment names them; the defaults in ObjConMod stay otherwise.
    ''' </summary>
    Public Sub ReadSettings()
        Dim value As String = Environment.GetEnvironmentVariable("ELMETRO_API_URL")
        If Not String.IsNullOrEmpty(value) Then ObjConMod.ApiUrl = value
        value = Environment.GetEnvironmentVariable("ELMETRO_XMPP_HOST")
        If Not String.IsNullOrEmpty(value) Then
            ObjConMod.Srvr = value
            ObjConMod.UseSrvr = "@" & value
        End If
        value = Environment.GetEnvironmentVariable("ELMETRO_INTERNET_HOST")
        If Not String.IsNullOrEmpty(value) Then ObjConMod.InternetHost = value
        value = Environment.GetEnvironmentVariable("ELMETRO_SOCKET_PORT")
        If Not String.IsNullOrEmpty(value) Then ModSocket.SocketPort = CInt(value)
        value = Environment.GetEnvironmentVariable("ELMETRO_SALES_URL")
        If Not String.IsNullOrEmpty(value) Then
            For Each host As String In {"http://webapi.sales-portal.example/", "https://qa.sales-portal.example/", "http://qa.vendor-api.example/", "http://webapi.zedsales.in/", "http://qa.sales-api.example/"}
                System.Net.WebRequest.RegisterPrefix(host, New SalesServiceRedirect(value))
            Next
        End If
    End Sub

    ''' <summary>Sends a request for one of the sales services' hosts to the same path at the set address.</summary>
    Private Class SalesServiceRedirect
        Implements System.Net.IWebRequestCreate
        Private ReadOnly address As String

        Public Sub New(ByVal address As String)
            Me.address = address
        End Sub

        Public Function Create(ByVal uri As Uri) As System.Net.WebRequest Implements System.Net.IWebRequestCreate.Create
            Return System.Net.WebRequest.Create(New Uri(New Uri(address), uri.PathAndQuery))
        End Function
    End Class

    ''' <summary>
    ''' Opens the local database, then shows the main window for a remembered and valid login, else Register.
    ''' </summary>
    Public Sub Main()
        OpenLocalDatabase()
        If RememberedLogin() Then
            MainMDIForm.Show()
        Else
            Register.Show()
        End If
    End Sub

    Public Sub OpenLocalDatabase()
        Directory.CreateDirectory(ObjConMod.LocalFolder)
        If ObjConMod.SqlConn.State <> ConnectionState.Open Then
            ObjConMod.SqlConn.ConnectionString = dbConnection
            ObjConMod.SqlConn.Open()
        End If
        ObjConMod.CreateTable("CREATE TABLE IF NOT EXISTS Inbox (FromAccID NVARCHAR(100), ToAccID NVARCHAR(100), Msg TEXT, TotalPart INTEGER, PartNo INTEGER, MsgID NVARCHAR(1000))")
        ObjConMod.CreateTable("CREATE TABLE IF NOT EXISTS ConfigMaster (AccID NVARCHAR(100), PartyAccID NVARCHAR(100), MapType NVARCHAR(100), MapValue TEXT, ActiveStatus CHAR(1))")
        ObjConMod.CreateTable("CREATE TABLE IF NOT EXISTS MapMaster (ElmeTroID NVARCHAR(100), MapType NVARCHAR(100), OrgMapName NVARCHAR(500), MapFinalName NVARCHAR(500), ActiveStatus CHAR(1))")
        ObjConMod.CreateTable("CREATE TABLE IF NOT EXISTS corporate (CompanyName NVARCHAR(500), APIUrl NVARCHAR(500), AccID NVARCHAR(100), HDDSerial NVARCHAR(100), UserID NVARCHAR(100), Pwd NVARCHAR(100), AuthKey NVARCHAR(500), AccountID NVARCHAR(100), LoginID NVARCHAR(100), ActiveStatus CHAR(1), SaleFromCode NVARCHAR(100))")
    End Sub

    ''' <summary>
    ''' True when Register's "remember me" left islog = "Y" and the stored e-mail and password still log in;
    ''' the globals are then set as a login sets them.
    ''' </summary>
    Public Function RememberedLogin() As Boolean
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        If regKey Is Nothing Then regKey = Registry.CurrentUser.CreateSubKey(_RegPath)
        Try
            If CStr(regKey.GetValue("islog", "")) <> "Y" Then Return False
            Dim email As String = ObjConMod.DecryptWithKey(CStr(regKey.GetValue("email", "")), ObjConMod.encKey)
            Dim passwd As String = ObjConMod.DecryptWithKey(CStr(regKey.GetValue("passwd", "")), ObjConMod.encKey)
            If Not checkLogin(email, passwd) Then Return False
            ObjConMod.GlobleEMail = email
            ObjConMod.GloblePass = passwd
            Return True
        Catch ex As Exception
            Return False
        Finally
            regKey.Close()
        End Try
    End Function

    ''' <summary>
    ''' Asks the web API for the user's company list: the API answers OK only for a valid e-mail and password.
    ''' </summary>
    Public Function checkLogin(ByVal email As String, ByVal password As String) As Boolean
        Try
            jsonString = "{""reqtype"":""companylist"",""userid"":" & Newtonsoft.Json.JsonConvert.ToString(email) & ",""passwd"":" & Newtonsoft.Json.JsonConvert.ToString(password) & "}"
            result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(jsonString, ObjConMod.encKey))
            readingJson = JObject.Parse(ObjConMod.DecryptWithKey(result_post, ObjConMod.encKey))
            Return Replace(readingJson("response").ToString, """", "") = "OK"
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
