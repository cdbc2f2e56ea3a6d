Namespace Api.Data

    Public Class YahooDividend

        Public ReadOnly Property DividendDate As Date
            Get
                Return dividendDateValue
            End Get
        End Property

        Public ReadOnly Property Dividend As Decimal
            Get
                Return dividendValue
            End Get
        End Property

        Private ReadOnly dividendDateValue As Date
        Private ReadOnly dividendValue As Decimal

        ''' <summary>
        ''' Parses one CSV line of date and amount, e.g. "2014-02-06,0.47" gives an amount of 0.47.
        ''' A date that TryParse rejects leaves the default Date; a line without a comma (such as a
        ''' blank one) leaves both defaults.
        ''' </summary>
        Public Sub New(ByRef str As String)
            Dim dividendDate As Date
            Dim array As String() = str.Split(","c)
            If array.Length <= 1 Then
                Return
            End If

            If DateTime.TryParse(array(0), dividendDate) Then
                dividendDateValue = dividendDate
            End If

            dividendValue = Utils.ToNumber(array(1))
        End Sub

    End Class

End Namespace
