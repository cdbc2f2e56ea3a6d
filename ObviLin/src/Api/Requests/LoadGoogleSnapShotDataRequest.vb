' Builds a snapshot request for one symbol against GoogleServer and pairs it with
' LoadGoogleSnapShotDataResponse. The constructor stores the symbol, and both CreateResponse and
' GetRequestUrl read it later.
Imports ObviLin.Api.Responses

Namespace Api.Requests
Public Class LoadGoogleSnapShotDataRequest
    Inherits IxdeliaRequest

#Region "Constructors and Destructors"
    Public Sub New(ByVal manager As Manager, ByRef symbol As String)
        MyBase.New(manager)
        SymbolName = symbol
    End Sub

#End Region

#Region "Overrides of IxdeliaRequest"

    Public Overrides Sub CreateResponse()
       Response = New LoadGoogleSnapShotDataResponse(Manager, SymbolName)
    End Sub

    Public Overrides Function GetRequestUrl() As String
        Dim stringBuilder As New Text.StringBuilder()

        ' The exchange prefix is fixed. For symbol "ABC" the query part becomes "?q=NASDAQ:ABC"
        ' after GoogleServer.
        stringBuilder.Append(GoogleServer).Append("?q=NASDAQ:").Append(SymbolName)

        Return stringBuilder.ToString()
    End Function

#End Region
End Class
End Namespace
