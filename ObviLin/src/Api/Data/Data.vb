Imports HtmlParser
Imports System.Xml.Serialization
Imports ObviLin.Api

Namespace Api.Data
#Region " CBOE Objects "

    ''' <summary>
    ''' CBOE Option Object. Holds Calls or Puts
    ''' </summary>
    ''' <remarks>Data contained from CBOE is delayed</remarks>
    Public Class CBOEOption


#Region "Fields"

        Private _name As String = String.Empty
        Private _strike As Decimal
        Private _expireDate As Date
        Private _net As Decimal
        Private _bid As Decimal
        Private _ask As Decimal
        Private _volume As Decimal
        Private _last As Decimal
        Private _openInterest As Decimal
        Private _stockExchange As StockExchange
        Private ReadOnly _tickerName As String
#End Region


#Region "Properties"

        ''' <summary>
        ''' Name of Option.
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String value containing name of Option.</returns>
        Public Property Name() As String
            Get
                Return _name
            End Get
            Protected Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' The option Strike price.     
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal containing the option Strike price.</returns>
        Public Property Strike() As Decimal
            Get
                Return _strike
            End Get
            Protected Set(ByVal value As Decimal)
                _strike = value
            End Set
        End Property

        ''' <summary>
        ''' The option ExpirationDate.     
        ''' </summary>
        ''' <value>Date</value>
        ''' <returns>Date containing the option ExpirationDate</returns>
        ''' <remarks>Date is based on ExpireDateToDate</remarks>
        Public Property ExpirationDate() As Date
            Get
                Return _expireDate
            End Get
            Protected Set(ByVal value As Date)
                _expireDate = value
            End Set
        End Property

        ''' <summary>
        ''' The option Net price.     
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal containing the option Net.</returns>
        Public Property Net() As Decimal
            Get
                Return _net
            End Get
            Protected Set(ByVal value As Decimal)
                _net = value
            End Set
        End Property

        ''' <summary>
        ''' The option Bid price.     
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal containing the option Bid price.</returns>
        Public Property Bid() As Decimal
            Get
                Return _bid
            End Get
            Protected Set(ByVal value As Decimal)
                _bid = value
            End Set
        End Property

        ''' <summary>
        ''' The option Ask price.     
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal containing the option Ask price.</returns>
        Public Property Ask() As Decimal
            Get
                Return _ask
            End Get
            Protected Set(ByVal value As Decimal)
                _ask = value
            End Set
        End Property

        ''' <summary>
        ''' The option Volume.     
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal containing the option Volume.</returns>
        Public Property Volume() As Decimal
            Get
                Return _volume
            End Get
            Protected Set(ByVal value As Decimal)
                _volume = value
            End Set
        End Property

        ''' <summary>
        ''' The option LastSalePrice.     
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal containing the option LastSalePrice.</returns>
        Public Property LastSalePrice() As Decimal
            Get
                Return _last
            End Get
            Protected Set(ByVal value As Decimal)
                _last = value
            End Set
        End Property

        ''' <summary>
        ''' The option Open Interest.
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal containing the option Open Interest.</returns>
        Public Property OpenInterest() As Decimal
            Get
                Return _openInterest
            End Get
            Protected Set(ByVal value As Decimal)
                _openInterest = value
            End Set
        End Property

        ''' <summary>
        ''' The option Parent Stock Exchange 
        ''' </summary>
        ''' <value>Enums.StockExchange</value>
        ''' <returns>Enums.StockExchange</returns>
        Public Property StockExchange() As StockExchange
            Get
                Return _stockExchange
            End Get
            Protected Set(ByVal value As StockExchange)
                _stockExchange = value
            End Set
        End Property


#End Region

        ''' <summary>
        ''' The symbol is kept for ParseFirstFormat and ParseSecondFormat, which cut its length off
        ''' the front of Name when building the expiry date.
        ''' </summary>
        Public Sub New(ByRef symbolName As String)
            _tickerName = symbolName
        End Sub

        ''' <summary>
        ''' This leaves _tickerName as Nothing, so either parse method throws NullReferenceException
        ''' when it reaches _tickerName.Length. Use the symbol constructor for objects that will be
        ''' parsed.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets all options values (Bid, Ask, Name, ExpireDate, Last, Net, Strike, StockExchange, Volume, etc...)
        ''' </summary>
        ''' <param name="s">Raw string value of option from the CBOE web page.</param>
        ''' <remarks>Data contained from CBOE is delayed</remarks>
        Friend Sub ParseFirstFormat(ByRef s As String)
            ' Row layout: the option name is field 7 and the quote values are fields 8 to 13. A
            ' row needs at least 14 comma-separated fields, or indexing throws
            ' IndexOutOfRangeException.
            Dim values As String() = s.Split(New Char() {","c})
            If values.Length <= 0 Then
                Return
            End If
            Dim optionName As String = values(7)
            ' An empty name ends parsing before any property is set, so every value keeps its
            ' default.
            If String.IsNullOrEmpty(optionName) Then
                Return
            End If

            'Set basic options values
            Me.LastSalePrice = ToNumber(values(8))
            Me.Net = ToNumber(values(9))
            Me.Bid = ToNumber(values(10))
            Me.Ask = ToNumber(values(11))
            Me.Volume = ToNumber(values(12))
            Me.OpenInterest = ToNumber(values(13))

            'Name is formatted like: "MSFT100222P00022000.c2"
            ' Name is Substring up to the first number (ex. MSFT100222P	00022000)
            ' ExpireDate is formatted like: "100222P00022000.c2"
            ' Expire Date is found by taking the string to the first "P", then truncating it
            '   then formatting it to get: "10/22/2012"
            ' Strike is formatted like: "00022000"
            ' Cut off zeros to form number "220"

            'We need to find the index of the two "P"'s to get the substrings
            Dim firstP As Integer = InStr(1, optionName, "P")
            Dim secondP As Integer = InStr(firstP + 1, optionName, "P")

            'Pull name and expire date
            Me.Name = Mid(optionName, firstP + 1, secondP - firstP - 1)

            'Pull expire date
            firstP = InStr(1, optionName, "P")
            'We then need to find the second P to get the substring
            firstP = InStr(firstP + 1, optionName, "P")
            ' The expiry text is everything before the second "P", then "P", then two characters
            ' of Name taken two past the ticker. With a 4-character ticker,
            ' Substring(4).Substring(2, 2) reads zero-based positions 6 and 7 of Name. Name must
            ' be at least ticker length + 4 characters, or Substring throws
            ' ArgumentOutOfRangeException.
            Me.ExpirationDate = Utils.ExpireDateToDate(Mid(optionName, 1, firstP - 1) & "P" & Me.Name.Substring(_tickerName.Length).Substring(2, 2))

            'Pull strike
            secondP = InStr(firstP + 1, optionName, "P")
            ' The strike text lies between the second and third "P" of the option name.
            Me.Strike = ToNumber(Mid(optionName, firstP + 1, secondP - firstP - 1))

            'Pull Exchange Name (if type has exchange)
            Dim exchangeCode As String
            ' The exchange code is the text after the first "-" in Name. With "P-A-B" only "A" is
            ' used. No dash gives an empty code, which maps to ExchangeCommandProvider.
            If Me.Name.Split(New Char() {"-"c}).Length = 1 Then
                exchangeCode = String.Empty
            Else
                exchangeCode = Me.Name.Split(New Char() {"-"c})(1)
            End If
            Me.StockExchange = GetStockExchange(exchangeCode)
        End Sub

        ''' <summary>
        ''' Sets all options values (Bid, Ask, Name, ExpireDate, Last, Net, Strike, StockExchange, Volume, etc...)
        ''' </summary>
        ''' <param name="s">Raw string value of option from the CBOE web page.</param>
        ''' <remarks>Data contained from CBOE is delayed</remarks>
        Friend Sub ParseSecondFormat(ByRef s As String)
            ' Same steps as ParseFirstFormat, but the name is field 0 and the quote values are
            ' fields 1 to 6. A row needs at least 7 fields.
            Dim values As String() = s.Split(New Char() {","c})
            If values.Length <= 0 Then
                Return
            End If
            Dim optionName As String = values(0)
            If String.IsNullOrEmpty(optionName) Then
                Return
            End If

            'Set basic options values
            Me.LastSalePrice = ToNumber(values(1))
            Me.Net = ToNumber(values(2))
            Me.Bid = ToNumber(values(3))
            Me.Ask = ToNumber(values(4))
            Me.Volume = ToNumber(values(5))
            Me.OpenInterest = ToNumber(values(6))

            'Name is formatted like: "MSFT100222P00022000.c2"
            ' Name is Substring up to the first number (ex. MSFT100222P	00022000)
            ' ExpireDate is formatted like: "100222P00022000.c2"
            ' Expire Date is found by taking the string to the first "P", then truncating it
            '   then formatting it to get: "10/22/2012"
            ' Strike is formatted like: "00022000"
            ' Cut off zeros to form number "220"

            'We need to find the index of the two "P"'s to get the substrings
            Dim firstP As Integer = InStr(1, optionName, "P")
            Dim secondP As Integer = InStr(firstP + 1, optionName, "P")

            'Pull name and expire date
            Me.Name = Mid(optionName, firstP + 1, secondP - firstP - 1)

            'Pull expire date
            firstP = InStr(1, optionName, "P")
            'We then need to find the second P to get the substring
            firstP = InStr(firstP + 1, optionName, "P")
            ' Same expiry rule as ParseFirstFormat. A parameterless-constructed object throws here
            ' because _tickerName is Nothing.
            Me.ExpirationDate = Utils.ExpireDateToDate(Mid(optionName, 1, firstP - 1) & "P" & Me.Name.Substring(_tickerName.Length).Substring(2, 2))

            'Pull strike

            secondP = InStr(firstP + 1, optionName, "P")
            Me.Strike = ToNumber(Mid(optionName, firstP + 1, secondP - firstP - 1))


            'Pull Exchange Name (if type has exchange) (ex. "P-A" Exchange "A")
            Dim exchangeCode As String
            If Me.Name.Split(New Char() {"-"c}).Length = 1 Then
                exchangeCode = String.Empty
            Else
                exchangeCode = Me.Name.Split(New Char() {"-"c})(1)
            End If
            Me.StockExchange = GetStockExchange(exchangeCode)
        End Sub

#Region " Helpers "

        ''' <summary>
        ''' Maps a one-letter exchange suffix to StockExchange. Empty means no suffix was present.
        ''' Any letter not listed falls to ExchangeCode rather than failing.
        ''' </summary>
        Private Shared Function GetStockExchange(ByRef s As String) As StockExchange
            Select Case s
                ' Nothing also lands here, since Visual Basic compares Nothing equal to an empty
                ' string.
                Case "": Return StockExchange.ExchangeCommandProvider
                Case "A": Return StockExchange.ExchangeAMEX
                Case "B": Return StockExchange.ExchangeBATS
                Case "C": Return StockExchange.ExchangeCBOE
                Case "I": Return StockExchange.ExchangeISE
                Case "J": Return StockExchange.ExchangeC2
                Case "P": Return StockExchange.ExchangePCX
                Case "M": Return StockExchange.ExchangePHLX
                Case "Q": Return StockExchange.ExchangeNASDAQ
                Case "X": Return StockExchange.ExchangeBOX
                Case Else : Return StockExchange.ExchangeCode
            End Select
        End Function


#End Region

    End Class

    ''' <summary>
    ''' CBOE Stock Object.
    ''' </summary>
    ''' <remarks>Data contained from CBOE is delayed</remarks>
    Public Class CBOEStock
#Region "Fields"
        Private _name As String = String.Empty
        Private _price As Decimal
        Private _stockDate As Date
        Private _size As String = String.Empty
        Private _bid As Decimal
        Private _ask As Decimal
        Private _volume As Decimal
        Private _net As Decimal

        ''' <summary>
        ''' Both lists are created in the constructor and never replaced. Callers add options
        ''' through CallOptions and PutOptions.
        ''' </summary>
        Dim _calls As List(Of CBOEOption)
        Dim _puts As List(Of CBOEOption)
#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the Stock name.
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String value containing the Stock name.</returns>
        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' Gets the formatted Stock price.
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal value containing the formatted Stock price.</returns>
        Public ReadOnly Property Price() As Decimal
            Get
                Return _price
            End Get
        End Property

        ''' <summary>
        ''' Gets the formatted Stock Date.
        ''' </summary>
        ''' <value>Date</value>
        ''' <returns>Date value containing the formatted Stock Date.</returns>
        ''' <remarks>Date is based on StockDateToDate</remarks>
        Public ReadOnly Property StockDate() As Date
            Get
                Return _stockDate
            End Get
        End Property

        ''' <summary>
        ''' Gets the formatted Stock Size. Usually Empty (String.Empty)
        ''' </summary>
        ''' <value>String</value>
        ''' <returns>String value containing the formatted Stock Size. Usually Empty).</returns>
        Public ReadOnly Property Size() As String
            Get
                Return _size
            End Get
        End Property

        ''' <summary>
        ''' Gets the formatted Stock Bid amount.
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal value containing the formatted Stock Bid amount.</returns>
        Public ReadOnly Property Bid() As Decimal
            Get
                Return _bid
            End Get

        End Property

        ''' <summary>
        ''' Gets the formatted Stock Ask amount.
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal value containing the formatted Stock Ask amount.</returns>
        Public ReadOnly Property Ask() As Decimal
            Get
                Return _ask
            End Get
        End Property

        ''' <summary>
        ''' Gets the formatted Stock Volume amount.
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal value containing the formatted Stock Volume amount.</returns>
        Public ReadOnly Property Volume() As Decimal
            Get
                Return _volume
            End Get

        End Property

        ''' <summary>
        ''' Gets the formatted Stock Net amount.
        ''' </summary>
        ''' <value>Decimal</value>
        ''' <returns>Decimal value containing the formatted Stock Net amount.</returns>
        Public ReadOnly Property Net() As Decimal
            Get
                Return _net
            End Get
        End Property


        ''' <summary>
        ''' Gets the formatted Stock Calls.
        ''' </summary>
        ''' <value>List(Of CBOEOption)</value>
        ''' <returns>List(Of CBOEOption) value containing the formatted Stock Calls.</returns>
        Public ReadOnly Property CallOptions() As List(Of CBOEOption)
            Get
                Return _calls
            End Get
        End Property

        ''' <summary>
        ''' Gets the formatted Stock Puts.
        ''' </summary>
        ''' <value>List(Of CBOEOption)</value>
        ''' <returns>List(Of CBOEOption) value containing the formatted Stock Puts.</returns>
        Public ReadOnly Property PutOptions() As List(Of CBOEOption)
            Get
                Return _puts
            End Get
        End Property

#End Region

        Public Sub New()
            _calls = New List(Of CBOEOption)
            _puts = New List(Of CBOEOption)
        End Sub

        ''' <summary>
        ''' Row layout: name, price, net in fields 0 to 2. A row with fewer than 3 fields throws
        ''' IndexOutOfRangeException. Later fields are ignored.
        ''' </summary>
        Friend Sub ParseBasicQuote(ByRef s As String)
            Dim values As String() = s.Split(New Char() {","c})
            If values.Length <= 0 Then
                Return
            End If

            _name = values(0)
            _price = ToNumber(values(1))
            _net = ToNumber(values(2))
        End Sub

        ''' <summary>
        ''' Only even positions are read: date 0, bid 2, ask 4, size 6, volume 8. The odd fields
        ''' between them are never used.
        ''' </summary>
        Friend Sub ParseDetailQuote(ByRef s As String)
            Dim values As String() = s.Split(New Char() {","c})
            If values.Length <= 0 Then
                Return
            End If

            ' The date is set before any length check, so a one-field row still gives a date while
            ' bid, ask, size and volume keep their defaults.
            _stockDate = StockDateToDate(values(0))
            If values.Length <= 2 Then
                Return
            End If
            _bid = ToNumber(values(2))
            If values.Length <= 4 Then
                Return
            End If
            _ask = ToNumber(values(4))
            If values.Length <= 6 Then
                Return
            End If
            ' A field 6 that contains ChrW(57) is not taken as size, and _size stays String.Empty.
            If Not values(6).Contains(ChrW(57)) Then
                _size = values(6)
            End If
            If values.Length <= 8 Then
                Return
            End If
            _volume = ToNumber(values(8))
        End Sub

    End Class
#End Region

#Region " ECNS DATA "

    Public Class ECNSQuote
        Inherits SnapShotQuote

        ''' <summary>
        ''' The name is read before the fields. Both methods only fill values, so a page missing
        ''' either section leaves those values at defaults.
        ''' </summary>
        Public Sub New(ByRef htmlDoc As HtmlDocument)
            MyBase.New()
            GetQuoteName(htmlDoc)
            GetQuoteFields(htmlDoc)

        End Sub
#Region "Properties"

        Private _last As Decimal
        Private _bid As Decimal
        Private _ask As Decimal
        Private _bidSize As Decimal
        Private _askSize As Decimal

        Public ReadOnly Property Last() As Decimal
            Get
                Return _last
            End Get
        End Property

        Public ReadOnly Property Bid() As Decimal
            Get
                Return _bid
            End Get
        End Property

        Public ReadOnly Property Ask() As Decimal
            Get
                Return _ask
            End Get
        End Property
        Public ReadOnly Property BidSize() As Decimal
            Get
                Return _bidSize
            End Get
        End Property

        Public ReadOnly Property AskSize() As Decimal
            Get
                Return _askSize
            End Get
        End Property
#End Region

        Private Sub GetQuoteName(ByRef htmlDoc As HtmlDocument)
            ' Every element with this id is visited. The h1 of the last matching element wins
            ' FullName.
            Dim idNodes As HtmlNodeCollection = htmlDoc.Nodes.FindByAttributeNameValue("id", "quote-header-info", True)
            If idNodes IsNot Nothing Then
                For Each node As HtmlNode In idNodes
                    If node.IsElement Then
                        Dim nameElement As HtmlElement = CType(node, HtmlElement)
                        Dim nameNodes As HtmlNodeCollection = nameElement.Nodes.FindByName("h1")
                        ' Only the first h1 inside each header element is used.
                        If nameNodes.Count <> 0 Then
                            Dim nameNode As HtmlElement = CType(nameNodes(0), HtmlElement)
                            If nameNode IsNot Nothing Then
                                FullName = nameNode.Text
                            End If

                        End If
                    End If
                Next
            End If

        End Sub

        Private Sub GetQuoteFields(ByRef htmlDoc As HtmlDocument)
            Dim indexNodes As HtmlNodeCollection = htmlDoc.Nodes.FindByAttributeNameValue("class", "view-index", True)
            ' Only the first "view-index" element is searched for quote rows.
            Dim viewIndexNode As HtmlElement = CType(indexNodes(0), HtmlElement)
            If viewIndexNode Is Nothing Then
                Return
            End If

            'view-index
            'ice-row
            Dim iceRowNodes As HtmlNodeCollection = viewIndexNode.Nodes.FindByName("div").FindByAttributeNameValue("class", "ice-row")
            ' Each "ice-row" div is a row header. Its value is read from the header's parent, not
            ' from the header itself.
            For Each node As HtmlNode In iceRowNodes

                Dim headerText As String = CType(node, HtmlElement).Text

                ' "And" evaluates both sides, so the span search runs for every row even when the
                ' header text does not match. The ElseIf order decides the field when a header
                ' contains more than one label.
                If headerText.Contains("Last Trade") And node.Parent.Nodes.FindByName("span", True).Count > 0 Then
                    Dim lastTradeNode As HtmlNode = node.Parent.Nodes.FindByName("span", True)(0)
                    _last = GetNumberValue(CType(lastTradeNode, HtmlElement))
                ElseIf headerText.Contains("Last Update") And node.Parent.Nodes.FindByName("span").Count > 0 Then
                    Dim lastTradeNodeTime As HtmlNode = node.Parent.Nodes.FindByName("span")(0)
                    TradeTime = GetDateTimeValue(CType(lastTradeNodeTime, HtmlElement))
                ElseIf headerText.Contains("Change (Pts)") And node.Parent.Nodes.FindByName("span").Count > 0 Then

                    Dim changeNode As HtmlNode = node.Parent.Nodes.FindByName("span")(0)
                    ' The points change is the span's first child and the percent change its last
                    ' child. A span with one child feeds both from the same node.
                    Dim cNode As HtmlElement = CType(changeNode.FirstChild, HtmlElement)
                    Dim pcNode As HtmlElement = CType(changeNode.LastChild, HtmlElement)
                    Change = GetNumberValue(cNode)
                    PercentChange = GetValue(pcNode)
                ElseIf headerText.Contains("Bid Price") And node.Parent.Nodes.FindByName("div").Count > 1 Then

                    ' The price block is the parent's second div. Its first child holds the price,
                    ' and the last child's last child holds the size.
                    Dim bidNode As HtmlNode = node.Parent.Nodes.FindByName("div")(1)
                    If bidNode IsNot Nothing Then
                        ' Price and size are checked separately, so a block with only one of them
                        ' still sets that one.
                        If bidNode.FirstChild IsNot Nothing AndAlso bidNode.FirstChild.IsElement Then
                            Dim bidValue As HtmlElement = CType(bidNode.FirstChild, HtmlElement)
                            _bid = GetNumberValue(bidValue)
                        End If
                        If bidNode.LastChild IsNot Nothing AndAlso
                           bidNode.LastChild.IsElement AndAlso
                           CType(bidNode.LastChild, HtmlElement).LastChild IsNot Nothing Then

                            Dim bidSizeValue As HtmlElement = CType(CType(bidNode.LastChild, HtmlElement).LastChild, HtmlElement)
                            _bidSize = GetNumberValue(bidSizeValue)
                        End If
                    End If

                ElseIf headerText.Contains("Ask Price") And node.Parent.Nodes.FindByName("div").Count > 1 Then

                    ' Same block layout as Bid Price: second div, price first, size in the last
                    ' child's last child.
                    Dim askNode As HtmlNode = node.Parent.Nodes.FindByName("div")(1)
                    If askNode IsNot Nothing Then
                        If askNode.FirstChild IsNot Nothing AndAlso askNode.FirstChild.IsElement Then
                            Dim askValue As HtmlElement = CType(askNode.FirstChild, HtmlElement)
                            _ask = GetNumberValue(askValue)
                        End If
                        If askNode.LastChild IsNot Nothing AndAlso
                           askNode.LastChild.IsElement AndAlso
                           CType(askNode.LastChild, HtmlElement).LastChild IsNot Nothing Then
                            Dim askSizeValue As HtmlElement = CType(CType(askNode.LastChild, HtmlElement).LastChild, HtmlElement)
                            _askSize = GetNumberValue(askSizeValue)
                        End If

                    End If
                End If
            Next

        End Sub

    End Class


#End Region

#Region " Google Data "

    ''' <summary>
    ''' Represents Google Historical Web Data.
    ''' </summary>
    Public Class GoogleHistoricalData
        Implements IData
#Region " Data "

        Private ReadOnly _tickerName As String = String.Empty

        Private ReadOnly _data As List(Of GoogleHistoricalParameter) = New List(Of GoogleHistoricalParameter)



#End Region

#Region " Ctor "

        ''' <summary>
        ''' The given list replaces the initializer list. It is stored by reference, so changes made
        ''' by the caller or through ParameterList affect the same list.
        ''' </summary>
        Public Sub New(ByRef parameters As List(Of GoogleHistoricalParameter), ByRef tickerName As String)
            _tickerName = tickerName
            _data = parameters
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property TickerName() As String
            Get
                ' Stored as given and upper-cased on each read. A Nothing ticker makes this throw
                ' NullReferenceException.
                Return _tickerName.ToUpper
            End Get
        End Property

        Public ReadOnly Property ParameterList() As List(Of GoogleHistoricalParameter)
            Get
                Return _data
            End Get
        End Property
#End Region

#Region " IData "

        Public ReadOnly Property Description() As String _
            Implements IData.Description
            Get
                Return "Represents Google Historical Web Data."
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IData.Name
            Get
                Return "Google Historical Source Data"
            End Get
        End Property

#End Region

    End Class


    Public Class GoogleHistoricalParameter
        Inherits YahooHistoricalParameter

#Region " Ctor "

        ''' <summary>
        ''' Row layout: date, open, high, low, close, volume in fields 0 to 5. A row with fewer than
        ''' 6 fields throws IndexOutOfRangeException.
        ''' </summary>
        Friend Sub New(ByRef s As String)
            ' A Nothing or empty row still builds the object. The values inherited from
            ' YahooHistoricalParameter stay at their defaults.
            If String.IsNullOrEmpty(s) Then
                Return
            End If
            Dim values As String() = s.Split(New Char() {","c})
            If values.Length <= 0 Then
                Return
            End If
            ' The first column goes through FormatGoogleDate, not the parsing used for stock
            ' dates.
            Me.QuoteDate = FormatGoogleDate(values(0))
            Me.Open = ToNumber(values(1))
            Me.High = ToNumber(values(2))
            Me.Low = ToNumber(values(3))
            Me.Close = ToNumber(values(4))
            Me.Volume = ToNumber(values(5))
        End Sub

#End Region

    End Class

    Public Class GoogleSnapShotData
        Implements IData

#Region " Data "

        Private ReadOnly _stock As SnapShotStock

#End Region

#Region " Ctor "

        ''' <summary>
        ''' Holds the given SnapShotStock by reference; the object is not copied.
        ''' </summary>
        Public Sub New(ByRef stock As SnapShotStock)
            _stock = stock
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property Description() As String _
            Implements IData.Description
            Get
                Return "Represents A Google SnapShot Web Stock Page"
            End Get
        End Property

        Public ReadOnly Property Name() As String _
            Implements IData.Name
            Get
                Return "Google SnapShot Source Data"
            End Get
        End Property

        Public ReadOnly Property Stock() As SnapShotStock
            Get
                Return _stock
            End Get
        End Property

#End Region

    End Class
#End Region

#Region " Msn "

    Public Class MsnSnapShotData
        Implements IData

#Region " Data "

        Private ReadOnly _stocks As List(Of MsnSnapShotQuote)

#End Region

#Region " Ctor "

        ''' <summary>
        ''' The list is created once and the field is ReadOnly. Callers fill it through Stocks.
        ''' </summary>
        Public Sub New()
            _stocks = New List(Of MsnSnapShotQuote)
        End Sub
#End Region

#Region " Properties "

        Public ReadOnly Property Stocks() As List(Of MsnSnapShotQuote)
            Get
                Return _stocks
            End Get
        End Property

#End Region

#Region " IData "

        Public ReadOnly Property Description() As String _
            Implements IData.Description
            Get
                Return "Represents An Msn Web Page"
            End Get
        End Property

        Public ReadOnly Property Name() As String _
            Implements IData.Name
            Get
                Return "Msn Source Data"
            End Get
        End Property

#End Region


    End Class

#End Region

End Namespace
