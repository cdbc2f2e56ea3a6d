Imports System.Globalization
Imports System.Threading
Imports ObviLin
Imports ObviLin.Api.Requests
Imports ObviLin.Api.Responses

''' <summary>
''' quotes &lt;job&gt; ...: what a caller of ObviLin does. It creates MainLoader, subscribes to its
''' events, starts the job, prints the rows that come back and then the Log records.
''' </summary>
Module Quotes

    ''' <summary>
    ''' Shared by every job of a run: PrintRows and the no-connection handler set it, and WaitFor
    ''' blocks on it; it starts unset and is never reset, so once set, any later wait returns at
    ''' once.
    ''' </summary>
    Private ReadOnly Finished As New ManualResetEvent(False)

    Sub Run(args As String())
        Dim loader As New MainLoader
        AddHandler loader.OnRequestFinished, AddressOf PrintRows
        ' A web exception only prints and does not set Finished, so the wait runs its full minute
        ' unless a finished request follows.
        AddHandler loader.OnRequestWebExceprion, Sub(ex, request) Console.WriteLine("web exception for " & request.SymbolName & ": " & ex.Message)
        AddHandler loader.OnComputerHasNoInternetConnection, Sub()
                                                                 Console.WriteLine("no network connection")
                                                                 Finished.Set()
                                                             End Sub
        Dim job = If(args.Length > 1, args(1), "")
        ' Google goes to historical only with exactly symbol, from and to, the from date shaped as
        ' digits like 2014-01-02; "quotes google MSFT" or "quotes google MSFT 5 3" becomes the
        ' snapshot branch, while job still holds "google" for RealTimeQuotes.
        Select Case If(job = "google" AndAlso Not (args.Length = 5 AndAlso args(3) Like "####-##-##"), "snapshot", job)
            Case "realtime", "msn", "ecn", "snapshot"
                ' Real-time jobs do their own waiting and aborting, so no WaitFor here; the log is
                ' still printed after.
                RealTimeQuotes.Run(loader, job, args)
            Case "historical", "google", "dividends", "pifin"
                ' On a single-line If, both Usage and Return run only when the condition holds.
                If args.Length < 5 Then Usage() : Return
                Historical(loader, job, args(2), ParseDate(args(3)), ParseDate(args(4)))
                WaitFor(Finished)
            Case "cboe", "options"
                If args.Length < 3 Then Usage() : Return
                ' Both option jobs end in PrintRows through OnRequestFinished, which passes option
                ' responses to OptionChains.
                If job = "cboe" Then loader.StartLoadCBOEOptionsData(args(2)) Else loader.StartLoadYahooOptionsData(args(2))
                WaitFor(Finished)
            Case Else
                Usage()
                Return
        End Select
        ' Reached after every job branch, even when the wait timed out; only the usage paths
        ' return before it.
        PrintLog(loader)
    End Sub

    Private Sub Usage()
        Console.WriteLine("usage: ExampleHost quotes historical|google|dividends|pifin <symbol> <from yyyy-MM-dd> <to yyyy-MM-dd>")
        Console.WriteLine("       ExampleHost quotes cboe|options <symbol>")
        Console.WriteLine("       ExampleHost quotes realtime|msn|ecn|snapshot|google <symbols…> [interval rounds]")
    End Sub

    ''' <summary>Historical prices and dividends: one request for one symbol and date range, daily rows.</summary>
    Private Sub Historical(loader As MainLoader, job As String, symbol As String, first As Date, last As Date)
        Select Case job
            Case "historical" : loader.StartLoadYahooHistoricalData(first, last, symbol, "d")
            Case "google" : loader.StartLoadGoogleHistoricalData(first, last, symbol, "d")
            ' The dividend and Pifin calls take the symbol first and then the dates, unlike the
            ' two price calls above.
            Case "dividends" : loader.StartLoadYahooDividendsData(symbol, first, last)
            Case "pifin" : loader.StartLoadPifinHistoricalData(symbol, first, last)
        End Select
    End Sub

    Private Sub PrintRows(request As IxdeliaRequest)
        Dim rows As IEnumerable = Nothing
        Select Case True
            Case TypeOf request.Response Is LoadYahooHistoricalDataResponse
                ' The ?. leaves rows Nothing when the response carries no HistoricalData, so no
                ' table is printed for it.
                rows = CType(request.Response, LoadYahooHistoricalDataResponse).HistoricalData?.ParameterList
            Case TypeOf request.Response Is LoadGoogleHistoricalDataResponse
                rows = CType(request.Response, LoadGoogleHistoricalDataResponse).HistoricalData?.ParameterList
            Case TypeOf request.Response Is LoadPIFINHistoricalDataResponse
                rows = CType(request.Response, LoadPIFINHistoricalDataResponse).PIFINHistoricalData?.ParameterList
            Case TypeOf request.Response Is LoadYahooDividendsDataResponse
                Console.WriteLine("{0}: date        dividend", request.SymbolName)
                For Each d In CType(request.Response, LoadYahooDividendsDataResponse).YahooDividendData.Dividends
                    Console.WriteLine("{0:yyyy-MM-dd}  {1}", d.DividendDate, d.Dividend)
                Next
            ' A comma list of TypeOf tests matches when any one holds.
            Case TypeOf request.Response Is LoadCBOEOptionDataResponse, TypeOf request.Response Is LoadYahooOptionsDataResponse, TypeOf request.Response Is LoadOptionExpirationDatesResponse
                OptionChains.Print(request)
        End Select
        If rows IsNot Nothing Then
            Console.WriteLine("{0}: date        open      high      low       close     volume", request.SymbolName)
            ' Rows are an untyped IEnumerable, so each r's members are read late-bound at run
            ' time.
            For Each r In rows
                Console.WriteLine("{0:yyyy-MM-dd}  {1,-9} {2,-9} {3,-9} {4,-9} {5}", r.QuoteDate, r.Open, r.High, r.Low, r.Close, r.Volume)
            Next
        End If
        ' Set after every finished request, whatever its type, so the first one to finish releases
        ' the wait.
        Finished.Set()
    End Sub

    ''' <summary>Waits for the job to report back, at most a minute.</summary>
    Friend Sub WaitFor(signal As WaitHandle)
        ' WaitOne returns False after 60000 ms without a signal; the run then goes on and prints
        ' the log anyway.
        If Not signal.WaitOne(60000) Then Console.WriteLine("no answer within a minute")
    End Sub

    Friend Sub PrintLog(loader As MainLoader)
        Console.WriteLine("Log:")
        ' Each record gives its time, ticker and event; the log is read only after the job has
        ' finished or timed out.
        For Each record As LogInfo In loader.Manager.Log.GetLogQueue()
            Console.WriteLine("  {0:HH:mm:ss}  {1,-10} {2}", record.RecordDate, record.TickerName, record.LogEvent)
        Next
    End Sub

    Private Function ParseDate(text As String) As Date
        ' Only the exact yyyy-MM-dd shape is accepted, so "2014-1-2" throws a FormatException; the
        ' invariant culture keeps parsing the same under any locale.
        Return Date.ParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

End Module
