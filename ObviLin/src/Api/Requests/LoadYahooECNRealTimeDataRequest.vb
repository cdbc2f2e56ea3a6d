' Requests the Yahoo "/q/bc" page for one symbol. It pairs that page with
' LoadYahooENCRealTimeDataResponse, which builds an ECNSQuote from the returned HTML.
Imports ObviLin.Api.Responses

Namespace Api.Requests
Public Class LoadYahooECNRealTimeDataRequest
    Inherits IxdeliaRequest

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbol As String)
        MyBase.New(manager)

        SymbolName = symbol
    End Sub

#End Region

#Region "Overrides of IxdeliaRequest"

    Public Overrides Sub CreateResponse()
        Response = New LoadYahooENCRealTimeDataResponse(Manager, SymbolName)
    End Sub

    Public Overrides Function GetRequestUrl() As String
        Dim stringBuilder As New Text.StringBuilder()

        stringBuilder.Append(YahooBaseServer).Append("/q/bc?s=").Append(SymbolName)

        Return stringBuilder.ToString()
    End Function

#End Region
End Class
End Namespace
