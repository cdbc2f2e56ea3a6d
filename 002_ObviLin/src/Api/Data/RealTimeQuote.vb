Namespace Api.Data
    ''' <summary>
    ''' 它也可能是个 Index
    ''' </summary>
    Public Class RealTimeQuote
        Private nameValue As String
        Private lastValue As Decimal
        ''' <summary>
        ''' String values start as String.Empty rather than Nothing, so readers get "" when a page
        ''' lacks the field.
        ''' </summary>
        Private changeValue As String = String.Empty
        Private percentChangeValue As String = String.Empty
        ''' <summary>
        ''' Holds the construction time until a parser assigns a quote time, so it does not show
        ''' when the quote was made.
        ''' </summary>
        Private quoteDateValue As DateTime = DateTime.Now
        ''' <summary>
        ''' Numeric values default to 0 when the page lacks them, so 0 also means "not found".
        ''' </summary>
        Private openValue As Decimal
        Private highValue As Decimal
        Private lowValue As Decimal
        Private volumeValue As Decimal
        Private bidValue As Decimal
        Private askValue As Decimal
        Private peValue As Decimal

        ''' <summary>
        ''' Target price, ranges and market cap are kept as the page text and are never converted to
        ''' numbers.
        ''' </summary>
        Private oneYearTargetPriceValue As String = String.Empty
        '52- week range
        Private fiftyTwoWeekRangeValue As String = String.Empty
        Private marketCapValue As String = String.Empty
        Private daysRangeValue As String = String.Empty
        'EPS (TTM)   $0.09

        Private epsValue As Decimal
        '历史记录前一天的 “Close 价”

        Private previousCloseValue As Decimal

        Private fullNameValue As String = String.Empty

        Private exchangeValue As String = String.Empty






        ''' <summary>
        ''' Base quote shared by the parsers. Setters are Protected, so only derived classes write
        ''' values and callers can only read them. Name has no initializer and stays Nothing until a
        ''' parser sets it.
        ''' </summary>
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

        ''' <summary>
        ''' Stored as text so that page values which are not plain numbers survive unchanged.
        ''' </summary>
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
        ''' <summary>
        ''' The previous close is the Close price of the prior day in the historical record.
        ''' </summary>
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


    End Class
End Namespace
