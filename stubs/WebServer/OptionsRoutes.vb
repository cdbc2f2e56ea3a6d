' Stand-in routes for the option hosts ObviLin asks: the CBOE form post, the Yahoo
' options page listing the expiry months and the Yahoo options XML for the months asked. Every
' answer is computed from the request: the expiries are the next three monthly ones (the Saturday
' after the third Friday), five strikes 5 apart around the underlying's last close (HistoricalRoutes),
' premiums its intrinsic value plus a time value that shrinks toward expiry.
Imports System.Globalization
Imports System.Text
Imports System.Xml.Linq

Public Module OptionsRoutes

    Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>The placeholder StringTable.an gives for the hidden name of the CBOE form's symbol field.</summary>
    Public Const CboeSymbolField As String = "Sm197181250"

    ''' <summary>The route registered in Server.Routes: by host, else Nothing.</summary>
    Public Function Answer(request As Request) As Response
        Select Case request.Url.Host
            Case "www.cboe.com"
                If request.Method <> "POST" OrElse request.Url.AbsolutePath <> "/" Then Return Nothing
                Dim symbol = request.Field(CboeSymbolField)
                If Not HistoricalRoutes.Serves(symbol) Then Return NotFound()
                Return Response.Text(Cboe(symbol.ToUpperInvariant(), Date.Today), "text/plain")
            Case "real-chart.finance.yahoo.com"
                ' The symbol comes as "XYZ+Options".
                If request.Url.AbsolutePath <> "/q/op" OrElse request.Field("s") Is Nothing Then Return Nothing
                Dim symbol = request.Field("s").Split(" "c)(0)
                If Not HistoricalRoutes.Serves(symbol) Then Return NotFound()
                Return Response.Text(ExpiryPage(symbol, Date.Today), "text/html")
            Case "charting.finance.yahoo.com"
                ' s=XYZ/applyoptionsfields, then one e=yyyy-MM/applyoptionsfields a month.
                Dim symbol = request.Field("s")?.Split("/"c)(0)
                If Not HistoricalRoutes.Serves(symbol) Then Return NotFound()
                Dim months = Uri.UnescapeDataString(request.Url.Query).Split("&"c).
                    Where(Function(p) p.StartsWith("e=") AndAlso p.EndsWith("/applyoptionsfields")).
                    Select(Function(p) Date.ParseExact(p.Substring(2, 7), "yyyy-MM", Invariant))
                Return Response.Text(YahooXml(symbol, months, Date.Today), "text/xml")
        End Select
        Return Nothing
    End Function

    ''' <summary>The last trading day up to today.</summary>
    Public Function LastTradingDay(today As Date) As Date
        Dim day = today.Date
        While day.DayOfWeek = DayOfWeek.Saturday OrElse day.DayOfWeek = DayOfWeek.Sunday
            day = day.AddDays(-1)
        End While
        Return day
    End Function

    ''' <summary>The monthly expiry of a month: the Saturday after its third Friday.</summary>
    Public Function Expiry(month As Date) As Date
        Dim first = New Date(month.Year, month.Month, 1)
        Return first.AddDays((DayOfWeek.Friday - first.DayOfWeek + 7) Mod 7 + 15)
    End Function

    ''' <summary>The next three monthly expiries after today.</summary>
    Public Function Expiries(today As Date) As List(Of Date)
        Dim month = If(Expiry(today) > today, today, today.AddMonths(1))
        Return Enumerable.Range(0, 3).Select(Function(i) Expiry(month.AddMonths(i))).ToList()
    End Function

    ''' <summary>Five strikes 5 apart around the last close; none at or below 0.</summary>
    Public Function Strikes(symbol As String, today As Date) As List(Of Decimal)
        Dim middle = Math.Round(HistoricalRoutes.Close(symbol, LastTradingDay(today)) / 5) * 5
        Return Enumerable.Range(-2, 5).Select(Function(i) middle + 5 * i).Where(Function(k) k > 0).ToList()
    End Function

    ''' <summary>The option's price on a day: intrinsic value plus 0.25 and 0.05 a day to expiry.</summary>
    Public Function Premium(symbol As String, day As Date, expiry As Date, strike As Decimal, isCall As Boolean) As Decimal
        Dim underlying = HistoricalRoutes.Close(symbol, day)
        Return Math.Max(0, If(isCall, underlying - strike, strike - underlying)) + 0.25D + 0.05D * Math.Max(0, (expiry - day).Days)
    End Function

    Public Function OptionVolume(symbol As String, expiry As Date, strike As Decimal) As Long
        Return HistoricalRoutes.Volume(symbol, expiry) \ 1000 + CLng(strike)
    End Function

    ''' <summary>
    ''' The CBOE option name in the layout CBOEOption reads: "yy MMM", "P", the name (symbol, yy,
    ''' dd, c or p, strike, "-" and exchange when one is given), "P", the strike, "P". The kind is a
    ''' lower-case c or p because an upper-case P is the layout's separator.
    ''' </summary>
    Public Function CboeName(symbol As String, expiry As Date, strike As Decimal, isCall As Boolean, exchange As String) As String
        Return expiry.ToString("yy MMM", Invariant) & "P" & symbol & expiry.ToString("yydd", Invariant) & If(isCall, "c", "p") &
            strike.ToString("0.##", Invariant) & If(exchange = "", "", "-" & exchange) & "P" & Fmt(strike) & "P"
    End Function

    ''' <summary>The exchange of a strike's row, by its place in the chain: none (composite), CBOE, AMEX, ISE, BOX.</summary>
    Public Function CboeExchange(index As Integer) As String
        Return {"", "C", "A", "I", "X"}(index Mod 5)
    End Function

    ''' <summary>
    ''' Line 1 the stock (symbol, last, net), line 2 its quote (date, bid, ask, size, volume), line 3
    ''' the column heads, then one line a strike: the call's name and six values, then the put's.
    ''' </summary>
    Private Function Cboe(symbol As String, today As Date) As String
        Dim day = LastTradingDay(today)
        Dim last = HistoricalRoutes.Close(symbol, day)
        Dim text As New StringBuilder
        text.Append(symbol).Append(",").Append(Fmt(last)).Append(",").Append(Fmt(last - HistoricalRoutes.Close(symbol, LastTradingDay(day.AddDays(-1))))).Append(vbLf)
        text.Append(day.ToString("MMM dd yyyy", Invariant)).Append(" @ 16:00 ET,Bid,").Append(Fmt(last - 0.01D)).Append(",Ask,").Append(Fmt(last + 0.01D)).
            Append(",Size,1x1,Vol,").Append(HistoricalRoutes.Volume(symbol, day)).Append(vbLf)
        text.Append("Calls,Last Sale,Net,Bid,Ask,Vol,Open Int,Puts,Last Sale,Net,Bid,Ask,Vol,Open Int").Append(vbLf)
        For Each e In Expiries(today)
            Dim i = 0
            For Each k In Strikes(symbol, today)
                text.Append(String.Join(",", CboeFields(symbol, day, e, k, True, CboeExchange(i)))).Append(",")
                text.Append(String.Join(",", CboeFields(symbol, day, e, k, False, CboeExchange(i)))).Append(vbLf)
                i += 1
            Next
        Next
        Return text.ToString()
    End Function

    Private Function CboeFields(symbol As String, day As Date, expiry As Date, strike As Decimal, isCall As Boolean, exchange As String) As String()
        Dim price = Premium(symbol, day, expiry, strike, isCall)
        Dim volume = OptionVolume(symbol, expiry, strike)
        Return {CboeName(symbol, expiry, strike, isCall, exchange), Fmt(price), Fmt(price - Premium(symbol, LastTradingDay(day.AddDays(-1)), expiry, strike, isCall)),
                Fmt(price - 0.05D), Fmt(price + 0.05D), volume.ToString(Invariant), (volume * 10).ToString(Invariant)}
    End Function

    ''' <summary>
    ''' The options page: the expiry months ("MMM yy") inside options_content_column_1, the first in
    ''' strong (the month shown), the others in b. A symbol starting with "^" (an index) lists none.
    ''' </summary>
    Private Function ExpiryPage(symbol As String, today As Date) As String
        Dim months = If(symbol.StartsWith("^"), New List(Of String),
                        Expiries(today).Select(Function(e, i) String.Format(If(i = 0, "<strong>{0}</strong>", "<b>{0}</b>"), e.ToString("MMM yy", Invariant))).ToList())
        Return "<html><body><h1>" & symbol & " Options</h1><div id=""options_content_column_1""><div><p class=""options_menu""><span>View By Expiration: " &
            String.Join(" | ", months) & "</span></p></div></div></body></html>"
    End Function

    ''' <summary>
    ''' The options XML: one option element an expiry month asked, a call and a put strike element
    ''' a strike, named by the OCC symbol (symbol, yyMMdd, C or P, strike times 1000 in 8 digits).
    ''' </summary>
    Private Function YahooXml(symbol As String, months As IEnumerable(Of Date), today As Date) As String
        Dim day = LastTradingDay(today)
        Dim options As New XElement("options")
        For Each m In months
            Dim e = Expiry(m)
            Dim element As New XElement("option", New XAttribute("expiration", e.ToString("yyyy-MM-dd", Invariant)))
            For Each k In Strikes(symbol, today)
                For Each isCall In {True, False}
                    Dim price = Premium(symbol, day, e, k, isCall)
                    element.Add(New XElement("strike", New XAttribute("type", If(isCall, "call", "put")),
                        New XAttribute("symbol", symbol & e.ToString("yyMMdd", Invariant) & If(isCall, "C", "P") & (k * 1000).ToString("00000000", Invariant)),
                        New XElement("strike", Fmt(k)), New XElement("lastPrice", Fmt(price)),
                        New XElement("change", Fmt(price - Premium(symbol, LastTradingDay(day.AddDays(-1)), e, k, isCall))),
                        New XElement("bid", Fmt(price - 0.05D)), New XElement("ask", Fmt(price + 0.05D)),
                        New XElement("volume", OptionVolume(symbol, e, k)), New XElement("openInterest", OptionVolume(symbol, e, k) * 10)))
                Next
            Next
            options.Add(element)
        Next
        Return New XDocument(New XElement("query", options)).ToString()
    End Function

    Private Function Fmt(value As Decimal) As String
        Return value.ToString("0.00", Invariant)
    End Function

    Private Function NotFound() As Response
        Return New Response With {.Status = 404, .Body = Encoding.ASCII.GetBytes("No such symbol")}
    End Function

End Module
