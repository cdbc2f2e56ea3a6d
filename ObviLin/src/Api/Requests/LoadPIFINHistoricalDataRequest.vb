' Requests historical data for one symbol over a date range from PFINServer. The start and end
' dates are used only to build the URL, while the response is created with just the symbol.
Imports ObviLin.Api.Responses

Namespace Api.Requests
Public Class LoadPIFINHistoricalDataRequest
    Inherits IxdeliaRequest

#Region "Members"

    Private _startDate As Date
    Private _endDate As Date

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbol As String, ByRef startDate As Date, ByRef endDate As Date)
        MyBase.New(manager)

        Me.SymbolName = symbol
        _startDate = startDate
        _endDate = endDate
    End Sub

#End Region

#Region "Overrides of IxdeliaRequest"

    Public Overrides Sub CreateResponse()
        Response = New LoadPIFINHistoricalDataResponse(Manager, SymbolName)
    End Sub

    Public Overrides Function GetRequestUrl() As String
        Dim stringBuilder As New Text.StringBuilder()

        ' Both dates are written as eight digits (four-digit year, then two-digit month and day,
        ' zero-padded). The order of the two dates is passed on exactly as given to the
        ' constructor.
        stringBuilder.Append(PFINServer).Append("?symbol=").Append(SymbolName).Append("&startDate=").Append(_startDate.ToString("yyyyMMdd")).Append("&endDate=").Append(_endDate.ToString("yyyyMMdd"))

        Return stringBuilder.ToString()
    End Function

#End Region
End Class
End Namespace
