' Tests of the agsXMPP stand-in (stubs/agsXMPP) over a real stream to prosody on loopback:
' login, messages between two connections, and a presence subscription.
Imports System.Collections.Concurrent
Imports System.Diagnostics
Imports System.IO
Imports System.Linq
Imports System.Threading
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.roster
Imports Xunit

Public Class ProsodyFixture
    Public ReadOnly Tag As String = "t" & DateTime.Now.ToString("HHmmssfff")

    Public Sub New()
        Run(Path.Combine(ProsodyDir(), "start.sh"), "")
    End Sub

    ''' <summary>Makes an account on prosody's "localhost" and returns its user name.</summary>
    Public Function Register(ByVal name As String, ByVal password As String) As String
        Dim user = Tag & name
        Run("prosodyctl", "--config " & Path.Combine(ProsodyDir(), "prosody.cfg.lua") & " register " & user & " localhost " & password)
        Return user
    End Function

    Private Shared Function ProsodyDir() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While d IsNot Nothing AndAlso Not File.Exists(Path.Combine(d.FullName, "stubs", "prosody", "start.sh"))
            d = d.Parent
        End While
        If d Is Nothing Then Throw New FileNotFoundException("stubs/prosody/start.sh")
        Return Path.Combine(d.FullName, "stubs", "prosody")
    End Function

    Private Shared Sub Run(ByVal exe As String, ByVal args As String)
        Dim psi As New ProcessStartInfo(If(exe.EndsWith(".sh"), "bash", exe), If(exe.EndsWith(".sh"), exe & " " & args, args))
        psi.UseShellExecute = False
        Using p = Process.Start(psi)
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(exe & " " & args & " exited with " & p.ExitCode)
        End Using
    End Sub
End Class

Public Class StreamTests
    Implements IClassFixture(Of ProsodyFixture)

    Private ReadOnly _fx As ProsodyFixture

    Public Sub New(ByVal fx As ProsodyFixture)
        _fx = fx
    End Sub

    Private Shared Function Login(ByVal user As String, ByVal password As String) As XmppClientConnection
        Dim x As New XmppClientConnection("localhost", 5222)
        x.Status = "Online"
        x.Show = ShowType.chat
        x.Open(user, password)
        WaitFor(Function() x.Authenticated)
        Return x
    End Function

    Private Shared Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 10000) As Boolean
        Dim sw = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            If cond() Then Return True
            Thread.Sleep(50)
        End While
        Return cond()
    End Function

    <Fact>
    Public Sub GoodPasswordAuthenticatesAndWrongOneDoesNot()
        Dim user = _fx.Register("auth", "pw1")
        Dim good = Login(user, "pw1")
        Assert.True(good.Authenticated)
        good.Close()
        Assert.False(good.Authenticated)

        Dim bad As New XmppClientConnection("localhost", 5222)
        bad.Open(user, "wrong")
        Assert.False(WaitFor(Function() bad.Authenticated, 3000))
    End Sub

    <Fact>
    Public Sub MessageReachesTheOtherConnection()
        Dim a = Login(_fx.Register("ma", "pa"), "pa")
        Dim bUser = _fx.Register("mb", "pb")
        Dim b = Login(bUser, "pb")
        Dim got As New ConcurrentQueue(Of Message)
        Dim grabbed As New ConcurrentQueue(Of String)
        AddHandler b.OnMessage, Sub(s, m) got.Enqueue(m)
        Dim aJid As New Jid(_fx.Tag & "ma@localhost")
        b.MesagageGrabber.Add(aJid, New Collections.BareJidComparer(), Sub(s, m, d) grabbed.Enqueue(m.Body), Nothing)

        a.Send(New Message(New Jid(bUser & "@localhost"), MessageType.chat, "hello <&> b"))
        Dim longBody = New String("x"c, 5000) & "end"
        a.Send("<message to=""" & bUser & "@localhost"" type=""chat"" id=""r1""><body>" & longBody & "</body><request xmlns=""urn:xmpp:receipts""/></message>")

        Assert.True(WaitFor(Function() got.Count >= 2))
        Assert.Equal("hello <&> b", got.ElementAt(0).Body)
        Assert.Equal(MessageType.chat, got.ElementAt(0).Type)
        Assert.Equal(aJid.Bare, got.ElementAt(0).From.Bare)
        Assert.Equal(longBody, got.ElementAt(1).Body)
        Assert.Equal("r1", got.ElementAt(1).Id)
        Assert.Contains("<request xmlns=""urn:xmpp:receipts""/>", got.ElementAt(1).ToString())
        Assert.True(WaitFor(Function() grabbed.Count >= 2))

        ' The read receipt the program sends back arrives without a body, its attributes in the
        ' order the program's receipt check reads them (xmlns, type, id).
        Dim atA As New ConcurrentQueue(Of Message)
        AddHandler a.OnMessage, Sub(s, m) atA.Enqueue(m)
        b.Send("<message from='" & bUser & "@localhost' to='" & aJid.Bare & "'><received xmlns='urn:xmpp:receipts' type='displayed' id='r1'></received></message>")
        Assert.True(WaitFor(Function() atA.Count >= 1))
        Assert.Null(atA.ElementAt(0).Body)
        Assert.Contains("<received xmlns=""urn:xmpp:receipts"" type=""displayed"" id=""r1""/>", atA.ElementAt(0).ToString())
        a.Close() : b.Close()
    End Sub

    <Fact>
    Public Sub SubscriptionShowsUpInTheOthersPresence()
        Dim aUser = _fx.Register("sa", "pa")
        Dim bUser = _fx.Register("sb", "pb")
        Dim a = Login(aUser, "pa")
        Dim b = Login(bUser, "pb")
        Dim atB As New ConcurrentQueue(Of Presence)
        Dim atA As New ConcurrentQueue(Of Presence)
        AddHandler b.OnPresence, Sub(s, p) atB.Enqueue(p)
        AddHandler a.OnPresence, Sub(s, p) atA.Enqueue(p)

        Dim ask As New Presence()
        ask.To = New Jid(bUser & "@localhost")
        ask.Type = PresenceType.subscribe
        a.Send(ask)
        Assert.True(WaitFor(Function() atB.Any(Function(p) p.Type = PresenceType.subscribe AndAlso p.From.User = aUser)))

        ' b accepts: a is told "subscribed" and then sees b online.
        Dim yes As New Presence()
        yes.To = New Jid(aUser & "@localhost")
        yes.Type = PresenceType.subscribed
        b.Send(yes)
        b.SendMyPresence()
        Assert.True(WaitFor(Function() atA.Any(Function(p) p.Type = PresenceType.subscribed AndAlso p.From.User = bUser)))
        Assert.True(WaitFor(Function() atA.Any(Function(p) p.Type = PresenceType.available AndAlso p.From.User = bUser AndAlso p.Status = "Online")))

        ' a's next login: the roster names b, and b's presence reaches the grabber registered for b.
        a.Close()
        Dim again As New XmppClientConnection("localhost", 5222)
        Dim roster As New ConcurrentQueue(Of RosterItem)
        Dim grabbed As New ConcurrentQueue(Of Presence)
        AddHandler again.OnRosterItem, Sub(s, item) roster.Enqueue(item)
        again.PresenceGrabber.Add(New Jid(bUser & "@localhost"), New Collections.BareJidComparer(), Sub(s, p, d) grabbed.Enqueue(p), Nothing)
        again.Open(aUser, "pa")
        Assert.True(WaitFor(Function() roster.Any(Function(i) i.Jid.User = bUser AndAlso i.Subscription = SubscriptionType.to)))
        Assert.True(WaitFor(Function() grabbed.Any(Function(p) p.Type = PresenceType.available)))

        ' b goes away: a sees it unavailable.
        b.Close()
        Assert.True(WaitFor(Function() grabbed.Any(Function(p) p.Type = PresenceType.unavailable)))
        again.Close()
    End Sub
End Class
