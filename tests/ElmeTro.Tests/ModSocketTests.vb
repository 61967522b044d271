Imports System.Net
Imports System.Net.Sockets
Imports Xunit

''' <summary>The local API: ModSocket hands each request body to GetHttpResponse and returns its answer.</summary>
Public Class ModSocketTests
    ''' <summary>
    ''' UploadString sends the body with POST, its default method, to the loopback root and returns
    ''' the reply text; a non-success status throws WebException.
    ''' </summary>
    Private Shared Function Post(ByVal port As Integer, ByVal body As String) As String
        Using client As New WebClient()
            Return client.UploadString("http://127.0.0.1:" & port & "/", body)
        End Using
    End Function

    <Fact>
    Public Sub ListenerAnswersEachRequestWithGetHttpResponse()
        ' Port 0 makes the system choose a free loopback port; the probe stops before SocketMain
        ' so that the listener can bind that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        ElmeTro.ModSocket.SocketPort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' SocketMain listens on SocketPort, so the port has to be set before this call.
        ElmeTro.ModSocket.SocketMain()
        ' The key is well-formed but names the pair other#other#1, while the request says co1 to
        ' co1, so the two do not match.
        Dim key As String = ElmeTro.ObjConMod.EncryptWithKey("other#other#1", ElmeTro.ObjConMod.encKey)
        Dim request As String = "{""id"":""1"",""vtype"":""ODBC"",""from"":""co1"",""to"":""co1"",""apikey"":""" & key & """}"
        Assert.Equal("<RESPONSE>Invalid Apikey.</RESPONSE>", Post(ElmeTro.ModSocket.SocketPort, request))
        ' A body that is not JSON gets an ERROR element instead of a RESPONSE element.
        Assert.Equal("<ERROR>Invalid Request</ERROR>", Post(ElmeTro.ModSocket.SocketPort, "not json"))
    End Sub
End Class
