Imports ObviLin.Api.Requests
Imports HtmlParser

Namespace Api.Data

    ''' <summary>
    ''' Stock snapshot filled from two HTML label/value tables or from an XML document. Any field
    ''' the input does not supply stays at zero or an empty string.
    ''' </summary>
    Public Class SnapShotStock
        Inherits SnapShotQuote

#Region "Properties"

        Public ReadOnly Property Open As Decimal
            Get
                Return openValue
            End Get
        End Property

        ''' <summary>
        ''' High and Low are set only by the XML constructor. Both HTML constructors leave them at
        ''' zero because highValue and lowValue are ReadOnly and no table branch writes them.
        ''' </summary>
        Public ReadOnly Property High As Decimal
            Get
                Return highValue
            End Get
        End Property

        Public ReadOnly Property Low As Decimal
            Get
                Return lowValue
            End Get
        End Property

        ''' <summary>
        ''' Volume is written either by the second table's Volume row or by the XML Volume element.
        ''' </summary>
        Public ReadOnly Property Volume As Decimal
            Get
                Return volumeValue
            End Get
        End Property

        ''' <summary>
        ''' Bid and BidSize come from the same row. Its first TD is the price and its second TD is
        ''' the size, and Ask and AskSize follow the same layout.
        ''' </summary>
        Public ReadOnly Property Bid As Decimal
            Get
                Return bidValue
            End Get
        End Property

        Public ReadOnly Property Ask As Decimal
            Get
                Return askValue
            End Get
        End Property

        Public ReadOnly Property PE As Decimal
            Get
                Return peValue
            End Get
        End Property

        ''' <summary>
        ''' OneYearTargetPrice, FivtyTwoWeekRange, MarketCap, DaysRange and DivYield are kept as
        ''' text rather than Decimal, so whatever GetValue or GetQuoteRangeValue returns is stored
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Property OneYearTargetPrice As String
            Get
                Return oneYearTargetPriceValue
            End Get
        End Property

        Public ReadOnly Property FivtyTwoWeekRange As String
            Get
                Return fivtyTwoWeekRangeValue
            End Get
        End Property

        Public ReadOnly Property MarketCap As String
            Get
                Return marketCapValue
            End Get
        End Property

        Public ReadOnly Property DaysRange As String
            Get
                Return daysRangeValue
            End Get
        End Property

        Public ReadOnly Property Eps As Decimal
            Get
                Return epsValue
            End Get
        End Property

        ''' <summary>
        ''' PreviousClose comes from the first table's "Prev Close" row or from an XML element whose
        ''' name is taken from StringTable.
        ''' </summary>
        Public ReadOnly Property PreviousClose As Decimal
            Get
                Return previousCloseValue
            End Get
        End Property

        Public ReadOnly Property BidSize As Decimal
            Get
                Return bidSizeValue
            End Get
        End Property

        Public ReadOnly Property AskSize As Decimal
            Get
                Return askSizeValue
            End Get
        End Property

        Public ReadOnly Property AvgVolume As Decimal
            Get
                Return avgVolumeValue
            End Get
        End Property

        Public ReadOnly Property DivYield As String
            Get
                Return divYieldValue
            End Get
        End Property

        ''' <summary>
        ''' Last stays zero after the first constructor because no table branch writes lastValue.
        ''' Only the second constructor's argument or the XML LastTradePriceOnly element sets it.
        ''' </summary>
        Public ReadOnly Property Last As Decimal
            Get
                Return lastValue
            End Get
        End Property

        ''' <summary>
        ''' Beta is read only from the first table and is never set by the XML constructor.
        ''' </summary>
        Public ReadOnly Property Beta As Decimal
            Get
                Return betaValue
            End Get
        End Property

#End Region

#Region "Private Variables"

        Private openValue As Decimal
        ''' <summary>
        ''' A ReadOnly field can be assigned only inside a constructor, which is why the XML
        ''' constructor can set it and the Init methods cannot.
        ''' </summary>
        Private ReadOnly highValue As Decimal
        Private ReadOnly lowValue As Decimal
        Private volumeValue As Decimal
        Private bidValue As Decimal
        Private askValue As Decimal
        Private peValue As Decimal

        ''' <summary>
        ''' These start as String.Empty, so a row that is absent from the page leaves an empty
        ''' string rather than Nothing.
        ''' </summary>
        Private oneYearTargetPriceValue As String = String.Empty
        Private fivtyTwoWeekRangeValue As String = String.Empty
        Private marketCapValue As String = String.Empty
        Private daysRangeValue As String = String.Empty

        Private epsValue As Decimal
        Private previousCloseValue As Decimal
        Private bidSizeValue As Decimal
        Private askSizeValue As Decimal
        Private avgVolumeValue As Decimal
        ''' <summary>
        ''' divYieldValue also starts as String.Empty, so a missing Div/Yield row gives an empty
        ''' string.
        ''' </summary>
        Private divYieldValue As String = String.Empty
        Private lastValue As Decimal
        Private betaValue As Decimal

#End Region

#Region "Methods"

        ''' <summary>
        ''' Either table may be Nothing. The matching Init call then returns at once and leaves its
        ''' fields at their defaults.
        ''' </summary>
        Public Sub New(ByRef symbolFullName As String, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            ' FullName is inherited from SnapShotQuote. The two tables write disjoint sets of
            ' fields, so running InitFirstTable before InitSecondTable never lets one table
            ' overwrite the other.
            FullName = symbolFullName
            InitFirstTable(firstTable)
            InitSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' Last price, change and trade time come from the caller. The two tables supply only the
        ''' remaining fields.
        ''' </summary>
        Public Sub New(ByRef symbolFullName As String, ByRef cLastPrice As Decimal, ByRef cChange As Decimal,
                       ByRef cPercentChange As String, ByRef cTradeTime As Date, ByRef firstTable As HtmlElement,
                       ByRef secondTable As HtmlElement)
            FullName = symbolFullName
            ' Neither table touches Change, PercentChange or TradeTime, so the caller's values
            ' survive both Init calls.
            lastValue = cLastPrice
            Change = cChange
            ' PercentChange is passed through GetValue, while the other three caller values are
            ' stored directly.
            PercentChange = GetValue(cPercentChange)
            TradeTime = cTradeTime
            InitFirstTable(firstTable)
            InitSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' Any exception ends parsing without being reported. Fields assigned before the failing
        ''' element keep their values, and the later ones stay at defaults.
        ''' </summary>
        Public Sub New(ByRef doc As XDocument)
            Dim tradeDate As Date
            Try
                ' Each GetData result is converted before the next element is read. If, for
                ' example, the Volume conversion throws, Name, Last, High and Low are already set,
                ' while Volume and every field after it keep their defaults.
                FullName = GetData(doc, "Name")
                lastValue = Utils.ToNumber(GetData(doc, "LastTradePriceOnly"))
                highValue = Utils.ToNumber(GetData(doc, "DaysHigh"))
                lowValue = Utils.ToNumber(GetData(doc, "DaysLow"))
                volumeValue = Utils.ToNumber(GetData(doc, "Volume"))
                ' The element names for average volume, market cap and previous close come from
                ' StringTable rather than literals.
                avgVolumeValue = Utils.ToNumber(GetData(doc, StringTable.an(-197172689)))
                ' Market cap is stored as the returned text, with no numeric conversion.
                marketCapValue = GetData(doc, StringTable.an(-197172674))
                openValue = Utils.ToNumber(GetData(doc, "Open"))
                previousCloseValue = Utils.ToNumber(GetData(doc, StringTable.an(-197171758)))
                ' Change uses CDec rather than Utils.ToNumber. Text that CDec cannot convert
                ' throws here, which also skips the trade time below.
                Change = CDec(GetData(doc, "Change"))
                ' Trade date and trade time are read as two separate elements and combined into
                ' one Date by Utils.FromGoogleDate.
                tradeDate = Utils.FromGoogleDate(GetData(doc, "LastTradeDate"), GetData(doc, "LastTradeTime"))
                ' ToLocalTime treats a Utc or Unspecified Kind as UTC and leaves a Local value
                ' unchanged.
                TradeTime = tradeDate.ToLocalTime()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Each child of s is taken as a row and cast to HtmlElement. The row's first TH is the
        ''' label, and its TD cells hold the values.
        ''' </summary>
        Private Sub InitFirstTable(ByRef s As HtmlElement)
            ' A Nothing table is allowed, and the early return keeps every first-table field at
            ' its default.
            If s Is Nothing Then
                Return
            End If
            ' Every child of s must be an HtmlElement. DirectCast throws InvalidCastException for
            ' any other HtmlNode, and nothing here catches it, so the exception leaves the
            ' constructor.
            For Each node As HtmlNode In s.Nodes
                ' Only the first TH of a row serves as its label, and a row whose lookup yields
                ' Nothing is skipped.
                Dim columnLabel = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TH")(0), HtmlElement)
                If columnLabel IsNot Nothing Then
                    ' Labels are matched with a case-sensitive Contains, and the first matching
                    ' branch wins. Keep more specific labels ahead of broader ones.
                    If columnLabel.Text.Contains("Prev Close") And DirectCast(node, HtmlElement).Nodes.FindByName("TD").Count > 0 Then
                        ' Single-value rows read only their first TD, and any later cells in the
                        ' row are ignored.
                        Dim previousClose = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TD")(0), HtmlElement)
                        previousCloseValue = GetNumberValue(previousClose)
                    ElseIf columnLabel.Text.Contains("Open") And DirectCast(node, HtmlElement).Nodes.FindByName("TD").Count > 0 Then
                        Dim openElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TD")(0), HtmlElement)
                        openValue = GetNumberValue(openElement)
                    ElseIf columnLabel.Text.Contains("Bid") And DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True).Count > 1 Then
                        Dim bidElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True)(0), HtmlElement)
                        Dim bidSizeElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True)(1), HtmlElement)
                        bidValue = GetNumberValue(bidElement)
                        bidSizeValue = GetNumberValue(bidSizeElement)
                    ElseIf columnLabel.Text.Contains("Ask") And DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True).Count > 1 Then
                        Dim askElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True)(0), HtmlElement)
                        Dim askSizeElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True)(1), HtmlElement)
                        askValue = GetNumberValue(askElement)
                        askSizeValue = GetNumberValue(askSizeElement)
                    ElseIf columnLabel.Text.Contains("1y Target Est") And DirectCast(node, HtmlElement).Nodes.FindByName("TD").Count > 0 Then
                        Dim element = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TD")(0), HtmlElement)
                        ' The target estimate is kept as text through GetValue, unlike the numeric
                        ' rows around it.
                        oneYearTargetPriceValue = GetValue(element)
                    ElseIf columnLabel.Text.Contains("Beta") And DirectCast(node, HtmlElement).Nodes.FindByName("TD").Count > 0 Then
                        Dim element = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TD")(0), HtmlElement)
                        betaValue = GetNumberValue(element)
                    End If
                End If
            Next node
        End Sub

        ''' <summary>
        ''' Reads the second table with the same rule: the first matching label branch wins.
        ''' </summary>
        Private Sub InitSecondTable(ByRef s As HtmlElement)
            ' As in InitFirstTable, a Nothing table returns at once and every second-table field
            ' keeps its default.
            If s Is Nothing Then
                Return
            End If
            For Each node As HtmlNode In s.Nodes
                ' Rows here must also be HtmlElement children, and the first TH again supplies the
                ' label.
                Dim columnLabel = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TH")(0), HtmlElement)
                If columnLabel IsNot Nothing Then
                    ' The day's range is located by elements that carry a class attribute. The
                    ' first is the low and the second is the high.
                    If columnLabel.Text.Contains("Day's Range") And DirectCast(node, HtmlElement).Nodes.FindByAttributeName("class").Count > 1 Then
                        Dim lowElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByAttributeName("class")(0), HtmlElement)
                        Dim highElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByAttributeName("class")(1), HtmlElement)
                        ' GetQuoteRangeValue builds the range text from the low and high elements,
                        ' passed in that order.
                        daysRangeValue = GetQuoteRangeValue(lowElement, highElement)
                    ElseIf columnLabel.Text.Contains("52wk Range") And DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True).Count > 1 Then
                        Dim lowElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True)(0), HtmlElement)
                        Dim highElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True)(1), HtmlElement)
                        fivtyTwoWeekRangeValue = GetQuoteRangeValue(lowElement, highElement)
                    ElseIf columnLabel.Text.Contains("Volume") And DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True).Count > 0 Then
                        Dim volumeElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME, True)(0), HtmlElement)
                        volumeValue = GetNumberValue(volumeElement)
                    ElseIf columnLabel.Text.Contains("Avg Vol") And DirectCast(node, HtmlElement).Nodes.FindByName("TD").Count > 0 Then
                        Dim avgVolumeElement = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TD")(0), HtmlElement)
                        avgVolumeValue = GetNumberValue(avgVolumeElement)
                    ElseIf columnLabel.Text.Contains("Market Cap") And DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME).Count > 0 Then
                        Dim element = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName(Constants.TD_ELEMENT_NAME)(0), HtmlElement)
                        marketCapValue = GetValue(element)
                    ElseIf columnLabel.Text.Contains("P/E") And DirectCast(node, HtmlElement).Nodes.FindByName("TD").Count > 0 Then
                        Dim element = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TD")(0), HtmlElement)
                        peValue = GetNumberValue(element)
                    ElseIf columnLabel.Text.Contains(StringTable.an(-197172649)) And DirectCast(node, HtmlElement).Nodes.FindByName("TD").Count > 0 Then
                        Dim element = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TD")(0), HtmlElement)
                        epsValue = GetNumberValue(element)
                    ElseIf columnLabel.Text.Contains("Div/Yield") And DirectCast(node, HtmlElement).Nodes.FindByName("TD").Count > 0 Then
                        Dim element = DirectCast(DirectCast(node, HtmlElement).Nodes.FindByName("TD")(0), HtmlElement)
                        divYieldValue = GetValue(element)
                    End If
                End If
            Next node
        End Sub

#End Region

    End Class

End Namespace
