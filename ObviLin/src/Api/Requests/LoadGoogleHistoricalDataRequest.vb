' Builds a GET URL for one symbol's historical prices from a periodicity and a date range, and
' creates a LoadGoogleHistoricalDataResponse for the reply. The base class issues the request.
Imports System.Text

Namespace Api.Requests

    Public Class LoadGoogleHistoricalDataRequest
        Inherits IxdeliaRequest

        Private ReadOnly periodicity As String
        Private ReadOnly startDate As Date
        Private ReadOnly endDate As Date

        Public Sub New(manager As Manager, ByRef symbol As String, ByRef periodicity As String, ByRef startDate As Date, ByRef endDate As Date)
            MyBase.New(manager)
            SymbolName = symbol
            Me.periodicity = periodicity
            Me.startDate = startDate
            Me.endDate = endDate
        End Sub

        Public Overrides Function GetRequestUrl() As String
            Dim url = New StringBuilder
            ' The symbol and periodicity are inserted as given, and Utils.QueryGoogleDate formats
            ' both dates; the trailing parameters are fixed.
            url.Append(GoogleServer).Append("/ichart.finance?s=").Append(SymbolName).Append("&g=").Append(periodicity).Append("&scale=on&a=").Append(Utils.QueryGoogleDate(startDate)).Append("&b=").Append(Utils.QueryGoogleDate(endDate)).Append("&z=461&p=1&ta=no")
            Return url.ToString
        End Function

        Public Overrides Sub CreateResponse()
            Response = New Responses.LoadGoogleHistoricalDataResponse(Manager, SymbolName)
        End Sub

    End Class

End Namespace
