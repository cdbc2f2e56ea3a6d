' Stand-in for the HtmlParser library the ObviLin parsers import (HtmlDocument.Create, HtmlNode,
' HtmlElement, HtmlNodeCollection with its Find... calls). Only the members the parsers call; the
' parsing itself is handed on to the HtmlAgilityPack package. Text nodes of whitespace only are
' dropped, element names are matched case-insensitively, results come in document order.
Imports HAP = HtmlAgilityPack

Public Class HtmlDocument

    Private ReadOnly _nodes As New HtmlNodeCollection

    ''' <summary>The top-level nodes of the document.</summary>
    Public ReadOnly Property Nodes As HtmlNodeCollection
        Get
            Return _nodes
        End Get
    End Property

    Public Shared Function Create(html As String) As HtmlDocument
        Dim source As New HAP.HtmlDocument
        source.LoadHtml(If(html, String.Empty))
        Dim document As New HtmlDocument
        HtmlElement.AddChildren(source.DocumentNode, Nothing, document.Nodes)
        Return document
    End Function

End Class

Public MustInherit Class HtmlNode

    ''' <summary>The enclosing element; Nothing at the top level.</summary>
    Public Property Parent As HtmlElement

    ''' <summary>The node's HTML as it stands in the page (an element with its content).</summary>
    Public MustOverride ReadOnly Property Html As String

    Public Function IsElement() As Boolean
        Return TypeOf Me Is HtmlElement
    End Function

    Public Overridable ReadOnly Property FirstChild As HtmlNode
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property LastChild As HtmlNode
        Get
            Return Nothing
        End Get
    End Property

End Class

Public Class HtmlText
    Inherits HtmlNode

    Private ReadOnly _html As String

    Public Sub New(html As String)
        _html = html
    End Sub

    Public Overrides ReadOnly Property Html As String
        Get
            Return _html
        End Get
    End Property

    ''' <summary>The decoded text.</summary>
    Friend ReadOnly Property Text As String
        Get
            Return HAP.HtmlEntity.DeEntitize(_html)
        End Get
    End Property

End Class

Public Class HtmlElement
    Inherits HtmlNode

    Private ReadOnly _source As HAP.HtmlNode
    Private ReadOnly _nodes As New HtmlNodeCollection

    Private Sub New(source As HAP.HtmlNode)
        _source = source
    End Sub

    ''' <summary>The tag name in lower case.</summary>
    Public ReadOnly Property Name As String
        Get
            Return _source.Name.ToLowerInvariant()
        End Get
    End Property

    Public ReadOnly Property Nodes As HtmlNodeCollection
        Get
            Return _nodes
        End Get
    End Property

    ''' <summary>The value of the attribute, or Nothing when the element has none of that name.</summary>
    Friend Function GetAttribute(attributeName As String) As String
        Dim a = _source.Attributes(attributeName)
        Return If(a Is Nothing, Nothing, HAP.HtmlEntity.DeEntitize(a.Value))
    End Function

    ''' <summary>The element's own text: its text children, decoded, joined in order.</summary>
    Public ReadOnly Property Text As String
        Get
            Dim result As New Text.StringBuilder
            For Each n In _nodes
                If TypeOf n Is HtmlText Then result.Append(DirectCast(n, HtmlText).Text)
            Next
            Return result.ToString()
        End Get
    End Property

    Public Overrides ReadOnly Property Html As String
        Get
            Return _source.OuterHtml
        End Get
    End Property

    Public Overrides ReadOnly Property FirstChild As HtmlNode
        Get
            Return _nodes(0)
        End Get
    End Property

    Public Overrides ReadOnly Property LastChild As HtmlNode
        Get
            Return _nodes(_nodes.Count - 1)
        End Get
    End Property

    Friend Shared Sub AddChildren(source As HAP.HtmlNode, parent As HtmlElement, target As HtmlNodeCollection)
        For Each child In source.ChildNodes
            Dim node As HtmlNode = Nothing
            Select Case child.NodeType
                Case HAP.HtmlNodeType.Element
                    Dim element As New HtmlElement(child)
                    AddChildren(child, element, element.Nodes)
                    node = element
                Case HAP.HtmlNodeType.Text
                    Dim html = DirectCast(child, HAP.HtmlTextNode).Text
                    If html.Trim(" "c, vbTab(0), vbCr(0), vbLf(0), vbFormFeed(0)).Length > 0 Then node = New HtmlText(html)
            End Select
            If node IsNot Nothing Then
                node.Parent = parent
                target.Add(node)
            End If
        Next
    End Sub

End Class

''' <summary>
''' Nodes in document order. An index past either end gives Nothing. The Find... calls look at
''' the nodes of the collection and, with searchChildren, at all nodes below them.
''' </summary>
Public Class HtmlNodeCollection
    Implements IEnumerable(Of HtmlNode)

    Private ReadOnly _items As New List(Of HtmlNode)

    Default Public ReadOnly Property Item(index As Integer) As HtmlNode
        Get
            If index < 0 OrElse index >= _items.Count Then Return Nothing
            Return _items(index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _items.Count
        End Get
    End Property

    Friend Sub Add(node As HtmlNode)
        _items.Add(node)
    End Sub

    Public Function FindByName(name As String, Optional searchChildren As Boolean = True) As HtmlNodeCollection
        Return Find(Function(e) String.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase), searchChildren)
    End Function

    Public Function FindByAttributeName(attributeName As String, Optional searchChildren As Boolean = True) As HtmlNodeCollection
        Return Find(Function(e) e.GetAttribute(attributeName) IsNot Nothing, searchChildren)
    End Function

    Public Function FindByAttributeNameValue(attributeName As String, attributeValue As String, Optional searchChildren As Boolean = True) As HtmlNodeCollection
        Return Find(Function(e) e.GetAttribute(attributeName) = attributeValue, searchChildren)
    End Function

    Private Function Find(match As Func(Of HtmlElement, Boolean), searchChildren As Boolean) As HtmlNodeCollection
        Dim result As New HtmlNodeCollection
        AddMatches(Me, match, searchChildren, result)
        Return result
    End Function

    Private Shared Sub AddMatches(nodes As HtmlNodeCollection, match As Func(Of HtmlElement, Boolean), searchChildren As Boolean, result As HtmlNodeCollection)
        For Each node In nodes._items
            Dim element = TryCast(node, HtmlElement)
            If element Is Nothing Then Continue For
            If match(element) Then result.Add(element)
            If searchChildren Then AddMatches(element.Nodes, match, True, result)
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of HtmlNode) Implements IEnumerable(Of HtmlNode).GetEnumerator
        Return _items.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator()
    End Function

End Class
