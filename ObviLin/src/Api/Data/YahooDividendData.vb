' Holds the dividend history for one ticker behind IData. The constructor keeps only the symbol.
' Callers then fill the Dividends list, which starts empty, with YahooDividend rows parsed from
' CSV lines.
Imports System.Collections.Generic

Namespace Api.Data

    Public Class YahooDividendData
        Implements IData

        Public ReadOnly Property TickerName As String
            Get
                ' The symbol is stored as given and upper-cased on each read, e.g. "msft" reads
                ' back as "MSFT".
                Return tickerNameValue.ToUpper()
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IData.Description
            Get
                Return Constants.YAHOO_DIVIDEND_DATA_DESCRIPTION
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IData.Name
            Get
                Return Constants.YAHOO_DIVIDEND_DATA_NAME
            End Get
        End Property

        Public ReadOnly Property Dividends As List(Of YahooDividend)
            Get
                Return dividendsValue
            End Get
        End Property

        Private ReadOnly tickerNameValue As String = String.Empty
        Private ReadOnly dividendsValue As New List(Of YahooDividend)

        Public Sub New(ByRef symbol As String)
            tickerNameValue = symbol
        End Sub

    End Class

End Namespace
