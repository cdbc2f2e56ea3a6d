Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports ObviLin.Api.Data
Imports ObviLin.Api.Requests
Imports ObviLin.Api.Responses
Imports WebServer.HistoricalRoutes
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Historical prices and dividends (Yahoo, Google, PIFIN) through MainLoader, as a caller starts them, against the stand-in server.</summary>
Public Class HistoricalJobsTests

    ''' <summary>
    ''' Shared by every test class: RealTimeJobsTests reads this field, and OptionsJobsTests calls
    ''' Load, so whichever class is touched first runs the shared constructor below and creates the
    ''' one server.
    ''' </summary>
    Friend Shared ReadOnly Server As WebServer.Server

    ''' <summary>
    ''' Runs once, before the first use of the class. It sends every WebRequest through the server's
    ''' port as a proxy, so requests for outside hosts reach the local server. AbortPending swaps
    ''' this global proxy and then restores it. The assembly attribute above turns off parallel
    ''' tests, which keeps two tests from racing on that global setting.
    ''' </summary>
    Shared Sub New()
        Server = New WebServer.Server(Path.GetTempPath())
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", Server.Port)
    End Sub

    ''' <summary>Starts a job and gives the request OnRequestFinished hands back, with the Log then.</summary>
    Friend Shared Function Load(start As Action(Of MainLoader), ByRef log As List(Of LogInfo), Optional ByRef errorStatus As HttpStatusCode = Nothing) As IxdeliaRequest
        ' A fresh loader on each call, so its Log holds only this job's entries.
        Dim loader As New MainLoader
        ' status keeps its default, 0, unless OnRequestWebExceprion fires.
        Dim finished As IxdeliaRequest = Nothing, status As HttpStatusCode
        Dim done As New ManualResetEvent(False)
        ' The handler sets finished before it signals done, so the value is in place when WaitOne
        ' returns.
        AddHandler loader.OnRequestFinished, Sub(r)
                                                 finished = r
                                                 done.Set()
                                             End Sub
        ' Records the HTTP status of the failing response;
        ' UnknownSymbol_IsAConnectionErrorInTheLog expects NotFound here.
        AddHandler loader.OnRequestWebExceprion, Sub(ex, r) status = CType(ex.Response, HttpWebResponse).StatusCode
        start(loader)
        ' A 30-second bound makes a job that never finishes fail the test instead of hanging the
        ' run.
        Assert.True(done.WaitOne(30000), "no OnRequestFinished")
        ' The Log is read only after OnRequestFinished, so it covers the whole job up to that
        ' point.
        log = loader.Manager.Log.GetLogQueue().Cast(Of LogInfo).ToList()
        errorStatus = status
        Return finished
    End Function

    ''' <summary>Starts a job against a proxy that takes the request and never answers, calls abort once
    ''' the request has gone out and gives the Log after OnRequestCanceled.</summary>
    Friend Shared Function AbortPending(start As Action(Of MainLoader), abort As Action(Of MainLoader)) As List(Of LogInfo)
        ' Port 0 lets the system pick a free port. The listener accepts the connection but never
        ' replies, so the request stays pending until it is aborted.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", CType(silent.LocalEndpoint, IPEndPoint).Port)
        Try
            Dim loader As New MainLoader
            Dim canceled As New ManualResetEvent(False)
            AddHandler loader.OnRequestCanceled, Sub(r) canceled.Set()
            start(loader)
            ' AcceptTcpClient blocks until the loader connects, and Read waits for the request
            ' bytes. The abort therefore always comes after the request has gone out.
            Using client = silent.AcceptTcpClient()
                client.GetStream().Read(New Byte(4095) {}, 0, 4096)
                ' Abort runs while the connection is still open inside the Using, so the request
                ' is still pending rather than failed.
                abort(loader)
                Assert.True(canceled.WaitOne(10000), "no OnRequestCanceled")
            End Using
            Return loader.Manager.Log.GetLogQueue().Cast(Of LogInfo).ToList()
        Finally
            ' The Finally runs even when an assertion throws, so later tests still get the normal
            ' proxy.
            silent.Stop()
            WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", Server.Port)
        End Try
    End Function

    Private Shared Sub AssertStartedAndFinished(log As List(Of LogInfo), symbol As String)
        ' Exactly two entries, in this order, with nothing logged between start and finish.
        Assert.Equal(New Enums.LogEvent() {Enums.LogEvent.RequestStarted, Enums.LogEvent.RequetFinished}, log.Select(Function(l) l.LogEvent).ToArray())
        Assert.All(log, Sub(l) Assert.Equal(symbol, l.TickerName))
    End Sub

    <Fact>
    Public Sub YahooHistorical_GivesEachTradingDayAcrossTheMonthEnd()
        Dim log As List(Of LogInfo) = Nothing
        ' The range spans a weekend (Saturday 1 and Sunday 2 February 2014), so the expected rows
        ' skip those two days: 30, 31, 3, 4.
        Dim request = Load(Sub(l) l.StartLoadYahooHistoricalData(#1/30/2014#, #2/4/2014#, "AAPL", "d"), log)

        Dim rows = CType(request.Response, LoadYahooHistoricalDataResponse).HistoricalData.ParameterList
        Assert.Equal({#1/30/2014#, #1/31/2014#, #2/3/2014#, #2/4/2014#}, rows.Select(Function(r) r.QuoteDate))
        ' rows(2) is 3 February. The expected values come from the HistoricalRoutes functions for
        ' that symbol and date.
        Assert.Equal(Close("AAPL", #2/3/2014#), rows(2).Close)
        Assert.Equal(Open("AAPL", #2/3/2014#), rows(2).Open)
        Assert.Equal(Volume("AAPL", #2/3/2014#), rows(2).Volume)
        AssertStartedAndFinished(log, "AAPL")
    End Sub

    <Fact>
    Public Sub GoogleHistorical_ReadsTheGoogleDatesAndPrices()
        Dim log As List(Of LogInfo) = Nothing
        ' 1 January 2014 is a weekday, and it is expected among the four rows. ParameterList(3) is
        ' 2 January.
        Dim request = Load(Sub(l) l.StartLoadGoogleHistoricalData(#12/30/2013#, #1/2/2014#, "MSFT", "d"), log)

        Dim data = CType(request.Response, LoadGoogleHistoricalDataResponse).HistoricalData
        Assert.Equal("MSFT", data.TickerName)
        Assert.Equal({#12/30/2013#, #12/31/2013#, #1/1/2014#, #1/2/2014#}, data.ParameterList.Select(Function(r) r.QuoteDate))
        Assert.Equal(High("MSFT", #1/2/2014#), data.ParameterList(3).High)
        Assert.Equal(Low("MSFT", #1/2/2014#), data.ParameterList(3).Low)
        AssertStartedAndFinished(log, "MSFT")
    End Sub

    <Fact>
    Public Sub YahooDividends_GivesTheDividendsBetweenTheDates()
        Dim log As List(Of LogInfo) = Nothing
        ' From 1 March to 31 December 2013 three quarterly dates come back; dividends(1) is 15
        ' August.
        Dim request = Load(Sub(l) l.StartLoadYahooDividendsData("KO", #3/1/2013#, #12/31/2013#), log)

        Dim dividends = CType(request.Response, LoadYahooDividendsDataResponse).YahooDividendData.Dividends
        Assert.Equal({#5/15/2013#, #8/15/2013#, #11/15/2013#}, dividends.Select(Function(d) d.DividendDate))
        Assert.Equal(Dividend("KO", #8/15/2013#), dividends(1).Dividend)
        AssertStartedAndFinished(log, "KO")
        ' A blank line, such as a file's trailing one, gives no amount instead of throwing.
        Assert.Equal(0D, New YahooDividend("").Dividend)
    End Sub

    <Fact>
    Public Sub PifinHistorical_ReadsTheTabSeparatedRows()
        Dim log As List(Of LogInfo) = Nothing
        ' 4 and 5 July 2015 are a weekend, so the rows are the 3rd, 6th and 7th; rows(1) is 6
        ' July.
        Dim request = Load(Sub(l) l.StartLoadPifinHistoricalData("IBM", #7/3/2015#, #7/7/2015#), log)

        Dim rows = CType(request.Response, LoadPIFINHistoricalDataResponse).PIFINHistoricalData.ParameterList.ToList()
        Assert.Equal({#7/3/2015#, #7/6/2015#, #7/7/2015#}, rows.Select(Function(r) r.QuoteDate))
        Assert.Equal(Close("IBM", #7/6/2015#), rows(1).Close)
        ' OpenInterest is expected to be the volume integer-divided by 10, for example 12345 gives
        ' 1234.
        Assert.Equal(Volume("IBM", #7/6/2015#) \ 10, rows(1).OpenInterest)
        AssertStartedAndFinished(log, "IBM")
    End Sub

    <Fact>
    Public Sub UnknownSymbol_IsAConnectionErrorInTheLog()
        Dim log As List(Of LogInfo) = Nothing, status As HttpStatusCode
        ' status is passed ByRef so the test can check the HTTP code caught by the web exception
        ' handler.
        Dim request = Load(Sub(l) l.StartLoadYahooHistoricalData(#1/2/2014#, #1/10/2014#, "NO_SUCH_SYMBOL", "d"), log, status)

        Assert.Equal(HttpStatusCode.NotFound, status)
        Assert.Null(request.Response)
        ' The job still ends with RequetFinished; the failure shows only as ConnectionError
        ' between start and finish, and the Response is Nothing.
        Assert.Equal(New Enums.LogEvent() {Enums.LogEvent.RequestStarted, Enums.LogEvent.ConnectionError, Enums.LogEvent.RequetFinished}, log.Select(Function(l) l.LogEvent).ToArray())
    End Sub

    <Fact>
    Public Sub AbortPendingRequest_ReturnsAndLogsAborted()
        Dim assertAborted = Sub(symbol As String, log As List(Of LogInfo))
                                ' Only the first two entries are checked, so later ones such as
                                ' RequestCanceled neither pass nor fail this test.
                                Assert.Equal(New Enums.LogEvent() {Enums.LogEvent.RequestStarted, Enums.LogEvent.RequestAborted}, log.Take(2).Select(Function(l) l.LogEvent).ToArray())
                                Assert.All(log.Take(2), Sub(l) Assert.Equal(symbol, l.TickerName))
                            End Sub
        ' Each job is paired with its own abort method. Every call gets a new listener and loader,
        ' so the five cases do not share state.
        assertAborted("AAPL", AbortPending(Sub(l) l.StartLoadYahooHistoricalData(#1/2/2014#, #1/10/2014#, "AAPL", "d"), Sub(l) l.AbortLoadYahooHistricalData()))
        assertAborted("MSFT", AbortPending(Sub(l) l.StartLoadGoogleHistoricalData(#1/2/2014#, #1/10/2014#, "MSFT", "d"), Sub(l) l.AbortLoadGoogleHistoricalData()))
        assertAborted("IBM", AbortPending(Sub(l) l.StartLoadCBOEOptionsData("IBM"), Sub(l) l.AbortLoadCBOEOptionsData()))
        assertAborted("KO", AbortPending(Sub(l) l.StartLoadYahooDividendsData("KO", #1/1/2013#, #12/31/2013#), Sub(l) l.AbortLoadYahooDividendsData()))
        assertAborted("GE", AbortPending(Sub(l) l.StartLoadPifinHistoricalData("GE", #7/3/2015#, #7/7/2015#), Sub(l) l.AbortPifinHistoricalData()))
    End Sub

End Class
