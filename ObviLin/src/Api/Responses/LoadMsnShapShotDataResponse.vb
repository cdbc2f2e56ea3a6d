' Parses an MSN Money HTML page that holds quote tables for several symbols into one
' MsnSnapShotData. Each table with class "mnymnyTbl" becomes an MsnSnapShotQuote, paired by index
' with the symbol at the same position in the comma-separated list given at construction. Any
' exception is swallowed, leaving RealTimeData as filled so far, or Nothing if nothing was
' created.
Imports ObviLin.Api.Data
Imports System.IO
Imports HtmlParser

Namespace Api.Responses
Public Class LoadMsnShapShotDataResponse
    Inherits IxdeliaWebResponse

#Region "Members"

    Private ReadOnly _symbolList As String

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbolList As String)
        MyBase.New(manager)

        _symbolList = symbolList
    End Sub

#End Region

#Region "Properties"

    Private _realTimeData As MsnSnapShotData

    Public ReadOnly Property RealTimeData() As MsnSnapShotData
        Get
            Return _realTimeData
        End Get
    End Property

#End Region

#Region "Overrides of IxdeliaWebResponse"

    Public Overrides Sub Parse(ByRef dataStream As StreamReader)
        Try
            ' This new reader wraps the caller's base stream, so disposing it closes that stream.
            ' The Finally block then closes dataStream as well.
            Using streamReader As New StreamReader(dataStream.BaseStream)
                Dim html = streamReader.ReadToEnd()

                Dim document As HtmlDocument = HtmlDocument.Create(html)

                If document IsNot Nothing Then
                    _realTimeData = New MsnSnapShotData()

                    Dim nodes = document.Nodes.FindByName("table", True).FindByAttributeNameValue("class", "mnymnyTbl")

                    Dim list = GetSymbols(_symbolList)

                    ' Tables and symbols are matched by position, so the page must present tables
                    ' in the same order as the symbol list. If there are more tables than symbols,
                    ' list(i) throws, the Catch absorbs it, and the quotes added before that point
                    ' stay.
                    For i As Int32 = 0 To nodes.Count - 1
                        Dim node = nodes.Item(i)

                        If node IsNot Nothing And node.IsElement() Then
                            Dim msnStock = New MsnSnapShotQuote()

                            msnStock.ParseQuoteTable(DirectCast(node, HtmlElement), list(i))

                            _realTimeData.Stocks.Add(msnStock)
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

#Region "Methods"

    Private Function GetSymbols(ByRef s As String) As List(Of String)
        ' Splitting "A,B" gives "A" and "B". An empty string gives a single empty entry.
        Dim symbolList As String() = s.Split(","c)

        Return symbolList.ToList()
    End Function

#End Region
End Class
End Namespace
