' Holds one quote's fields as properties that outside code can only read. Parse fills the private
' fields straight from a comma-separated line, while subclasses such as MsnSnapShotQuote assign
' them through the protected setters. Text fields start empty, numbers start at 0, the quote time
' starts at the moment of construction, and Name is Nothing until something sets it. Exchange has
' no setter, so Parse is the only code here that can change it.
Namespace Api.Data
    ''' <summary>
    ''' 它也可能是个 Index
    ''' </summary>
    Public Class RealTimeQuote
        Private nameValue As String
        Private lastValue As Decimal
        ''' <summary>
        ''' Change and PercentChange are text, not numbers, so signs and percent symbols pass
        ''' through exactly as written.
        ''' </summary>
        Private changeValue As String = String.Empty
        Private percentChangeValue As String = String.Empty
        ''' <summary>
        ''' Captured when the object is created, so a quote whose date is never parsed reports its
        ''' construction time.
        ''' </summary>
        Private quoteDateValue As DateTime = DateTime.Now
        Private openValue As Decimal
        Private highValue As Decimal
        Private lowValue As Decimal
        Private volumeValue As Decimal
        Private bidValue As Decimal
        Private askValue As Decimal
        Private peValue As Decimal

        Private oneYearTargetPriceValue As String = String.Empty
        '52- week range
        Private fiftyTwoWeekRangeValue As String = String.Empty
        ''' <summary>
        ''' Kept as text exactly as the source supplies it; unlike PE and Eps, it is never converted
        ''' to a number.
        ''' </summary>
        Private marketCapValue As String = String.Empty
        Private daysRangeValue As String = String.Empty
        'EPS (TTM)   $0.09

        Private epsValue As Decimal
        '历史记录前一天的 “Close 价”

        Private previousCloseValue As Decimal

        Private fullNameValue As String = String.Empty

        ''' <summary>
        ''' Written only by Parse; no setter exists, so subclasses cannot assign it.
        ''' </summary>
        Private exchangeValue As String = String.Empty






        Public Property Name() As String
            Get
                Return nameValue
            End Get
            Protected Set(ByVal value As String)
                nameValue = value
            End Set
        End Property
        Public Property Last() As Decimal
            Get
                Return lastValue
            End Get
            Protected Set(ByVal value As Decimal)
                lastValue = value
            End Set
        End Property
        Public Property Change() As String
            Get
                Return changeValue
            End Get
            Protected Set(ByVal value As String)
                changeValue = value
            End Set
        End Property
        Public Property PercentChange() As String
            Get
                Return percentChangeValue
            End Get
            Protected Set(ByVal value As String)
                percentChangeValue = value
            End Set
        End Property
        Public Property QuotekDate() As DateTime
            Get
                Return quoteDateValue
            End Get
            Protected Set(ByVal value As DateTime)
                quoteDateValue = value
            End Set
        End Property
        Public Property Open() As Decimal
            Get
                Return openValue
            End Get
            Protected Set(ByVal value As Decimal)
                openValue = value
            End Set
        End Property
        Public Property High() As Decimal
            Get
                Return highValue
            End Get
            Protected Set(ByVal value As Decimal)
                highValue = value
            End Set
        End Property
        Public Property Low() As Decimal
            Get
                Return lowValue
            End Get
            Protected Set(ByVal value As Decimal)
                lowValue = value
            End Set
        End Property
        Public Property Volume() As Decimal
            Get
                Return volumeValue
            End Get
            Protected Set(ByVal value As Decimal)
                volumeValue = value
            End Set
        End Property
        Public Property Bid() As Decimal
            Get
                Return bidValue
            End Get
            Protected Set(ByVal value As Decimal)
                bidValue = value
            End Set
        End Property
        Public Property Ask() As Decimal
            Get
                Return askValue
            End Get
            Protected Set(ByVal value As Decimal)
                askValue = value
            End Set
        End Property
        Public Property PE() As Decimal
            Get
                Return peValue
            End Get
            Protected Set(ByVal value As Decimal)
                peValue = value
            End Set
        End Property

        Public Property OneYearTargetPrice() As String
            Get
                Return oneYearTargetPriceValue
            End Get
            Protected Set(ByVal value As String)
                oneYearTargetPriceValue = value
            End Set
        End Property
        Public Property FivtyTwoWeekRange() As String
            Get
                Return fiftyTwoWeekRangeValue
            End Get
            Protected Set(ByVal value As String)
                fiftyTwoWeekRangeValue = value
            End Set
        End Property
        Public Property MarketCap() As String
            Get
                Return marketCapValue
            End Get
            Protected Set(ByVal value As String)
                marketCapValue = value
            End Set
        End Property
        Public Property DaysRange() As String
            Get
                Return daysRangeValue
            End Get
            Protected Set(ByVal value As String)
                daysRangeValue = value
            End Set
        End Property

        Public Property Eps() As Decimal
            Get
                Return epsValue
            End Get
            Protected Set(ByVal value As Decimal)
                epsValue = value
            End Set
        End Property
        Public Property PreviousClose() As Decimal
            Get
                Return previousCloseValue
            End Get
            Protected Set(ByVal value As Decimal)
                previousCloseValue = value
            End Set
        End Property
        Public Property FullName() As String
            Get
                Return fullNameValue
            End Get
            Protected Set(ByVal value As String)
                fullNameValue = value
            End Set

        End Property

        Public ReadOnly Property Exchange() As String

            Get
                Return exchangeValue
            End Get

        End Property


        ''' <summary>
        ''' Reads one CSV line of the real-time answer (one line a symbol, quotes already stripped).
        ''' The columns follow the order of the properties: Name, Last, Change, PercentChange,
        ''' QuotekDate ("M/d/yyyy h:mmtt", e.g. 1/17/2014 4:00PM), Open, High, Low, Volume, Bid, Ask,
        ''' PE, OneYearTargetPrice, FivtyTwoWeekRange, MarketCap, DaysRange, Eps, PreviousClose,
        ''' FullName, Exchange. Numbers go through Utils.ToNumber; text columns are kept as they
        ''' stand. A short line leaves the missing columns at their defaults.
        ''' </summary>
        Friend Sub Parse(ByVal line As String)
            ' A Nothing line is treated as empty, which splits into a single empty column, so Name
            ' becomes an empty string and every other column reads as missing. Because the line is
            ' split on every comma, no value may itself contain a comma: a market cap written with
            ' a thousands separator would push each later column one place to the right.
            Dim v As String() = If(line, String.Empty).Split(","c)
            ' Returns the trimmed column, or Nothing past the end of the line; that Nothing is
            ' what lets the text fields below keep their current values.
            Dim col = Function(i As Integer) If(i < v.Length, v(i).Trim(), Nothing)
            ' Unlike the other text fields, Name is always overwritten, and since Split yields at
            ' least one element, it never receives Nothing from here.
            nameValue = col(0)
            ' Numeric columns are assigned unconditionally, so whatever ToNumber makes of a
            ' missing or malformed column replaces the previous value.
            lastValue = ToNumber(col(1))
            ' Text columns overwrite only when present. Parsing a shorter line into an object that
            ' is already filled therefore keeps the earlier text for the columns it lacks, while
            ' the numeric fields are reassigned every time.
            If col(2) IsNot Nothing Then changeValue = col(2)
            If col(3) IsNot Nothing Then percentChangeValue = col(3)
            Dim quoteDate As DateTime
            ' The exact pattern accepts a one- or two-digit month, day and hour, but no space
            ' before the AM/PM marker, so "10:05 AM" fails. On failure, including a missing
            ' column, the earlier date is kept, which by default is the construction time.
            If DateTime.TryParseExact(col(4), "M/d/yyyy h:mmtt", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, quoteDate) Then quoteDateValue = quoteDate
            openValue = ToNumber(col(5))
            highValue = ToNumber(col(6))
            lowValue = ToNumber(col(7))
            volumeValue = ToNumber(col(8))
            bidValue = ToNumber(col(9))
            askValue = ToNumber(col(10))
            peValue = ToNumber(col(11))
            If col(12) IsNot Nothing Then oneYearTargetPriceValue = col(12)
            If col(13) IsNot Nothing Then fiftyTwoWeekRangeValue = col(13)
            If col(14) IsNot Nothing Then marketCapValue = col(14)
            If col(15) IsNot Nothing Then daysRangeValue = col(15)
            epsValue = ToNumber(col(16))
            previousCloseValue = ToNumber(col(17))
            If col(18) IsNot Nothing Then fullNameValue = col(18)
            ' Exchange is the twentieth and last column read; any further columns are ignored.
            If col(19) IsNot Nothing Then exchangeValue = col(19)
        End Sub

    End Class
End Namespace
