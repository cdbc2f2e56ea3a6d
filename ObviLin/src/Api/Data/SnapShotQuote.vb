' Holds snapshot quote data read from parsed HTML tables. A base class supplies shared parsing
' helpers, and three derived classes cover indexes, mutual funds and options. Each derived
' constructor first sets the headline values it is given, then walks a first and a second table
' element row by row. For every row it reads the th label; when the label contains a known
' caption, it converts the matching cell through the base helpers and stores it in a field. Fields
' whose row never appears keep their defaults: zero for numbers, an empty string for text and
' ranges, and the default Date for dates.
Imports HtmlParser
Imports System.Xml.Linq

Namespace Api.Data
#Region "Snapshot Quotes"
    ''' <summary>
    ''' Base for the snapshot types. Its four shared properties have protected setters, so only
    ''' derived constructors assign them. The helpers below turn a table cell into a number, a
    ''' cleaned string, a date or a two-sided range string.
    ''' </summary>
    Public Class SnapShotQuote
        Private _tradeTime As Date
        Private _change As Decimal
        ''' <summary>
        ''' Starts as an empty string rather than Nothing, so PercentChange reads as empty when the
        ''' short constructor is used.
        ''' </summary>
        Private _percentChange As String = String.Empty
        Private _fullName As String

        Public Property TradeTime() As Date
            Get
                Return _tradeTime
            End Get
            Protected Set(value As Date)
                _tradeTime = value
            End Set
        End Property

        Public Property Change() As Decimal
            Get
                Return _change
            End Get
            Protected Set(value As Decimal)
                _change = value
            End Set
        End Property

        Public Property PercentChange() As String
            Get
                Return _percentChange
            End Get
            Protected Set(value As String)
                _percentChange = value
            End Set
        End Property

        Public Property FullName() As String
            Get
                Return _fullName
            End Get
            Protected Set(value As String)
                _fullName = value
            End Set
        End Property
#Region "BaseFunctions"
        ''' <summary>
        ''' Reads the cell text as a Decimal through Utils.ToNumber. A missing element gives 0, so
        ''' callers cannot tell an absent cell from a real zero.
        ''' </summary>
        Protected Function GetNumberValue(ByRef element As HtmlElement) As Decimal
            Dim value As Decimal = 0.0
            If element IsNot Nothing Then
                value = Utils.ToNumber(element.Text)
            End If
            Return value
        End Function

        ''' <summary>
        ''' Returns the cell text with percent and plus signs removed. It returns an empty string
        ''' when the element is missing or when its text contains N/A anywhere. Example: "+1.25%"
        ''' becomes "1.25", while "-0.40%" becomes "-0.40" because the minus sign is kept.
        ''' </summary>
        Protected Function GetValue(ByRef element As HtmlElement) As String
            Dim value As String = String.Empty
            If element IsNot Nothing Then
                If Not element.Text.Contains("N/A") Then
                    ' The text is copied into a local first, so the ByRef write inside
                    ' PrepareValue lands on this local.
                    Dim s As String = element.Text

                    value = PrepareValue(s)
                End If
            End If

            Return value
        End Function

        ''' <summary>
        ''' String overload with the same N/A rule, used by the constructors for the percent-change
        ''' argument. It passes its own ByRef parameter straight on, so the stripped text also flows
        ''' back into the caller's variable.
        ''' </summary>
        Protected Function GetValue(ByRef element As String) As String
            Dim value As String = String.Empty

            If Not element.Contains("N/A") Then
                value = PrepareValue(element)
            End If
            Return value
        End Function

        ''' <summary>
        ''' Strips every % and + character. The Contains checks only skip Replace when there is
        ''' nothing to remove. Because s is ByRef, the result is also written back to the argument.
        ''' </summary>
        Private Function PrepareValue(ByRef s As String) As String
            If s.Contains("%") Then s = s.Replace("%", String.Empty)
            If s.Contains("+") Then s = s.Replace("+", String.Empty)

            Return s
        End Function

        ''' <summary>
        ''' Parses the cell through Utils.ToSummaryTime. With no element it falls back to the
        ''' current local time.
        ''' </summary>
        Protected Function GetDateTimeValue(ByRef element As HtmlElement) As Date
            If element IsNot Nothing Then
                Return Utils.ToSummaryTime(element.Text)
            End If
            Return Date.Now
        End Function

        ''' <summary>
        ''' Builds "first - second" from two cells, blanking any side whose element is missing or
        ''' whose text contains N/A. The separator is always kept: "10.50" and "N/A" give "10.50 -
        ''' ", and two missing cells give " - " rather than an empty string.
        ''' </summary>
        Protected Function GetQuoteRangeValue(ByRef firstElement As HtmlElement, ByRef secondElement As HtmlElement) As String
            Dim firstValue, secondValue As String
            firstValue = String.Empty
            secondValue = String.Empty
            If firstElement IsNot Nothing Then
                If Not firstElement.Text.Contains("N/A") Then
                    firstValue = firstElement.Text
                End If
            End If
            If secondElement IsNot Nothing Then
                If Not secondElement.Text.Contains("N/A") Then secondValue = secondElement.Text
            End If
            Return String.Concat(firstValue, " - ", secondValue)
        End Function

        ''' <summary>
        ''' Converts the expire-date cell through Utils.FormatYahooDate, falling back to the current
        ''' time when there is no element.
        ''' </summary>
        Protected Function GetQuoteExpDateValue(ByRef element As HtmlElement) As Date
            If element IsNot Nothing Then
                Return Utils.FormatYahooDate(element.Text)
            End If
            Return Date.Now
        End Function
        ''' <summary>
        ''' Walks from Root to its Security child, then to the child named elementName, and returns
        ''' that element's Price attribute. No step checks for Nothing, so any missing node ends in
        ''' a NullReferenceException.
        ''' </summary>
        Protected Function GetData(ByRef doc As XDocument, ByRef elementName As String) As String
            Return doc.Root.Element("Security").Element(elementName).Attribute("Price").Value
        End Function
#End Region
    End Class
    ''' <summary>
    ''' Index snapshot. The first table supplies previous close and open as numbers, and the second
    ''' supplies the day's and 52-week ranges as display strings.
    ''' </summary>
    Public Class SnapShotIndex
        Inherits SnapShotQuote
        Private _indexValue As Decimal
        Private _prevClose As Decimal
        Private _open As Decimal
        Private _daysRange As String = String.Empty
        Private _fivtyTwoWeekRange As String = String.Empty

        Public ReadOnly Property IndexValue() As Decimal
            Get
                Return _indexValue
            End Get
        End Property
        Public ReadOnly Property PrevClose() As Decimal
            Get
                Return _prevClose
            End Get
        End Property
        Public ReadOnly Property Open() As Decimal
            Get
                Return _open
            End Get
        End Property
        Public ReadOnly Property DaysRange() As String
            Get
                Return _daysRange
            End Get
        End Property
        Public ReadOnly Property FivtyTwoWeekRange() As String
            Get
                Return _fivtyTwoWeekRange
            End Get
        End Property
        ''' <summary>
        ''' Only the name is set here. IndexValue, Change and TradeTime stay at their defaults and
        ''' PercentChange stays empty, so every other value comes from the two tables.
        ''' </summary>
        Public Sub New(ByRef cfullName As String, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName

            CreateFirstTable(firstTable)
            CreateSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' Headline values are assigned before the tables are read. The table parsers never write
        ''' these fields, so the order of the two steps does not change the result. PercentChange
        ''' passes through GetValue, so N/A becomes empty and signs are dropped.
        ''' </summary>
        Public Sub New(ByRef cfullName As String, ByRef cIndexValue As Decimal, ByRef cChange As Decimal, ByRef cPercentChange As String, ByRef cTradeTime As Date, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName
            _indexValue = cIndexValue
            Change = cChange
            PercentChange = GetValue(cPercentChange)
            TradeTime = cTradeTime

            CreateFirstTable(firstTable)
            CreateSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' Each child of the table is treated as a row: its first th is the label and its first td
        ''' is the value. Labels are matched by substring, so surrounding text still matches. If two
        ''' rows match the same caption, the later row overwrites the earlier one.
        ''' </summary>
        Private Sub CreateFirstTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                For Each node As HtmlNode In s.Nodes
                    Dim columnLabel As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("th")(0)
                    If columnLabel IsNot Nothing Then
                        ' Prev Close: is tested before Open:. Neither caption contains the other,
                        ' so each row fills at most one field. The td count is checked in the
                        ' condition before the td list is indexed.
                        If columnLabel.Text.Contains("Prev Close:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _prevClose = GetNumberValue(element)
                        ElseIf columnLabel.Text.Contains("Open:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _open = GetNumberValue(element)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Day's Range takes the first two nodes carrying a class attribute as its two ends. 52wk
        ''' Range takes the first two td cells from the FindByName overload called with True. Both
        ''' need at least two matches; otherwise the field keeps its empty default.
        ''' </summary>
        Private Sub CreateSecondTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                For Each node As HtmlNode In s.Nodes
                    Dim columnLabel As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("th")(0)
                    If columnLabel IsNot Nothing Then
                        If columnLabel.Text.Contains("Day's Range:") And CType(node, HtmlElement).Nodes.FindByAttributeName("class").Count > 1 Then
                            Dim element1 As HtmlElement = CType(node, HtmlElement).Nodes.FindByAttributeName("class")(0)
                            Dim element2 As HtmlElement = CType(node, HtmlElement).Nodes.FindByAttributeName("class")(1)
                            _daysRange = GetQuoteRangeValue(element1, element2)
                        ElseIf columnLabel.Text.Contains("52wk Range:") And CType(node, HtmlElement).Nodes.FindByName("td", True).Count > 1 Then
                            Dim element1 As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td", True)(0)
                            Dim element2 As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td", True)(1)
                            _fivtyTwoWeekRange = GetQuoteRangeValue(element1, element2)
                        End If
                    End If
                Next
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Mutual fund snapshot. Previous close and net asset value are numeric. Year-to-date return,
    ''' net assets and yield are kept as strings cleaned by GetValue, which drops % and + and turns
    ''' N/A into an empty string.
    ''' </summary>
    Public Class SnapShotMutalFund
        Inherits SnapShotQuote
        Private _netAssetValue As Decimal
        Private _prevClose As Decimal
        Private _netAssets As String = String.Empty
        Private _yield As String = String.Empty
        Private _ytdReturn As String = String.Empty

        Public ReadOnly Property NetAssetValue() As Decimal
            Get
                Return _netAssetValue
            End Get
        End Property
        Public ReadOnly Property PrevClose() As Decimal
            Get
                Return _prevClose
            End Get
        End Property
        Public ReadOnly Property NetAssets() As String
            Get
                Return _netAssets
            End Get
        End Property
        Public ReadOnly Property Yield() As String
            Get
                Return _yield
            End Get
        End Property
        Public ReadOnly Property YtdReturn() As String
            Get
                Return _ytdReturn
            End Get
        End Property
        Public Sub New(ByRef cfullName As String, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName

            CreateFirstTable(firstTable)
            CreateSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' _netAssetValue is set only here. Neither table parser writes it, so the short
        ''' constructor leaves it at 0.
        ''' </summary>
        Public Sub New(ByRef cfullName As String, ByRef cNetAssetValue As Decimal, ByRef cChange As Decimal, ByRef cPercentChange As String, ByRef cTradeTime As Date, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName
            _netAssetValue = cNetAssetValue
            Change = cChange
            PercentChange = GetValue(cPercentChange)
            TradeTime = cTradeTime

            CreateFirstTable(firstTable)
            CreateSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' YTD Return: goes through GetValue, so a cell such as "+3.10%" is stored as "3.10". Prev
        ''' Close: is parsed to a Decimal instead.
        ''' </summary>
        Private Sub CreateFirstTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                For Each node As HtmlNode In s.Nodes
                    Dim columnLabel As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("th")(0)
                    If columnLabel IsNot Nothing Then
                        If columnLabel.Text.Contains("Prev Close:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _prevClose = GetNumberValue(element)
                        ElseIf columnLabel.Text.Contains("YTD Return:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _ytdReturn = GetValue(element)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Net Assets: and Yield: are distinct captions, so each row fills at most one of the two
        ''' string fields.
        ''' </summary>
        Private Sub CreateSecondTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                For Each node As HtmlNode In s.Nodes
                    Dim columnLabel As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("th")(0)
                    If columnLabel IsNot Nothing Then
                        If columnLabel.Text.Contains("Net Assets:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _netAssets = GetValue(element)
                        ElseIf columnLabel.Text.Contains("Yield:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _yield = GetValue(element)
                        End If
                    End If
                Next
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Option snapshot. The first table gives previous close, open, bid, ask, strike and expiry.
    ''' The second gives the day's range, contract range, volume and open interest.
    ''' </summary>
    Public Class SnapShotOption
        Inherits SnapShotQuote
        Private _open As Decimal
        Private _volume As Decimal
        Private _bid As Decimal
        Private _ask As Decimal
        Private _daysRange As String = String.Empty
        Private _previousClose As Decimal
        Private _last As Decimal
        Private _contractRange As String = String.Empty
        Private _openInterest As Decimal
        Private _strike As Decimal
        ''' <summary>
        ''' Keeps the default Date when no Expire Date: row is seen. It becomes the current time
        ''' only when GetQuoteExpDateValue receives a missing element.
        ''' </summary>
        Private _expireDate As Date

        Public ReadOnly Property Open() As Decimal
            Get
                Return _open
            End Get
        End Property
        Public ReadOnly Property Volume() As Decimal
            Get
                Return _volume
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
        Public ReadOnly Property DaysRange() As String
            Get
                Return _daysRange
            End Get
        End Property
        Public ReadOnly Property PreviousClose() As Decimal
            Get
                Return _previousClose
            End Get
        End Property
        Public ReadOnly Property Last() As Decimal
            Get
                Return _last
            End Get
        End Property
        Public ReadOnly Property ContractRange() As String
            Get
                Return _contractRange
            End Get
        End Property
        Public ReadOnly Property OpenInterest() As Decimal
            Get
                Return _openInterest
            End Get
        End Property
        Public ReadOnly Property Strike() As Decimal
            Get
                Return _strike
            End Get
        End Property
        Public ReadOnly Property ExpireDate() As Date
            Get
                Return _expireDate
            End Get
        End Property
        Public Sub New(ByRef cfullName As String, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName

            CreateFirstTable(firstTable)
            CreateSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' The long overload supplies the last price. No table row writes _last, so with the short
        ''' overload Last stays 0.
        ''' </summary>
        Public Sub New(ByRef cfullName As String, ByRef cLastPrice As Decimal, ByRef cChange As Decimal, ByRef cPercentChange As String, ByRef cTradeTime As Date, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName
            _last = cLastPrice
            Change = cChange
            PercentChange = GetValue(cPercentChange)
            TradeTime = cTradeTime

            CreateFirstTable(firstTable)
            CreateSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' Six captions share one ElseIf chain, so a row fills only the first field whose caption
        ''' its label contains. Bid: and Ask: use the FindByName overload with True; the other rows
        ''' use the single-argument form.
        ''' </summary>
        Private Sub CreateFirstTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                For Each node As HtmlNode In s.Nodes
                    Dim columnLabel As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("th")(0)
                    If columnLabel IsNot Nothing Then
                        If columnLabel.Text.Contains("Prev Close:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _previousClose = GetNumberValue(element)
                        ElseIf columnLabel.Text.Contains("Open:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _open = GetNumberValue(element)
                        ElseIf columnLabel.Text.Contains("Bid:") And CType(node, HtmlElement).Nodes.FindByName("td", True).Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td", True)(0)
                            _bid = GetNumberValue(element)
                        ElseIf columnLabel.Text.Contains("Ask:") And CType(node, HtmlElement).Nodes.FindByName("td", True).Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td", True)(0)
                            _ask = GetNumberValue(element)
                        ElseIf columnLabel.Text.Contains("Strike:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _strike = GetNumberValue(element)
                        ElseIf columnLabel.Text.Contains("Expire Date:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _expireDate = GetQuoteExpDateValue(element)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Day's Range and Contract Range each use the first two class-carrying nodes as their two
        ''' ends, and need at least two of them. The Open: caption from the first table is not
        ''' tested here, so it cannot capture the Open Interest: row.
        ''' </summary>
        Private Sub CreateSecondTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                For Each node As HtmlNode In s.Nodes
                    Dim columnLabel As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("th")(0)
                    If columnLabel IsNot Nothing Then
                        If columnLabel.Text.Contains("Day's Range:") And CType(node, HtmlElement).Nodes.FindByAttributeName("class").Count > 1 Then
                            Dim element1 As HtmlElement = CType(node, HtmlElement).Nodes.FindByAttributeName("class")(0)
                            Dim element2 As HtmlElement = CType(node, HtmlElement).Nodes.FindByAttributeName("class")(1)

                            _daysRange = GetQuoteRangeValue(element1, element2)
                        ElseIf columnLabel.Text.Contains("Contract Range:") And CType(node, HtmlElement).Nodes.FindByAttributeName("class").Count > 1 Then
                            Dim element1 As HtmlElement = CType(node, HtmlElement).Nodes.FindByAttributeName("class")(0)
                            Dim element2 As HtmlElement = CType(node, HtmlElement).Nodes.FindByAttributeName("class")(1)

                            _contractRange = GetQuoteRangeValue(element1, element2)
                        ElseIf columnLabel.Text.Contains("Volume:") And CType(node, HtmlElement).Nodes.FindByName("td", True).Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td", True)(0)
                            ' Volume is stored as a Decimal through GetNumberValue, so a missing
                            ' cell reads as 0.
                            _volume = GetNumberValue(element)
                        ElseIf columnLabel.Text.Contains("Open Interest:") And CType(node, HtmlElement).Nodes.FindByName("td").Count > 0 Then
                            Dim element As HtmlElement = CType(node, HtmlElement).Nodes.FindByName("td")(0)
                            _openInterest = GetNumberValue(element)
                        End If
                    End If
                Next
            End If
        End Sub
    End Class
#End Region
End Namespace
