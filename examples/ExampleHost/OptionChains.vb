Imports ObviLin.Api.Data
Imports ObviLin.Api.Requests
Imports ObviLin.Api.Responses

''' <summary>quotes cboe|options &lt;symbol&gt;: prints the option chain the job hands back.</summary>
Module OptionChains

    ''' <summary>
    ''' The response type decides the output: CBOE prints a stock line and both chains, Yahoo only
    ''' the two chains, an expiry-dates response one line naming the symbol; any other response
    ''' prints nothing.
    ''' </summary>
    Sub Print(request As IxdeliaRequest)
        ' Select Case True runs only the first Case whose TypeOf test holds.
        Select Case True
            Case TypeOf request.Response Is LoadCBOEOptionDataResponse
                Dim stock = CType(request.Response, LoadCBOEOptionDataResponse).Stock
                Console.WriteLine("{0}: last {1}  net {2}  {3:yyyy-MM-dd HH:mm}  bid {4}  ask {5}  volume {6}", stock.Name, stock.Price, stock.Net, stock.StockDate, stock.Bid, stock.Ask, stock.Volume)
                PrintOptions("call", stock.CallOptions)
                PrintOptions("put", stock.PutOptions)
            Case TypeOf request.Response Is LoadYahooOptionsDataResponse
                Dim data = CType(request.Response, LoadYahooOptionsDataResponse).YahooOptionData
                PrintOptions("call", data.CallOptions)
                PrintOptions("put", data.PutOptions)
            Case TypeOf request.Response Is LoadOptionExpirationDatesResponse
                Console.WriteLine("{0}: no option expiry dates", request.SymbolName)
        End Select
    End Sub

    Private Sub PrintOptions(kind As String, options As IEnumerable(Of CBOEOption))
        ' A chain left Nothing is skipped, header included, so a response with only calls prints
        ' one table.
        If options Is Nothing Then Return
        ' The header widths match the row format below, so the columns line up; the yyyy-MM-dd
        ' expiry fills its ten places exactly.
        Console.WriteLine("{0,-5} {1,-20} {2,-10}  {3,-8} {4,-7} {5,-7} {6,-7} {7,-7} {8,-8} {9}", "kind", "name", "expiry", "strike", "last", "bid", "ask", "volume", "open int", "exchange")
        For Each o In options
            Console.WriteLine("{0,-5} {1,-20} {2:yyyy-MM-dd}  {3,-8} {4,-7} {5,-7} {6,-7} {7,-7} {8,-8} {9}", kind, o.Name, o.ExpirationDate, o.Strike, o.LastSalePrice, o.Bid, o.Ask, o.Volume, o.OpenInterest, o.StockExchange)
        Next
    End Sub

End Module
