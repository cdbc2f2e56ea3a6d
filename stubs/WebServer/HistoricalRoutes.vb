' Stand-in routes for the historical market-data hosts ObviLin asks: Yahoo historical
' prices and dividends, Google historical prices, PIFIN historical rows. Every answer is computed
' from the request: one row a trading day (Monday to Friday) between the dates asked, prices a
' fixed function of symbol and date, in the format each ObviLin parser reads.
Imports System.Globalization
Imports System.Text

Public Module HistoricalRoutes

    Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>The route registered in Server.Routes: by host and query, else Nothing.</summary>
    Public Function Answer(request As Request) As Response
        Select Case request.Url.Host
            Case "finance.yahoo.com"
                ' Historical prices carry x=.csv; the dividends request (g=v) does not.
                If request.Field("s") Is Nothing Then Return Nothing
                Dim first = YahooDate(request, "a", "b", "c")
                Dim last = YahooDate(request, "d", "e", "f")
                If request.Field("x") = ".csv" Then Return Csv(request.Field("s"), first, last, request.Field("g"), AddressOf YahooRow, "Date,Open,High,Low,Close,Volume,Adj Close")
                If request.Field("g") = "v" Then Return Dividends(request.Field("s"), first, last)
            Case "www.google.com"
                If request.Url.AbsolutePath <> "/ichart.finance" Then Return Nothing
                Return Csv(request.Field("s"), ParseDate(request.Field("a"), "MMM d, yyyy"), ParseDate(request.Field("b"), "MMM d, yyyy"),
                           request.Field("g"), AddressOf GoogleRow, "Date,Open,High,Low,Close,Volume")
            Case "pfin.msn.com"
                Return Csv(request.Field("symbol"), ParseDate(request.Field("startDate"), "yyyyMMdd"), ParseDate(request.Field("endDate"), "yyyyMMdd"),
                           "d", AddressOf PifinRow, "Date" & vbTab & "Open" & vbTab & "High" & vbTab & "Low" & vbTab & "Close" & vbTab & "Volume" & vbTab & "OpenInterest")
        End Select
        Return Nothing
    End Function

    ''' <summary>Letters, digits and ^ . - (1 to 8 of them) are served; any other symbol is not found.</summary>
    Public Function Serves(symbol As String) As Boolean
        Return Not String.IsNullOrEmpty(symbol) AndAlso symbol.Length <= 8 AndAlso
            symbol.All(Function(c) Char.IsLetterOrDigit(c) OrElse "^.-".Contains(c))
    End Function

    ''' <summary>The day's close: between 10 and 260, a fixed function of symbol and date.</summary>
    Public Function Close(symbol As String, day As Date) As Decimal
        Dim n = Seed(symbol)
        Return Math.Round(CDec(10 + n Mod 150 + 50 * (1 + Math.Sin(day.Subtract(#1/1/2000#).Days / 20.0 + n))), 2)
    End Function

    ''' <summary>The day's open: the close moved by up to 2 % either way.</summary>
    Public Function Open(symbol As String, day As Date) As Decimal
        Return Math.Round(Close(symbol, day) * CDec(1 + 0.02 * Math.Cos(day.Subtract(#1/1/2000#).Days + Seed(symbol))), 2)
    End Function

    Public Function High(symbol As String, day As Date) As Decimal
        Return Math.Max(Open(symbol, day), Close(symbol, day)) + 0.5D
    End Function

    Public Function Low(symbol As String, day As Date) As Decimal
        Return Math.Min(Open(symbol, day), Close(symbol, day)) - 0.5D
    End Function

    Public Function Volume(symbol As String, day As Date) As Long
        Return 100000L + (Seed(symbol) * 7919L + day.Subtract(#1/1/2000#).Days * 104729L) Mod 900000L
    End Function

    ''' <summary>Dividends are paid on the 15th of Feb, May, Aug and Nov: 1 % of that day's close.</summary>
    Public Function Dividend(symbol As String, day As Date) As Decimal
        Return Math.Round(Close(symbol, day) / 100, 2)
    End Function

    ''' <summary>The days a table lists: each trading day for "d", the first of each week for "w" and month for "m".</summary>
    Public Function TradingDays(first As Date, last As Date, periodicity As String) As List(Of Date)
        Dim days As New List(Of Date)
        Dim day = first.Date
        While day <= last.Date
            If day.DayOfWeek <> DayOfWeek.Saturday AndAlso day.DayOfWeek <> DayOfWeek.Sunday Then
                Dim previous = If(days.Count = 0, Date.MinValue, days(days.Count - 1))
                If days.Count = 0 OrElse periodicity = "d" OrElse (periodicity = "w" AndAlso (day - previous).Days > 4 - ((previous.DayOfWeek + 6) Mod 7)) OrElse
                    (periodicity = "m" AndAlso day.Month <> previous.Month) Then days.Add(day)
            End If
            day = day.AddDays(1)
        End While
        Return days
    End Function

    Private Function YahooRow(symbol As String, day As Date) As String
        Return String.Join(",", day.ToString("yyyy-MM-dd", Invariant), Fmt(Open(symbol, day)), Fmt(High(symbol, day)), Fmt(Low(symbol, day)),
                           Fmt(Close(symbol, day)), Volume(symbol, day), Fmt(Close(symbol, day)))
    End Function

    Private Function GoogleRow(symbol As String, day As Date) As String
        Return String.Join(",", day.ToString("d-MMM-yy", Invariant), Fmt(Open(symbol, day)), Fmt(High(symbol, day)), Fmt(Low(symbol, day)),
                           Fmt(Close(symbol, day)), Volume(symbol, day))
    End Function

    Private Function PifinRow(symbol As String, day As Date) As String
        Return String.Join(vbTab, day.ToString("yyyy-MM-dd", Invariant), Fmt(Open(symbol, day)), Fmt(High(symbol, day)), Fmt(Low(symbol, day)),
                           Fmt(Close(symbol, day)), Volume(symbol, day), Volume(symbol, day) \ 10)
    End Function

    Private Function Csv(symbol As String, first As Date, last As Date, periodicity As String, row As Func(Of String, Date, String), header As String) As Response
        If Not Serves(symbol) Then Return NotFound()
        Dim text As New StringBuilder(header & vbLf)
        For Each d In TradingDays(first, last, If(periodicity, "d"))
            text.Append(row(symbol, d)).Append(vbLf)
        Next
        Return Response.Text(text.ToString(), "text/csv")
    End Function

    Private Function Dividends(symbol As String, first As Date, last As Date) As Response
        If Not Serves(symbol) Then Return NotFound()
        Dim text As New StringBuilder("Date,Dividends" & vbLf)
        Dim day = New Date(first.Year, 2, 15)
        While day <= last
            If day >= first Then text.Append(day.ToString("yyyy-MM-dd", Invariant)).Append(",").Append(Fmt(Dividend(symbol, day))).Append(vbLf)
            day = day.AddMonths(3)
        End While
        Return Response.Text(text.ToString(), "text/csv")
    End Function

    ''' <summary>Zero-based months, as the Yahoo requests send them (a=0 is January).</summary>
    Private Function YahooDate(request As Request, month As String, dayOfMonth As String, year As String) As Date
        Return New Date(CInt(request.Field(year)), CInt(request.Field(month)) + 1, CInt(request.Field(dayOfMonth)))
    End Function

    Private Function ParseDate(text As String, format As String) As Date
        Return Date.ParseExact(text, format, Invariant)
    End Function

    Private Function Fmt(value As Decimal) As String
        Return value.ToString("0.00", Invariant)
    End Function

    Private Function Seed(symbol As String) As Integer
        Dim sum = 0
        For Each c In symbol.ToUpperInvariant()
            sum = (sum * 31 + AscW(c)) Mod 9973
        Next
        Return sum
    End Function

    Private Function NotFound() As Response
        Return New Response With {.Status = 404, .Body = Encoding.ASCII.GetBytes("No such symbol")}
    End Function

End Module
