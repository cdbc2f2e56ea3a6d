' Requests the options page for one symbol from YahooBaseServer and pairs it with
' LoadOptionExpirationDatesResponse, which reads expiration dates out of that HTML.
Imports ObviLin.Api.Responses

Namespace Api.Requests
Public Class LoadOptionExpirationDatesRequest
    Inherits IxdeliaRequest

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbol As String)
        MyBase.New(manager)

        SymbolName = symbol
    End Sub

#End Region

#Region "Overrides of IxdeliaRequest"

    Public Overrides Sub CreateResponse()
        Response = New LoadOptionExpirationDatesResponse(Manager, SymbolName)
    End Sub

    Public Overrides Function GetRequestUrl() As String
        Dim stringBuilder As New Text.StringBuilder()

        ' For symbol "XYZ" the appended path is "/q/op?s=XYZ+Options".
        stringBuilder.Append(YahooBaseServer).Append("/q/op?s=").Append(SymbolName).Append("+Options")

        Return stringBuilder.ToString()
    End Function

#End Region
End Class
End Namespace
