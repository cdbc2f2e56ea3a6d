' Extracts option expiration dates from a Yahoo options HTML page. Parse finds the element with id
' "options_content_column_1" and walks the children of its first child. For each child whose
' markup contains "option", it reads the strong and b elements under that child's first child and
' converts their text with Utils.ConvertExpireDateToYahooFrmat. The dates collect in ExpireDates.
' Any exception is swallowed and leaves whatever had been collected.
Imports System.IO
Imports HtmlParser

Namespace Api.Responses
Public Class LoadOptionExpirationDatesResponse
    Inherits IxdeliaWebResponse

#Region "Properties"

    Private ReadOnly _symbolName As String

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbolName As String)
        MyBase.New(manager)

        _symbolName = symbolName
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property ExpireDates() As List(Of String)
        Get
            Return _expireDates
        End Get
    End Property

#End Region

#Region "Overrides of IxdeliaWebResponse"

    Public Overrides Sub Parse(ByRef dataStream As StreamReader)
        Try
            Using streamReader As New StreamReader(dataStream.BaseStream)
                Dim document = HtmlDocument.Create(streamReader.ReadToEnd())

                If Not document Is Nothing Then
                    Dim expireDateNode = _
                        document.Nodes.FindByAttributeNameValue("id", "options_content_column_1", True).Item(0)

                    ' Returning inside the Using block still disposes streamReader and runs
                    ' Finally, so dataStream is closed on this early exit too.
                    If expireDateNode Is Nothing Then Return
                    ' DirectCast throws if the first child is not an HtmlElement. The Catch below
                    ' absorbs that, and the list stays as it was.
                    Dim expireDateContainer = DirectCast(expireDateNode.FirstChild, HtmlElement)

                    If expireDateContainer Is Nothing Then Return

                    For Each smallNode As HtmlNode In expireDateContainer.Nodes
                        ' Contains is a plain substring test on the node's markup, so "option"
                        ' anywhere in it qualifies, including inside attributes or text.
                        If smallNode.Html.Contains("option") Then
                            For Each node As HtmlNode In DirectCast(smallNode.FirstChild, HtmlElement).Nodes

                                If node.IsElement() Then
                                    ' Strong and b elements contribute in the same way. Other
                                    ' element names and non-element nodes are skipped.
                                    If DirectCast(node, HtmlElement).Name = "strong" Then
                                        _expireDates.Add(Utils.ConvertExpireDateToYahooFrmat(DirectCast(node, HtmlElement).Text))
                                    ElseIf DirectCast(node, HtmlElement).Name = "b" Then
                                        _expireDates.Add(Utils.ConvertExpireDateToYahooFrmat(DirectCast(node, HtmlElement).Text))
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End Using
        Catch ex As Exception
        Finally
            If Not dataStream Is Nothing Then dataStream.Close()
        End Try
    End Sub

#End Region

#Region "Fields Declarations"

    ''' <summary>
    ''' Created once per response and only ever appended to, so calling Parse twice on one instance
    ''' adds the dates again. ExpireDates hands out this same live list.
    ''' </summary>
    Private ReadOnly _expireDates As New List(Of String)

#End Region
End Class
End Namespace
