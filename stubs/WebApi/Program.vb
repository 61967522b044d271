' Stand-in for the program's web API (replaces the vendor's sign-in/account server at ObjConMod.ApiUrl,
' http://api.vendor.example/traveller.aspx). A small HTTP server on 127.0.0.1: each POST body is the
' Base64 ciphertext of a JSON request with "reqtype"; the reply body is the ciphertext of the answer.
' It also accepts plain TCP connections on the port the program's internet check probes (80).
' Usage: WebApi.exe [DATAFILE [PORT [PROSODYCFG]]] [options], see Usage below.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq

Module Program
    Private Const Usage As String =
        "WebApi.exe [DATAFILE [PORT [PROSODYCFG]]]" & vbLf &
        "  --data FILE            data file (default webapi-data.json; made from --seed when missing)" & vbLf &
        "  --port N               HTTP port on 127.0.0.1 (default 8085)" & vbLf &
        "  --probe-port N         port that only accepts connections, for the internet check (default 80, 0 = none)" & vbLf &
        "  --prosody-config CFG   make XMPP accounts with prosodyctl (default: $WEBAPI_PROSODY_CONFIG)" & vbLf &
        "  --xmpp-domain D        XMPP domain (default localhost)" & vbLf &
        "  --mail-log FILE        where OTPs and other mail go (default webapi-mail.log beside the data file)" & vbLf &
        "  --seed FILE            first content of a new data file (default seed.json beside WebApi.exe)" & vbLf &
        "  --key K --salt S       passphrase and salt (default YOUR_ENCRYPTION_KEY, YOUR_SALT_VALUE)" & vbLf &
        "  --register-xmpp        (re)make the XMPP account of every company in the data file, then exit"

    Function Main(ByVal args As String()) As Integer
        Dim dataPath As String = "webapi-data.json", port As Integer = 8085, probePort As Integer = 80
        Dim mailLog As String = "", seed As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.json")
        Dim registerOnly As Boolean = False, positional As Integer = 0
        Xmpp.ConfigPath = If(Environment.GetEnvironmentVariable("WEBAPI_PROSODY_CONFIG"), "")
        Try
            Dim i As Integer = 0
            While i < args.Length
                Dim arg As String = args(i)
                Select Case arg
                    Case "--data" : i += 1 : dataPath = args(i)
                    Case "--port" : i += 1 : port = CInt(args(i))
                    Case "--probe-port" : i += 1 : probePort = CInt(args(i))
                    Case "--prosody-config" : i += 1 : Xmpp.ConfigPath = args(i)
                    Case "--xmpp-domain" : i += 1 : Xmpp.Domain = args(i)
                    Case "--mail-log" : i += 1 : mailLog = args(i)
                    Case "--seed" : i += 1 : seed = args(i)
                    Case "--key" : i += 1 : Crypto.Passphrase = args(i)
                    Case "--salt" : i += 1 : Crypto.Salt = args(i)
                    Case "--register-xmpp" : registerOnly = True
                    Case "--help", "-h" : Console.WriteLine(Usage) : Return 0
                    Case Else
                        If arg.StartsWith("--") Then Throw New ArgumentException("unknown option " & arg)
                        Select Case positional
                            Case 0 : dataPath = arg
                            Case 1 : port = CInt(arg)
                            Case 2 : Xmpp.ConfigPath = arg
                            Case Else : Throw New ArgumentException("too many arguments")
                        End Select
                        positional += 1
                End Select
                i += 1
            End While
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message & vbLf & Usage)
            Return 2
        End Try

        dataPath = Path.GetFullPath(dataPath)
        Mail.LogPath = If(mailLog <> "", Path.GetFullPath(mailLog), Path.Combine(Path.GetDirectoryName(dataPath), "webapi-mail.log"))
        If Not File.Exists(dataPath) Then
            If File.Exists(seed) Then File.Copy(seed, dataPath) Else File.WriteAllText(dataPath, "{}")
        End If
        Dim data As Store = Store.Load(dataPath)

        If registerOnly Then Return RegisterAll(data)

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        If probePort > 0 AndAlso probePort <> port Then StartProbe(probePort)
        Console.WriteLine("WebApi listening on http://127.0.0.1:" & port & "/traveller.aspx  data " & dataPath & "  mail log " & Mail.LogPath &
                          "  probe port " & probePort & "  xmpp " & If(Xmpp.Enabled, Xmpp.ConfigPath & " (" & Xmpp.Domain & ")", "off"))
        Dim handler As New Api(data)
        While True
            Serve(listener.GetContext(), handler)
        End While
        Return 0
    End Function

    ''' <summary>One request at a time: the data file is read and written by this thread only.</summary>
    Private Sub Serve(ByVal context As HttpListenerContext, ByVal api As Api)
        Dim status As Integer = 200, reply As String, note As String
        Try
            If context.Request.HttpMethod <> "POST" Then
                status = 405 : reply = "POST the encrypted request." : note = context.Request.HttpMethod
            Else
                Dim body As String
                Using reader As New StreamReader(context.Request.InputStream, Encoding.ASCII)
                    body = reader.ReadToEnd()
                End Using
                Dim request As JObject = Nothing
                Try
                    request = JObject.Parse(Crypto.Decrypt(body))
                Catch ex As Exception
                    status = 400
                End Try
                If request Is Nothing Then
                    reply = "The body is not a request encrypted with the shared key." : note = "undecryptable body"
                Else
                    reply = Crypto.Encrypt(api.Handle(request))
                    note = CStr(request("reqtype")) & " " & If(CStr(request("userid")), CStr(request("email"))) & " -> " & api.LastStatus
                End If
            End If
        Catch ex As Exception
            status = 500 : reply = ex.Message : note = "error " & ex.Message
        End Try
        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") & " " & status & " " & note)
        Try
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(reply)
            context.Response.StatusCode = status
            context.Response.ContentType = "text/plain; charset=utf-8"
            context.Response.ContentLength64 = bytes.Length
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Catch ex As Exception
            Console.WriteLine("reply not sent: " & ex.Message)
        End Try
    End Sub

    ''' <summary>The internet check only opens a TCP connection to port 80; accept and close it.</summary>
    Private Sub StartProbe(ByVal port As Integer)
        Dim probe As New TcpListener(IPAddress.Loopback, port)
        Try
            probe.Start()
        Catch ex As SocketException
            Console.WriteLine("probe port " & port & " not available: " & ex.Message)
            Return
        End Try
        Dim worker As New Thread(Sub()
                                     While True
                                         Try
                                             probe.AcceptTcpClient().Close()
                                         Catch ex As Exception
                                             Return
                                         End Try
                                     End While
                                 End Sub)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Function RegisterAll(ByVal data As Store) As Integer
        If Not Xmpp.Enabled Then
            Console.Error.WriteLine("--register-xmpp needs --prosody-config or WEBAPI_PROSODY_CONFIG")
            Return 2
        End If
        Dim failures As Integer = 0
        For Each c As Company In data.companies
            If Not Xmpp.Register(c.userid, c.passwd) Then failures += 1
        Next
        Console.WriteLine("xmpp accounts: " & (data.companies.Count - failures) & " made, " & failures & " failed")
        Return If(failures = 0, 0, 1)
    End Function
End Module
