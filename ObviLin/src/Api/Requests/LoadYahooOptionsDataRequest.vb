' Requests options data for one symbol across a list of expiration dates from YahooApiServer with
' XML output. CreateExpireDatesList turns the dates into repeated "e" parameters, and the whole
' URL is escaped before it is returned. The response is created with only the symbol.
Imports ObviLin.Api.Responses

Namespace Api.Requests
Public Class LoadYahooOptionsDataRequest
    Inherits IxdeliaRequest

    Private ReadOnly _expireDates As List(Of String)

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbol As String, ByRef expDates As IEnumerable(Of String))
        MyBase.New(manager)

        Me.SymbolName = symbol
        ' DirectCast needs the passed sequence to actually be a List(Of String). Any other
        ' IEnumerable implementation throws InvalidCastException here.
        Me._expireDates = DirectCast(expDates, List(Of String))
    End Sub

#End Region

#Region "Overrides of IxdeliaRequest"

    Public Overrides Sub CreateResponse()
        Response = New LoadYahooOptionsDataResponse(Manager, SymbolName)
    End Sub

    Public Overrides Function GetRequestUrl() As String
        Dim stringBuilder As New Text.StringBuilder()

        stringBuilder.Append(YahooApiServer).Append("?v=1&f=sl1d1t1c1ohgv&e=.csv").Append("&s=").Append(SymbolName).Append("/applyoptionsfields").Append("&e=.csv").Append(CreateExpireDatesList()).Append("&output=").Append("xml")

        ' EscapeUriString percent-encodes characters such as spaces. It leaves reserved characters
        ' like "&", "=", "?" and "/" in place, so the query structure is kept.
        Return Uri.EscapeUriString(stringBuilder.ToString())
    End Function

#End Region

#Region "Methods"

    Private Function CreateExpireDatesList() As String
        Dim stringBuilder As New Text.StringBuilder()
        For i As Integer = 0 To _expireDates.Count - 1
            Dim s As String = _expireDates.Item(i)

            ' Every date except the last is followed by "&e=.csv". Dates D1 and D2 give
            ' "&e=D1/applyoptionsfields&e=.csv&e=D2/applyoptionsfields", and an empty list gives
            ' "".
            If i <> _expireDates.Count - 1 Then
                stringBuilder.Append("&e=").Append(s).Append("/applyoptionsfields").Append("&e=.csv")
            Else
                stringBuilder.Append("&e=").Append(s).Append("/applyoptionsfields")
            End If
        Next

        Return stringBuilder.ToString()
    End Function

#End Region
End Class
End Namespace
