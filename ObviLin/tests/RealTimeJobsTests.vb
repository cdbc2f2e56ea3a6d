Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Windows.Forms
Imports ObviLin.Api.Data
Imports ObviLin.Api.Requests
Imports ObviLin.Api.Responses
Imports WebServer.RealTimeRoutes
Imports Xunit

''' <summary>Real-time and snapshot quotes through MainLoader, as a caller starts them, against the stand-in server.</summary>
Public Class RealTimeJobsTests

    ''' <summary>The stand-in server the historical jobs' tests start.</summary>
    Private Shared ReadOnly Server As WebServer.Server = HistoricalJobsTests.Server

    ''' <summary>
    ''' VB runs the Server field initializer first, which runs HistoricalJobsTests' shared
    ''' constructor. Server is therefore set before this line points the global proxy at it.
    ''' </summary>
    Shared Sub New()
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", Server.Port)
    End Sub

    ''' <summary>Starts a job and gives what the first round reports: the OnRequestFinished request
    ''' (real-time, Msn, Google) or the OnYahooRealTimeDataLoaded list (ECN, Yahoo snapshot).</summary>
    Private Shared Function FirstRound(start As Action(Of MainLoader), Optional ByRef loader As MainLoader = Nothing) As Object
        ' The loader goes back to the caller by reference, so tests can read its lists and Log
        ' afterward.
        loader = New MainLoader
        Dim result As Object = Nothing
        Dim done As New ManualResetEvent(False)
        ' Whichever event fires first releases the wait. The jobs report either through
        ' OnRequestFinished or through OnYahooRealTimeDataLoaded.
        AddHandler loader.OnRequestFinished, Sub(r)
                                                 result = r
                                                 done.Set()
                                             End Sub
        AddHandler loader.OnYahooRealTimeDataLoaded, Sub(ByRef list As ArrayList, ByRef type As Enums.RealTimeRequestType)
                                                         result = list
                                                         done.Set()
                                                     End Sub
        start(loader)
        Assert.True(done.WaitOne(30000), "no round reported")
        Return result
    End Function

    Private Shared Function Names(count As Integer) As List(Of String)
        ' Names(3) gives "S1", "S2", "S3".
        Return Enumerable.Range(1, count).Select(Function(i) "S" & i).ToList()
    End Function

    <Fact>
    Public Sub YahooRealTime_OneRequestGivesEachSymbolsQuote()
        Dim loader As MainLoader = Nothing
        ' The second argument is 0 here. Tests that pass 1 see repeated rounds.
        Dim request = CType(FirstRound(Sub(l) l.StartLoadYahooRealTimeData(New List(Of String) From {"AAPL", "MSFT"}, 0), loader), IxdeliaRequest)

        Dim stocks = CType(request.Response, LoadYahooRealTimeDataResponse).RealTimeData.Stocks
        Assert.Equal({"AAPL", "MSFT"}, stocks.Select(Function(s) s.Name))
        ' Quote computes the expected fields from the symbol, so the same name always gives the
        ' same numbers.
        Dim q As New Quote("MSFT")
        Assert.Equal({q.Last, q.Open, q.PrevClose, q.Volume}, {stocks(1).Last, stocks(1).Open, stocks(1).PreviousClose, stocks(1).Volume})
        Assert.Equal("MSFT Stand-in Inc", stocks(1).FullName)
        ' Both log entries carry the joined symbol list, "AAPL, MSFT", as the ticker name.
        Assert.Equal({"AAPL, MSFT", "AAPL, MSFT"}, loader.Manager.Log.GetLogQueue().Cast(Of LogInfo).Select(Function(l) l.TickerName))
    End Sub

    <Fact>
    Public Sub YahooRealTime_Above195SymbolsComesInBatchesEndedByAnEmptyRequest()
        Dim loader As MainLoader = Nothing
        ' 196 symbols go out as a batch of 195 and a batch of 1. The request that reports the
        ' round has an empty SymbolsList.
        Dim signal = CType(FirstRound(Sub(l) l.StartLoadYahooRealTimeData(Names(196), 0), loader), IxdeliaRequest)

        Assert.Equal("", signal.SymbolsList)
        Assert.True(loader.IsComplexYahooRealTimeRequest)
        ' The batches are sorted by size because the order of the list itself is not asserted.
        Dim batches = loader.GetYahooRealTimeList().Cast(Of YahooRealTimeData).OrderBy(Function(d) d.Stocks.Count).ToList()
        Assert.Equal({1, 195}, batches.Select(Function(d) d.Stocks.Count))
        ' The 196th symbol is the only one left for the second batch.
        Assert.Equal("S196", batches(0).Stocks(0).Name)
        Assert.Equal(New Quote("S196").Last, batches(0).Stocks(0).Last)
    End Sub

    <Fact>
    Public Sub YahooRealTime_TimerRoundsRequeueTheBatches()
        ' The loader is built here rather than in FirstRound because this test needs several
        ' rounds, not just the first.
        Dim loader As New MainLoader
        Dim rounds As New List(Of Integer)
        AddHandler loader.OnRequestFinished, Sub(r)
                                                 SyncLock rounds
                                                     ' The list size is recorded at each finish. 400
                                                     ' symbols give batches of 195, 195 and 10, so each
                                                     ' round holds 3 batches, never a growing total.
                                                     rounds.Add(loader.GetYahooRealTimeList().Count)
                                                 End SyncLock
                                             End Sub
        loader.StartLoadYahooRealTimeData(Names(400), 1)
        Dim until = Date.Now.AddSeconds(20)
        While rounds.Count < 3 AndAlso Date.Now < until
            ' Windows messages are pumped on the test thread between checks. The 20-second limit
            ' ends the loop if the rounds stop.
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        loader.AbortLoadRealTimeData()

        ' Take(3) ignores any round that arrives after the third.
        Assert.Equal({3, 3, 3}, rounds.Take(3))
    End Sub

    <Fact>
    Public Sub StartingAgain_ReplacesTheRefreshTimerSoAbortEndsTheRounds()
        Dim loader As New MainLoader
        Dim started = 0
        ' Interlocked is used because the handler may run on a thread other than the test's.
        AddHandler loader.OnRequestStart, Sub(r) Interlocked.Increment(started)
        Dim pump = Sub(seconds As Double)
                       Dim until = Date.Now.AddSeconds(seconds)
                       While Date.Now < until
                           Application.DoEvents()
                           Thread.Sleep(20)
                       End While
                   End Sub
        ' Each job is started twice. If the second start left the first one's refresh running,
        ' aborting would not stop it, and started would keep growing.
        For i = 1 To 2
            loader.StartLoadYahooRealTimeData(New List(Of String) From {"AAPL"}, 1)
            loader.StartYahooSnapShotData(New List(Of String) From {"IBM"}, 1)
        Next
        loader.AbortLoadRealTimeData()
        loader.AbortSnapShotData()
        ' The half second lets requests already under way log their start before the baseline is
        ' taken.
        pump(0.5)
        Dim afterAbort = started

        ' 3.5 seconds covers several 1-second refresh intervals; started must not move.
        pump(3.5)
        Assert.Equal(afterAbort, started)
    End Sub

    <Fact>
    Public Sub MsnSnapShot_Above20SymbolsGivesEveryTableInOrder()
        Dim loader As MainLoader = Nothing
        ' 21 symbols, one above 20.
        FirstRound(Sub(l) l.StartLoadMsnSnapShotData(Names(21), 0), loader)

        ' Sorting on the number after "S" puts S10 after S9 rather than after S1.
        Dim stocks = loader.GetMsnSnapShotDataList().Cast(Of MsnSnapShotData).SelectMany(Function(d) d.Stocks).OrderBy(Function(s) CInt(s.Name.Substring(1))).ToList()
        Assert.Equal(Names(21), stocks.Select(Function(s) s.Name))
        Dim q As New Quote("S7")
        ' stocks(6) is S7. SharesOut is expected to be ten times the volume.
        Assert.Equal({q.Last, q.PrevClose, q.High, q.Low, q.Volume * 10}, {stocks(6).Last, stocks(6).PreviousClose, stocks(6).High, stocks(6).Low, stocks(6).SharesOut})
        ' The low and high are joined with a bare hyphen, for example "12.50-30.00".
        Assert.Equal(q.YearLow.ToString("0.00") & "-" & q.YearHigh.ToString("0.00"), stocks(6).FivtyTwoWeekRange)
    End Sub

    <Fact>
    Public Sub YahooEcn_ARoundReportsEachSymbolsPage()
        ' "ibm" is sent in lower case. The result's TickerName is upper case, while the quote
        ' values and full name follow the symbol as sent.
        Dim list = CType(FirstRound(Sub(l) l.StartYahooECNDataLoad(New List(Of String) From {"AAPL", "ibm"}, 0)), ArrayList)

        Dim ibm = list.Cast(Of YahooECNRealTimeData).Single(Function(d) d.TickerName = "IBM").Quote
        Dim q As New Quote("ibm")
        Assert.Equal({q.Last, q.Bid, q.Ask, q.Change}, {ibm.Last, ibm.Bid, ibm.Ask, ibm.Change})
        ' For a volume of 20: 20 Mod 9 = 2, and (2 + 1) * 100 = 300.
        Assert.Equal(CDec((q.Volume Mod 9 + 1) * 100), ibm.BidSize)
        Assert.Equal("ibm Stand-in Inc", ibm.FullName)
        Assert.Equal(2, list.Count)
    End Sub

    <Fact>
    Public Sub YahooSnapShot_ChoosesTheQuoteTypeByPageAndKeepsASymbolWithoutTables()
        ' The six symbols cover a stock, an index, an ETF, an unknown symbol, a currency and a
        ' commodity.
        Dim list = CType(FirstRound(Sub(l) l.StartYahooSnapShotData(New List(Of String) From {"AAPL", "^GSPC", "SPY", "NO_SUCH", "EURcurrency", "GC=F"}, 0)), ArrayList)

        ' Keyed by TickerName, so a duplicate name would make ToDictionary throw.
        Dim data = list.Cast(Of YahooSnapShotData).ToDictionary(Function(d) d.TickerName)
        Assert.Equal({Enums.QuoteType.Stock, Enums.QuoteType.Index, Enums.QuoteType.ETF}, {data("AAPL").QuoteType, data("^GSPC").QuoteType, data("SPY").QuoteType})
        Dim stock = CType(data("AAPL").Quote, SnapShotStock), index = CType(data("^GSPC").Quote, SnapShotIndex), etf = CType(data("SPY").Quote, SnapShotETF)
        Assert.Equal({New Quote("AAPL").Last, New Quote("AAPL").PrevClose, New Quote("AAPL").Eps}, {stock.Last, stock.PreviousClose, stock.Eps})
        Assert.Equal(New Quote("^GSPC").Low.ToString("0.00") & " - " & New Quote("^GSPC").High.ToString("0.00"), index.DaysRange)
        Assert.Equal({New Quote("SPY").Last, New Quote("SPY").PrevClose}, {etf.Last, etf.Nav})
        ' The unknown symbol still has an entry, with no Quote.
        Assert.Null(data("NO_SUCH").Quote)

        ' Each row goes to its own field: Beta, previous close, day's range, volume and average volume.
        Dim range = Function(q As Quote) q.Low.ToString("0.00") & " - " & q.High.ToString("0.00")
        Dim spy As New Quote("SPY"), eur As New Quote("EURcurrency"), gold As New Quote("GC=F")
        ' Beta is expected to be Last / PrevClose rounded to two places.
        Assert.Equal(Math.Round(New Quote("AAPL").Last / New Quote("AAPL").PrevClose, 2), stock.Beta)
        ' AvgVolume is nine tenths of the volume with integer division, so 1000 gives 900.
        Assert.Equal({spy.PrevClose, spy.Volume, spy.Volume * 9 \ 10}, {etf.PreviousClose, etf.Volume, etf.AvgVolume})
        Assert.Equal(range(spy), etf.DaysRange)
        ' "EURCURRENCY" is looked up in upper case because the ticker name is upper-cased from the
        ' "EURcurrency" that was sent.
        Dim currency = CType(data("EURCURRENCY").Quote, SnapShotCurrency), commodity = CType(data("GC=F").Quote, SnapShotCommodity)
        Assert.Equal(eur.PrevClose, currency.PrevClose)
        Assert.Equal({range(eur), range(gold)}, {currency.DaysRange, commodity.DaysRange})
        Assert.Equal({gold.PrevClose, gold.Volume}, {commodity.PrevSettlement, commodity.Volume})
    End Sub

    <Fact>
    Public Sub GoogleSnapShot_ReadsTheSecurityFieldsAndHiddenNamedOnes()
        Dim request = CType(FirstRound(Sub(l) l.StartLoadGoogleSnapShotData("AAPL")), IxdeliaRequest)

        Dim stock = CType(request.Response, LoadGoogleSnapShotDataResponse).GoogleSnapShotData.Stock
        Dim q As New Quote("AAPL")
        Assert.Equal({q.Last, q.High, q.PrevClose, q.Change, q.Volume * 9 \ 10}, {stock.Last, stock.High, stock.PreviousClose, stock.Change, stock.AvgVolume})
        Assert.Equal(q.MarketCap, stock.MarketCap)
        ' Only the UTC date is compared, so the result does not depend on the time of day or the
        ' local zone.
        Assert.Equal(Date.UtcNow.Date, stock.TradeTime.ToUniversalTime().Date)
    End Sub

    <Fact>
    Public Sub YahooSnapShot_AStartAgainDoesNotResendARequestInFlight()
        Dim symbols As New List(Of String) From {"IBM"}
        ' The second start clears the Log; a resend of the pending request would log RequestStarted again.
        Dim log = HistoricalJobsTests.AbortPending(Sub(l) l.StartYahooSnapShotData(symbols, 0),
                                                   Sub(l)
                                                       ' The second start comes while the first request
                                                       ' still waits on the silent listener.
                                                       l.StartYahooSnapShotData(symbols, 0)
                                                       ' The pause gives a resend, if one were made, time
                                                       ' to be logged before the abort.
                                                       Thread.Sleep(1000)
                                                       l.AbortSnapShotData()
                                                   End Sub)
        Assert.DoesNotContain(Enums.LogEvent.RequestStarted, log.Select(Function(l) l.LogEvent))
    End Sub

    <Fact>
    Public Sub AbortMidRound_LogsAbortedAndCanceled()
        ' The abort comes while the round's request is still pending.
        Dim log = HistoricalJobsTests.AbortPending(Sub(l) l.StartLoadYahooRealTimeData(New List(Of String) From {"AAPL", "MSFT"}, 0), Sub(l) l.AbortLoadRealTimeData())
        ' In a real-time round, an abort logs RequestAborted and then RequestCanceled after the
        ' start.
        Assert.Equal(New Enums.LogEvent() {Enums.LogEvent.RequestStarted, Enums.LogEvent.RequestAborted, Enums.LogEvent.RequestCanceled},
                     log.Select(Function(l) l.LogEvent).Take(3).ToArray())
    End Sub

End Class
