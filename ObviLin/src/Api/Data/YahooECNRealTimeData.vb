' Wraps the ECN real-time quote for one ticker behind IData. The constructor keeps only the
' symbol, and Quote stays Nothing until code in the same assembly calls SetQuote, so readers of
' Quote must allow for Nothing until then.
Namespace Api.Data

    Public Class YahooECNRealTimeData
        Implements IData

        Public ReadOnly Property TickerName As String
            Get
                ' Upper-cased on read rather than at construction, so the stored symbol keeps the
                ' case it was given.
                Return symbolNameValue.ToUpper()
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IData.Description
            Get
                Return Constants.YAHOO_ECN_REALTIME_DATA_DESCRIPTION
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IData.Name
            Get
                Return Constants.YAHOO_ECN_REALTIME_DATA_NAME
            End Get
        End Property

        Public ReadOnly Property Quote As ECNSQuote
            Get
                Return quoteValue
            End Get
        End Property

        Friend Sub SetQuote(ByVal s As ECNSQuote)
            quoteValue = s
        End Sub

        Private ReadOnly symbolNameValue As String = String.Empty
        Private quoteValue As ECNSQuote

        Public Sub New(ByRef symbol As String)
            symbolNameValue = symbol
        End Sub

    End Class

End Namespace
