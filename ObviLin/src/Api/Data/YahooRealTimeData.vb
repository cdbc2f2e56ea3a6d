' Collects real-time quotes for several stocks behind IData. The Stocks list is created empty and
' its reference never changes, so callers add quotes to it rather than replacing it.
Imports System.Collections.Generic

Namespace Api.Data

    Public Class YahooRealTimeData
        Implements IData

        Public ReadOnly Property Description As String Implements IData.Description
            Get
                Return Constants.YAHOO_REALTIME_DATA_DESCRIPTION
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IData.Name
            Get
                Return Constants.YAHOO_REALTIME_DATA_NAME
            End Get
        End Property

        Public ReadOnly Property Stocks As List(Of RealTimeQuote)
            Get
                Return stocksValue
            End Get
        End Property

        Private ReadOnly stocksValue As New List(Of RealTimeQuote)

    End Class

End Namespace
