Imports System.Threading
Imports System.Windows.Forms
Imports ObviLin
Imports ObviLin.Api.Data
Imports ObviLin.Api.Requests
Imports ObviLin.Api.Responses

''' <summary>
''' quotes realtime|msn|ecn|snapshot|google &lt;symbols…&gt; [interval rounds]: the jobs as a caller
''' runs them. The job starts with the interval (0: one round, no timer); a message loop lets the
''' loader's timer run until the rounds are printed, then the job's Abort call ends it.
''' </summary>
Module RealTimeQuotes

    Private _rounds As Integer

    Sub Run(loader As MainLoader, job As String, args As String())
        Dim symbols = args.Skip(2).ToList()
        Dim interval = 0, wanted = 1
        If symbols.Count > 2 AndAlso IsNumeric(symbols(symbols.Count - 1)) AndAlso IsNumeric(symbols(symbols.Count - 2)) Then
            interval = If(job = "google", 0, CInt(symbols(symbols.Count - 2)))
            wanted = If(interval = 0, 1, CInt(symbols(symbols.Count - 1)))
            symbols.RemoveRange(symbols.Count - 2, 2)
        End If
        If symbols.Count = 0 Then Console.WriteLine("usage: ExampleHost quotes realtime|msn|ecn|snapshot|google <symbols…> [interval rounds]") : Return
        AddHandler loader.OnRequestFinished, Sub(r) PrintRound(loader, r)
        AddHandler loader.OnYahooRealTimeDataLoaded, AddressOf PrintLoaded
        Select Case job
            Case "realtime" : loader.StartLoadYahooRealTimeData(symbols, interval)
            Case "msn" : loader.StartLoadMsnSnapShotData(symbols, interval)
            Case "ecn" : loader.StartYahooECNDataLoad(symbols, interval)
            Case "snapshot" : loader.StartYahooSnapShotData(symbols, interval)
            Case "google" : loader.StartLoadGoogleSnapShotData(symbols(0))
        End Select
        Dim until = Date.Now.AddSeconds(30 + wanted * (interval + 4))
        While _rounds < wanted AndAlso Date.Now < until
            If interval <> 0 Then Application.DoEvents()
            Thread.Sleep(20)
        End While
        If _rounds < wanted Then Console.WriteLine("only {0} of {1} rounds came", _rounds, wanted)
        Select Case job
            Case "realtime" : loader.AbortLoadRealTimeData()
            Case "msn" : loader.AbortMsnSnapShotData()
            Case "ecn" : loader.AbortEcnData()
            Case "snapshot" : loader.AbortSnapShotData()
            Case "google" : loader.AbortGoogleSnapShotData()
        End Select
    End Sub

    ''' <summary>Real-time and Msn rounds come as one request (or, batched, as an empty-list request
    ''' after which the gathered list is read); the Google snapshot as its request.</summary>
    Private Sub PrintRound(loader As MainLoader, request As IxdeliaRequest)
        Select Case True
            Case TypeOf request.Response Is LoadYahooRealTimeDataResponse
                Round("realtime", CType(request.Response, LoadYahooRealTimeDataResponse).RealTimeData.Stocks.Select(AddressOf Line))
            Case TypeOf request Is LoadYahooRealTimeDataRequest AndAlso request.SymbolsList = ""
                Round("realtime, batched", loader.GetYahooRealTimeList().Cast(Of YahooRealTimeData).SelectMany(Function(d) d.Stocks).Select(AddressOf Line))
            Case TypeOf request.Response Is LoadMsnShapShotDataResponse
                Round("msn", CType(request.Response, LoadMsnShapShotDataResponse).RealTimeData.Stocks.Select(AddressOf Line))
            Case TypeOf request Is LoadMnsShapShotDataRequest AndAlso request.SymbolsList = ""
                Round("msn, batched", loader.GetMsnSnapShotDataList().Cast(Of MsnSnapShotData).SelectMany(Function(d) d.Stocks).Select(AddressOf Line))
            Case TypeOf request.Response Is LoadGoogleSnapShotDataResponse
                Round("google", {request.SymbolName & "  " & Fields(CType(request.Response, LoadGoogleSnapShotDataResponse).GoogleSnapShotData?.Stock)})
        End Select
    End Sub

    ''' <summary>ECN and Yahoo snapshot rounds: the data of every symbol that answered.</summary>
    Private Sub PrintLoaded(ByRef list As ArrayList, ByRef type As Enums.RealTimeRequestType)
        Round(type.ToString(), list.Cast(Of Object).Select(Function(d) CStr(d.TickerName & "  " & If(TypeOf d Is YahooSnapShotData, d.QuoteType.ToString() & " ", "") & Fields(d.Quote))))
    End Sub

    Private Sub Round(kind As String, lines As IEnumerable(Of String))
        Dim text = lines.ToList()
        Console.WriteLine("round {0} ({1}, {2} quotes):", _rounds + 1, kind, text.Count)
        text.ForEach(Sub(l) Console.WriteLine("  " & l))
        Interlocked.Increment(_rounds)
    End Sub

    Private Function Line(q As RealTimeQuote) As String
        Return String.Format("{0,-8} last {1,-8} change {2,-6} {3,-7} open {4,-8} high {5,-8} low {6,-8} volume {7,-8} {8:HH:mm}",
                             q.Name, q.Last, q.Change, q.PercentChange, q.Open, q.High, q.Low, q.Volume, q.QuotekDate)
    End Function

    ''' <summary>Every field a snapshot parser filled: each kind of quote has its own.</summary>
    Private Function Fields(quote As Object) As String
        If quote Is Nothing Then Return "(no quote)"
        Return String.Join(" ", CType(quote, Object).GetType().GetProperties().Select(Function(p) p.Name & "=" & CStr(p.GetValue(quote))))
    End Function

End Module
