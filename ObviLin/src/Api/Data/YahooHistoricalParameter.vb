' Holds one row of historical prices (date, open, high, low, close, volume and adjusted close),
' parsed from a comma-separated line. The setters are Protected, so outside code only reads
' values. A derived class can instead fill a row itself, starting from the parameterless
' constructor.
Namespace Api.Data

    Public Class YahooHistoricalParameter

        Private quoteDateValue As Date
        Private openValue As Decimal
        Private highValue As Decimal
        Private lowValue As Decimal
        Private closeValue As Decimal
        Private volumeValue As Decimal
        Private adjCloseValue As Decimal

        Public Property QuoteDate As Date
            Get
                Return quoteDateValue
            End Get
            Protected Set(value As Date)
                quoteDateValue = value
            End Set
        End Property

        Public Property Open As Decimal
            Get
                Return openValue
            End Get
            Protected Set(value As Decimal)
                openValue = value
            End Set
        End Property

        Public Property High As Decimal
            Get
                Return highValue
            End Get
            Protected Set(value As Decimal)
                highValue = value
            End Set
        End Property

        Public Property Low As Decimal
            Get
                Return lowValue
            End Get
            Protected Set(value As Decimal)
                lowValue = value
            End Set
        End Property

        Public Property Close As Decimal
            Get
                Return closeValue
            End Get
            Protected Set(value As Decimal)
                closeValue = value
            End Set
        End Property

        Public Property Volume As Decimal
            Get
                Return volumeValue
            End Get
            Protected Set(value As Decimal)
                volumeValue = value
            End Set
        End Property

        Public Property AdjClose As Decimal
            Get
                Return adjCloseValue
            End Get
            Protected Set(value As Decimal)
                adjCloseValue = value
            End Set
        End Property

        ''' <summary>
        ''' Fields are read by position in the order date, open, high, low, close, volume, adjusted
        ''' close. For example, "2014-02-06,10,11,9,10.5,1200,10.4" gives High 11 and Volume 1200. A
        ''' line with fewer than seven fields throws IndexOutOfRangeException.
        ''' </summary>
        Public Sub New(ByVal dataString As String)
            ' A null or empty line returns before parsing and leaves every value at its default:
            ' Date.MinValue for the date and zero for the numbers.
            If String.IsNullOrEmpty(dataString) Then
                Return
            End If
            Dim array As String() = dataString.Split(","c)
            If array.Length <= 0 Then
                Return
            End If

            quoteDateValue = Utils.FormatYahooDate(array(0))
            openValue = Utils.ToNumber(array(1))
            highValue = Utils.ToNumber(array(2))
            lowValue = Utils.ToNumber(array(3))
            closeValue = Utils.ToNumber(array(4))
            volumeValue = Utils.ToNumber(array(5))
            adjCloseValue = Utils.ToNumber(array(6))
        End Sub

        ''' <summary>
        ''' Creates a row with all values at their defaults, for callers that have no CSV line to
        ''' parse.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

End Namespace
