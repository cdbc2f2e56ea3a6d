' Scrapes a quote page's HTML into a YahooSnapShotData for one symbol. Parse builds an
' HtmlDocument and pulls the header, last price, change, percent change and trade time through the
' public helper functions. It then takes the first table of each of two outline classes and uses
' the symbol text and the left table's markup to pick which SnapShot type to build and which
' QuoteType to record. Each helper searches the document on its own and falls back to an empty
' string, zero or the current time instead of throwing, so a page that lacks a field still yields
' a snapshot.
Imports HtmlParser
Imports System.IO
Imports ObviLin.Api.Data

Namespace Api.Responses
    Public Class LoadYahooSnapShotDataResponse
        Inherits IxdeliaWebResponse
        Private ReadOnly _symbol As String
        ''' <summary>
        ''' Stays Nothing until Parse has read a document; after that it exists even when no quote
        ''' could be classified.
        ''' </summary>
        Private _snapShotData As YahooSnapShotData

        Public Sub New(ByVal manager As Manager, ByRef symbol As String)
            MyBase.New(manager)
            _symbol = symbol
        End Sub

        Public ReadOnly Property SnapShotData() As YahooSnapShotData
            Get
                Return _snapShotData
            End Get
        End Property

        Public Overrides Sub Parse(ByRef dataStream As StreamReader)
            Try
                ' Parse each parts of the datamodel
                Using sr = New StreamReader(dataStream.BaseStream)
                    ' The whole body is read from the base stream into one string before parsing;
                    ' both the Using block and the Finally close the stream.
                    Dim html As String = sr.ReadToEnd

                    Dim document = HtmlDocument.Create(html)
                    If document IsNot Nothing Then

                        _snapShotData = New YahooSnapShotData(_symbol)

                        ' The five header values are read before the tables are located and are
                        ' passed unchanged to whichever SnapShot constructor is chosen below.
                        Dim resHeader = ParseHeader(document)
                        Dim resLastPrice = ParseLastPrice(document)
                        Dim resChange = ParseChange(document)
                        Dim resPercentChange = ParsePercentChange(document)
                        Dim resTradeTime = ParseTradeTime(document)

                        ' Only the first table with each class is used; the left one also drives
                        ' the type tests below through its raw Html.
                        Dim tdLeftList As HtmlElement = document.Nodes.FindByName("table").FindByAttributeNameValue("class", "yfnc_datamodoutline1")(0)
                        Dim tdRightList As HtmlElement = document.Nodes.FindByName("table").FindByAttributeNameValue("class", "yfnc_datamodoutline2")(0)

                        ' Without both tables, no quote is set and QuoteType is not assigned.
                        If tdLeftList IsNot Nothing And tdRightList IsNot Nothing Then
                            ' Branch order decides the type. The symbol is checked for ^ or $
                            ' first, so an index symbol wins even if the table links would match a
                            ' later test. The currency test on the symbol runs only after every
                            ' link test fails, and anything left over becomes a mutual fund.
                            If _symbol.Contains("^") Or _symbol.Contains("$") Then
                                Dim indexSnapShot As SnapShotIndex = New SnapShotIndex(resHeader, resLastPrice, resChange, resPercentChange, resTradeTime, tdLeftList, tdRightList)
                                _snapShotData.SetQuote(indexSnapShot)
                                _snapShotData.QuoteType = Enums.QuoteType.Index
                            ElseIf tdLeftList.Html.Contains("/q/fc?s=C") Then
                                Dim commoditySnapShot As SnapShotCommodity = New SnapShotCommodity(resHeader, resLastPrice, resChange, resPercentChange, resTradeTime, tdLeftList, tdRightList)
                                _snapShotData.SetQuote(commoditySnapShot)
                                _snapShotData.QuoteType = Enums.QuoteType.Commodities
                            ElseIf tdLeftList.Html.Contains("/q/op?") Then
                                Dim optionSnapShot As SnapShotOption = New SnapShotOption(resHeader, resLastPrice, resChange, resPercentChange, resTradeTime, tdLeftList, tdRightList)
                                _snapShotData.SetQuote(optionSnapShot)
                                _snapShotData.QuoteType = Enums.QuoteType.Options
                            ElseIf tdLeftList.Html.Contains("href=""/q/pr?") Then
                                Dim etfSnapShot As SnapShotETF = New SnapShotETF(resHeader, resLastPrice, resChange, resPercentChange, resTradeTime, tdLeftList, tdRightList)
                                _snapShotData.SetQuote(etfSnapShot)
                                _snapShotData.QuoteType = Enums.QuoteType.ETF
                            ElseIf tdLeftList.Html.Contains("/q/pr?s") Then
                                Dim stockSnapShot As SnapShotStock = New SnapShotStock(resHeader, resLastPrice, resChange, resPercentChange, resTradeTime, tdLeftList, tdRightList)
                                _snapShotData.SetQuote(stockSnapShot)
                                _snapShotData.QuoteType = Enums.QuoteType.Stock
                            ElseIf _symbol.Contains("currency") Then
                                Dim currencySnapShot As SnapShotCurrency = New SnapShotCurrency(resHeader, resLastPrice, resChange, resPercentChange, resTradeTime, tdLeftList, tdRightList)
                                _snapShotData.SetQuote(currencySnapShot)
                                _snapShotData.QuoteType = Enums.QuoteType.Currency
                            Else
                                Dim mutalFundSnapShot As SnapShotMutalFund = New SnapShotMutalFund(resHeader, resLastPrice, resChange, resPercentChange, resTradeTime, tdLeftList, tdRightList)
                                _snapShotData.SetQuote(mutalFundSnapShot)
                                _snapShotData.QuoteType = Enums.QuoteType.MutalFunds
                            End If
                        End If
                    End If
                End Using
            Catch ex As Exception
            Finally
                If dataStream IsNot Nothing Then
                    dataStream.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Returns the text of the first child of the first div whose class is "title", or an empty
        ''' string when no such div or child exists. If that child is not an HtmlElement, TryCast
        ''' gives Nothing, reading Text throws, and the Catch also returns an empty string.
        ''' </summary>
        Public Function ParseHeader(ByRef doc As HtmlDocument) As String
            Try
                Dim result = String.Empty

                Dim firstSpan As HtmlParser.HtmlNodeCollection = doc.Nodes.FindByName("div").FindByAttributeNameValue("class", "title")

                If firstSpan.Count > 0 Then
                    Dim firstHtmlElement As HtmlElement = TryCast(firstSpan(0), HtmlElement)
                    If firstHtmlElement IsNot Nothing AndAlso firstHtmlElement.FirstChild IsNot Nothing Then
                        result = (TryCast(firstHtmlElement.FirstChild, HtmlElement)).Text
                    End If
                End If
                Return result
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Converts the first child text of the first span with class "time_rtq_ticker" through
        ''' Utils.ToNumber; a missing span or child, or any exception, gives 0, so a zero price can
        ''' mean a real value or a failed lookup.
        ''' </summary>
        Public Function ParseLastPrice(ByRef doc As HtmlDocument) As Decimal
            Try
                Dim result = 0D
                Dim firstSpan As HtmlParser.HtmlNodeCollection = doc.Nodes.FindByName("span").FindByAttributeNameValue("class", "time_rtq_ticker")
                If firstSpan.Count > 0 Then
                    Dim firstHtmlElement As HtmlElement = TryCast(firstSpan(0), HtmlElement)
                    If firstHtmlElement IsNot Nothing AndAlso firstHtmlElement.FirstChild IsNot Nothing Then
                        result = Utils.ToNumber((TryCast(firstHtmlElement.FirstChild, HtmlElement)).Text)
                    End If
                End If
                Return result
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Reads the first child of the first element of any tag with class "yfi_quote_summary".
        ''' The "gb_1" lookup is used only when no yfi_quote_summary element exists at all, not when
        ''' one exists but yields nothing. Missing data or an exception returns 0.
        ''' </summary>
        Public Function ParseChange(ByRef doc As HtmlDocument) As Decimal
            Try
                Dim result = 0D

                Dim firstSpan As HtmlParser.HtmlNodeCollection = doc.Nodes.FindByAttributeNameValue("class", "yfi_quote_summary")
                If firstSpan.Count > 0 Then
                    Dim firsthtmlElement As HtmlElement = TryCast(firstSpan(0), HtmlElement)
                    If firsthtmlElement IsNot Nothing AndAlso firsthtmlElement.FirstChild IsNot Nothing Then
                        result = Utils.ToNumber((TryCast(firsthtmlElement.FirstChild, HtmlElement)).Text)
                    End If
                Else
                    firstSpan = doc.Nodes.FindByAttributeNameValue("class", "gb_1")
                    If firstSpan.Count > 0 Then
                        Dim firstHtmlElement As HtmlElement = TryCast(firstSpan(0), HtmlElement)
                        If firstHtmlElement IsNot Nothing AndAlso firstHtmlElement.FirstChild IsNot Nothing Then
                            result = Utils.ToNumber((TryCast(firstHtmlElement.FirstChild, HtmlElement)).Text)
                        End If
                    End If
                End If
                Return result
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Uses the same two lookups and fallback rule as ParseChange, but takes the last child and
        ''' returns its text as-is without numeric conversion; the result is an empty string when
        ''' nothing is found.
        ''' </summary>
        Public Function ParsePercentChange(ByRef doc As HtmlDocument) As String
            Try
                Dim result = String.Empty

                Dim firstSpan As HtmlParser.HtmlNodeCollection = doc.Nodes.FindByAttributeNameValue("class", "yfi_quote_summary")
                If firstSpan.Count > 0 Then
                    Dim firstHtmlElement As HtmlElement = TryCast(firstSpan(0), HtmlElement)
                    If firstHtmlElement IsNot Nothing AndAlso firstHtmlElement.LastChild IsNot Nothing Then
                        result = (TryCast(firstHtmlElement.LastChild, HtmlElement)).Text
                    End If
                Else
                    firstSpan = doc.Nodes.FindByAttributeNameValue("class", "gb_1")
                    If firstSpan.Count > 0 Then
                        Dim firstHtmlElement As HtmlElement = TryCast(firstSpan(0), HtmlElement)
                        If firstHtmlElement IsNot Nothing AndAlso firstHtmlElement.LastChild IsNot Nothing Then
                            result = (TryCast(firstHtmlElement.LastChild, HtmlElement)).Text
                        End If
                    End If
                End If
                Return result
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Public Function ParseTradeTime(ByRef doc As HtmlDocument) As DateTime
            Try
                ' Starting from DateTime.Now means a missing span, a missing child or a failure
                ' returns the moment of parsing, which callers cannot tell apart from a real trade
                ' time.
                Dim result = DateTime.Now

                Dim firstSpan As HtmlParser.HtmlNodeCollection = doc.Nodes.FindByName("span").FindByAttributeNameValue("class", "rtq_dash")
                If firstSpan.Count > 0 Then
                    Dim firstHtmlElement As HtmlElement = TryCast(firstSpan(0), HtmlElement)
                    If firstHtmlElement IsNot Nothing AndAlso firstHtmlElement.FirstChild IsNot Nothing Then
                        ' When the first child of the "rtq_dash" span has empty text, the time is
                        ' taken from that child's own first child, one level deeper; otherwise the
                        ' child's text is used directly. Either string goes through
                        ' Utils.ToSummaryTime.
                        If String.IsNullOrEmpty((TryCast(firstHtmlElement.FirstChild, HtmlElement)).Text) Then
                            If TryCast(firstHtmlElement.FirstChild, HtmlElement).FirstChild IsNot Nothing Then
                                Dim resData = (TryCast((TryCast(firstHtmlElement.FirstChild, HtmlElement)).FirstChild, HtmlElement)).Text
                                result = Utils.ToSummaryTime(resData)
                            End If
                        Else
                            Dim resData = (TryCast(firstHtmlElement.FirstChild, HtmlElement)).Text
                            result = Utils.ToSummaryTime(resData)
                        End If
                    End If
                End If

                Return result
            Catch ex As Exception
                Return DateTime.Now
            End Try
        End Function

    End Class
End Namespace
