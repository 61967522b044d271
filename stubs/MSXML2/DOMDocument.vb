' Stand-in for the MSXML2 COM library (DOMDocument30 and its node types), which can't be had
' here. Only what ElmeTro's code calls, handed on to System.Xml: a document parses with
' loadXML, selectNodes/selectSingleNode take XPath, getElementsByTagName takes a tag name or a
' path of tag names (with [@attr='x'] tests) matched anywhere below, and text gives a node's
' text with the outer white space trimmed. Nodes are wrappers made afresh on each call.
Imports System.Collections
Imports System.Linq
Imports System.Xml

''' <summary>A node of a document (element, attribute, text, ... or the document itself).</summary>
Public Class IXMLDOMNode
    Friend ReadOnly Node As XmlNode

    Friend Sub New(node As XmlNode)
        Me.Node = node
    End Sub

    Friend Shared Function Wrap(node As XmlNode) As IXMLDOMNode
        If node Is Nothing Then Return Nothing
        If TypeOf node Is XmlElement Then Return New IXMLDOMElement(node)
        Return New IXMLDOMNode(node)
    End Function

    Public ReadOnly Property nodeName As String
        Get
            Return Node.Name
        End Get
    End Property

    ''' <summary>The text of the node and all below it, outer white space trimmed.</summary>
    Public Property text As String
        Get
            Return Node.InnerText.Trim(" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf)
        End Get
        Set(value As String)
            Node.InnerText = value
        End Set
    End Property

    ''' <summary>The node written out as XML.</summary>
    Public ReadOnly Property xml As String
        Get
            Return Node.OuterXml
        End Get
    End Property

    Public ReadOnly Property childNodes As IXMLDOMNodeList
        Get
            Return New IXMLDOMNodeList(Node.ChildNodes.Cast(Of XmlNode)())
        End Get
    End Property

    Public Function hasChildNodes() As Boolean
        Return Node.HasChildNodes
    End Function

    Public ReadOnly Property attributes As IXMLDOMNamedNodeMap
        Get
            Return If(Node.Attributes Is Nothing, Nothing, New IXMLDOMNamedNodeMap(Node.Attributes))
        End Get
    End Property

    Public Function selectNodes(queryString As String) As IXMLDOMNodeList
        Return New IXMLDOMNodeList(Node.SelectNodes(queryString).Cast(Of XmlNode)())
    End Function

    ''' <summary>The first node the XPath finds, or Nothing.</summary>
    Public Function selectSingleNode(queryString As String) As IXMLDOMNode
        Return Wrap(Node.SelectSingleNode(queryString))
    End Function

    ''' <summary>
    ''' Elements below this node whose name (with prefix) is tagName, "*" for all; tagName may
    ''' also be a path such as "LIST/NAME" or "VOUCHER[@ACTION='Create']".
    ''' </summary>
    Public Function getElementsByTagName(tagName As String) As IXMLDOMNodeList
        Dim steps = tagName.Split("/"c)
        For i = 0 To steps.Length - 1
            Dim bracket = steps(i).IndexOf("["c)
            Dim name = If(bracket < 0, steps(i), steps(i).Substring(0, bracket))
            Dim tests = If(bracket < 0, "", steps(i).Substring(bracket))
            steps(i) = If(name = "*", "*", "*[name()='" & name & "']") & tests
        Next
        Return selectNodes(".//" & String.Join("/", steps))
    End Function

    ''' <summary>Adds newChild (also one of another document) as last child; returns the node added.</summary>
    Public Function appendChild(newChild As IXMLDOMNode) As IXMLDOMNode
        Return Wrap(Node.AppendChild(Adopt(newChild)))
    End Function

    ''' <summary>Puts newChild in the place of oldChild; returns oldChild.</summary>
    Public Function replaceChild(newChild As IXMLDOMNode, oldChild As IXMLDOMNode) As IXMLDOMNode
        Return Wrap(Node.ReplaceChild(Adopt(newChild), oldChild.Node))
    End Function

    ' A node of another document is copied into this one, as MSXML lets such nodes move.
    Private Function Adopt(child As IXMLDOMNode) As XmlNode
        Dim owner = If(TryCast(Node, XmlDocument), Node.OwnerDocument)
        If child.Node.OwnerDocument Is owner Then Return child.Node
        Return owner.ImportNode(child.Node, True)
    End Function
End Class

Public Class IXMLDOMElement
    Inherits IXMLDOMNode

    Friend Sub New(node As XmlNode)
        MyBase.New(node)
    End Sub
End Class

''' <summary>An XML document: parse text with loadXML, then query it.</summary>
Public Class DOMDocument30
    Inherits IXMLDOMNode

    Public Sub New()
        MyBase.New(New XmlDocument() With {.XmlResolver = Nothing, .PreserveWhitespace = False})
    End Sub

    Private ReadOnly Property Document As XmlDocument
        Get
            Return DirectCast(Node, XmlDocument)
        End Get
    End Property

    ''' <summary>Kept for the callers; loading is always synchronous.</summary>
    Public Property async As Boolean = True

    ''' <summary>Kept for the callers; outside entities and DTDs are never fetched.</summary>
    Public Property resolveExternals As Boolean

    Private lastError As New IXMLDOMParseError("", "")

    ''' <summary>A new element named tagName, of this document but not yet placed in it.</summary>
    Public Function createElement(tagName As String) As IXMLDOMElement
        Return New IXMLDOMElement(Document.CreateElement(tagName))
    End Function

    ''' <summary>Why the last loadXML failed (empty after a success).</summary>
    Public ReadOnly Property parseError As IXMLDOMParseError
        Get
            Return lastError
        End Get
    End Property

    ''' <summary>Parses xmlString into the document; False (and an empty document) when it is not well-formed.</summary>
    Public Function loadXML(xmlString As String) As Boolean
        Dim settings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing}
        Try
            Using reader = XmlReader.Create(New IO.StringReader(If(xmlString, "")), settings)
                Document.Load(reader)
            End Using
            lastError = New IXMLDOMParseError("", "")
            Return True
        Catch ex As XmlException
            Document.RemoveAll()
            lastError = New IXMLDOMParseError(ex.Message, SourceLine(xmlString, ex.LineNumber))
            Return False
        End Try
    End Function

    Private Shared Function SourceLine(xmlString As String, lineNumber As Integer) As String
        Dim lines = If(xmlString, "").Split(ControlChars.Lf)
        If lineNumber < 1 OrElse lineNumber > lines.Length Then Return ""
        Return lines(lineNumber - 1).TrimEnd(ControlChars.Cr)
    End Function
End Class

Public Class DOMDocument30Class
    Inherits DOMDocument30
End Class

''' <summary>Nodes found by a query, in document order; a snapshot.</summary>
Public Class IXMLDOMNodeList
    Implements IEnumerable

    Private ReadOnly nodes As List(Of XmlNode)
    Private position As Integer

    Friend Sub New(nodes As IEnumerable(Of XmlNode))
        Me.nodes = nodes.ToList()
    End Sub

    Public ReadOnly Property length As Integer
        Get
            Return nodes.Count
        End Get
    End Property

    ''' <summary>Node number index (from 0), or Nothing past the end.</summary>
    Default Public ReadOnly Property item(index As Integer) As IXMLDOMNode
        Get
            If index < 0 OrElse index >= nodes.Count Then Return Nothing
            Return IXMLDOMNode.Wrap(nodes(index))
        End Get
    End Property

    ''' <summary>The next node on each call, from the first; Nothing past the end.</summary>
    Public Function nextNode() As IXMLDOMNode
        position += 1
        Return item(position - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return nodes.Select(Function(n) IXMLDOMNode.Wrap(n)).GetEnumerator()
    End Function
End Class

''' <summary>The attributes of an element.</summary>
Public Class IXMLDOMNamedNodeMap
    Private ReadOnly map As XmlAttributeCollection

    Friend Sub New(map As XmlAttributeCollection)
        Me.map = map
    End Sub

    Public ReadOnly Property length As Integer
        Get
            Return map.Count
        End Get
    End Property

    Default Public ReadOnly Property item(index As Integer) As IXMLDOMNode
        Get
            If index < 0 OrElse index >= map.Count Then Return Nothing
            Return IXMLDOMNode.Wrap(map(index))
        End Get
    End Property
End Class

Public Class IXMLDOMParseError
    Friend Sub New(reason As String, srcText As String)
        Me.reason = reason
        Me.srcText = srcText
    End Sub

    Public ReadOnly Property reason As String
    Public ReadOnly Property srcText As String
End Class
