' Stand-in for the Zed sales service (the program's PnlZedSalesLogin.Tag, PnlVoucherTypeUpdate.Tag and
' JalroRias addresses, ".../api/User/") and the IMEI trust service (TrustUrl) on one loopback port.
' A POST whose JSON body has "reqtype" goes to the trust service (any path); everything else is the
' Zed service, routed by the path after its base address (see Zed.vb).
' Usage: SalesApi.exe [DATAFILE [PORT]] [--data FILE] [--port N] [--seed FILE]
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>One HTTP answer.</summary>
Public Class Answer
    Public Property Status As Integer
    Public Property Body As String
    Public Property ContentType As String

    Public Shared Function Json(ByVal status As Integer, ByVal token As JToken) As Answer
        Return New Answer With {.Status = status, .Body = token.ToString(Formatting.None), .ContentType = "application/json; charset=utf-8"}
    End Function

    Public Shared Function Text(ByVal status As Integer, ByVal message As String) As Answer
        Return New Answer With {.Status = status, .Body = message, .ContentType = "text/plain; charset=utf-8"}
    End Function

    ''' <summary>The body as a JSON object, or Nothing when it is not one.</summary>
    Public Shared Function ParseObject(ByVal body As String) As JObject
        Try
            Return TryCast(JToken.Parse(body), JObject)
        Catch ex As JsonException
            Return Nothing
        End Try
    End Function
End Class

Module Program
    Function Main(ByVal args As String()) As Integer
        Dim dataPath As String = "salesapi-data.json", port As Integer = 8086
        Dim seed As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.json"), positional As Integer = 0
        Try
            Dim i As Integer = 0
            While i < args.Length
                Select Case args(i)
                    Case "--data" : i += 1 : dataPath = args(i)
                    ' A switch with no value after it, or a port that is not a number, throws into
                    ' the catch below, which prints the message and returns exit code 2.
                    Case "--port" : i += 1 : port = CInt(args(i))
                    Case "--seed" : i += 1 : seed = args(i)
                    Case "--help", "-h"
                        Console.WriteLine("SalesApi.exe [DATAFILE [PORT]] [--data FILE (default salesapi-data.json)] [--port N (default 8086)] [--seed FILE]")
                        Return 0
                    Case Else
                        If args(i).StartsWith("--") OrElse positional > 1 Then Throw New ArgumentException("unknown argument " & args(i))
                        If positional = 0 Then dataPath = args(i) Else port = CInt(args(i))
                        positional += 1
                End Select
                i += 1
            End While
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message & vbLf & "SalesApi.exe --help")
            Return 2
        End Try

        dataPath = Path.GetFullPath(dataPath)
        If Not File.Exists(dataPath) Then
            If File.Exists(seed) Then File.Copy(seed, dataPath) Else File.WriteAllText(dataPath, "{}")
        End If
        Dim data As Store = Store.Load(dataPath)
        Dim zedService As New Zed(data), trustService As New Trust(data)

        Dim listener As New HttpListener()
        ' HttpListener matches the host name of each request against its prefixes, so both
        ' loopback names are registered.
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Console.WriteLine("SalesApi listening on http://127.0.0.1:" & port & "/  (Zed: <any base>/api/User/, trust: any path)  data " & dataPath)
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim result As Answer
            Try
                result = Route(context.Request, zedService, trustService)
            Catch ex As Exception
                result = Answer.Text(500, ex.Message)
            End Try
            Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") & " " & context.Request.HttpMethod & " " & context.Request.Url.PathAndQuery & " -> " & result.Status)
            Try
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(result.Body)
                context.Response.StatusCode = result.Status
                context.Response.ContentType = result.ContentType
                context.Response.ContentLength64 = bytes.Length
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                context.Response.Close()
            Catch ex As Exception
                Console.WriteLine("reply not sent: " & ex.Message)
            End Try
        End While
        Return 0
    End Function

    ''' <summary>One request at a time: the data file is read and written by this thread only.</summary>
    Private Function Route(ByVal request As HttpListenerRequest, ByVal zedService As Zed, ByVal trustService As Trust) As Answer
        Dim body As String
        Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
            body = reader.ReadToEnd()
        End Using
        Dim post As Boolean = request.HttpMethod = "POST"
        Dim json As JObject = If(post, Answer.ParseObject(body), Nothing)
        If json IsNot Nothing AndAlso json("reqtype") IsNot Nothing Then Return trustService.Handle(json)

        Dim segments As String() = request.Url.AbsolutePath.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim last As String = If(segments.Length = 0, "", segments(segments.Length - 1).ToLowerInvariant())
        Dim isValidate As Boolean = last = "validate"
        Dim isSale As Boolean = segments.Length >= 2 AndAlso segments(segments.Length - 2).ToLowerInvariant() = "sale"
        If Not isValidate AndAlso Not isSale Then
            ' Any other POST, on any path, is taken as a login; other methods there get 404.
            If post Then Return zedService.Login(body)
            Return Answer.Text(404, "Unknown address.")
        End If

        Dim user As SalesUser = zedService.SignedIn(request.Headers("authKey"))
        If user Is Nothing Then Return Answer.Text(401, "Log in first (header authKey).")
        If isValidate Then
            If Not post Then Return Answer.Text(405, "POST the list to validate.")
            Return zedService.Validate(body)
        End If
        ' The account in the path must equal the signed-in user's account id exactly, case
        ' included.
        If segments(segments.Length - 1) <> user.accountid Then Return Answer.Text(403, "Account " & segments(segments.Length - 1) & " is not yours.")
        If post Then Return zedService.PostSale(user, body)
        Return zedService.ViewSales(user, request.QueryString("invoice"), request.QueryString("fromdate"), request.QueryString("todate"))
    End Function
End Module
