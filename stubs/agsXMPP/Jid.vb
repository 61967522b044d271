' Stand-in for agsXMPP (the XMPP client library that ElmeTro uses): the address type Jid
' (user@server/resource), the comparer BareJidComparer, and the grabber callback delegates.
Imports agsXMPP.protocol.client

Namespace agsXMPP

    Public Class Jid
        Public Sub New(ByVal jid As String)
            If jid Is Nothing Then jid = ""
            Dim rest = jid
            Dim slash = rest.IndexOf("/"c)
            If slash >= 0 Then
                Resource = rest.Substring(slash + 1)
                rest = rest.Substring(0, slash)
            End If
            Dim at = rest.IndexOf("@"c)
            If at >= 0 Then
                User = rest.Substring(0, at)
                rest = rest.Substring(at + 1)
            End If
            Server = rest
        End Sub

        Public ReadOnly Property User As String = ""
        Friend ReadOnly Property Server As String = ""
        Friend ReadOnly Property Resource As String = ""

        ''' <summary>user@server, without the resource.</summary>
        Public ReadOnly Property Bare As String
            Get
                Return If(User = "", Server, User & "@" & Server)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return If(Resource = "", Bare, Bare & "/" & Resource)
        End Function
    End Class

    ''' <summary>Called for a presence from a JID registered in XmppClientConnection.PresenceGrabber.</summary>
    Public Delegate Sub PresenceCB(ByVal sender As Object, ByVal pres As Presence, ByVal data As Object)
    ''' <summary>Called for a message from a JID registered in XmppClientConnection.MesagageGrabber.</summary>
    Public Delegate Sub MessageCB(ByVal sender As Object, ByVal msg As Message, ByVal data As Object)

End Namespace

Namespace agsXMPP.Collections

    ''' <summary>Compares two Jids by user@server only (case-insensitive); 0 means the same.</summary>
    Public Class BareJidComparer
        Implements System.Collections.IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim a = TryCast(x, Jid)
            Dim b = TryCast(y, Jid)
            If a Is Nothing OrElse b Is Nothing Then Return If(a Is b, 0, If(a Is Nothing, -1, 1))
            Return String.Compare(a.Bare, b.Bare, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

End Namespace
