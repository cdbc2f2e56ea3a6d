' Requests the Yahoo quotes CSV for one symbol and pairs it with LoadYahooSnapShotDataResponse.
Imports ObviLin.Api.Responses

Namespace Api.Requests
Public Class LoadYahooSnapShotDataRequest
    Inherits IxdeliaRequest

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbol As String)
        MyBase.New(manager)

        Me.SymbolName = symbol
    End Sub

#End Region

#Region "Overrides of IxdeliaRequest"

    Public Overrides Sub CreateResponse()
        Response = New LoadYahooSnapShotDataResponse(Manager, SymbolName)
    End Sub

    Public Overrides Function GetRequestUrl() As String
        Dim stringBuilder As New Text.StringBuilder()

        ' The URL ends with "&f=" and no value after it, so the request sends no field codes.
        stringBuilder.Append(YahooBaseServer).Append("/d/quotes.csv?s=").Append(SymbolName).Append("&f=")

        Return stringBuilder.ToString()
    End Function

#End Region
End Class
End Namespace
