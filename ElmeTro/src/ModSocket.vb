Imports System.IO
Imports System.Net
Imports System.Threading

''' <summary>
''' The local API: a listener on this machine whose each request body goes to ObjConMod.GetHttpResponse;
''' the answer goes back to the caller.
''' </summary>
Module ModSocket
    Public SocketPort As Integer = 8095
    Private listener As HttpListener

    Public Sub SocketMain()
        Try
            ' A listener that is already set makes this return early, so repeated calls start only
            ' one listener thread.
            If listener IsNot Nothing Then Exit Sub
            listener = New HttpListener()
            listener.Prefixes.Add("http://127.0.0.1:" & SocketPort & "/")
            listener.Start()
            Dim th As New Thread(AddressOf Listen)
            th.IsBackground = True
            th.Start()
        Catch ex As Exception
            ' Clearing the listener after a failure lets a later call try again.
            listener = Nothing
        End Try
    End Sub

    Private Sub Listen()
        While listener.IsListening
            ' GetContext blocks until a request arrives, so this one thread handles requests one
            ' at a time.
            Dim context As HttpListenerContext = listener.GetContext()
            Dim request As String
            Using reader As New StreamReader(context.Request.InputStream, System.Text.Encoding.UTF8)
                request = reader.ReadToEnd()
            End Using
            Dim answer As Byte() = System.Text.Encoding.UTF8.GetBytes(ObjConMod.GetHttpResponse(request))
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.ContentLength64 = answer.Length
            context.Response.OutputStream.Write(answer, 0, answer.Length)
            context.Response.Close()
        End While
    End Sub
End Module
