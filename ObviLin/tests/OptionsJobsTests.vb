Imports ObviLin.Enums
Imports ObviLin.Api.Requests
Imports ObviLin.Api.Responses
Imports WebServer.OptionsRoutes
Imports Xunit

''' <summary>CBOE and Yahoo options through MainLoader, as a caller starts them, against the stand-in server.</summary>
Public Class OptionsJobsTests

    ''' <summary>Each expiry with each strike, in the order the stand-in lists them.</summary>
    Private Shared Function Chain(symbol As String) As List(Of Tuple(Of Date, Decimal))
        ' Expiries form the outer loop, so two expiries with strikes 100 and 105 give (e1,100),
        ' (e1,105), (e2,100), (e2,105). Both lists are keyed on today's date.
        Return Expiries(Date.Today).SelectMany(Function(e) Strikes(symbol, Date.Today).Select(Function(k) Tuple.Create(e, k))).ToList()
    End Function

    <Fact>
    Public Sub Cboe_PostsTheFormAndSplitsEachRowIntoCallAndPut()
        Dim log As List(Of LogInfo) = Nothing
        ' Calling HistoricalJobsTests.Load runs that class's shared constructor, which sets up the
        ' server and the proxy this test relies on.
        Dim request = HistoricalJobsTests.Load(Sub(l) l.StartLoadCBOEOptionsData("MSFT"), log)

        Dim stock = CType(request.Response, LoadCBOEOptionDataResponse).Stock
        Assert.Equal("MSFT", stock.Name)
        ' The stock price is expected to be the historical close on the last trading day on or
        ' before today.
        Assert.Equal(WebServer.HistoricalRoutes.Close("MSFT", LastTradingDay(Date.Today)), stock.Price)
        Dim expected = Chain("MSFT")
        Assert.Equal(expected.Select(Function(c) c.Item1), stock.CallOptions.Select(Function(o) o.ExpirationDate))
        Assert.Equal(expected.Select(Function(c) c.Item2), stock.PutOptions.Select(Function(o) o.Strike))
        ' expected(1) is the first expiry with its second strike, assuming there is more than one
        ' strike.
        Dim e = expected(1).Item1, k = expected(1).Item2
        ' The expected name is built from the symbol, the year and day only ("yydd", no month), c
        ' or p, the strike as "0.##" (105.5 gives "105.5", 100 gives "100") and "-C".
        Assert.Equal("MSFT" & e.ToString("yydd") & "c" & k.ToString("0.##") & "-C", stock.CallOptions(1).Name)
        Assert.Equal("MSFT" & e.ToString("yydd") & "p" & k.ToString("0.##") & "-C", stock.PutOptions(1).Name)
        ' The last argument of Premium is False here because a put is read.
        Assert.Equal(Premium("MSFT", LastTradingDay(Date.Today), e, k, False), stock.PutOptions(1).LastSalePrice)
        ' The first five calls carry these exchanges, in this order.
        Assert.Equal(New StockExchange() {StockExchange.ExchangeCommandProvider, StockExchange.ExchangeCBOE, StockExchange.ExchangeAMEX, StockExchange.ExchangeISE, StockExchange.ExchangeBOX},
                     stock.CallOptions.Take(5).Select(Function(o) o.StockExchange).ToArray())
        Assert.Equal(New LogEvent() {LogEvent.RequestStarted, LogEvent.RequetFinished}, log.Select(Function(l) l.LogEvent).ToArray())
    End Sub

    <Fact>
    Public Sub YahooOptions_AsksTheExpiryMonthsThenReadsTheirCallsAndPuts()
        Dim log As List(Of LogInfo) = Nothing
        Dim request = HistoricalJobsTests.Load(Sub(l) l.StartLoadYahooOptionsData("IBM"), log)

        Dim data = CType(request.Response, LoadYahooOptionsDataResponse).YahooOptionData
        Dim expected = Chain("IBM")
        Assert.Equal(expected.Select(Function(c) c.Item1), data.CallOptions.Select(Function(o) o.ExpirationDate))
        Assert.Equal(expected.Select(Function(c) c.Item2), data.PutOptions.Select(Function(o) o.Strike))
        ' The strike is multiplied by 1000 and padded to eight digits, so 185 gives "00185000",
        ' for example "IBM140118C00185000".
        Assert.Equal(expected.Select(Function(c) "IBM" & c.Item1.ToString("yyMMdd") & "C" & (c.Item2 * 1000).ToString("00000000")), data.CallOptions.Select(Function(o) o.Name))
        Assert.All(data.PutOptions, Sub(o) Assert.Contains("P0", o.Name))
        Assert.Equal(Premium("IBM", LastTradingDay(Date.Today), expected(0).Item1, expected(0).Item2, True), data.CallOptions(0).LastSalePrice)
        ' Only RequestStarted is in the Log when OnRequestFinished fires for this job; no finish
        ' entry is expected.
        Assert.Equal(New LogEvent() {LogEvent.RequestStarted}, log.Select(Function(l) l.LogEvent).ToArray())
    End Sub

    <Fact>
    Public Sub YahooOptions_APageWithNoExpiryDatesIsADataError()
        Dim log As List(Of LogInfo) = Nothing
        Dim request = HistoricalJobsTests.Load(Sub(l) l.StartLoadYahooOptionsData("^DJI"), log)

        ' With no expiry dates on the page, the finished request carries the expiry-dates
        ' response, empty, instead of option data.
        Assert.Empty(CType(request.Response, LoadOptionExpirationDatesResponse).ExpireDates)
        Assert.Equal(New LogEvent() {LogEvent.RequestStarted, LogEvent.DataError}, log.Select(Function(l) l.LogEvent).ToArray())
        Assert.All(log, Sub(l) Assert.Equal("^DJI", l.TickerName))
    End Sub

End Class
