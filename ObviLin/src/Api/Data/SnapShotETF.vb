Imports HtmlParser
Namespace Api.Data
    ''' <summary>
    ''' ETF snapshot built from two tables of label rows. A row is chosen by the text of its first
    ''' link and read from cells in that row. Values whose rows are missing stay 0 or empty.
    ''' </summary>
    Public Class SnapShotETF
        Inherits SnapShotQuote
        ''' <summary>
        ''' All numeric fields default to 0 and all text fields to String.Empty. A row that is
        ''' absent, or has too few cells, cannot be told apart from a real 0 or empty value.
        ''' </summary>
        Private openValue As Decimal
        Private volumeValue As Decimal
        Private bidValue As Decimal
        Private askValue As Decimal
        Private daysRangeValue As String = String.Empty
        Private previousCloseValue As Decimal
        ''' <summary>
        ''' BidSize and AskSize come from the second TD_UPPER cell of the Bid or Ask row. They are
        ''' set only together with Bid or Ask, in the same branch.
        ''' </summary>
        Private bidSizeValue As Decimal
        Private askSizeValue As Decimal
        Private avgVolumeValue As Decimal
        ''' <summary>
        ''' Written only by the longer constructor. The table loaders never set it, so the shorter
        ''' overload leaves it at 0.
        ''' </summary>
        Private lastValue As Decimal
        Private navValue As Decimal
        ''' <summary>
        ''' YTD return and net assets are kept as text through GetValue and are not converted to
        ''' numbers.
        ''' </summary>
        Private ytdReturnValue As String = String.Empty
        Private netAssetValue As String = String.Empty
        Private peValue As Decimal
        ''' <summary>
        ''' The yield comes from a TAG_TD_ICON cell. No other label reads that cell kind.
        ''' </summary>
        Private yieldValue As String = String.Empty
        Private fiftyTwoWeekRangeValue As String = String.Empty

        ''' <summary>
        ''' This overload leaves Last at 0 and TradeTime unset, because only the longer overload
        ''' assigns them.
        ''' </summary>
        Public Sub New(ByRef cfullName As String, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName
            LoadRealTimeQuoteFromFirstTable(firstTable)
            ' The loaders write disjoint fields, so calling the second table first would give the
            ' same values. Each loader skips a Nothing table.
            LoadRealTimeQuoteFromSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' The given last price goes into this class's own Last value. The percent change text
        ''' passes through GetValue first.
        ''' </summary>
        Public Sub New(ByRef cfullName As String, ByRef cLastPrice As Decimal, ByRef cChange As Decimal, ByRef cPercentChange As String, ByRef cTradeTime As DateTime, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName
            lastValue = cLastPrice
            Change = cChange
            PercentChange = MyBase.GetValue(cPercentChange)
            ' TradeTime, Change and PercentChange are set before loading, and the loaders never
            ' overwrite them.
            TradeTime = cTradeTime
            LoadRealTimeQuoteFromFirstTable(firstTable)
            LoadRealTimeQuoteFromSecondTable(secondTable)
        End Sub
        Public ReadOnly Property Open() As Decimal
            Get
                Return openValue
            End Get
        End Property

        Public ReadOnly Property Volume() As Decimal
            Get
                Return volumeValue
            End Get
        End Property

        Public ReadOnly Property Bid() As Decimal
            Get
                Return bidValue
            End Get
        End Property
        Public ReadOnly Property Ask() As Decimal
            Get
                Return askValue
            End Get
        End Property
        Public ReadOnly Property DaysRange() As String
            Get
                Return daysRangeValue
            End Get
        End Property
        Public ReadOnly Property PreviousClose() As Decimal
            Get
                Return previousCloseValue
            End Get
        End Property
        Public ReadOnly Property BidSize() As Decimal
            Get
                Return bidSizeValue
            End Get
        End Property

        Public ReadOnly Property AskSize() As Decimal
            Get
                Return askSizeValue
            End Get
        End Property
        Public ReadOnly Property AvgVolume() As Decimal
            Get
                Return avgVolumeValue
            End Get
        End Property
        Public ReadOnly Property Last() As Decimal
            Get
                Return lastValue
            End Get
        End Property

        Public ReadOnly Property Nav() As Decimal
            Get
                Return navValue
            End Get
        End Property

        Public ReadOnly Property YTDReturn() As String
            Get
                Return ytdReturnValue
            End Get
        End Property
        Public ReadOnly Property NetAssets() As String
            Get
                Return netAssetValue
            End Get
        End Property
        Public ReadOnly Property PE() As Decimal
            Get
                Return peValue
            End Get
        End Property
        Public ReadOnly Property Yield() As String
            Get
                Return yieldValue
            End Get
        End Property

        Public ReadOnly Property FivtyTwoWeekRange() As String
            Get
                Return fiftyTwoWeekRangeValue
            End Get
        End Property

        ''' <summary>
        ''' Branches are tried in order using Contains, so the first label test that matches decides
        ''' where a row's value goes.
        ''' </summary>
        Private Sub LoadRealTimeQuoteFromFirstTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                ' Every child is cast to HtmlElement and its first link is indexed directly. Each
                ' row must therefore be an element containing a link, or the cast or index throws.
                For Each child As HtmlNode In s.Nodes
                    Dim a = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_A)(0), HtmlElement)

                    If a IsNot Nothing Then
                        ' "Prev Close" is tested before "Open". A label such as "Prev Close
                        ' (Open)" would therefore go to PreviousClose and not to Open.
                        If a.Text.Contains("Prev Close") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            previousCloseValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Open") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then

                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            openValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Bid") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 1 Then

                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            Dim abTd = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(1), HtmlElement)
                            bidValue = MyBase.GetNumberValue(td)
                            bidSizeValue = MyBase.GetNumberValue(abTd)
                        ElseIf a.Text.Contains("Ask") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 1 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            Dim abTd = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(1), HtmlElement)
                            askValue = MyBase.GetNumberValue(td)
                            askSizeValue = MyBase.GetNumberValue(abTd)
                        ElseIf a.Text.Contains("NAV") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then

                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            navValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Assets") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            netAssetValue = MyBase.GetValue(td)
                        ElseIf a.Text.Contains("YTD") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then

                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            ytdReturnValue = MyBase.GetValue(td)
                        End If
                    End If
                Next

            End If
        End Sub

        ''' <summary>
        ''' In the second table, DaysRange joins the first two cells that carry an align attribute,
        ''' and the 52-week range joins the first two TD_UPPER cells, each in document order.
        ''' </summary>
        Private Sub LoadRealTimeQuoteFromSecondTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                For Each child As HtmlNode In s.Nodes
                    Dim a = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_A)(0), HtmlElement)

                    If a IsNot Nothing Then
                        ' The test needs two align cells because both indexes are read. With a
                        ' single one, DaysRange stays "".
                        If a.Text.Contains("Day's Range") And DirectCast(child, HtmlElement).Nodes.FindByAttributeName("align").Count > 1 Then
                            Dim alignItem = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByAttributeName("align")(0), HtmlElement)
                            Dim cAlignItem = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByAttributeName("align")(1), HtmlElement)
                            daysRangeValue = MyBase.GetQuoteRangeValue(alignItem, cAlignItem)
                        ElseIf a.Text.Contains("Weeks") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 1 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            Dim cTd = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(1), HtmlElement)
                            fiftyTwoWeekRangeValue = MyBase.GetQuoteRangeValue(td, cTd)
                        ElseIf a.Text.Contains("Volume") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 0 Then

                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            volumeValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("A/D Vol") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then

                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            avgVolumeValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("P/E") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then

                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            peValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Yield") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_ICON).Count > 0 Then

                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_ICON)(0), HtmlElement)
                            ' The yield is stored as text, with no numeric conversion.
                            yieldValue = MyBase.GetValue(td)
                        End If
                    End If
                Next
            End If
        End Sub
    End Class
End Namespace
