' Builds one historical row from a tab-separated line whose columns are date, open, high, low,
' close, volume and open interest, in that order. The price fields are held by the inherited base
' class.
Namespace Api.Data
    Public Class PIFINHistoricalParameter
        Inherits YahooHistoricalParameter
        Private ReadOnly openInterestValue As Decimal

        ''' <summary>
        ''' str must not be Nothing. Columns past the end of the line are skipped, so a line of six
        ''' fields sets the date through the volume and leaves OpenInterest at 0. A date that
        ''' DateTime.TryParse rejects under the current culture leaves QuoteDate unchanged.
        ''' </summary>
        Public Sub New(ByRef str As String)
            Dim strList = str.Split(ControlChars.Tab)
            If strList.Length = 0 Then
                Exit Sub
            End If
            Dim d As DateTime
            If DateTime.TryParse(strList(0), d) Then
                QuoteDate = d
            End If
            If strList.Length > 1 Then
                Open = ToNumber(strList(1))
            End If
            If strList.Length > 2 Then
                High = ToNumber(strList(2))
            End If
            If strList.Length > 3 Then
                Low = ToNumber(strList(3))
            End If
            If strList.Length > 4 Then
                Close = ToNumber(strList(4))
            End If

            If strList.Length > 5 Then
                Volume = ToNumber(strList(5))
            End If

            If strList.Length > 6 Then
                openInterestValue = ToNumber(strList(6))
            End If
        End Sub

        Public ReadOnly Property OpenInterest() As Decimal
            Get
                Return openInterestValue
            End Get
        End Property
    End Class
End Namespace
