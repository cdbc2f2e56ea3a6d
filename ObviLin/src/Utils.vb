Imports System.Globalization

''' <summary>
''' Number and date conversions the parsers and requests share. Every format is read and written
''' with the invariant culture, so results do not depend on the machine's regional settings.
''' </summary>
Public Module Utils

    ''' <summary>
    ''' The browser identity sent with every request.
    ''' </summary>
    Public Const GECKO_USER_AGENT_STRING As String = "Mozilla/5.0 (Windows NT 6.1; rv:24.0) Gecko/20100101 Firefox/24.0"

    Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Reads a number from page or CSV text. Thousands separators, "$", "%", "+" and spaces are
    ''' ignored, e.g. "+1,234.50%" gives 1234.5. Never throws: missing or unreadable text
    ''' (Nothing, "", "N/A") gives 0.
    ''' </summary>
    Public Function ToNumber(ByVal s As String) As Decimal
        If String.IsNullOrEmpty(s) Then Return 0
        Dim cleaned As New Text.StringBuilder
        For Each c As Char In s
            If Not (c = ","c Or c = "$"c Or c = "%"c Or c = "+"c Or Char.IsWhiteSpace(c)) Then cleaned.Append(c)
        Next
        Dim value As Decimal
        If Decimal.TryParse(cleaned.ToString(), NumberStyles.Float, Invariant, value) Then Return value
        Return 0
    End Function

    ''' <summary>
    ''' Reads a Yahoo date: "yyyy-MM-dd" as in the historical CSV ("2014-01-02"), else any date the
    ''' invariant culture reads ("Jan 18, 2014"). Unreadable text gives Date.MinValue.
    ''' </summary>
    Public Function FormatYahooDate(ByVal s As String) As Date
        Return ParseDate(s, "yyyy-MM-dd")
    End Function

    ''' <summary>
    ''' Reads the date column of the Google historical CSV, "d-MMM-yy" ("2-Jan-14"). Unreadable
    ''' text gives Date.MinValue.
    ''' </summary>
    Public Function FormatGoogleDate(ByVal s As String) As Date
        Return ParseDate(s, "d-MMM-yy")
    End Function

    ''' <summary>
    ''' Writes a date for the Google historical query, "MMM+d,+yyyy" ("Jan+2,+2014"); "+" stands
    ''' for a space in a query.
    ''' </summary>
    Public Function QueryGoogleDate(ByVal d As Date) As String
        Return d.ToString("MMM d, yyyy", Invariant).Replace(" ", "+")
    End Function

    ''' <summary>
    ''' Reads the date of the CBOE stock quote line, "MMM dd yyyy @ HH:mm ET" ("Jan 17 2014 @ 16:00
    ''' ET"); "@" and the zone are dropped. Unreadable text gives Date.MinValue.
    ''' </summary>
    Public Function StockDateToDate(ByVal s As String) As Date
        If s Is Nothing Then Return Date.MinValue
        Return ParseDate(s.Replace("@", " ").Replace("ET", " "), "MMM dd yyyy HH:mm")
    End Function

    ''' <summary>
    ''' Reads a CBOE expiry built by CBOEOption from the option name: the text before the first "P"
    ''' is the year and month, "yy MMM" ("14 Jan"), and the last two characters are the day
    ''' ("...P18"), giving 18 January 2014. Unreadable text gives Date.MinValue.
    ''' </summary>
    Public Function ExpireDateToDate(ByVal s As String) As Date
        If String.IsNullOrEmpty(s) OrElse InStr(s, "P") < 2 OrElse s.Length < 2 Then Return Date.MinValue
        Dim month = ParseDate(Trim(Left(s, InStr(s, "P") - 1)), "yy MMM")
        Dim day As Integer
        If month = Date.MinValue OrElse Not Integer.TryParse(Right(s, 2), day) OrElse day < 1 OrElse day > Date.DaysInMonth(month.Year, month.Month) Then Return Date.MinValue
        Return month.AddDays(day - 1)
    End Function

    ''' <summary>
    ''' Reads a Yahoo quote time: "h:mmtt" ("4:00PM", today at that time), else any date the
    ''' invariant culture reads ("Jan 17"). A trailing zone word ("EDT") is dropped. Unreadable
    ''' text gives Date.MinValue.
    ''' </summary>
    Public Function ToSummaryTime(ByVal s As String) As Date
        If s Is Nothing Then Return Date.MinValue
        Dim words = s.Trim().Split(" "c)
        If words.Length > 1 AndAlso words(words.Length - 1).All(AddressOf Char.IsLetter) AndAlso words(words.Length - 1).Length > 2 Then
            s = String.Join(" ", words.Take(words.Length - 1))
        End If
        Return ParseDate(s, "h:mmtt")
    End Function

    ''' <summary>
    ''' Reads the UTC trade date "yyyyMMdd" and time "HHmmss" of the Google snapshot XML
    ''' ("20140117", "210000"). The result is of Kind Utc; unreadable text gives Date.MinValue.
    ''' </summary>
    Public Function FromGoogleDate(ByVal tradeDate As String, ByVal tradeTime As String) As Date
        Dim value As Date
        If Date.TryParseExact(tradeDate & tradeTime, "yyyyMMddHHmmss", Invariant, DateTimeStyles.AssumeUniversal Or DateTimeStyles.AdjustToUniversal, value) Then Return value
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Reads the expiration attribute of the Yahoo options XML, "yyyy-MM-dd" ("2014-01-18").
    ''' Unreadable text gives Date.MinValue.
    ''' </summary>
    Public Function FromYahooYQLFormatDateToDate(ByVal s As String) As Date
        Return ParseDate(s, "yyyy-MM-dd")
    End Function

    ''' <summary>
    ''' Turns an expiry shown on the Yahoo options page ("Jan 14", "January 18, 2014") into the
    ''' month the options request asks for, "yyyy-MM" ("2014-01"). Unreadable text is returned as
    ''' it stands.
    ''' </summary>
    Public Function ConvertExpireDateToYahooFrmat(ByVal s As String) As String
        Dim value = ParseDate(s, "MMM yy")
        If value = Date.MinValue Then Return s
        Return value.ToString("yyyy-MM", Invariant)
    End Function

    ''' <summary>
    ''' The symbols of a real-time request ("A,B,C") as the log shows them: "A, B, C".
    ''' </summary>
    Public Function GetDelayedDataFormattedSymbolsList(ByVal symbolsList As String) As String
        If symbolsList Is Nothing Then Return String.Empty
        Return String.Join(", ", symbolsList.Split(","c))
    End Function

    ''' <summary>
    ''' Reads s in the exact format first, then as any date the invariant culture reads; Date.MinValue
    ''' when neither works.
    ''' </summary>
    Private Function ParseDate(ByVal s As String, ByVal format As String) As Date
        Dim value As Date
        If s Is Nothing Then Return Date.MinValue
        s = s.Trim()
        If Date.TryParseExact(s, format, Invariant, DateTimeStyles.AllowInnerWhite, value) Then Return value
        If Date.TryParse(s, Invariant, DateTimeStyles.AllowWhiteSpaces, value) Then Return value
        Return Date.MinValue
    End Function

End Module
