' Stand-in for agsXMPP (the XMPP client library that ElmeTro uses): XmppClientConnection and its
' PresenceGrabber / MessageGrabber. A client-side XMPP stream over TCP (RFC 6120/6121): stream
' open, SASL PLAIN without TLS, resource binding, session, roster, presence, messages, whitespace
' keep-alive and close. Incoming stanzas are read with System.Xml on a background thread, and the
' events and grabber callbacks are raised on that thread.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.roster

Namespace agsXMPP

    Public Class XmppClientConnection
        Private Const NsStreams As String = "http://etherx.jabber.org/streams"
        Private Const NsSasl As String = "urn:ietf:params:xml:ns:xmpp-sasl"
        Private Const NsBind As String = "urn:ietf:params:xml:ns:xmpp-bind"
        Private Const NsSession As String = "urn:ietf:params:xml:ns:xmpp-session"
        Private Const NsRoster As String = "jabber:iq:roster"
        Private Const KeepAliveSeconds As Integer = 60

        Private _server As String
        Private _port As Integer
        Private _user As String
        Private _password As String
        Private _client As TcpClient
        Private _stream As NetworkStream
        Private _pingTimer As Timer
        Private _authenticated As Boolean
        Private _presenceSent As Boolean
        Private ReadOnly _writeLock As New Object()

        Public Delegate Sub RosterHandler(ByVal sender As Object, ByVal item As RosterItem)

        Public Event OnPresence As PresenceHandler
        Public Event OnMessage As MessageHandler
        Public Event OnRosterItem As RosterHandler

        Public Sub New(ByVal server As String, ByVal port As Integer)
            _server = server
            _port = port
        End Sub

        Public Property Status As String = ""
        Public Property Show As ShowType = ShowType.NONE
        Public Property Priority As Integer
        ''' <summary>Raise OnRosterItem for each item of the roster. The roster is asked for at login in any
        ''' case: the server hands subscription approvals only to sessions that have asked for it.</summary>
        Public Property AutoRoster As Boolean = True
        ''' <summary>Send a whitespace ping every minute so idle connections stay open.</summary>
        Public Property KeepAlive As Boolean = True
        ''' <summary>Kept for the callers; there is no DNS SRV lookup here: the stream goes to the
        ''' server name given to the constructor.</summary>
        Public Property AutoResolveConnectServer As Boolean
        ''' <summary>Kept for the callers; agents (service discovery) are never asked for.</summary>
        Public Property AutoAgents As Boolean
        ''' <summary>Kept for the callers; in-band registration is not done (accounts are made on
        ''' the server).</summary>
        Public Property RegisterAccount As Boolean

        ''' <summary>True once the stream is authenticated, bound and the session is set up.</summary>
        Public ReadOnly Property Authenticated As Boolean
            Get
                Return Volatile.Read(_authenticated)
            End Get
        End Property

        Public ReadOnly Property PresenceGrabber As New PresenceGrabber()
        Public ReadOnly Property MesagageGrabber As New MessageGrabber()

        ''' <summary>Starts connecting and logging in on a background thread; poll Authenticated.</summary>
        Public Sub Open(ByVal username As String, ByVal password As String)
            Close()
            _user = username
            _password = password
            Dim t As New Thread(AddressOf Run)
            t.IsBackground = True
            t.Name = "XMPP " & username
            t.Start()
        End Sub

        ''' <summary>Says goodbye (unavailable presence, end of stream) and drops the socket.</summary>
        Public Sub Close()
            If _stream IsNot Nothing AndAlso _authenticated Then
                WriteRaw("<presence type=""unavailable""/>")
            End If
            If _stream IsNot Nothing Then WriteRaw("</stream:stream>")
            Disconnect()
        End Sub

        ''' <summary>Sends a stanza. Before the session is up (or after it ends) nothing is sent,
        ''' so a stanza never lands in the middle of the login exchange.</summary>
        Public Sub Send(ByVal el As Element)
            If el IsNot Nothing AndAlso Authenticated Then WriteRaw(el.ToString())
        End Sub

        ''' <summary>Sends raw XML text as it is (only while the session is up).</summary>
        Public Sub Send(ByVal xml As String)
            If Authenticated Then WriteRaw(xml)
        End Sub

        ''' <summary>Broadcasts this connection's own presence (Show, Status, Priority).</summary>
        Public Sub SendMyPresence()
            Dim p As New Presence(Show, Status)
            p.Priority = Priority
            Send(p)
        End Sub

        Private Sub WriteRaw(ByVal xml As String)
            SyncLock _writeLock
                Dim s = _stream
                If s Is Nothing OrElse xml Is Nothing Then Return
                Try
                    Dim data = Encoding.UTF8.GetBytes(xml)
                    s.Write(data, 0, data.Length)
                Catch ex As Exception
                    Disconnect()
                End Try
            End SyncLock
        End Sub

        Private Sub Disconnect()
            Volatile.Write(_authenticated, False)
            Dim ka = _pingTimer
            _pingTimer = Nothing
            If ka IsNot Nothing Then ka.Dispose()
            Dim c = _client
            _client = Nothing
            _stream = Nothing
            If c IsNot Nothing Then c.Close()
        End Sub

#Region " Reader thread "
        Private Sub Run()
            Dim myClient As TcpClient = Nothing
            Try
                myClient = Connect()
                _client = myClient
                _stream = myClient.GetStream()
                Dim r As XmlReader = Nothing
                Dim features = OpenStream(r)

                ' SASL PLAIN: authzid empty, then user and password, NUL-separated.
                Dim mechs = features.SelectSingleElement("mechanisms", NsSasl)
                If mechs Is Nothing OrElse Not mechs.ChildElements.Exists(Function(m) m.Value = "PLAIN") Then Return
                Dim token = Convert.ToBase64String(Encoding.UTF8.GetBytes(ChrW(0) & _user & ChrW(0) & _password))
                WriteRaw("<auth xmlns=""" & NsSasl & """ mechanism=""PLAIN"">" & token & "</auth>")
                Dim answer = NextElement(r)
                If answer Is Nothing OrElse answer.TagName <> "success" Then Return

                ' The stream starts anew after authentication.
                features = OpenStream(r)
                If features.SelectSingleElement("bind", NsBind) Is Nothing Then Return
                Dim bound = Query(r, "<iq type=""set"" id=""bind_1""><bind xmlns=""" & NsBind & """/></iq>", "bind_1")
                If bound Is Nothing OrElse bound.GetAttribute("type") <> "result" Then Return
                Dim session = features.SelectSingleElement("session", NsSession)
                If session IsNot Nothing AndAlso session.SelectSingleElement("optional") Is Nothing Then
                    Dim sess = Query(r, "<iq type=""set"" id=""sess_1""><session xmlns=""" & NsSession & """/></iq>", "sess_1")
                    If sess Is Nothing OrElse sess.GetAttribute("type") <> "result" Then Return
                End If

                _presenceSent = False
                Volatile.Write(_authenticated, True)
                If KeepAlive Then _pingTimer = New Timer(Sub(o) WriteRaw(" "), Nothing, KeepAliveSeconds * 1000, KeepAliveSeconds * 1000)
                WriteRaw("<iq type=""get"" id=""roster_1""><query xmlns=""" & NsRoster & """/></iq>")

                Do
                    Dim el = NextElement(r)
                    If el Is Nothing Then Exit Do
                    Dispatch(el)
                Loop
            Catch ex As Exception
                ' Socket closed or stream broken: the connection ends.
            Finally
                If _client Is myClient Then Disconnect()
            End Try
        End Sub

        Private Function Connect() As TcpClient
            Dim addresses = Dns.GetHostAddresses(_server)
            Dim address = Array.Find(addresses, Function(a) a.AddressFamily = AddressFamily.InterNetwork)
            If address Is Nothing Then address = addresses(0)
            Dim c As New TcpClient(address.AddressFamily)
            c.NoDelay = True
            c.Connect(address, _port)
            Return c
        End Function

        ''' <summary>Sends the stream header, reads the server's and returns its stream features.</summary>
        Private Function OpenStream(ByRef r As XmlReader) As Element
            WriteRaw("<?xml version=""1.0""?><stream:stream to=""" & Element.Escape(_server, True) &
                     """ xmlns=""jabber:client"" xmlns:stream=""" & NsStreams & """ version=""1.0"">")
            Dim settings As New XmlReaderSettings With {
                .DtdProcessing = DtdProcessing.Prohibit, .CloseInput = False, .CheckCharacters = False,
                .IgnoreComments = True, .IgnoreProcessingInstructions = True}
            r = XmlReader.Create(_stream, settings)
            Do
                If Not r.Read() Then Throw New XmlException("stream closed")
            Loop Until r.NodeType = XmlNodeType.Element AndAlso r.LocalName = "stream"
            Dim features = NextElement(r)
            If features Is Nothing OrElse features.TagName <> "features" Then Throw New XmlException("no stream features")
            Return features
        End Function

        ''' <summary>Sends an iq and returns the answer with that id (nothing else arrives before
        ''' the session is set up).</summary>
        Private Function Query(ByVal r As XmlReader, ByVal xml As String, ByVal id As String) As Element
            WriteRaw(xml)
            Do
                Dim el = NextElement(r)
                If el Is Nothing Then Return Nothing
                If el.TagName = "iq" AndAlso el.GetAttribute("id") = id Then Return el
            Loop
        End Function

        ''' <summary>The next top-level element of the stream, or Nothing at its end.</summary>
        Private Shared Function NextElement(ByVal r As XmlReader) As Element
            While r.Read()
                If r.NodeType = XmlNodeType.Element Then Return ReadElement(r, True)
                If r.NodeType = XmlNodeType.EndElement Then Return Nothing
            End While
            Return Nothing
        End Function

        Private Shared Function ReadElement(ByVal r As XmlReader, ByVal topLevel As Boolean) As Element
            Dim ns = If(r.NamespaceURI = "jabber:client", "", r.NamespaceURI)
            Dim el As Element
            If topLevel AndAlso ns = "" AndAlso r.LocalName = "presence" Then
                el = New Presence()
            ElseIf topLevel AndAlso ns = "" AndAlso r.LocalName = "message" Then
                el = New Message()
            ElseIf ns = NsRoster AndAlso r.LocalName = "item" Then
                el = New RosterItem()
            Else
                el = New Element(r.LocalName)
            End If
            el.Namespace = ns
            If r.MoveToFirstAttribute() Then
                Do
                    If r.Name <> "xmlns" AndAlso r.Prefix <> "xmlns" Then el.SetAttribute(r.Name, r.Value)
                Loop While r.MoveToNextAttribute()
                r.MoveToElement()
            End If
            If r.IsEmptyElement Then Return el
            While r.Read()
                Select Case r.NodeType
                    Case XmlNodeType.Element
                        el.AddChild(ReadElement(r, False))
                    Case XmlNodeType.Text, XmlNodeType.CDATA, XmlNodeType.Whitespace, XmlNodeType.SignificantWhitespace
                        el.Value &= r.Value
                    Case XmlNodeType.EndElement
                        Return el
                End Select
            End While
            Throw New XmlException("stream closed inside <" & el.TagName & ">")
        End Function

        Private Sub SendInitialPresence()
            If _presenceSent Then Return
            _presenceSent = True
            SendMyPresence()
        End Sub

        Private Sub Dispatch(ByVal el As Element)
            Dim pres = TryCast(el, Presence)
            If pres IsNot Nothing Then
                Try
                    RaiseEvent OnPresence(Me, pres)
                Catch ex As Exception
                End Try
                PresenceGrabber.Handle(Me, pres)
                Return
            End If
            Dim msg = TryCast(el, Message)
            If msg IsNot Nothing Then
                Try
                    RaiseEvent OnMessage(Me, msg)
                Catch ex As Exception
                End Try
                MesagageGrabber.Handle(Me, msg)
                Return
            End If
            If el.TagName = "iq" Then HandleIq(el)
        End Sub

        Private Sub HandleIq(ByVal iq As Element)
            Dim type = iq.GetAttribute("type")
            Dim id = iq.GetAttribute("id")
            Dim query = iq.SelectSingleElement("query", NsRoster)
            If id = "roster_1" AndAlso (type = "result" OrElse type = "error") Then
                If query IsNot Nothing Then RaiseRosterItems(query)
                SendInitialPresence()
            ElseIf type = "set" AndAlso query IsNot Nothing Then
                ' Roster push: the server tells about a changed item.
                RaiseRosterItems(query)
                WriteRaw("<iq type=""result"" id=""" & Element.Escape(id, True) & """/>")
            ElseIf type = "get" AndAlso iq.SelectSingleElement("ping", "urn:xmpp:ping") IsNot Nothing Then
                WriteRaw(Reply(iq, "result", ""))
            ElseIf type = "get" OrElse type = "set" Then
                WriteRaw(Reply(iq, "error", "<error type=""cancel""><service-unavailable xmlns=""urn:ietf:params:xml:ns:xmpp-stanzas""/></error>"))
            End If
        End Sub

        Private Shared Function Reply(ByVal iq As Element, ByVal type As String, ByVal inner As String) As String
            Dim toAttr = If(iq.GetAttribute("from") Is Nothing, "", " to=""" & Element.Escape(iq.GetAttribute("from"), True) & """")
            Return "<iq type=""" & type & """ id=""" & Element.Escape(iq.GetAttribute("id"), True) & """" & toAttr & ">" & inner & "</iq>"
        End Function

        Private Sub RaiseRosterItems(ByVal query As Element)
            If Not AutoRoster Then Return
            For Each item In query.ChildElements
                Dim ri = TryCast(item, RosterItem)
                If ri Is Nothing Then Continue For
                Try
                    RaiseEvent OnRosterItem(Me, ri)
                Catch ex As Exception
                End Try
            Next
        End Sub
#End Region
    End Class

    ''' <summary>Calls a PresenceCB for each presence whose sender matches a registered Jid.
    ''' Registering the same Jid again replaces its entry.</summary>
    Public Class PresenceGrabber
        Private ReadOnly _items As New Dictionary(Of String, Tuple(Of Jid, System.Collections.IComparer, PresenceCB, Object))(StringComparer.OrdinalIgnoreCase)

        Public Sub Add(ByVal jid As Jid, ByVal comparer As System.Collections.IComparer, ByVal cb As PresenceCB, ByVal data As Object)
            SyncLock _items
                _items(jid.ToString()) = Tuple.Create(jid, comparer, cb, data)
            End SyncLock
        End Sub

        Friend Sub Handle(ByVal sender As Object, ByVal pres As Presence)
            If pres.From Is Nothing Then Return
            Dim items As List(Of Tuple(Of Jid, System.Collections.IComparer, PresenceCB, Object))
            SyncLock _items
                items = New List(Of Tuple(Of Jid, System.Collections.IComparer, PresenceCB, Object))(_items.Values)
            End SyncLock
            For Each it In items
                If it.Item2.Compare(it.Item1, pres.From) <> 0 Then Continue For
                Try
                    it.Item3.Invoke(sender, pres, it.Item4)
                Catch ex As Exception
                End Try
            Next
        End Sub
    End Class

    ''' <summary>Calls a MessageCB for each message whose sender matches a registered Jid.
    ''' Registering the same Jid again replaces its entry.</summary>
    Public Class MessageGrabber
        Private ReadOnly _items As New Dictionary(Of String, Tuple(Of Jid, System.Collections.IComparer, MessageCB, Object))(StringComparer.OrdinalIgnoreCase)

        Public Sub Add(ByVal jid As Jid, ByVal comparer As System.Collections.IComparer, ByVal cb As MessageCB, ByVal data As Object)
            SyncLock _items
                _items(jid.ToString()) = Tuple.Create(jid, comparer, cb, data)
            End SyncLock
        End Sub

        Friend Sub Handle(ByVal sender As Object, ByVal msg As Message)
            If msg.From Is Nothing Then Return
            Dim items As List(Of Tuple(Of Jid, System.Collections.IComparer, MessageCB, Object))
            SyncLock _items
                items = New List(Of Tuple(Of Jid, System.Collections.IComparer, MessageCB, Object))(_items.Values)
            End SyncLock
            For Each it In items
                If it.Item2.Compare(it.Item1, msg.From) <> 0 Then Continue For
                Try
                    it.Item3.Invoke(sender, msg, it.Item4)
                Catch ex As Exception
                End Try
            Next
        End Sub
    End Class

End Namespace
