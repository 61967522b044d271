' Stand-in for agsXMPP (the XMPP client library that ElmeTro uses): the stanza types the program
' builds and receives - Presence, Message (namespace agsXMPP.protocol.client), their common base
' Stanza (agsXMPP.protocol.Base) and RosterItem (agsXMPP.protocol.iq.roster) - with their enums
' and event delegates. Each is an Element, so its ToString is its XML.
Imports agsXMPP.Xml.Dom

Namespace agsXMPP.protocol.Base

    ''' <summary>A top-level stanza: from, to and id attributes.</summary>
    Public Class Stanza
        Inherits Element

        Friend Sub New(ByVal tagName As String)
            MyBase.New(tagName)
        End Sub

        Public Property From As Jid
            Get
                Dim s = GetAttribute("from")
                Return If(s Is Nothing, Nothing, New Jid(s))
            End Get
            Set(ByVal value As Jid)
                SetAttribute("from", If(value Is Nothing, Nothing, value.ToString()))
            End Set
        End Property

        Public Property [To] As Jid
            Get
                Dim s = GetAttribute("to")
                Return If(s Is Nothing, Nothing, New Jid(s))
            End Get
            Set(ByVal value As Jid)
                SetAttribute("to", If(value Is Nothing, Nothing, value.ToString()))
            End Set
        End Property

        Public Property Id As String
            Get
                Return GetAttribute("id")
            End Get
            Set(ByVal value As String)
                SetAttribute("id", value)
            End Set
        End Property

        Private Shared _nextId As Integer

        ''' <summary>Gives the stanza a new id, unique within this process.</summary>
        Public Sub GenerateId()
            Id = "ags" & Threading.Interlocked.Increment(_nextId).ToString()
        End Sub
    End Class

End Namespace

Namespace agsXMPP.protocol.client

    ''' <summary>Presence types; available is -1 (no type attribute on the wire).</summary>
    Public Enum PresenceType
        available = -1
        subscribe
        subscribed
        unsubscribe
        unsubscribed
        unavailable
        invisible
        [error]
        probe
    End Enum

    ''' <summary>The show element of a presence; NONE sends none.</summary>
    Public Enum ShowType
        NONE = -1
        away
        chat
        dnd
        xa
    End Enum

    ''' <summary>Message types; normal sends no type attribute.</summary>
    Public Enum MessageType
        normal = -1
        [error]
        chat
        groupchat
        headline
    End Enum

    Public Delegate Sub PresenceHandler(ByVal sender As Object, ByVal pres As Presence)
    Public Delegate Sub MessageHandler(ByVal sender As Object, ByVal msg As Message)

    Public Class Presence
        Inherits agsXMPP.protocol.Base.Stanza

        Public Sub New()
            MyBase.New("presence")
        End Sub

        Public Sub New(ByVal show As ShowType, ByVal status As String)
            Me.New()
            Me.Show = show
            Me.Status = status
        End Sub

        Public Property Type As PresenceType
            Get
                Dim t = GetAttribute("type")
                If t Is Nothing Then Return PresenceType.available
                Dim r As PresenceType
                If [Enum].TryParse(t, False, r) AndAlso r <> PresenceType.available Then Return r
                Return PresenceType.error
            End Get
            Set(ByVal value As PresenceType)
                SetAttribute("type", If(value = PresenceType.available, Nothing, value.ToString()))
            End Set
        End Property

        Public Property Show As ShowType
            Get
                Dim s = GetTag("show")
                Dim r As ShowType
                If s IsNot Nothing AndAlso [Enum].TryParse(s, False, r) Then Return r
                Return ShowType.NONE
            End Get
            Set(ByVal value As ShowType)
                SetTag("show", If(value = ShowType.NONE, Nothing, value.ToString()))
            End Set
        End Property

        Public Property Status As String
            Get
                Return GetTag("status")
            End Get
            Set(ByVal value As String)
                SetTag("status", value)
            End Set
        End Property

        Friend Property Priority As Integer
            Get
                Dim v As Integer
                Integer.TryParse(GetTag("priority"), v)
                Return v
            End Get
            Set(ByVal value As Integer)
                SetTag("priority", value.ToString())
            End Set
        End Property
    End Class

    Public Class Message
        Inherits agsXMPP.protocol.Base.Stanza

        Public Sub New()
            MyBase.New("message")
        End Sub

        Public Sub New(ByVal [to] As Jid, ByVal type As MessageType, ByVal body As String)
            Me.New()
            Me.To = [to]
            Me.Type = type
            Me.Body = body
        End Sub

        Public Property Type As MessageType
            Get
                Dim r As MessageType
                If [Enum].TryParse(GetAttribute("type"), False, r) Then Return r
                Return MessageType.normal
            End Get
            Set(ByVal value As MessageType)
                SetAttribute("type", If(value = MessageType.normal, Nothing, value.ToString()))
            End Set
        End Property

        ''' <summary>Text of the body element; Nothing when the message has none.</summary>
        Public Property Body As String
            Get
                Return GetTag("body")
            End Get
            Set(ByVal value As String)
                SetTag("body", value)
            End Set
        End Property
    End Class

End Namespace

Namespace agsXMPP.protocol.iq.roster

    Public Enum SubscriptionType
        none
        [to]
        from
        both
        remove
    End Enum

    ''' <summary>One item of the roster (jabber:iq:roster).</summary>
    Public Class RosterItem
        Inherits Element

        Friend Sub New()
            MyBase.New("item")
        End Sub

        Public ReadOnly Property Jid As Jid
            Get
                Return New Jid(GetAttribute("jid"))
            End Get
        End Property

        Public ReadOnly Property Subscription As SubscriptionType
            Get
                Dim r As SubscriptionType
                If [Enum].TryParse(GetAttribute("subscription"), False, r) Then Return r
                Return SubscriptionType.none
            End Get
        End Property
    End Class

End Namespace
