' Turns a Yahoo HTML page for one symbol into a YahooECNRealTimeData. Parse reads the whole
' stream, builds an HtmlDocument and passes it to ECNSQuote, then stores that quote in a new data
' object keyed by the symbol given at construction. Exceptions are swallowed, so
' YahooEncRealTimeData stays Nothing if anything fails before it is assigned.
Imports ObviLin.Api.Data
Imports System.IO
Imports HtmlParser

Namespace Api.Responses
Public Class LoadYahooENCRealTimeDataResponse
    Inherits IxdeliaWebResponse

#Region "Members"

    Private ReadOnly _symbol As String

#End Region

#Region "Properties"

    Private _data As YahooECNRealTimeData

    Public ReadOnly Property YahooEncRealTimeData() As YahooECNRealTimeData
        Get
            Return _data
        End Get
    End Property

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbol As String)
        MyBase.New(manager)

        _symbol = symbol
    End Sub

#End Region

#Region "Overrides of IxdeliaWebResponse"

    Public Overrides Sub Parse(ByRef dataStream As StreamReader)
        Try
            ' Disposing this reader closes the base stream it shares with dataStream, and Finally
            ' then closes dataStream too, so the caller's reader cannot be used after Parse.
            Using streamReader As New StreamReader(dataStream.BaseStream)
                Dim html As String = streamReader.ReadToEnd()

                Dim document As HtmlDocument = HtmlDocument.Create(html)

                If document IsNot Nothing Then
                    Dim data As New ECNSQuote(document)

                    _data = New YahooECNRealTimeData(_symbol)
                    _data.SetQuote(data)
                End If
            End Using
        Catch ex As Exception
        Finally
            If Not dataStream Is Nothing Then dataStream.Close()
        End Try
    End Sub

#End Region
End Class
End Namespace
