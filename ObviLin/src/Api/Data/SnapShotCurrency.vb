Imports HtmlParser
Namespace Api.Data
    ''' <summary>
    ''' Currency snapshot built from two tables of label rows. A row is found by the text of its
    ''' first link, and its value is read from a cell in that row. Absent rows leave values at 0 or
    ''' empty.
    ''' </summary>
    Public Class SnapShotCurrency
        Inherits SnapShotQuote
        ''' <summary>
        ''' Filled only by the longer constructor, from its last price argument. With the shorter
        ''' overload it stays 0, and neither table loader writes it.
        ''' </summary>
        Private lastTradeValue As Decimal
        Private bidValue As Decimal
        Private askValue As Decimal
        Private prevCloseValue As Decimal
        ''' <summary>
        ''' Set by any first-table row whose link text contains "Open" and that did not already
        ''' match Bid, Ask or Prev Close. Without such a row it stays 0, which looks the same as a
        ''' real zero.
        ''' </summary>
        Private openValue As Decimal

        ''' <summary>
        ''' Both range strings start as String.Empty, so a page without the row gives "" rather than
        ''' Nothing.
        ''' </summary>
        Private daysRangeValue As String = String.Empty
        Private fiftyTwoWeekrangeValue As String = String.Empty


        ''' <summary>
        ''' With this overload LastTrade stays 0 and TradeTime is not set.
        ''' </summary>
        Public Sub New(ByRef cfullName As String, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName
            ' The two loaders write separate fields, so their order does not change the result. A
            ' Nothing table makes its loader do nothing.
            LoadRealTimeQuoteFromFirstTable(firstTable)
            LoadRealTimeQuoteFromSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' Only here are LastTrade and TradeTime filled. The percent change text passes through
        ''' GetValue before storing.
        ''' </summary>
        Public Sub New(ByRef cfullName As String, ByRef cLastPrice As Decimal, ByRef cChange As Decimal, ByRef cPercentChange As String, ByVal cTradeTime As DateTime, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName
            lastTradeValue = cLastPrice
            Change = cChange
            PercentChange = MyBase.GetValue(cPercentChange)
            ' TradeTime is set before the tables are read. Neither loader touches Change,
            ' PercentChange or TradeTime, so these keep the constructor's values.
            TradeTime = cTradeTime
            LoadRealTimeQuoteFromFirstTable(firstTable)
            LoadRealTimeQuoteFromSecondTable(secondTable)
        End Sub

        Private Sub LoadRealTimeQuoteFromFirstTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then

                ' Each child must be an element with a link. A non-element node or a row without a
                ' link throws.
                For Each child As HtmlNode In s.Nodes
                    Dim a = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_A)(0), HtmlElement)

                    ' Only a Nothing entry in the link list is skipped here. A row with no link at
                    ' all has already failed at the index above.
                    If a IsNot Nothing Then

                        ' The first matching label wins. Bid and Ask each take the first TD_UPPER
                        ' cell of their row.
                        If a.Text.Contains("Bid") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            bidValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Ask") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            askValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Prev Close") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            prevCloseValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Open") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            openValue = MyBase.GetNumberValue(td)

                        End If
                    End If
                Next

            End If
        End Sub
        Private Sub LoadRealTimeQuoteFromSecondTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                For Each child As HtmlNode In s.Nodes

                    Dim a = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_A)(0), HtmlElement)

                    If a IsNot Nothing Then
                        ' Two align cells are needed because both index 0 and index 1 are read. A
                        ' row with one align cell leaves DaysRange as "".
                        If a.Text.Contains("Day's Range") And DirectCast(child, HtmlElement).Nodes.FindByAttributeName("align").Count > 1 Then
                            Dim alignItem = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByAttributeName("align")(0), HtmlElement)
                            Dim cAlignItem = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByAttributeName("align")(1), HtmlElement)
                            daysRangeValue = MyBase.GetQuoteRangeValue(alignItem, cAlignItem)
                        ElseIf a.Text.Contains("Weeks") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 1 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            Dim cTd = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(1), HtmlElement)
                            fiftyTwoWeekrangeValue = MyBase.GetQuoteRangeValue(td, cTd)
                        End If
                    End If

                Next
            End If
        End Sub
        Public ReadOnly Property LastTrade() As Decimal
            Get
                Return lastTradeValue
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
        ''' <summary>
        ''' It is 0 when no "Prev Close" row with a TD cell is found.
        ''' </summary>
        Public ReadOnly Property PrevClose() As Decimal
            Get
                Return prevCloseValue
            End Get
        End Property
        Public ReadOnly Property Open() As Decimal
            Get
                Return openValue
            End Get
        End Property

        Public ReadOnly Property DaysRange() As String
            Get
                Return daysRangeValue
            End Get
        End Property
        ''' <summary>
        ''' The property name keeps the spelling used elsewhere, so callers must use
        ''' FivtyTwoWeekRange.
        ''' </summary>
        Public ReadOnly Property FivtyTwoWeekRange() As String
            Get
                Return fiftyTwoWeekrangeValue
            End Get
        End Property

    End Class
End Namespace
