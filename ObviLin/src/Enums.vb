''' <summary>
''' Groups the enumerations shared across the library: exchange codes, real-time request kinds, the
''' quote categories that the snapshot parser assigns, and the request events recorded by Log.
''' </summary>
Public Class Enums
    Public Enum StockExchange
        ExchangeCode = 0
        ExchangeCBOE = 1
        ExchangeAMEX = 2
        ExchangePHLX = 3
        ExchangePCX = 4
        ExchangeBOX = 5
        ExchangeNASDAQ = 6
        ExchangeISE = 7
        ExchangeCommandProvider = 8
        ExchangeBATS = 9
        ExchangeC2 = 10
    End Enum

    Public Enum RealTimeRequestType
        Summary
        ECN
    End Enum

    ''' <summary>
    ''' Values are implicit, 0 to 6 in declaration order, so inserting or reordering members changes
    ''' any stored numbers.
    ''' </summary>
    Public Enum QuoteType
        Stock
        Currency
        Index
        Commodities
        MutalFunds
        Options
        ETF
    End Enum

    Public Enum LogEvent
        RequestStarted
        RequetFinished
        RequestTimeOuted
        RequestCanceled
        RequestAborted
        DataError
        ConnectionError
        ResponseError
        NoConnection
    End Enum

End Class
