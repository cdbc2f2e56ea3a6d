' Requests historical prices for one symbol from YahooServer as CSV, over a date range and at a
' periodicity string passed through unchanged. The read-only fields feed only GetRequestUrl, and
' the response receives just the symbol.
Imports ObviLin.Api.Responses

Namespace Api.Requests
Public Class LoadYahooHistoricalDataRequest
    Inherits IxdeliaRequest

#Region "Members"

    Private ReadOnly _startDate As Date
    Private ReadOnly _endDate As Date
    Private ReadOnly _periodicity As String

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef startDate As Date, ByRef endDate As Date, ByRef symbol As String, ByRef periodicity As String)
        MyBase.New(manager)

        Me._startDate = startDate
        Me._endDate = endDate
        Me.SymbolName = symbol
        _periodicity = periodicity
    End Sub

#End Region

#Region "Overrides of IxdeliaRequest"

    Public Overrides Function GetRequestUrl() As String
        Dim stringBuilder As New Text.StringBuilder()

        ' Months are sent zero-based (Month - 1), while days and years are sent as they are. A
        ' start in month 3 on day 5 gives "&a=2&b=5". The periodicity string goes out verbatim
        ' after "&g=".
        stringBuilder.Append(YahooServer).Append("?s=").Append(SymbolName).Append("&a=").Append(_startDate.Month - 1).Append("&b=").Append(_startDate.Day).Append("&c=").Append(_startDate.Year).Append("&d=").Append(_endDate.Month - 1).Append("&e=").Append(_endDate.Day).Append("&f=").Append(_endDate.Year).Append("&g=").Append(_periodicity).Append("&x=.csv")

        Return stringBuilder.ToString()
    End Function

    Public Overrides Sub CreateResponse()
        Response = New LoadYahooHistoricalDataResponse(Manager, SymbolName)
    End Sub

#End Region
End Class
End Namespace
