' Builds a commodity snapshot by scanning two HTML tables row by row, matching each row's first
' link text against fixed labels and storing the value cell it finds. The first table supplies
' open, last settlement, bid and ask, and the second supplies day's range, volume, open interest
' and expiry date. Both constructors set the header values first, then read the first table and
' then the second. Values are converted through helpers inherited from SnapShotQuote, and anything
' not found stays at 0, an empty string or the default DateTime.
Imports HtmlParser

Namespace Api.Data
    Public Class SnapShotCommodity
        Inherits SnapShotQuote

        Private lastTradeValue As Decimal
        Private prevSettlementValue As Decimal
        Private _Bid As Decimal
        Private _Ask As Decimal
        Private _Open As Decimal
        Private daysRangeValue As String = String.Empty
        Private volumeValue As Decimal
        Private openInterestValue As Decimal
        Private _ExpDate As DateTime




        ''' <summary>
        ''' Only the tables are read here, so LastTrade stays 0 and the change fields keep whatever
        ''' the base class starts them at.
        ''' </summary>
        Public Sub New(ByRef cfullName As String, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName
            LoadRealTimeQuoteFromFirstTable(firstTable)
            LoadRealTimeQuoteFromSecondTable(secondTable)
        End Sub

        Public Sub New(ByRef cfullName As String, ByRef cLastPrice As Decimal, ByRef cChange As Decimal, ByRef cPercentChange As String, ByRef cTradeTime As DateTime, ByRef firstTable As HtmlElement, ByRef secondTable As HtmlElement)
            FullName = cfullName
            lastTradeValue = cLastPrice
            Change = cChange
            ' The raw percent text goes through the base GetValue before it is stored, while
            ' cChange is assigned as given.
            PercentChange = MyBase.GetValue(cPercentChange)
            TradeTime = cTradeTime
            LoadRealTimeQuoteFromFirstTable(firstTable)
            LoadRealTimeQuoteFromSecondTable(secondTable)
        End Sub

        ''' <summary>
        ''' Each child of the table is taken as a row and cast to HtmlElement, and the row's first a
        ''' element serves as its label. The checks run in order and the first label match wins, so
        ''' a label containing "Open" anywhere, such as "Open Interest", would set Open here. A
        ''' later row with the same label overwrites an earlier one, and a Nothing table leaves
        ''' every field untouched.
        ''' </summary>
        Private Sub LoadRealTimeQuoteFromFirstTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then

                For Each child As HtmlNode In s.Nodes
                    Dim a = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_A)(0), HtmlElement)

                    If a IsNot Nothing Then

                        ' The Open row looks for a plain TAG_TD cell, while the other three rows
                        ' look up TAG_TD_UPPER with the extra True argument; a row without the
                        ' needed cell is skipped.
                        If a.Text.Contains("Open") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            _Open = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Last Settlement") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            prevSettlementValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Bid") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            _Bid = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Ask") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            _Ask = MyBase.GetNumberValue(td)
                        End If
                    End If
                Next

            End If
        End Sub
        ''' <summary>
        ''' Uses the same row scan as the first table, with its own labels. "Vol" is tested before
        ''' "Open Interest", and because "Open Interest" does not contain "Vol", each label reaches
        ''' its own branch.
        ''' </summary>
        Private Sub LoadRealTimeQuoteFromSecondTable(ByRef s As HtmlElement)
            If s IsNot Nothing Then
                For Each child As HtmlNode In s.Nodes
                    Dim a = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_A)(0), HtmlElement)

                    If a IsNot Nothing Then

                        ' Day's Range needs at least two nodes carrying an align attribute; the
                        ' first two, in document order, are passed to GetQuoteRangeValue, and its
                        ' result is stored as the range.
                        If a.Text.Contains("Day's Range") And DirectCast(child, HtmlElement).Nodes.FindByAttributeName("align").Count > 1 Then
                            Dim alignItem = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByAttributeName("align")(0), HtmlElement)
                            Dim cAlignItem = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByAttributeName("align")(1), HtmlElement)
                            daysRangeValue = MyBase.GetQuoteRangeValue(alignItem, cAlignItem)
                        ElseIf a.Text.Contains("Vol") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD)(0), HtmlElement)
                            volumeValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Open Interest") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            openInterestValue = MyBase.GetNumberValue(td)
                        ElseIf a.Text.Contains("Exp. Date") And DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True).Count > 0 Then
                            Dim td = DirectCast(DirectCast(child, HtmlElement).Nodes.FindByName(IxdeliaConstant.TAG_TD_UPPER, True)(0), HtmlElement)
                            ' A missing Exp. Date row leaves ExpDate at DateTime.MinValue, the
                            ' default value for the field.
                            _ExpDate = MyBase.GetQuoteExpDateValue(td)
                        End If
                    End If

                Next
            End If
        End Sub

        ''' <summary>
        ''' Set only by the longer constructor; it is 0 when the constructor that reads only the
        ''' tables is used.
        ''' </summary>
        Public ReadOnly Property LastTrade() As Decimal
            Get
                Return lastTradeValue
            End Get
        End Property

        Public ReadOnly Property PrevSettlement() As Decimal
            Get
                Return prevSettlementValue
            End Get
        End Property

        Public ReadOnly Property Bid() As Decimal
            Get
                Return _Bid
            End Get
        End Property
        Public ReadOnly Property Ask() As Decimal
            Get
                Return _Ask
            End Get
        End Property
        Public ReadOnly Property Open() As Decimal
            Get
                Return _Open
            End Get
        End Property

        Public ReadOnly Property DaysRange() As String
            Get
                Return daysRangeValue
            End Get
        End Property

        Public ReadOnly Property Volume() As Decimal
            Get
                Return volumeValue
            End Get
        End Property

        Public ReadOnly Property OpenInterest() As Decimal
            Get
                Return openInterestValue
            End Get
        End Property

        Public ReadOnly Property ExpDate As DateTime
            Get
                Return _ExpDate
            End Get
        End Property

    End Class
End Namespace
