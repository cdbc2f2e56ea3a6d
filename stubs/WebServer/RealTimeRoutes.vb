' Stand-in routes for the real-time and snapshot hosts ObviLin asks: the Yahoo
' real-time CSV, ECN pages and quote pages, the MSN quote tables and the Google snapshot XML.
' Every value is computed from the symbol (today's prices of HistoricalRoutes, the quote time is
' the time of the answer), in the format each ObviLin parser reads.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports WebServer.HistoricalRoutes

Public Module RealTimeRoutes

    Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>The route registered in Server.Routes: by host and path, else Nothing.</summary>
    Public Function Answer(request As Request) As Response
        Select Case request.Url.Host & request.Url.AbsolutePath
            Case "real-chart.finance.yahoo.com/q/ql"
                Return Response.Text(String.Join(vbLf, Symbols(request).Select(AddressOf CsvLine)) & vbLf, "text/csv")
            Case "investing.money.msn.com/"
                Return Html(String.Concat(Symbols(request).Select(AddressOf MsnTable)))
            Case "real-chart.finance.yahoo.com/q/bc"
                Return Html(EcnPage(request.Field("s")))
            Case "real-chart.finance.yahoo.com/d/quotes.csv"
                Return Html(QuotePage(request.Field("s")))
            Case "www.google.com/"
                Dim q = request.Field("q")
                If q Is Nothing OrElse Not q.StartsWith("NASDAQ:") Then Return Nothing
                If Not Serves(q.Substring(7)) Then Return New Response With {.Status = 404, .Body = Encoding.ASCII.GetBytes("No such symbol")}
                Return Response.Text(GoogleXml(q.Substring(7)), "text/xml")
        End Select
        Return Nothing
    End Function

    ''' <summary>Today's quote of a symbol: prices of HistoricalRoutes for today and the trading day before.</summary>
    Public Class Quote
        Public Symbol, FullName As String
        Public Last, PrevClose, Open, High, Low, Change, Bid, Ask, YearLow, YearHigh, Eps, Pe As Decimal
        Public Volume As Long

        Public Sub New(symbol As String)
            Dim day = Date.Today, before = Date.Today.AddDays(-1)
            While before.DayOfWeek = DayOfWeek.Saturday OrElse before.DayOfWeek = DayOfWeek.Sunday
                before = before.AddDays(-1)
            End While
            Me.Symbol = symbol
            FullName = symbol.TrimStart("^"c, "$"c) & " Stand-in Inc"
            Last = Close(symbol, day)
            PrevClose = Close(symbol, before)
            Open = HistoricalRoutes.Open(symbol, day)
            High = HistoricalRoutes.High(symbol, day)
            Low = HistoricalRoutes.Low(symbol, day)
            Volume = HistoricalRoutes.Volume(symbol, day)
            Change = Last - PrevClose
            Bid = Last - 0.01D
            Ask = Last + 0.01D
            YearLow = Math.Round(Last * 0.8D, 2)
            YearHigh = Math.Round(Last * 1.2D, 2)
            Eps = Math.Round(Last / 20, 2)
            Pe = 20
        End Sub

        Public ReadOnly Property PercentChange As String
            Get
                Return Signed(Math.Round(Change / PrevClose * 100, 2)) & "%"
            End Get
        End Property

        Public ReadOnly Property MarketCap As String
            Get
                Return Fmt(Math.Round(Last * Volume / 100000D, 2)) & "B"
            End Get
        End Property
    End Class

    ''' <summary>Yahoo real-time quotes: one CSV line a symbol in the column order RealTimeQuote.Parse documents.</summary>
    Private Function CsvLine(symbol As String) As String
        Dim q As New Quote(symbol)
        Return String.Join(",", """" & symbol & """", Fmt(q.Last), Signed(q.Change), q.PercentChange,
            Date.Now.ToString("M/d/yyyy h:mmtt", Invariant), Fmt(q.Open), Fmt(q.High), Fmt(q.Low), q.Volume, Fmt(q.Bid), Fmt(q.Ask),
            Fmt(q.Pe), Fmt(q.YearHigh), Fmt(q.YearLow) & " - " & Fmt(q.YearHigh), q.MarketCap, Fmt(q.Low) & " - " & Fmt(q.High),
            Fmt(q.Eps), Fmt(q.PrevClose), """" & q.FullName & """", "NasdaqNM")
    End Function

    ''' <summary>MSN snapshot: a mnymnyTbl table of 16 cells (name, symbol, time, last, prev close, high, low,
    ''' volume, change, % change, 52-week high, 52-week low, market cap, EPS, P/E, shares out).</summary>
    Private Function MsnTable(symbol As String) As String
        Dim q As New Quote(symbol)
        Return "<table class=""mnymnyTbl""><tr>" & Td("<a href=""#"">" & q.FullName & "</a>") & Td(symbol) & Td(Date.Now.ToString("h:mmtt", Invariant)) &
            String.Concat({Fmt(q.Last), Fmt(q.PrevClose), Fmt(q.High), Fmt(q.Low), q.Volume.ToString(), Signed(q.Change), q.PercentChange,
                           Fmt(q.YearHigh), Fmt(q.YearLow), q.MarketCap, Fmt(q.Eps), Fmt(q.Pe), (q.Volume * 10).ToString()}.Select(AddressOf Td)) & "</tr></table>"
    End Function

    ''' <summary>Yahoo ECN: the ECN page: the name in quote-header-info, the rows (ice-row label, value) in view-index.</summary>
    Private Function EcnPage(symbol As String) As String
        Dim q As New Quote(symbol)
        Dim row = Function(label As String, value As String) "<div><div class=""ice-row"">" & label & "</div>" & value & "</div>"
        Return "<html><body><div id=""quote-header-info""><h1>" & q.FullName & "</h1></div><div class=""view-index"">" &
            row("Last Trade", "<span>" & Fmt(q.Last) & "</span>") &
            row("Last Update", "<span>" & Date.Now.ToString("h:mmtt", Invariant) & " EDT</span>") &
            row("Change (Pts)", "<span><b>" & Signed(q.Change) & "</b><b>" & q.PercentChange & "</b></span>") &
            row("Bid Price", "<div><span>" & Fmt(q.Bid) & "</span><span>x <b>" & (q.Volume Mod 9 + 1) * 100 & "</b></span></div>") &
            row("Ask Price", "<div><span>" & Fmt(q.Ask) & "</span><span>x <b>" & (q.Volume Mod 7 + 1) * 100 & "</b></span></div>") &
            "</div></body></html>"
    End Function

    ''' <summary>
    ''' Yahoo snapshot: the quote page. The kind follows the symbol: ^ or $ an index, a =F suffix a commodity,
    ''' an option code (root, yyMMdd, C or P, strike) an option, "currency" in it a currency, five
    ''' letters ending in X a mutual fund, three letters an ETF, else a stock. Each kind has the links
    ''' and row labels its parser reads; a symbol of other characters gives a page without the data tables.
    ''' </summary>
    Private Function QuotePage(symbol As String) As String
        If Not Regex.IsMatch(symbol, "^[A-Za-z0-9^$=:.-]{1,24}$") Then Return "<html><body><div class=""title""><h2>No such symbol</h2></div></body></html>"
        Dim q As New Quote(symbol)
        Dim left, right As String
        Dim dayRange = "<td><span class=""l"">" & Fmt(q.Low) & "</span> - <span class=""h"">" & Fmt(q.High) & "</span></td>"
        If symbol.Contains("^") OrElse symbol.Contains("$") Then
            left = Row("Prev Close:", Fmt(q.PrevClose)) & Row("Open:", Fmt(q.Open))
            right = "<tr><th>Day's Range:</th>" & dayRange & "</tr>" & Row("52wk Range:", Fmt(q.YearLow), Fmt(q.YearHigh))
        ElseIf symbol.EndsWith("=F") Then
            left = LinkRow("Open:", Fmt(q.Open)) & LinkRow("Last Settlement:", Fmt(q.PrevClose)) & LinkRow("Bid:", Fmt(q.Bid)) & LinkRow("Ask:", Fmt(q.Ask)) &
                Link("/q/fc?s=Contracts&amp;c=" & symbol, "Contracts")
            right = AlignRange("Day's Range:", q) & LinkRow("Volume:", q.Volume.ToString()) & LinkRow("Open Interest:", (q.Volume \ 10).ToString()) &
                LinkRow("Exp. Date:", Date.Today.AddMonths(1).ToString("yyyy-MM-dd", Invariant))
        ElseIf Regex.IsMatch(symbol, "^[A-Z]{1,6}\d{6}[CP]\d{8}$") Then
            Dim code = Regex.Match(symbol, "(\d{6})[CP](\d{8})$")
            left = Row("Prev Close:", Fmt(q.PrevClose)) & Row("Open:", Fmt(q.Open)) & Row("Bid:", Fmt(q.Bid)) & Row("Ask:", Fmt(q.Ask)) &
                Row("Strike:", Fmt(CDec(code.Groups(2).Value) / 1000)) &
                Row("Expire Date:", Date.ParseExact(code.Groups(1).Value, "yyMMdd", Invariant).ToString("yyyy-MM-dd", Invariant)) &
                Link("/q/op?s=" & symbol.Substring(0, symbol.Length - 15), "Options")
            right = "<tr><th>Day's Range:</th>" & dayRange & "</tr><tr><th>Contract Range:</th><td><span class=""l"">" & Fmt(q.YearLow) &
                "</span> - <span class=""h"">" & Fmt(q.YearHigh) & "</span></td></tr>" & Row("Volume:", q.Volume.ToString()) & Row("Open Interest:", (q.Volume \ 10).ToString())
        ElseIf symbol.Contains("currency") Then
            left = LinkRow("Prev Close:", Fmt(q.PrevClose)) & LinkRow("Bid:", Fmt(q.Bid)) & LinkRow("Ask:", Fmt(q.Ask)) & LinkRow("Open:", Fmt(q.Open))
            right = AlignRange("Day's Range:", q) & LinkRow("52 Weeks Range:", Fmt(q.YearLow), Fmt(q.YearHigh))
        ElseIf Regex.IsMatch(symbol, "^[A-Z]{4}X$") Then
            left = Row("Prev Close:", Fmt(q.PrevClose)) & Row("YTD Return:", q.PercentChange)
            right = Row("Net Assets:", q.MarketCap) & Row("Yield:", Fmt(q.Eps / 10) & "%")
        ElseIf Regex.IsMatch(symbol, "^[A-Z]{3}$") Then
            left = LinkRow("Prev Close:", Fmt(q.PrevClose)) & LinkRow("Open:", Fmt(q.Open)) & LinkRow("Bid:", Fmt(q.Bid), "100") & LinkRow("Ask:", Fmt(q.Ask), "100") & LinkRow("NAV:", Fmt(q.PrevClose)) &
                LinkRow("Net Assets:", q.MarketCap) & LinkRow("YTD Return:", q.PercentChange) & Link("/q/pr?s=" & symbol, "Profile")
            right = AlignRange("Day's Range:", q) & LinkRow("Volume:", q.Volume.ToString()) & LinkRow("52 Weeks Range:", Fmt(q.YearLow), Fmt(q.YearHigh)) &
                LinkRow("A/D Vol (3m):", (q.Volume * 9 \ 10).ToString()) & LinkRow("P/E (ttm):", Fmt(q.Pe)) & LinkRow("Yield (ttm):", Fmt(q.Eps / 10) & "%")
        Else
            left = Row("Prev Close:", Fmt(q.PrevClose)) & Row("Open:", Fmt(q.Open)) & Row("Bid:", Fmt(q.Bid), "100") & Row("Ask:", Fmt(q.Ask), "100") &
                Row("1y Target Est:", Fmt(q.YearHigh)) & Row("Beta:", Fmt(Math.Round(q.Last / q.PrevClose, 2))) & Link("http://finance.yahoo.com/q/pr?s=" & symbol, "Profile")
            ' Sm197172649 is the placeholder of the hidden label SnapShotStock reads the EPS under.
            right = "<tr><th>Day's Range:</th>" & dayRange & "</tr>" & Row("52wk Range:", Fmt(q.YearLow), Fmt(q.YearHigh)) & Row("Volume:", q.Volume.ToString()) &
                Row("Avg Vol (3m):", (q.Volume * 9 \ 10).ToString()) & Row("Market Cap:", q.MarketCap) & Row("P/E (ttm):", Fmt(q.Pe)) &
                Row("Sm197172649", Fmt(q.Eps)) & Row("Div/Yield:", Fmt(q.Eps / 4) & "/" & Fmt(q.Eps / 10) & "%")
        End If
        Return "<html><body><div class=""title""><h2>" & q.FullName & " (" & symbol & ")</h2></div>" &
            "<span class=""time_rtq_ticker""><span>" & Fmt(q.Last) & "</span></span>" &
            "<div class=""yfi_quote_summary""><span>" & Signed(q.Change) & "</span><span>" & q.PercentChange & "</span></div>" &
            "<span class=""rtq_dash""><span>" & Date.Now.ToString("h:mmtt", Invariant) & " EDT</span></span>" &
            "<table class=""yfnc_datamodoutline1"">" & left & "</table><table class=""yfnc_datamodoutline2"">" & right & "</table></body></html>"
    End Function

    ''' <summary>Google snapshot: the Security answer, each field an element whose Price attribute holds the value;
    ''' the fields whose names are hidden strings go by their placeholders.</summary>
    Private Function GoogleXml(symbol As String) As String
        Dim q As New Quote(symbol)
        Dim fields = {"Name", q.FullName, "LastTradePriceOnly", Fmt(q.Last), "DaysHigh", Fmt(q.High), "DaysLow", Fmt(q.Low),
                      "Volume", q.Volume.ToString(), "Sm197172689", (q.Volume * 9 \ 10).ToString(), "Sm197172674", q.MarketCap,
                      "Open", Fmt(q.Open), "Sm197171758", Fmt(q.PrevClose), "Change", Signed(q.Change),
                      "LastTradeDate", Date.UtcNow.ToString("yyyyMMdd", Invariant), "LastTradeTime", Date.UtcNow.ToString("HHmmss", Invariant)}
        Dim xml As New StringBuilder("<?xml version=""1.0""?><xml_api_reply version=""1""><Security>")
        For i = 0 To fields.Length - 1 Step 2
            xml.AppendFormat("<{0} Price=""{1}""/>", fields(i), Security.SecurityElement.Escape(fields(i + 1)))
        Next
        Return xml.Append("</Security></xml_api_reply>").ToString()
    End Function

    ''' <summary>A row labelled in its th, the values in td cells.</summary>
    Private Function Row(label As String, ParamArray values As String()) As String
        Return "<tr><th>" & label & "</th>" & String.Concat(values.Select(AddressOf Td)) & "</tr>"
    End Function

    ''' <summary>A row labelled by a link, as the commodity, ETF and currency pages have them.</summary>
    Private Function LinkRow(label As String, ParamArray values As String()) As String
        Return Row("<a href=""#"">" & label & "</a>", values)
    End Function

    ''' <summary>The day's range row of the link-labelled pages: low and high in cells with an align attribute.</summary>
    Private Function AlignRange(label As String, q As Quote) As String
        Return "<tr><th><a href=""#"">" & label & "</a></th><td><span align=""right"">" & Fmt(q.Low) & "</span> - <span align=""right"">" & Fmt(q.High) & "</span></td></tr>"
    End Function

    ''' <summary>A row holding only a link: the links by which the parser tells the kind of quote.</summary>
    Private Function Link(href As String, text As String) As String
        Return "<tr><td><a href=""" & href & """>" & text & "</a></td></tr>"
    End Function

    Private Function Td(value As String) As String
        Return "<td>" & value & "</td>"
    End Function

    Private Function Symbols(request As Request) As String()
        Return If(request.Field("s"), request.Field("sym")).Split(","c)
    End Function

    Private Function Html(text As String) As Response
        Return Response.Text(text, "text/html")
    End Function

    Private Function Fmt(value As Decimal) As String
        Return value.ToString("0.00", Invariant)
    End Function

    Private Function Signed(value As Decimal) As String
        Return value.ToString("+0.00;-0.00;0.00", Invariant)
    End Function

End Module
