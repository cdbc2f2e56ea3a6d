Imports ObviLin.Api.Responses

Namespace Api.Requests
''' <summary>
''' Builds the Yahoo dividend-history URL for one symbol and date range, and pairs it with a
''' LoadYahooDividendsDataResponse for the same symbol.
''' </summary>
Public Class LoadYahooDividendsDataRequest
    Inherits IxdeliaRequest

#Region "Members"

    ''' <summary>
    ''' The two ends of the range are fixed once the constructor runs, and GetRequestUrl is their
    ''' only reader. Nothing checks that the start date comes before the end date.
    ''' </summary>
    Private ReadOnly _startDate As Date
    Private ReadOnly _endDate As Date

#End Region

#Region "Constructors and Destructors"

    ''' <summary>
    ''' The ByRef parameters are only read here, so the caller's variables are never changed.
    ''' </summary>
    Public Sub New(ByVal manager As Manager, ByRef symbol As String, ByRef startDate As Date, ByRef endDate As Date)
        MyBase.New(manager)

        Me.SymbolName = symbol
        _startDate = startDate
        _endDate = endDate
    End Sub

#End Region

#Region "Overrides of IxdeliaRequest"

    ''' <summary>
    ''' The response gets the same SymbolName that goes into the URL, so the parsed data is tagged
    ''' with the symbol that was asked for.
    ''' </summary>
    Public Overrides Sub CreateResponse()
        Response = New LoadYahooDividendsDataResponse(Manager, SymbolName)
    End Sub

    Public Overrides Function GetRequestUrl() As String
        Dim stringBuilder As New Text.StringBuilder()

        ' Months go out zero-based in a and d, while days and years do not. 15 March 2012 gives
        ' a=2&b=15&c=2012. g is fixed to v here.
        stringBuilder.Append(YahooServer).Append("?s=").Append(SymbolName).Append("&a=").Append(Month(_startDate) - 1).Append("&b=").Append(Day(_startDate)).Append("&c=").Append(Year(_startDate)).Append("&d=").Append(Month(_endDate) - 1).Append("&e=").Append(Day(_endDate)).Append("&f=").Append(Year(_endDate)).Append("&g=v")

        ' The string is returned without escaping, so SymbolName goes into the query exactly as
        ' given.
        Return stringBuilder.ToString()
    End Function

#End Region
End Class
End Namespace
