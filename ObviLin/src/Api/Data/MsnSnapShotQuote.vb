' Pulls one quote out of a parsed HTML table and stores it in the RealTimeQuote fields, using that
' class's protected setters. ParseQuoteTable collects the table's td cells and reads them at fixed
' positions. It hands each cell to a small helper that turns the cell's text into a number, a
' plain string or a joined range. A missing cell gives 0 or an empty string. SharesOut is the one
' value held in this class rather than in the base.
Imports HtmlParser

Namespace Api.Data
    Public Class MsnSnapShotQuote
        Inherits RealTimeQuote

        ''' <summary>
        ''' Set only by ParseQuoteTable from the sixteenth cell; it stays 0 on a fresh object or
        ''' when the table has fewer than 16 cells.
        ''' </summary>
        Private sharesOutValue As Decimal
        Public Sub New()
        End Sub


        Public ReadOnly Property SharesOut() As Decimal
            Get
                Return sharesOutValue
            End Get
        End Property

        ''' <summary>
        ''' Positions are fixed: 0 is the full name, 3 last, 4 previous close, 5 to 7 high, low and
        ''' volume, 8 and 9 change and percent change, 10 and 11 the 52-week range, 12 market cap,
        ''' 13 EPS, 14 PE and 15 shares out; cells 1 and 2 are not read. With fewer than 16 cells
        ''' nothing is assigned, not even Name.
        ''' </summary>
        Friend Sub ParseQuoteTable(ByRef table As HtmlElement, ByRef quoteName As String)
            Dim r = table.Nodes.FindByName(IxdeliaConstant.TAG_TD)
            If r.Count >= 16 Then
                Dim fullNameItem = DirectCast(r(0), HtmlElement)
                If fullNameItem IsNot Nothing AndAlso fullNameItem.FirstChild IsNot Nothing Then


                    ' The full name is the text of the cell's first child; without a first child
                    ' FullName keeps its earlier value.
                    FullName = GetTextFromItem(DirectCast(fullNameItem.FirstChild, HtmlElement))
                End If

                Name = quoteName

                Dim lastItem = DirectCast(r(3), HtmlElement)
                Last = GetNumberFromItem(lastItem)
                Dim previousCloseItem = DirectCast(r(4), HtmlElement)
                PreviousClose = GetNumberFromItem(previousCloseItem)

                Dim highItem = DirectCast(r(5), HtmlElement)
                High = GetNumberFromItem(highItem)

                Dim lowItem = DirectCast(r(6), HtmlElement)
                Low = GetNumberFromItem(lowItem)

                Dim volumeItem = DirectCast(r(7), HtmlElement)

                Volume = GetNumberFromItem(volumeItem)

                Dim changeItem = DirectCast(r(8), HtmlElement)

                Change = GetChangeFromItem(changeItem)

                Dim percentChangeItem = DirectCast(r(9), HtmlElement)

                PercentChange = GetChangeFromItem(percentChangeItem)

                Dim fiftyTwoWeekRangeItem = DirectCast(r(10), HtmlElement)
                Dim fiftyTwoWeekItem = DirectCast(r(11), HtmlElement)
                ' The range is built with cell 11 first, so if cell 10 holds "30.5" and cell 11
                ' holds "45.2", the result is "45.2-30.5".
                FivtyTwoWeekRange = GetRangeFromItem(fiftyTwoWeekItem, fiftyTwoWeekRangeItem)

                Dim marketCapItem = DirectCast(r(12), HtmlElement)
                MarketCap = GetMarketCapFromItem(marketCapItem)

                Dim epsItem = DirectCast(r(13), HtmlElement)
                Eps = GetNumberFromItem(epsItem)
                Dim peItem = DirectCast(r(14), HtmlElement)
                PE = GetNumberFromItem(peItem)
                Dim sharesOutItem = DirectCast(r(15), HtmlElement)
                sharesOutValue = GetNumberFromItem(sharesOutItem)
            End If
        End Sub

        Private Function GetTextFromItem(ByRef item As HtmlElement) As String
            Dim re = String.Empty
            If item IsNot Nothing Then
                re = item.Text
            End If
            Return re
        End Function

        Private Function GetNumberFromItem(ByRef item As HtmlElement) As Decimal
            Dim re As Decimal = 0
            If item IsNot Nothing Then
                re = ToNumber(item.Text)
            End If

            Return re
        End Function

        Private Function GetChangeFromItem(ByRef item As HtmlElement) As String
            Dim re = String.Empty
            If item IsNot Nothing Then
                ' A cell whose whole text equals TAG_WB counts as having no value and yields an
                ' empty string rather than that text.
                If item.Text = IxdeliaConstant.TAG_WB Then
                    re = String.Empty
                Else
                    re = item.Text
                End If

            End If
            Return re
        End Function
        Private Function GetRangeFromItem(ByRef firstItem As HtmlElement, ByRef secondItem As HtmlElement) As String
            Dim re As String = String.Empty
            If firstItem IsNot Nothing And secondItem IsNot Nothing Then
                re = firstItem.Text & "-" & secondItem.Text
            End If

            Return re
        End Function

        Private Function GetYieldFromItem(ByRef item As HtmlElement) As String
            Dim re = String.Empty
            If item IsNot Nothing Then
                re = item.Text
            End If

            Return re
        End Function

        Private Function GetMarketCapFromItem(ByRef item As HtmlElement) As String
            Dim re = String.Empty
            If item IsNot Nothing Then
                re = item.Text
                ' Removes each occurrence of the two-character sequence built from these code
                ' points, so the market cap keeps only the rest of the cell's text.
                re = re.Replace(ChrW(&HA0) & ChrW(&HFFE5), String.Empty)
            End If

            Return re
        End Function
    End Class
End Namespace
