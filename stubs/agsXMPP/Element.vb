' Stand-in for agsXMPP (the XMPP client library that ElmeTro uses): agsXMPP.Xml.Dom.Element.
' A small XML element (name, namespace, ordered attributes, text, children) that every stanza
' is built on. ToString gives the XML text that goes on the wire.
Imports System.Linq
Imports System.Text

Namespace agsXMPP.Xml.Dom

    Public Class Element
        Private ReadOnly _attrs As New List(Of KeyValuePair(Of String, String))
        Private ReadOnly _children As New List(Of Element)

        Friend Sub New(ByVal tagName As String)
            Me.TagName = tagName
        End Sub

        Friend Sub New(ByVal tagName As String, ByVal ns As String)
            Me.TagName = tagName
            Me.Namespace = ns
        End Sub

        Friend Property TagName As String
        ''' <summary>Namespace URI; written as xmlns when it differs from the parent's.</summary>
        Friend Property [Namespace] As String = ""
        Friend Property Parent As Element
        ''' <summary>Text content of this element (not of its children).</summary>
        Friend Property Value As String = ""

        Friend ReadOnly Property ChildElements As List(Of Element)
            Get
                Return _children
            End Get
        End Property

        Friend Function GetAttribute(ByVal name As String) As String
            For Each a In _attrs
                If a.Key = name Then Return a.Value
            Next
            Return Nothing
        End Function

        ''' <summary>Sets (keeping its place) or appends an attribute; Nothing removes it.</summary>
        Friend Sub SetAttribute(ByVal name As String, ByVal value As String)
            Dim i = _attrs.FindIndex(Function(a) a.Key = name)
            If value Is Nothing Then
                If i >= 0 Then _attrs.RemoveAt(i)
            ElseIf i >= 0 Then
                _attrs(i) = New KeyValuePair(Of String, String)(name, value)
            Else
                _attrs.Add(New KeyValuePair(Of String, String)(name, value))
            End If
        End Sub

        Friend Function AddChild(ByVal child As Element) As Element
            child.Parent = Me
            _children.Add(child)
            Return child
        End Function

        ''' <summary>First direct child with this name (and namespace, when one is given).</summary>
        Friend Function SelectSingleElement(ByVal name As String, Optional ByVal ns As String = Nothing) As Element
            For Each c In _children
                If c.TagName = name AndAlso (ns Is Nothing OrElse c.EffectiveNamespace = ns) Then Return c
            Next
            Return Nothing
        End Function

        ''' <summary>Text of the named child, or Nothing when there is no such child.</summary>
        Friend Function GetTag(ByVal name As String) As String
            Dim c = SelectSingleElement(name)
            Return If(c Is Nothing, Nothing, c.Value)
        End Function

        ''' <summary>Sets the text of the named child, creating it; Nothing removes the child.</summary>
        Friend Sub SetTag(ByVal name As String, ByVal text As String)
            Dim c = SelectSingleElement(name)
            If text Is Nothing Then
                If c IsNot Nothing Then _children.Remove(c)
                Return
            End If
            If c Is Nothing Then c = AddChild(New Element(name))
            c.Value = text
        End Sub

        Friend ReadOnly Property EffectiveNamespace As String
            Get
                If Me.Namespace <> "" OrElse Parent Is Nothing Then Return Me.Namespace
                Return Parent.EffectiveNamespace
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder()
            WriteTo(sb)
            Return sb.ToString()
        End Function

        Private Sub WriteTo(ByVal sb As StringBuilder)
            sb.Append("<"c).Append(TagName)
            Dim parentNs = If(Parent Is Nothing, "", Parent.EffectiveNamespace)
            If Me.Namespace <> "" AndAlso Me.Namespace <> parentNs Then
                sb.Append(" xmlns=""").Append(Escape(Me.Namespace, True)).Append(""""c)
            End If
            For Each a In _attrs.OrderBy(Function(x) AttributeRank(x.Key))
                sb.Append(" "c).Append(a.Key).Append("=""").Append(Escape(a.Value, True)).Append(""""c)
            Next
            If Value = "" AndAlso _children.Count = 0 Then
                sb.Append("/>")
                Return
            End If
            sb.Append(">"c).Append(Escape(Value, False))
            For Each c In _children
                c.WriteTo(sb)
            Next
            sb.Append("</").Append(TagName).Append(">"c)
        End Sub

        ''' <summary>Attributes are written in one fixed order - from, to, type, id, then the rest
        ''' as they came - because servers reorder them (prosody keeps them in a hash) while readers
        ''' of ToString look for e.g. type right after xmlns.</summary>
        Private Shared Function AttributeRank(ByVal name As String) As Integer
            Dim i = Array.IndexOf(RankedAttributes, name)
            Return If(i < 0, RankedAttributes.Length, i)
        End Function

        Private Shared ReadOnly RankedAttributes As String() = {"from", "to", "type", "id"}

        Friend Shared Function Escape(ByVal s As String, ByVal inAttribute As Boolean) As String
            If s Is Nothing Then Return ""
            s = s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
            If inAttribute Then s = s.Replace("""", "&quot;")
            Return s
        End Function
    End Class

End Namespace
